/*
 * Edits an Extended UNIQUAC parameter set in a dialog and writes it back to the property package.
 * On load, the package's parameters are read through its scripting API as JSON, or the default
 * file is read when no package is set. The data fills two grids and six text boxes. CollectData
 * rebuilds a database from whatever is on screen. Apply, OK and Save JSON all go through
 * CollectData, so they share the same row filtering and fallback values. Load JSON and Reset only
 * refill the controls and leave the package untouched until Apply or OK.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using ExUNIQUACData;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms
{
    /// <summary>
    /// Windows Forms editor for the Extended UNIQUAC parameters, laid out as FormENRTLEditor:
    /// species (r, q), binary interactions (u⁰, uᵀ) and the model constants, with Load/Save JSON,
    /// Reset, OK, Cancel and Apply.
    /// </summary>
    public partial class FormExUNIQUACEditor : Form
    {
        /// <summary>Must be set before the form loads.</summary>
        public ExtendedUNIQUACPropertyPackage PropertyPackage { get; set; }

        /// <summary>
        /// Column positions, which must match the order of the AddRange calls in the constructor,
        /// because CollectData reads cells by index.
        /// </summary>
        private const int SP_FORMULA = 0, SP_NAME = 1, SP_TYPE = 2, SP_CHARGE = 3, SP_R = 4, SP_Q = 5, SP_SOURCE = 6;
        private const int IA_S1 = 0, IA_S2 = 1, IA_U0 = 2, IA_UT = 3, IA_SOURCE = 4;

        public FormExUNIQUACEditor()
        {
            InitializeComponent();
            // The columns are added here rather than in InitializeComponent, so the SP_ and IA_
            // indices depend on this order.
            dgvSpecies.Columns.AddRange(new DataGridViewColumn[]
            {
                MakeText("colSpFormula", "Formula", 80),
                MakeText("colSpName", "Name", 120),
                MakeText("colSpType", "Type", 110),
                MakeText("colSpCharge", "Charge", 55),
                MakeText("colSpR", "r", 80),
                MakeText("colSpQ", "q", 80),
                MakeFill("colSpSource", "Source"),
            });
            dgvInteractions.Columns.AddRange(new DataGridViewColumn[]
            {
                MakeText("colIaS1", "Species 1", 90),
                MakeText("colIaS2", "Species 2", 90),
                MakeText("colIaU0", "u⁰ (K)", 90),
                MakeText("colIaUT", "uᵀ", 90),
                MakeFill("colIaSource", "Source"),
            });
        }

        /// <summary>
        /// Runs after the PropertyPackage setter has been called, so the grids show the package's
        /// current set and not the default file.
        /// </summary>
        private void FormExUNIQUACEditor_Load(object sender, EventArgs e)
        {
            // The package's current set (custom JSON or the default file) through its scripting API.
            var db = PropertyPackage != null
                ? ExUNIQUACJsonHelper.LoadFromJson(PropertyPackage.Parameters().ToJson())
                : LoadDefaultDatabase();
            Populate(db);
            // Called after Populate, once the controls are filled.
            this.ChangeDefaultFont();
        }

        private static DataGridViewTextBoxColumn MakeText(string name, string header, int width) =>
            new DataGridViewTextBoxColumn { Name = name, HeaderText = header, Width = width };

        private static DataGridViewTextBoxColumn MakeFill(string name, string header) =>
            new DataGridViewTextBoxColumn
            {
                Name = name, HeaderText = header,
                AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, MinimumWidth = 80
            };

        /// <summary>
        /// Looks next to the executing assembly first, then in its exUNIQUAC subfolder, and takes
        /// the first file that exists. If neither exists, it returns an empty database, which
        /// leaves both grids blank. Reset also uses it.
        /// </summary>
        internal static ExUNIQUACDatabase LoadDefaultDatabase()
        {
            string dir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) ?? "";
            string path = new[]
            {
                Path.Combine(dir, "ExtendedUNIQUAC_Parameters.json"),
                Path.Combine(dir, "exUNIQUAC", "ExtendedUNIQUAC_Parameters.json"),
            }.FirstOrDefault(File.Exists);
            return path != null ? ExUNIQUACJsonHelper.LoadFromFile(path) : new ExUNIQUACDatabase();
        }

        /// <summary>
        /// Clearing first makes Populate a full replace and not an append. Cells receive the raw
        /// values, so cells that are not edited keep boxed doubles or nulls.
        /// </summary>
        private void Populate(ExUNIQUACDatabase db)
        {
            dgvSpecies.Rows.Clear();
            foreach (var s in db.Species)
                dgvSpecies.Rows.Add(s.Formula, s.Name, s.Type, s.Charge, s.R, s.Q, s.Source);
            dgvInteractions.Rows.Clear();
            foreach (var ia in db.Interactions)
                dgvInteractions.Rows.Add(ia.Species1, ia.Species2, ia.U0, ia.UT, ia.Source);
            // G6 with the invariant culture always shows a '.' decimal point and six significant
            // digits, e.g. 1.1314159 displays as "1.13142". Applying without editing therefore
            // stores the rounded value.
            txtZ.Text = db.CoordinationNumber.ToString("G6", Inv);
            txtB.Text = db.DebyeHuckel.B.ToString("G6", Inv);
            txtA0.Text = db.DebyeHuckel.A0.ToString("G6", Inv);
            txtA1.Text = db.DebyeHuckel.A1.ToString("G6", Inv);
            txtA2.Text = db.DebyeHuckel.A2.ToString("G6", Inv);
            txtTRef.Text = db.DebyeHuckel.TRefK.ToString("G6", Inv);
        }

        /// <summary>Rows without a formula (species) or without both names (interactions) are dropped.</summary>
        private ExUNIQUACDatabase CollectData()
        {
            // A constant box that is blank or does not parse falls back to the literal shown, e.g.
            // an empty z box gives 10.0.
            var db = new ExUNIQUACDatabase
            {
                CoordinationNumber = ParseDouble(txtZ.Text, 10.0),
                DebyeHuckel = new ExUNIQUACDHParams
                {
                    B = ParseDouble(txtB.Text, 1.5),
                    A0 = ParseDouble(txtA0.Text, 1.131),
                    A1 = ParseDouble(txtA1.Text, 1.335e-3),
                    A2 = ParseDouble(txtA2.Text, 1.164e-5),
                    TRefK = ParseDouble(txtTRef.Text, 273.15)
                }
            };
            foreach (DataGridViewRow row in dgvSpecies.Rows)
            {
                // Only the formula is trimmed. Name, type and source are kept exactly as typed.
                if (row.IsNewRow || string.IsNullOrWhiteSpace(CellStr(row, SP_FORMULA))) continue;
                // Charge goes through double and is then truncated by the int cast, so "2.9"
                // becomes 2 and a blank cell becomes 0. R and Q stay null when blank.
                db.Species.Add(new ExUNIQUACSpeciesEntry
                {
                    Formula = CellStr(row, SP_FORMULA).Trim(),
                    Name = CellStr(row, SP_NAME),
                    Type = CellStr(row, SP_TYPE),
                    Charge = (int)ParseDouble(row.Cells[SP_CHARGE].Value, 0),
                    R = ParseNullable(row.Cells[SP_R].Value),
                    Q = ParseNullable(row.Cells[SP_Q].Value),
                    Source = CellStr(row, SP_SOURCE)
                });
            }
            // Both names are trimmed before the check, so a cell holding only spaces counts as
            // empty.
            foreach (DataGridViewRow row in dgvInteractions.Rows)
            {
                string s1 = CellStr(row, IA_S1).Trim(), s2 = CellStr(row, IA_S2).Trim();
                if (row.IsNewRow || s1 == "" || s2 == "") continue;
                // The key joins the two names in row order, e.g. Na+ and Cl- give "Na+|Cl-". The
                // swapped row would get a different key.
                db.Interactions.Add(new ExUNIQUACInteractionEntry
                {
                    Key = s1 + "|" + s2, Species1 = s1, Species2 = s2,
                    U0 = ParseNullable(row.Cells[IA_U0].Value),
                    UT = ParseNullable(row.Cells[IA_UT].Value),
                    Source = CellStr(row, IA_SOURCE)
                });
            }
            return db;
        }

        /// <summary>
        /// Without a package there is nothing to write to, so Apply and OK do nothing to any
        /// package in that case.
        /// </summary>
        private void ApplyToPropertyPackage()
        {
            if (PropertyPackage == null) return;
            // The screen data is serialized to JSON, loaded into the package's parameter API, and
            // then committed with Apply().
            PropertyPackage.Parameters().LoadJson(ExUNIQUACJsonHelper.ToJson(CollectData())).Apply();
        }

        private void btnAddSp_Click(object sender, EventArgs e) => AddRow(dgvSpecies);
        private void btnRemoveSp_Click(object sender, EventArgs e) => RemoveSelected(dgvSpecies);
        private void btnAddIa_Click(object sender, EventArgs e) => AddRow(dgvInteractions);
        private void btnRemoveIa_Click(object sender, EventArgs e) => RemoveSelected(dgvInteractions);

        /// <summary>
        /// Rows.Add() returns the new row's index, which is used to select the row and put the
        /// cursor in its first cell for typing.
        /// </summary>
        private static void AddRow(DataGridView dgv)
        {
            int idx = dgv.Rows.Add();
            dgv.ClearSelection();
            dgv.Rows[idx].Selected = true;
            dgv.CurrentCell = dgv.Rows[idx].Cells[0];
        }

        /// <summary>
        /// ToList copies the selection first, because removing rows while enumerating SelectedRows
        /// would change that collection under the loop.
        /// </summary>
        private static void RemoveSelected(DataGridView dgv)
        {
            foreach (var row in dgv.SelectedRows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).ToList())
                dgv.Rows.Remove(row);
        }

        private void btnLoadJson_Click(object sender, EventArgs e)
        {
            using (var dlg = new OpenFileDialog
            {
                Title = "Load Extended UNIQUAC Parameter File",
                Filter = "JSON files (*.json)|*.json|All files (*.*)|*.*",
            })
            {
                // A cancelled dialog changes nothing.
                if (dlg.ShowDialog(this) != DialogResult.OK) return;
                // LoadFromFile runs before Populate, so a file that cannot be read or parsed
                // leaves the grids as they were.
                try { Populate(ExUNIQUACJsonHelper.LoadFromFile(dlg.FileName)); }
                catch (Exception ex)
                {
                    MessageBox.Show(this, "Failed to load file:\n\n" + ex.Message,
                                    "Load Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        private void btnSaveJson_Click(object sender, EventArgs e)
        {
            using (var dlg = new SaveFileDialog
            {
                Title = "Save Extended UNIQUAC Parameter File",
                Filter = "JSON files (*.json)|*.json|All files (*.*)|*.*",
                FileName = "ExtendedUNIQUAC_Parameters.json",
            })
            {
                if (dlg.ShowDialog(this) != DialogResult.OK) return;
                try
                {
                    // Saves what is on screen after CollectData's filtering. The package is not
                    // changed.
                    File.WriteAllText(dlg.FileName, ExUNIQUACJsonHelper.ToJson(CollectData()));
                    MessageBox.Show(this, "Parameters saved successfully.",
                                    "Save", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(this, "Failed to save file:\n\n" + ex.Message,
                                    "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        private void btnReset_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(this, "Reset all parameters to the built-in defaults?\nUnsaved edits will be lost.",
                                "Reset to Defaults", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                != DialogResult.Yes) return;
            // Refills the controls from the default file only. The package keeps its parameters
            // until Apply or OK.
            Populate(LoadDefaultDatabase());
        }

        private void btnApply_Click(object sender, EventArgs e) => ApplyToPropertyPackage();

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Applies before closing, so the package holds the edits by the time the caller sees
            // DialogResult.OK.
            ApplyToPropertyPackage();
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Closes without collecting, so only changes from an earlier Apply remain in the
            // package.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Display and parsing both use this culture, so numbers round-trip the same way whatever
        /// the user's locale is.
        /// </summary>
        private static readonly System.Globalization.CultureInfo Inv = System.Globalization.CultureInfo.InvariantCulture;

        /// <summary>
        /// A null cell value becomes "", so callers can Trim and compare without null checks.
        /// </summary>
        private static string CellStr(DataGridViewRow r, int col) => r.Cells[col].Value?.ToString() ?? "";

        /// <summary>
        /// Returns the fallback only when ParseNullable gives null, e.g. ("abc", 1.5) gives 1.5 and
        /// ("0", 1.5) gives 0.
        /// </summary>
        private static double ParseDouble(object val, double fallback) => ParseNullable(val) ?? fallback;

        /// <summary>Blank or unparseable cells give null (an unknown r, q or u).</summary>
        private static double? ParseNullable(object val) =>
            val is double dv ? dv :
            double.TryParse(val?.ToString(), System.Globalization.NumberStyles.Any, Inv, out double d)
                ? d : (double?)null;
    }
}
