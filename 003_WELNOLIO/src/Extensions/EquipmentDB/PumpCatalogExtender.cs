/*
 * Opens a pump catalog window and applies the pump chosen there to a Pump unit operation on the
 * current flowsheet. Run copies the catalog JSON to a temp file, because the window is built from
 * a path, and then reuses that single window. When the window raises PumpImported, the handler
 * checks the flowsheet set by the host, lets the user pick a target through CatalogHelper, calls
 * WELNOLIOApplier and reports the result.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps;
using WELNOLIO.UnitOperations.Pumps;
using WELNOLIO.UnitOperations.Compressors;
using WELNOLIO.UnitOperations.Valves;
using Curve = WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps.Curve;

namespace WELNOLIO.Extensions.EquipmentDB
{
    /// <summary>
    /// WELNOLIO extension that launches the Pump Catalog browser and applies
    /// imported data to an existing Pump unit operation.
    /// </summary>
    public class PumpCatalogExtender : IExtender, IExtender3
    {
        private IFlowsheet _flowsheet;
        private PumpCatalogManager _form;

        public string ID => "d1e2f3a4-b5c6-4d7e-8f9a-0b1c2d3e4f5a";

        public string DisplayText => "Pump Catalog";

        public Bitmap DisplayImage => Properties.Resources.Pump;

        public int InsertAtPosition => -1;

        public void SetMainWindow(Form mainwindow) { }

        public void SetFlowsheet(IFlowsheet form)
        {
            _flowsheet = form;
        }

        public void Run()
        {
            // Only a missing or disposed window triggers a rebuild, so the temp file is written
            // once per window; an open window is just activated.
            if (_form == null || _form.IsDisposed)
            {
                // Write catalog JSON to temp and load
                string json = CatalogHelper.LoadJsonCatalog("IndustrialPumpCatalog.json");
                // The temp file has a fixed name in the user's temp folder, so each rebuild
                // overwrites the previous copy with the current catalog text.
                string tempPath = System.IO.Path.Combine(
                    System.IO.Path.GetTempPath(), "IndustrialPumpCatalog.json");
                System.IO.File.WriteAllText(tempPath, json);
                _form = new PumpCatalogManager(tempPath);
                _form.PumpImported += OnPumpImported;
                _form.Show();
            }
            else
            {
                _form.Activate();
            }
        }

        private void OnPumpImported(object sender, PumpImportResult data)
        {
            if (_flowsheet == null)
            {
                MessageBox.Show(
                    "No active flowsheet. Catalog data has been prepared but not applied.\n" +
                    "Open a flowsheet and try again.",
                    "No Flowsheet", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Find target pump
            ISimulationObject target = CatalogHelper.PickTargetUnitOp(
                _flowsheet, "Pump", "Select Target Pump", _form);
            // Null means the user cancelled or the flowsheet has no Pump; the flowsheet is then
            // left untouched.
            if (target == null) return;

            // Apply catalog data
            try
            {
                WELNOLIOApplier.ApplyPumpData(target, data);
                // P0 prints the efficiency fraction as a whole percentage, so 0.78 shows as 78 %;
                // the curves line appears whenever HeadCoeffs is non-null.
                MessageBox.Show(
                    "Pump catalog data applied to '" + target.GraphicObject.Tag + "'.\n\n" +
                    string.Format("• Efficiency: {0:P0}\n", data.EfficiencyDesign) +
                    "• Frame: " + data.Frame + "\n" +
                    string.Format("• Impeller: {0} mm\n", data.SelectedImpellerMm) +
                    (data.HeadCoeffs != null ? "• Performance curves loaded (Curves mode)\n" : "") +
                    "• Material: " + data.MaterialGroup,
                    "Import Successful", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                // Failures inside the applier, such as a target that cannot be cast to Pump, end
                // here as a message and do not reach the host.
                MessageBox.Show(
                    "Error applying data: " + ex.Message,
                    "Import Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        public void ReleaseResources()
        {
            // Close errors are ignored so both references are cleared; the next Run then builds a
            // fresh window.
            try { _form?.Close(); } catch { }
            _form = null;
            _flowsheet = null;
        }
    }
}
