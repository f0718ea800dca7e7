/*
 * Adds a valve catalog window to the host as an extension and carries valve data from that window
 * into the open flowsheet. Run builds a catalog service from a JSON file, opens the manager window
 * and subscribes to its import event; while that window is still open, later calls only bring it
 * to the front. SetFlowsheet supplies the flowsheet that imports write into. On an import, the
 * handler asks the user for a target valve unit operation, applies the selected data to it, and
 * reports the result or the error. ReleaseResources closes the window and drops all three
 * references.
 */
using WELNOLIO.Interfaces;
using WELNOLIO.UnitOperations.Valves;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace WELNOLIO.Extensions.EquipmentDB
{
    /// <summary>
    /// WELNOLIO Extension — Valve Catalog Manager
    /// </summary>
    public class ValveCatalogExtender : IExtender, IExtender3
    {
        /// <summary>
        /// Set only through SetFlowsheet, so it stays null until the host calls that method, and
        /// imports are refused until then.
        /// </summary>
        private IFlowsheet         _flowsheet;
        private ValveCatalogManager _form;
        private IValveCatalog       _catalog;

        public string ID
            => "f3a4b5c6-d7e8-4f9a-0b1c-2d3e4f5a6b7c";

        public string DisplayText
            => "Valve Catalog";

        public Bitmap DisplayImage
            => global::WELNOLIO.Extensions.EquipmentDB.Properties.Resources.Relief_Valve;

        public int InsertAtPosition => -1;

        public void SetMainWindow(Form mainwindow) { }

        public void SetFlowsheet(IFlowsheet form)
        {
            _flowsheet = form;
        }

        public void Run()
        {
            // A closed form is disposed, so a new form and a freshly loaded catalog are created;
            // otherwise the existing window is reused.
            if (_form == null || _form.IsDisposed)
            {
                _catalog = new ValveCatalogService();
                var json = CatalogHelper.LoadJsonCatalog("IndustrialValveCatalog.json");
                _catalog.LoadFromJsonString(json);

                _form = new ValveCatalogManager(_catalog);
                // The handler is attached once to each new form, so one import event leads to one
                // apply.
                _form.ValveImportRequested += OnValveImported;
                _form.Show();
            }
            else
            {
                _form.Activate();
            }
        }

        private void OnValveImported(object sender, ValveImportEventArgs data)
        {
            if (_flowsheet is null)
            {
                MessageBox.Show(
                    "No active flowsheet. Open a flowsheet and try again.",
                    "No Flowsheet",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }

            var target = CatalogHelper.PickTargetUnitOp(
                _flowsheet,
                "Valve",
                "Select Target Valve",
                owner: _form);

            // A null pick ends the import without applying anything and without a message.
            if (target is null) return;

            try
            {
                WELNOLIOApplier.ApplyValveData(target, data, _catalog);
                // SelectedSize is read with ?., so a missing size shows blank values in the
                // message instead of throwing.
                MessageBox.Show(
                    $"Valve catalog data applied to '{target.GraphicObject.Tag}'.\n\n" +
                    $"• Kv={data.SelectedSize?.KvRated:F1} (Cv={data.SelectedSize?.CvRated:F1})\n" +
                    $"• FL={data.SelectedSize?.FL:F3} | xT={data.SelectedSize?.xT:F3}\n" +
                    $"• Size: {data.SelectedSize?.NPS}\" Class {data.SelectedPressureClass}\n" +
                    $"• Actuator: {data.SelectedActuator} | Fail: {data.SelectedFailAction}",
                    "Import Successful",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                // Any exception from ApplyValveData or from building the success message is shown
                // here and not rethrown.
                MessageBox.Show(
                    $"Error applying data: {ex.Message}",
                    "Import Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
        }

        public void ReleaseResources()
        {
            // Errors from Close are swallowed so the references below are still cleared.
            try { _form?.Close(); } catch { }
            _form = null;
            _flowsheet = null;
            _catalog = null;
        }
    }
}
