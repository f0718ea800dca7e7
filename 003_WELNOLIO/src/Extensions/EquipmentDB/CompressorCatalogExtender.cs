/*
 * Opens a compressor catalog window and, when that window raises an import event, writes the
 * chosen entry into a compressor on the current flowsheet. Run builds the catalog service from the
 * bundled JSON and keeps one window alive for reuse. The host supplies the flowsheet through
 * SetFlowsheet, and the handler reads it at event time. The handler then picks a target through
 * CatalogHelper, hands it to WELNOLIOApplier and reports the outcome in a message box.
 */
using System;
using WELNOLIO.UnitOperations.Compressors;
using System.Drawing;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.Extensions.EquipmentDB
{
    /// <summary>
    /// WELNOLIO extension that launches the Compressor Catalog browser and applies
    /// imported data to an existing Compressor unit operation.
    /// </summary>
    public class CompressorCatalogExtender : IExtender, IExtender3
    {
        private IFlowsheet _flowsheet;
        private CompressorCatalogManager _form;
        private ICompressorCatalog _catalog;

        public string ID => "e2f3a4b5-c6d7-4e8f-9a0b-1c2d3e4f5a6b";

        public string DisplayText => "Compressor Catalog";

        public Bitmap DisplayImage => Properties.Resources.Compressor;

        public int InsertAtPosition => -1;

        public void SetMainWindow(Form mainwindow) { }

        public void SetFlowsheet(IFlowsheet form)
        {
            _flowsheet = form;
        }

        public void Run()
        {
            // A new window and a new catalog are built only when none exists or the last window
            // was disposed; otherwise the open window is brought to the front.
            if (_form == null || _form.IsDisposed)
            {
                _catalog = new CompressorCatalogService();
                // Throws FileNotFoundException when the catalog is neither beside the assembly nor
                // embedded; Run does not catch it.
                string json = CatalogHelper.LoadJsonCatalog("IndustrialCompressorCatalog.json");
                _catalog.LoadFromJsonString(json);
                _form = new CompressorCatalogManager(_catalog);
                _form.CompressorImportRequested += OnCompressorImported;
                _form.Show();
            }
            else
            {
                _form.Activate();
            }
        }

        private void OnCompressorImported(object sender, CompressorImportEventArgs data)
        {
            if (_flowsheet == null)
            {
                MessageBox.Show(
                    "No active flowsheet. Open a flowsheet and try again.",
                    "No Flowsheet", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Pick target
            ISimulationObject target = CatalogHelper.PickTargetUnitOp(
                _flowsheet, "Compressor", "Select Target Compressor", _form);
            // Passing the catalog window as owner centres the picker over it; null means the user
            // cancelled or no Compressor exists, and nothing is changed.
            if (target == null) return;

            try
            {
                WELNOLIOApplier.ApplyCompressorData(target, data);
                string curveInfo = "";
                // A centrifugal frame takes precedence in the summary, the same order the applier
                // checks; with neither frame selected, the curve line is omitted.
                if (data.SelectedCentrifugalFrame != null)
                    curveInfo = string.Format("• Centrifugal frame with {0} speed line(s)\n",
                        data.SelectedCentrifugalFrame.Map.SpeedLines.Count);
                else if (data.SelectedRecipFrame != null)
                    curveInfo = string.Format("• Reciprocating: {0}-throw\n",
                        data.SelectedRecipFrame.Throws);

                MessageBox.Show(
                    "Compressor catalog data applied to '" + target.GraphicObject.Tag + "'.\n\n" +
                    curveInfo +
                    string.Format("• Speed: {0:F0} rpm\n", data.DesignSpeedRpm) +
                    "• Driver: " + data.SelectedDriverType + "\n" +
                    "• Gas: " + data.SelectedGasName,
                    "Import Successful", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                // Any exception from the applier, including a failed cast of the target, is shown
                // here instead of reaching the host.
                MessageBox.Show(
                    "Error applying data: " + ex.Message,
                    "Import Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        public void ReleaseResources()
        {
            // Errors from Close are swallowed so that all three references below are still
            // cleared.
            try { _form?.Close(); } catch { }
            _form = null;
            _flowsheet = null;
            _catalog = null;
        }
    }
}
