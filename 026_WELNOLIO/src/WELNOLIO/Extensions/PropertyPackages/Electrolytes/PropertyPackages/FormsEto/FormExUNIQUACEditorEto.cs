/*
 * Shows and edits a property package's Extended UNIQUAC parameters in an Eto window. The
 * constructor builds two grids over observable collections and a panel of constant text boxes,
 * then fills them from a JSON round trip of the package's current parameters. ShowData pushes a
 * database into the collections and boxes, and Collect reads them back with fallback constants and
 * blank rows dropped. Apply and SaveJson serialize what Collect returns. LoadJson and
 * ResetDefaults feed ShowData, so nothing reaches the package until Apply runs.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using Eto.Drawing;
using Eto.Forms;
using ExUNIQUACData;
using static WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.FormsEto.EtoEditorParts;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.FormsEto
{
    /// <summary>
    /// Cross-platform (Eto) Extended UNIQUAC parameter editor: species (r, q), interactions
    /// (u⁰, uᵀ) and model constants, as in the Windows Forms FormExUNIQUACEditor.
    /// </summary>
    public class FormExUNIQUACEditorEto : Form
    {
        private readonly ExtendedUNIQUACPropertyPackage _pp;
        /// <summary>
        /// Both collections are readonly and handed to GridPage with their grid, so ShowData clears
        /// and refills them in place rather than replacing them.
        /// </summary>
        private readonly ObservableCollection<ExUNIQUACSpeciesEntry> _species = new ObservableCollection<ExUNIQUACSpeciesEntry>();
        private readonly ObservableCollection<ExUNIQUACInteractionEntry> _interactions = new ObservableCollection<ExUNIQUACInteractionEntry>();
        /// <summary>
        /// The constants live here as invariant-culture text; ShowData writes them and Num parses
        /// them back in Collect.
        /// </summary>
        private readonly TextBox _z = new TextBox(), _b = new TextBox(), _a0 = new TextBox(),
                                 _a1 = new TextBox(), _a2 = new TextBox(), _tref = new TextBox();

        public FormExUNIQUACEditorEto(ExtendedUNIQUACPropertyPackage pp)
        {
            _pp = pp;
            Title = "Extended UNIQUAC — Parameter Editor";
            ClientSize = new Size(876, 600);
            Resizable = true;

            var spGrid = new GridView<ExUNIQUACSpeciesEntry>();
            spGrid.Columns.Add(Text<ExUNIQUACSpeciesEntry>("Formula", s => s.Formula, (s, v) => s.Formula = v));
            spGrid.Columns.Add(Text<ExUNIQUACSpeciesEntry>("Name", s => s.Name, (s, v) => s.Name = v));
            spGrid.Columns.Add(Text<ExUNIQUACSpeciesEntry>("Type", s => s.Type, (s, v) => s.Type = v));
            // The cast to int drops any fractional part, so a charge typed as 2.9 is stored as 2.
            spGrid.Columns.Add(Number<ExUNIQUACSpeciesEntry>("Charge", s => s.Charge, (s, v) => s.Charge = (int)v));
            spGrid.Columns.Add(Nullable<ExUNIQUACSpeciesEntry>("r", s => s.R, (s, v) => s.R = v));
            spGrid.Columns.Add(Nullable<ExUNIQUACSpeciesEntry>("q", s => s.Q, (s, v) => s.Q = v));
            spGrid.Columns.Add(Text<ExUNIQUACSpeciesEntry>("Source", s => s.Source, (s, v) => s.Source = v));

            var iaGrid = new GridView<ExUNIQUACInteractionEntry>();
            iaGrid.Columns.Add(Text<ExUNIQUACInteractionEntry>("Species 1", i => i.Species1, (i, v) => i.Species1 = v));
            iaGrid.Columns.Add(Text<ExUNIQUACInteractionEntry>("Species 2", i => i.Species2, (i, v) => i.Species2 = v));
            iaGrid.Columns.Add(Nullable<ExUNIQUACInteractionEntry>("u⁰ (K)", i => i.U0, (i, v) => i.U0 = v));
            iaGrid.Columns.Add(Nullable<ExUNIQUACInteractionEntry>("uᵀ", i => i.UT, (i, v) => i.UT = v));
            iaGrid.Columns.Add(Text<ExUNIQUACInteractionEntry>("Source", i => i.Source, (i, v) => i.Source = v));

            var constants = new DynamicLayout { Padding = 8, Spacing = new Size(6, 6) };
            constants.AddRow(new Label { Text = "Coordination number (z):" }, _z, null);
            constants.AddRow(new Label { Text = "Debye-Hückel b ((kg/mol)^½):" }, _b, null);
            constants.AddRow(new Label { Text = "A(T) coefficient A0:" }, _a0, null);
            constants.AddRow(new Label { Text = "A(T) coefficient A1 (1/K):" }, _a1, null);
            constants.AddRow(new Label { Text = "A(T) coefficient A2 (1/K²):" }, _a2, null);
            constants.AddRow(new Label { Text = "A(T) reference temperature (K):" }, _tref, null);
            constants.AddRow(new Label { Text = "u_ij(T) = u⁰_ij + uᵀ_ij·(T − 298.15), symmetric, in K (Thomsen & Rasmussen, 1997)." });
            constants.AddRow(null);

            var tabs = new TabControl();
            tabs.Pages.Add(GridPage("Species (r, q)", spGrid, _species));
            tabs.Pages.Add(GridPage("Interactions (u⁰, uᵀ)", iaGrid, _interactions));
            tabs.Pages.Add(new TabPage { Text = "Model Constants", Content = constants });

            var layout = new DynamicLayout();
            layout.Add(tabs, yscale: true);
            // The fourth action applies and then closes, and the fifth closes without applying.
            layout.Add(ButtonBar(LoadJson, SaveJson, ResetDefaults,
                () => { Apply(); Close(); }, Close, Apply));
            Content = layout;

            // The grids start from an independent copy parsed from the package's JSON, so edits
            // stay local until Apply.
            ShowData(ExUNIQUACJsonHelper.LoadFromJson(_pp.Parameters().ToJson()));
        }

        /// <summary>
        /// Display and parsing share this culture, so the text written by ShowData parses back to
        /// the same value in any locale.
        /// </summary>
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        private void ShowData(ExUNIQUACDatabase db)
        {
            _species.Clear();
            foreach (var s in db.Species) _species.Add(s);
            _interactions.Clear();
            foreach (var i in db.Interactions) _interactions.Add(i);
            // G6 keeps six significant digits. For example, 1.164e-5 shows as 1.164E-05, while
            // 0.0013351234 would show as 0.00133512 and be written back rounded by a later Apply.
            _z.Text = db.CoordinationNumber.ToString("G6", Inv);
            _b.Text = db.DebyeHuckel.B.ToString("G6", Inv);
            _a0.Text = db.DebyeHuckel.A0.ToString("G6", Inv);
            _a1.Text = db.DebyeHuckel.A1.ToString("G6", Inv);
            _a2.Text = db.DebyeHuckel.A2.ToString("G6", Inv);
            _tref.Text = db.DebyeHuckel.TRefK.ToString("G6", Inv);
        }

        /// <summary>
        /// Empty or unparsable text gives the fallback. NumberStyles.Any accepts group separators,
        /// so "1,5" parses as 15, not 1.5.
        /// </summary>
        private static double Num(TextBox box, double fallback) =>
            double.TryParse(box.Text, NumberStyles.Any, Inv, out var v) ? v : fallback;

        /// <summary>Rows without a formula, or an interaction without both names, are dropped.</summary>
        private ExUNIQUACDatabase Collect()
        {
            // Each fallback is used only for its own box when that box's text fails to parse; the
            // other constants keep their typed values.
            var db = new ExUNIQUACDatabase
            {
                CoordinationNumber = Num(_z, 10.0),
                DebyeHuckel = new ExUNIQUACDHParams
                {
                    B = Num(_b, 1.5), A0 = Num(_a0, 1.131), A1 = Num(_a1, 1.335e-3),
                    A2 = Num(_a2, 1.164e-5), TRefK = Num(_tref, 273.15)
                },
                Species = _species.Where(s => !string.IsNullOrWhiteSpace(s.Formula)).ToList(),
                Interactions = _interactions
                    .Where(i => !string.IsNullOrWhiteSpace(i.Species1) && !string.IsNullOrWhiteSpace(i.Species2))
                    .ToList()
            };
            // The key is rebuilt from the current names on every collect. For example, Species1
            // "H2O" and Species2 "Na+" give "H2O|Na+", and the reversed pair gives a different
            // key.
            foreach (var i in db.Interactions) i.Key = i.Species1 + "|" + i.Species2;
            return db;
        }

        /// <summary>
        /// The collected database goes through JSON into the package's parameter object, and then
        /// Apply is called on the result of LoadJson.
        /// </summary>
        private void Apply() => _pp.Parameters().LoadJson(ExUNIQUACJsonHelper.ToJson(Collect())).Apply();

        private void LoadJson()
        {
            string path = AskOpenJson(this, "Load Extended UNIQUAC Parameter File");
            // A null path means the dialog was cancelled.
            if (path == null) return;
            // ShowData runs only after LoadFromFile returns, so a failed load leaves the grids as
            // they were.
            try { ShowData(ExUNIQUACJsonHelper.LoadFromFile(path)); }
            catch (Exception ex) { MessageBox.Show(this, "Failed to load file:\n\n" + ex.Message, "Load Error", MessageBoxType.Error); }
        }

        private void SaveJson()
        {
            string path = AskSaveJson(this, "Save Extended UNIQUAC Parameter File", "ExtendedUNIQUAC_Parameters.json");
            if (path == null) return;
            // This writes the edited, filtered data, not the package's applied parameters, and
            // does not apply it.
            try { File.WriteAllText(path, ExUNIQUACJsonHelper.ToJson(Collect())); }
            catch (Exception ex) { MessageBox.Show(this, "Failed to save file:\n\n" + ex.Message, "Save Error", MessageBoxType.Error); }
        }

        private void ResetDefaults()
        {
            // Any answer other than Yes leaves the current edits in place.
            if (MessageBox.Show(this, "Reset all parameters to the built-in defaults?\nUnsaved edits will be lost.",
                    "Reset to Defaults", MessageBoxButtons.YesNo, MessageBoxType.Question) != DialogResult.Yes) return;
            // The defaults are only displayed; the package keeps its parameters until Apply.
            ShowData(Forms.FormExUNIQUACEditor.LoadDefaultDatabase());
        }
    }
}
