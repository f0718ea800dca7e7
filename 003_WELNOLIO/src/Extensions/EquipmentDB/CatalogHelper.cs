/*
 * Reads equipment catalog JSON text and lets the user pick which flowsheet unit operation receives
 * imported data. LoadJsonCatalog looks first for a file beside the running assembly and falls back
 * to a resource embedded in it, so callers get a string either way. PickTargetUnitOp builds on
 * GetUnitOps, and both use the same tag-sorted list, so the row index chosen in the modal list box
 * maps straight back to a simulation object. Nothing is cached: each call rereads the disk or
 * resource and rescans the flowsheet.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps;
using WELNOLIO.UnitOperations.Pumps;
using WELNOLIO.UnitOperations.Compressors;
using WELNOLIO.UnitOperations.Valves;

namespace WELNOLIO.Extensions.EquipmentDB
{
    /// <summary>
    /// Helper utilities for equipment catalog extension operations.
    /// Provides JSON loading, unit op enumeration, and target selection dialogs.
    /// </summary>
    internal static class CatalogHelper
    {
        /// <summary>
        /// Gets the directory where the extension assembly is located.
        /// </summary>
        internal static string ExtensionDirectory
        {
            get
            {
                // Resolves to the folder of the loaded extension assembly, so catalog files are
                // looked up beside the DLL and not in the process working directory.
                return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            }
        }

        /// <summary>
        /// Loads a JSON catalog file from the extension directory,
        /// falling back to embedded resource if not found on disk.
        /// </summary>
        internal static string LoadJsonCatalog(string fileName)
        {
            string path = Path.Combine(ExtensionDirectory, fileName);
            // A file on disk wins over the embedded copy, so a catalog placed beside the assembly
            // replaces the built-in one without a rebuild.
            if (File.Exists(path))
                return File.ReadAllText(path);

            // Fallback: read embedded resource
            Assembly asm = Assembly.GetExecutingAssembly();
            // The manifest name is the namespace prefix plus the file name; for example,
            // "IndustrialPumpCatalog.json" becomes
            // "WELNOLIO.Extensions.EquipmentDB.IndustrialPumpCatalog.json".
            string resourceName = "WELNOLIO.Extensions.EquipmentDB." + fileName;
            using (Stream stream = asm.GetManifestResourceStream(resourceName))
            {
                // When neither source exists, the exception names both the disk path and the
                // resource name that were tried.
                if (stream == null)
                    throw new FileNotFoundException(
                        "Catalog file '" + fileName + "' not found on disk at '" + path +
                        "' nor as embedded resource '" + resourceName + "'.");
                using (StreamReader reader = new StreamReader(stream))
                    return reader.ReadToEnd();
            }
        }

        /// <summary>
        /// Gets a list of simulation objects of a specific type from the flowsheet.
        /// </summary>
        internal static List<ISimulationObject> GetUnitOps(
            IFlowsheet flowsheet, string typeName)
        {
            // A null flowsheet yields an empty list instead of throwing, and PickTargetUnitOp then
            // reports it as no target found.
            if (flowsheet == null) return new List<ISimulationObject>();

            // Matches only the runtime type's simple name, without its namespace, so "Pump"
            // selects every object whose class is named Pump; sorting by tag fixes the order the
            // dialog shows.
            return flowsheet.SimulationObjects.Values
                .Where(o => o.GetType().Name == typeName)
                .OrderBy(o => o.GraphicObject.Tag)
                .ToList();
        }

        /// <summary>
        /// Shows a target selection dialog and returns the selected object, or null.
        /// </summary>
        internal static ISimulationObject PickTargetUnitOp(
            IFlowsheet flowsheet, string unitOpTypeName,
            string title, IWin32Window owner)
        {
            var unitOps = GetUnitOps(flowsheet, unitOpTypeName);
            // With no candidates, the user is told to add one and null is returned, the same
            // result as cancelling.
            if (unitOps.Count == 0)
            {
                MessageBox.Show(
                    "No " + unitOpTypeName + " unit operations found in the active flowsheet.\n" +
                    "Please add one first, then import from catalog.",
                    "No Target Found", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return null;
            }

            using (var dlg = new Form())
            {
                dlg.Text = title;
                dlg.Size = new Size(400, 300);
                dlg.StartPosition = FormStartPosition.CenterParent;
                dlg.FormBorderStyle = FormBorderStyle.FixedDialog;
                dlg.MaximizeBox = false;
                dlg.MinimizeBox = false;
                dlg.Font = new Font("Segoe UI", 9f);

                var lbl = new Label
                {
                    Text = "Select a " + unitOpTypeName + " to apply catalog data to:",
                    Dock = DockStyle.Top,
                    Height = 30,
                    Padding = new Padding(8, 8, 8, 0)
                };

                var listBox = new ListBox();
                listBox.Dock = DockStyle.Fill;
                // Items are added in unitOps order, so list box index i always refers to
                // unitOps[i]; the final return depends on this.
                foreach (var obj in unitOps)
                    listBox.Items.Add(obj.GraphicObject.Tag);
                if (listBox.Items.Count > 0)
                    listBox.SelectedIndex = 0;
                // Setting DialogResult closes the modal dialog, so a double-click acts like
                // pressing Apply.
                listBox.DoubleClick += (s, e) =>
                {
                    if (listBox.SelectedIndex >= 0)
                        dlg.DialogResult = DialogResult.OK;
                };

                var btnPanel = new FlowLayoutPanel
                {
                    Dock = DockStyle.Bottom,
                    FlowDirection = FlowDirection.RightToLeft,
                    Height = 40,
                    Padding = new Padding(4)
                };
                var btnCancel = new Button
                {
                    Text = "Cancel",
                    DialogResult = DialogResult.Cancel,
                    Width = 80
                };
                var btnOk = new Button
                {
                    Text = "Apply",
                    Width = 80,
                    DialogResult = DialogResult.OK
                };
                // With RightToLeft flow, the first control added sits at the right edge, so Cancel
                // ends up to the right of Apply.
                btnPanel.Controls.Add(btnCancel);
                btnPanel.Controls.Add(btnOk);

                // The Fill control is added first because docking is laid out starting from the
                // last-added control, so the bottom panel and the top label claim their edges
                // before the list box fills the rest.
                dlg.Controls.Add(listBox);
                dlg.Controls.Add(lbl);
                dlg.Controls.Add(btnPanel);
                dlg.AcceptButton = btnOk;
                dlg.CancelButton = btnCancel;

                // The index check rejects an OK result with nothing selected; every other way of
                // closing falls through to null.
                if (dlg.ShowDialog(owner) == DialogResult.OK && listBox.SelectedIndex >= 0)
                {
                    return unitOps[listBox.SelectedIndex];
                }
            }
            return null;
        }
    }
}
