/*
 * Builds a dockable editor for an ion exchange unit operation and keeps it in step with the
 * simulation object in SimObject, which must be assigned before the form loads. UpdateInfo reads
 * the object and fills the status labels, the inlet and outlet grids, the parameter grid, the
 * selectivity grid, the results grid, the property package list and the annotation box. While it
 * fills them, Loaded stays false, so the change handlers ignore these programmatic edits. After
 * loading, user edits flow back through the handlers into SimObject.Config, the flowsheet
 * connections, the tag, the annotation or the property package. Each parameter row carries a key
 * in its Tag, and the handler switches on that key.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.ExtensionMethods.Eto;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WeifenLuo.WinFormsUI.Docking;
using WELNOLIO.SharedClasses.UnitOperations;

namespace WELNOLIO.UnitOperations.ElectrolyteOps.Editors
{
    /// <summary>
    /// Docked editor whose controls are built in code by InitializeComponent. The form holds no
    /// copy of the model: every value it shows is read from SimObject, and every accepted edit is
    /// written straight back to it.
    /// </summary>
    public class FormEditorIonExchange : DockContent
    {
        /// <summary>
        /// Every populate method and every handler dereferences this object, so it must be set
        /// before the form is shown.
        /// </summary>
        public IonExchangeUnitOperation SimObject;
        /// <summary>
        /// Guard flag. It is false while UpdateInfo or the operation-mode rebuild fills controls,
        /// so the value-changed events raised by that filling do not write back into the model.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// Refreshed on every UpdateInfo call from the flowsheet options. It is used only to
        /// convert the effluent molar flow out of SI units.
        /// </summary>
        private Units units;
        /// <summary>
        /// A .NET numeric format string taken from the flowsheet. It is always applied with the
        /// invariant culture, so shown values use '.' as the decimal separator, matching how edits
        /// are parsed back.
        /// </summary>
        private string nf;

        /// <summary>
        /// Row keys stored in each gridInput row's Tag. PopulateParameters writes them and
        /// gridInput_CellValueChanged switches on them, so each constant links a grid row to one
        /// Config property.
        /// </summary>
        private const string P_RESINTYPE  = "ResinType";
        private const string P_CAPACITY   = "ResinCapacity";
        private const string P_BEDVOL     = "BedVolume";
        private const string P_OPMODE     = "OperationMode";
        private const string P_NSTAGES    = "NumberOfStages";
        private const string P_REGEN_ION  = "RegenerantIon";
        private const string P_FLOWRATE   = "DesignFlowRate";

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox GroupBox5;
        private System.Windows.Forms.TextBox lblTag;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Label lblConnectedTo;
        private System.Windows.Forms.Label Label11;
        private System.Windows.Forms.Label Label12;
        private System.Windows.Forms.Label Label13;
        private System.Windows.Forms.ToolTip ToolTipChangeTag;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPageParams;
        private System.Windows.Forms.TabPage tabPageSelectivity;
        private System.Windows.Forms.TabPage tabPageResults;
        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.TabControl TabControl2;
        private System.Windows.Forms.TabPage TabPage4;
        private System.Windows.Forms.TabPage TabPage5;
        private System.Windows.Forms.DataGridView gridFeeds;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column2;
        private System.Windows.Forms.DataGridViewTextBoxColumn c1;
        private System.Windows.Forms.DataGridViewComboBoxColumn c2;
        private System.Windows.Forms.DataGridView gridProducts;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column3;
        private System.Windows.Forms.DataGridViewTextBoxColumn DataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewComboBoxColumn DataGridViewComboBoxColumn1;
        private System.Windows.Forms.DataGridView gridInput;
        private System.Windows.Forms.DataGridViewTextBoxColumn DataGridViewTextBoxColumn3;
        private System.Windows.Forms.DataGridViewTextBoxColumn DataGridViewTextBoxColumn4;
        private System.Windows.Forms.DataGridViewTextBoxColumn DataGridViewTextBoxColumn5;
        private System.Windows.Forms.DataGridView gridSelectivity;
        private System.Windows.Forms.DataGridViewTextBoxColumn col_Ion;
        private System.Windows.Forms.DataGridViewTextBoxColumn col_K;
        private System.Windows.Forms.DataGridView gridOutput;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn6;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column1;
        private System.Windows.Forms.RichTextBox rtbAnnotations;
        private System.Windows.Forms.GroupBox gbPropPack;
        private System.Windows.Forms.Label lblPropPack;
        private System.Windows.Forms.ComboBox cbPropPack;
        private System.Windows.Forms.Button btnConfigurePP;

        /// <summary>
        /// The default dock state comes from a global setting that is cast directly to DockState.
        /// </summary>
        public FormEditorIonExchange()
        {
            InitializeComponent();
            ShowHint = (DockState)WELNOLIO.GlobalSettings.Settings.DefaultEditFormLocation;
        }

        /// <summary>
        /// Fills the controls first, then applies the default font to the filled form.
        /// </summary>
        private void Form_Load(object sender, EventArgs e)
        {
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Can be called again at any time to refresh the whole form. It drops Loaded at the start
        /// and raises it only after every grid is filled.
        /// </summary>
        public void UpdateInfo()
        {
            units = (Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf    = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            Loaded = false;

            Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;

            // Status is chosen in priority order: calculated, then inactive, then error, then not
            // calculated. A calculated object therefore shows blue even if an error message is
            // still stored.
            if (SimObject.Calculated)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") +
                                 " (" + SimObject.LastUpdated.ToString() + ")";
                lblStatus.ForeColor = Color.Blue;
            }
            else if (!SimObject.GraphicObject.Active)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = Color.Gray;
            }
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                // Long messages are cut to their first 50 characters plus an ellipsis. An
                // 80-character error shows 50 characters and "…" inside the parentheses.
                string err = SimObject.ErrorMessage;
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") +
                                 " (" + (err.Length > 50 ? err.Substring(0, 50) + "…" : err) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            // When both a spec and an adjust are attached, the adjust's tag is the one shown,
            // because it is written second.
            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet
                    .SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet
                    .SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // All five fills run while Loaded is false. This matters for PopulatePropPacks, whose
            // SelectedItem assignment raises SelectedIndexChanged and would otherwise reassign the
            // package.
            PopulateConnections();
            PopulateParameters();
            PopulateSelectivity();
            PopulateResults();
            PopulatePropPacks();

            rtbAnnotations.Text = SimObject.Annotation;
            Loaded = true;
        }

        /// <summary>
        /// Builds one combo template listing a blank entry plus every material stream tag on the
        /// flowsheet. Existing connections are then shown as one row per connector.
        /// </summary>
        private void PopulateConnections()
        {
            // The blank first item lets an unattached connector's empty tag be a valid combo
            // value.
            var emptyCell = new DataGridViewComboBoxCell();
            emptyCell.Items.Add("");
            var tags = SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                .Select(x => x.GraphicObject.Tag)
                .ToArray();
            emptyCell.Items.AddRange(tags);

            ((DataGridViewComboBoxColumn)gridFeeds.Columns[c2.Index]).CellTemplate = emptyCell;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[c2.Index]).CellTemplate = emptyCell;

            // The running index equals the connector's position. The CellValueChanged handlers
            // later pass the row index to ConnectObjects as the port number.
            gridFeeds.Rows.Clear();
            int idx = 0;
            foreach (var con in SimObject.GraphicObject.InputConnectors)
            {
                // For an inlet, the tag shown is the object the stream comes from. For an outlet,
                // it is the object the connector leads to.
                string connTag = con.IsAttached ? con.AttachedConnector.AttachedFrom.Tag : "";
                gridFeeds.Rows.Add(idx, con.ConnectorName, connTag);
                idx++;
            }

            gridProducts.Rows.Clear();
            idx = 0;
            foreach (var con in SimObject.GraphicObject.OutputConnectors)
            {
                string connTag = con.IsAttached ? con.AttachedConnector.AttachedTo.Tag : "";
                gridProducts.Rows.Add(idx, con.ConnectorName, connTag);
                idx++;
            }
        }

        /// <summary>
        /// Rebuilds the parameter rows in a fixed order. For combo rows, the enum value cast to int
        /// selects the option, so each option array must list names in enum order. The same arrays
        /// appear in gridInput_CellValueChanged, which maps the chosen text back to the enum by
        /// position.
        /// </summary>
        private void PopulateParameters()
        {
            gridInput.Rows.Clear();

            // ── Resin type ────────────────────────────────────────────────────
            AddComboRow(gridInput, "Resin Type", P_RESINTYPE,
                new[] { "Strong Acid Cation", "Weak Acid Cation",
                        "Strong Base Anion",  "Weak Base Anion" },
                (int)SimObject.Config.ResinType);

            // ── Resin capacity ────────────────────────────────────────────────
            AddTextRow(gridInput, "Resin Capacity", P_CAPACITY,
                SimObject.Config.ResinCapacity.ToString(nf, CultureInfo.InvariantCulture),
                "eq/L");

            // ── Bed volume ────────────────────────────────────────────────────
            AddTextRow(gridInput, "Bed Volume", P_BEDVOL,
                SimObject.Config.BedVolume.ToString(nf, CultureInfo.InvariantCulture),
                "m³");

            // ── Operation mode ────────────────────────────────────────────────
            AddComboRow(gridInput, "Operation Mode", P_OPMODE,
                new[] { "Equilibrium", "Staged Countercurrent" },
                (int)SimObject.Config.OperationMode);

            // ── Stages (greyed out when equilibrium) ──────────────────────────
            bool isStaged = SimObject.Config.OperationMode == IXOperationMode.StagedCountercurrent;
            // When the mode is not staged, the stage row is only drawn in grey. AddTextRow's flag
            // changes colour, not editability.
            AddTextRow(gridInput, "Number of Stages", P_NSTAGES,
                SimObject.Config.NumberOfStages.ToString(),
                "", !isStaged);

            // ── Regenerant ────────────────────────────────────────────────────
            AddComboRow(gridInput, "Regenerant Ion", P_REGEN_ION,
                new[] { "H⁺ (Acid)", "Na⁺ (Salt)", "OH⁻ (Alkali)", "Cl⁻ (Brine)" },
                (int)SimObject.Config.RegenerantIon);

            // ── Design flow ───────────────────────────────────────────────────
            AddTextRow(gridInput, "Design Flow Rate", P_FLOWRATE,
                SimObject.Config.DesignFlowRate.ToString(nf, CultureInfo.InvariantCulture),
                "m³/s");

            // Tooltips are matched by the label text in column 0, so a label change here needs the
            // same change in _tooltipParams.
            ApplyTooltips(gridInput, _tooltipParams);
        }

        private void PopulateSelectivity()
        {
            gridSelectivity.Rows.Clear();
            // With no coefficient dictionary, the grid stays empty. A dictionary is created only
            // once the user types a valid row.
            if (SimObject.Config.SelectivityCoefficients == null) return;
            foreach (var kv in SimObject.Config.SelectivityCoefficients)
            {
                // One row per ion key and its coefficient, formatted with nf in invariant culture.
                gridSelectivity.Rows.Add(
                    kv.Key,
                    kv.Value.ToString(nf, CultureInfo.InvariantCulture));
            }
        }

        /// <summary>
        /// Rebuilds the results grid from SimObject.Results. With no results, it shows a single
        /// placeholder row and skips the tooltips.
        /// </summary>
        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var r = SimObject.Results;
            if (r == null)
            {
                gridOutput.Rows.Add("No results yet", "—", "");
                return;
            }

            // Local helper that shows NaN values as a dash instead of the text "NaN".
            void add(string name, double val, string unit) =>
                gridOutput.Rows.Add(name,
                    double.IsNaN(val) ? "—" :
                    val.ToString(nf, CultureInfo.InvariantCulture),
                    unit);

            // Only the molar flow is converted from SI to the chosen unit system; the other values
            // are shown as stored. The unit column shows the unit-system string used for the
            // conversion.
            add("Effluent Molar Flow",          Converter.ConvertFromSI(units.molarflow, r.EffluentMolarFlow), units.molarflow);
            add("Feed Total Hardness",           r.FeedTotalHardness, "mg/L CaCO₃");
            add("Effluent Total Hardness",       r.EffluentTotalHardness, "mg/L CaCO₃");
            // The stored fraction is scaled to percent: 0.35 displays as 35 in the selected number
            // format.
            add("Resin Saturation",              r.ResinSaturationFraction * 100, "%");
            add("BV to Breakthrough",            r.BedVolumesToBreakthrough, "BV");

            // The per-ion section starts with a grey header row. Each ion then gets four rows.
            // Removal uses fixed one-decimal format and resin fraction uses four decimals, so 0.5
            // shows as "0.5000".
            if (r.IonResults != null && r.IonResults.Count > 0)
            {
                gridOutput.Rows.Add("─── Per-ion results ───", "", "");
                gridOutput.Rows[gridOutput.Rows.Count - 1]
                    .DefaultCellStyle.BackColor = Color.LightGray;

                foreach (var ir in r.IonResults)
                {
                    gridOutput.Rows.Add(
                        $"  {ir.IonName} feed",
                        ir.FeedConcentration.ToString(nf, CultureInfo.InvariantCulture),
                        "meq/L");
                    gridOutput.Rows.Add(
                        $"  {ir.IonName} effluent",
                        ir.EffluentConcentration.ToString(nf, CultureInfo.InvariantCulture),
                        "meq/L");
                    gridOutput.Rows.Add(
                        $"  {ir.IonName} removal",
                        ir.RemovalEfficiency.ToString("F1", CultureInfo.InvariantCulture),
                        "%");
                    gridOutput.Rows.Add(
                        $"  {ir.IonName} x(resin)",
                        ir.ResinEquivFraction.ToString("F4", CultureInfo.InvariantCulture),
                        "—");
                }
            }

            // Only the five summary labels have entries in _tooltipResults. The per-ion and header
            // rows get no tooltip.
            ApplyTooltips(gridOutput, _tooltipResults);
        }

        /// <summary>
        /// Lists every property package by tag and selects the one already assigned. With none
        /// assigned, it falls back to the first item, if any exist.
        /// </summary>
        private void PopulatePropPacks()
        {
            var items = SimObject.FlowSheet.PropertyPackages.Values
                .Select(x => x.Tag).ToArray();
            cbPropPack.Items.Clear();
            cbPropPack.Items.AddRange(items);

            if (SimObject.PropertyPackage != null)
                cbPropPack.SelectedItem = SimObject.PropertyPackage.Tag;
            else if (cbPropPack.Items.Count > 0)
                cbPropPack.SelectedIndex = 0;
        }

        private void cbPropPack_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Ignored during population. Otherwise the programmatic selection made by
            // PopulatePropPacks would write back.
            if (!Loaded) return;
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            // Looks the package up by tag and takes the first match. If two packages share a tag,
            // the first one wins.
            SimObject.PropertyPackage = SimObject.FlowSheet.PropertyPackages.Values
                .FirstOrDefault(x => x.Tag == tag);
        }

        /// <summary>
        /// Opens the settings form of whichever package is selected in the combo, even if it
        /// differs from the assigned one. The null-conditional call does nothing if no package
        /// carries that tag.
        /// </summary>
        private void btnConfigurePP_Click(object sender, EventArgs e)
        {
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            SimObject.FlowSheet.PropertyPackages.Values
                .FirstOrDefault(x => x.Tag == tag)?.DisplayEditingForm();
        }

        // ── Tooltip helpers ──────────────────────────────────────────────────

        static readonly Dictionary<string, string> _tooltipParams =
            new Dictionary<string, string>
        {
            ["Resin Type"] =
                "Ion exchange resin selectivity:\n" +
                "  • Strong/Weak Acid Cation — exchange cations (Ca²⁺, Mg²⁺, Na⁺, etc.).\n" +
                "  • Strong/Weak Base Anion — exchange anions (Cl⁻, SO₄²⁻, NO₃⁻, etc.).",
            ["Resin Capacity"] =
                "Total ion exchange capacity of the resin [eq/L of wet resin]. " +
                "Determines how many equivalents of ions can be exchanged before regeneration.",
            ["Bed Volume"] =
                "Total volume of wet resin in the exchange column [m³].",
            ["Operation Mode"] =
                "'Equilibrium' — ideal single-stage equilibrium between all ions.\n" +
                "'Staged Countercurrent' — discrete number of theoretical stages.",
            ["Number of Stages"] =
                "Number of theoretical stages for the Staged Countercurrent operation mode. " +
                "More stages give closer-to-ideal separation.",
            ["Regenerant Ion"] =
                "Ion used to regenerate (elute) the exhausted resin:\n" +
                "  H⁺ (acid), Na⁺ (NaCl salt), OH⁻ (caustic), Cl⁻ (brine).",
            ["Design Flow Rate"] =
                "Volumetric feed flow rate through the bed [m³/s]. " +
                "Used together with the bed volume to estimate breakthrough time."
        };

        /// <summary>
        /// Keys must equal the exact name strings passed to add in PopulateResults for a tooltip to
        /// attach.
        /// </summary>
        static readonly Dictionary<string, string> _tooltipResults =
            new Dictionary<string, string>
        {
            ["Effluent Molar Flow"]     = "Total molar flow rate of the treated liquid stream exiting the column.",
            ["Feed Total Hardness"]     = "Total hardness of the incoming stream expressed as mg CaCO₃/L equivalent.",
            ["Effluent Total Hardness"] = "Total hardness of the treated effluent. Should approach zero when the resin is fresh.",
            ["Resin Saturation"]        = "Fraction of the resin ion-exchange capacity currently occupied by target ions [%].",
            ["BV to Breakthrough"]      = "Number of bed volumes of feed that can be processed before effluent quality exceeds the design breakthrough concentration."
        };

        /// <summary>
        /// Sets a tooltip on the first cell of each row whose label has an entry. Rows with an
        /// empty first cell are skipped.
        /// </summary>
        static void ApplyTooltips(
            DataGridView grid,
            Dictionary<string, string> tips)
        {
            foreach (DataGridViewRow row in grid.Rows)
            {
                if (row.Cells.Count == 0) continue;
                string key = row.Cells[0].Value?.ToString();
                if (key != null && tips.TryGetValue(key, out var tip))
                    row.Cells[0].ToolTipText = tip;
            }
        }

        // ── Grid helpers ─────────────────────────────────────────────────────

        static void AddTextRow(DataGridView g, string label,
            string tag, string val, string unit, bool readOnly = false)
        {
            // The row's Tag holds the parameter key that the CellValueChanged switch reads back.
            int r = g.Rows.Add(label, val, unit);
            g.Rows[r].Tag = tag;
            if (readOnly)
                g.Rows[r].DefaultCellStyle.ForeColor = Color.Gray;
        }

        static void AddComboRow(DataGridView g, string label,
            string tag, string[] options, int sel)
        {
            // Clamps the enum index into the options range, so the lookup below never goes out of
            // bounds. With four options, 5 becomes 3 and -1 becomes 0.
            int safeSel = Math.Max(0, Math.Min(sel, options.Length - 1));
            int r = g.Rows.Add(label, options[safeSel], "");
            g.Rows[r].Tag = tag;
            var comboCell = new DataGridViewComboBoxCell();
            comboCell.Items.AddRange(options);
            comboCell.Value = options[safeSel];
            // Swaps the plain text cell in the value column for a combo cell holding the options.
            // Its Value is set beforehand so it shows the current choice.
            g.Rows[r].Cells[1] = comboCell;
        }

        // ── Grid events ───────────────────────────────────────────────────────

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Reacts only to edits in the connected-object column. The chosen stream is connected
            // from its port 0 into this unit's inlet, whose number is the row index.
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != c2.Index) return;
            string tag = gridFeeds.Rows[e.RowIndex].Cells[c2.Index].Value?.ToString() ?? "";
            SimObject.FlowSheet.ConnectObjects(
                SimObject.FlowSheet.SimulationObjects.Values
                    .FirstOrDefault(x => x.GraphicObject.Tag == tag)?.GraphicObject,
                SimObject.GraphicObject, 0, e.RowIndex);
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Mirror of the inlet handler: this unit's outlet, numbered by the row index, is
            // connected to port 0 of the chosen object.
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != c2.Index) return;
            string tag = gridProducts.Rows[e.RowIndex].Cells[c2.Index].Value?.ToString() ?? "";
            SimObject.FlowSheet.ConnectObjects(
                SimObject.GraphicObject,
                SimObject.FlowSheet.SimulationObjects.Values
                    .FirstOrDefault(x => x.GraphicObject.Tag == tag)?.GraphicObject,
                e.RowIndex, 0);
        }

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only the value column (index 1) carries editable data. Label and unit edits are
            // ignored.
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != 1) return;

            var row     = gridInput.Rows[e.RowIndex];
            string tag  = row.Tag as string;
            string value = row.Cells[1].Value?.ToString() ?? "";

            switch (tag)
            {
                case P_RESINTYPE:
                    // The selected text is mapped back to the enum by its position in the same
                    // array PopulateParameters used.
                    SimObject.Config.ResinType = (IXResinType)Array.IndexOf(
                        new[] { "Strong Acid Cation", "Weak Acid Cation",
                                "Strong Base Anion",  "Weak Base Anion" }, value);
                    break;
                case P_CAPACITY:
                    // Text that fails to parse is ignored. The cell keeps what was typed while
                    // Config keeps its previous value until the next refresh.
                    if (double.TryParse(value, NumberStyles.Any,
                        CultureInfo.InvariantCulture, out double cap))
                        SimObject.Config.ResinCapacity = cap;
                    break;
                case P_BEDVOL:
                    if (double.TryParse(value, NumberStyles.Any,
                        CultureInfo.InvariantCulture, out double bv))
                        SimObject.Config.BedVolume = bv;
                    break;
                case P_OPMODE:
                    SimObject.Config.OperationMode = value == "Equilibrium"
                        ? IXOperationMode.Equilibrium
                        : IXOperationMode.StagedCountercurrent;
                    // Deferred with BeginInvoke so the rows are not cleared inside their own
                    // value-changed event. Loaded is dropped around the rebuild so the new rows do
                    // not re-enter this handler. The rebuild re-greys or un-greys the stage row.
                    BeginInvoke((Action)(() => { Loaded = false; PopulateParameters(); Loaded = true; }));
                    break;
                case P_NSTAGES:
                    // Parsed with the current culture, unlike the double fields. Values below 1
                    // are clamped, so 0 or -3 become 1.
                    if (int.TryParse(value, out int ns))
                        SimObject.Config.NumberOfStages = Math.Max(1, ns);
                    break;
                case P_REGEN_ION:
                    SimObject.Config.RegenerantIon = (IXRegenerantIon)Array.IndexOf(
                        new[] { "H⁺ (Acid)", "Na⁺ (Salt)", "OH⁻ (Alkali)", "Cl⁻ (Brine)" }, value);
                    break;
                case P_FLOWRATE:
                    if (double.TryParse(value, NumberStyles.Any,
                        CultureInfo.InvariantCulture, out double fr))
                        SimObject.Config.DesignFlowRate = fr;
                    break;
            }
        }

        /// <summary>
        /// Writes one selectivity coefficient per edited row. Ion keys are trimmed and lower-cased,
        /// so " Ca2+ " is stored as "ca2+".
        /// </summary>
        private void gridSelectivity_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.RowIndex < 0) return;
            var row = gridSelectivity.Rows[e.RowIndex];
            string ion = row.Cells[0].Value?.ToString()?.Trim().ToLowerInvariant() ?? "";
            string val = row.Cells[1].Value?.ToString() ?? "";
            // A row with no ion name yet is skipped. Because either cell's edit re-reads both
            // cells, the ion and K can be typed in either order.
            if (string.IsNullOrEmpty(ion)) return;
            if (double.TryParse(val, NumberStyles.Any,
                CultureInfo.InvariantCulture, out double k))
            {
                // With no coefficient dictionary yet, the first row typed starts one.
                if (SimObject.Config.SelectivityCoefficients == null)
                    SimObject.Config.SelectivityCoefficients = new Dictionary<string, double>();
                // Updates an existing key or adds a new one, so editing the same ion again
                // overwrites its coefficient.
                if (SimObject.Config.SelectivityCoefficients.ContainsKey(ion))
                    SimObject.Config.SelectivityCoefficients[ion] = k;
                else
                    SimObject.Config.SelectivityCoefficients.Add(ion, k);
            }
        }

        /// <summary>
        /// Commits combo selections immediately, so CellValueChanged fires on pick rather than when
        /// the cell loses focus. Text cells still commit on leaving.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var grid = (DataGridView)sender;
            if (grid.IsCurrentCellDirty && grid.CurrentCell is DataGridViewComboBoxCell)
                grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Cancels the grid's default data-error dialog, for example when a cell value is not among
        /// its combo items.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            e.Cancel = true;
        }

        /// <summary>
        /// The graphic object is renamed on every keystroke once the form is loaded.
        /// </summary>
        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            if (!Loaded) return;
            SimObject.GraphicObject.Tag = lblTag.Text;
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e) { }

        private void rtbAnnotations_TextChanged(object sender, EventArgs e)
        {
            // Stored on each change once the form is loaded.
            if (Loaded) SimObject.Annotation = rtbAnnotations.Text;
        }

        // ── Dispose / InitializeComponent ────────────────────────────────────

        protected override void Dispose(bool disposing)
        {
            // Releases the tooltip component through the container, then the base form's
            // resources.
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates every control in code and wires the handlers. Layout is suspended first and
        /// resumed at the end. The selectivity grid has no dirty-state handler, and the read-only
        /// results grid has no change handler.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();

            // ── Top group: general info ──────────────────────────────────────
            GroupBox5       = new System.Windows.Forms.GroupBox();
            lblTag          = new System.Windows.Forms.TextBox();
            lblStatus       = new System.Windows.Forms.Label();
            lblConnectedTo  = new System.Windows.Forms.Label();
            Label11         = new System.Windows.Forms.Label();
            Label12         = new System.Windows.Forms.Label();
            Label13         = new System.Windows.Forms.Label();
            ToolTipChangeTag = new System.Windows.Forms.ToolTip(components);

            // ── Prop pack group ──────────────────────────────────────────────
            gbPropPack     = new System.Windows.Forms.GroupBox();
            lblPropPack    = new System.Windows.Forms.Label();
            cbPropPack     = new System.Windows.Forms.ComboBox();
            btnConfigurePP = new System.Windows.Forms.Button();

            // ── Tab control ──────────────────────────────────────────────────
            tabControl1    = new System.Windows.Forms.TabControl();
            tabPage1       = new System.Windows.Forms.TabPage();
            tabPageParams  = new System.Windows.Forms.TabPage();
            tabPageSelectivity = new System.Windows.Forms.TabPage();
            tabPageResults = new System.Windows.Forms.TabPage();
            tabPage3       = new System.Windows.Forms.TabPage();

            // ── Connections sub-tabs ────────────────────────────────────────
            TabControl2    = new System.Windows.Forms.TabControl();
            TabPage4       = new System.Windows.Forms.TabPage();
            TabPage5       = new System.Windows.Forms.TabPage();

            // ── Grids ────────────────────────────────────────────────────────
            gridFeeds       = new System.Windows.Forms.DataGridView();
            Column2         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            c1              = new System.Windows.Forms.DataGridViewTextBoxColumn();
            c2              = new System.Windows.Forms.DataGridViewComboBoxColumn();

            gridProducts    = new System.Windows.Forms.DataGridView();
            Column3         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            DataGridViewComboBoxColumn1 = new System.Windows.Forms.DataGridViewComboBoxColumn();

            gridInput       = new System.Windows.Forms.DataGridView();
            DataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn4 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn5 = new System.Windows.Forms.DataGridViewTextBoxColumn();

            gridSelectivity = new System.Windows.Forms.DataGridView();
            col_Ion         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            col_K           = new System.Windows.Forms.DataGridViewTextBoxColumn();

            gridOutput      = new System.Windows.Forms.DataGridView();
            dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            dataGridViewTextBoxColumn6 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            Column1         = new System.Windows.Forms.DataGridViewTextBoxColumn();

            rtbAnnotations  = new System.Windows.Forms.RichTextBox();

            // ── Suspend ──────────────────────────────────────────────────────
            gbPropPack.SuspendLayout();
            GroupBox5.SuspendLayout();
            tabControl1.SuspendLayout();
            tabPage1.SuspendLayout();
            TabControl2.SuspendLayout();
            TabPage4.SuspendLayout();
            TabPage5.SuspendLayout();
            tabPageParams.SuspendLayout();
            tabPageSelectivity.SuspendLayout();
            tabPageResults.SuspendLayout();
            tabPage3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(gridFeeds)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(gridProducts)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(gridInput)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(gridSelectivity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(gridOutput)).BeginInit();
            SuspendLayout();

            // ────────────────────────────────────────────────────────────────
            // GroupBox5 – General Info
            // ────────────────────────────────────────────────────────────────
            GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            GroupBox5.Controls.AddRange(new Control[] { lblTag, lblConnectedTo, lblStatus, Label13, Label12, Label11 });
            GroupBox5.Location  = new Point(10, 6);
            GroupBox5.Size      = new Size(460, 98);
            GroupBox5.TabStop   = false;
            GroupBox5.Text      = "General Info";

            lblTag.Anchor       = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblTag.Location     = new Point(133, 19);
            lblTag.Size         = new Size(320, 20);
            lblTag.TextChanged += lblTag_TextChanged;
            lblTag.KeyUp       += lblTag_KeyUp;

            lblStatus.AutoSize  = true;
            lblStatus.Location  = new Point(133, 47);
            lblStatus.Text      = "–";

            lblConnectedTo.AutoSize = true;
            lblConnectedTo.Location = new Point(133, 72);
            lblConnectedTo.Text     = "–";

            Label11.AutoSize = true; Label11.Location = new Point(9, 22); Label11.Text = "Object";
            Label12.AutoSize = true; Label12.Location = new Point(9, 47); Label12.Text = "Status";
            Label13.AutoSize = true; Label13.Location = new Point(9, 72); Label13.Text = "Linked to";

            // ────────────────────────────────────────────────────────────────
            // tabControl1
            // ────────────────────────────────────────────────────────────────
            tabControl1.Anchor          = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            tabControl1.Location        = new Point(10, 110);
            tabControl1.Size            = new Size(460, 420);
            tabControl1.Controls.AddRange(new Control[] {
                tabPage1, tabPageParams, tabPageSelectivity, tabPageResults, tabPage3 });

            // ── Tab 1: Connections ──────────────────────────────────────────
            tabPage1.Text = "Connections";
            tabPage1.Controls.Add(TabControl2);

            TabControl2.Dock    = DockStyle.Fill;
            TabControl2.Controls.AddRange(new Control[] { TabPage4, TabPage5 });

            TabPage4.Text       = "Inlets";
            TabPage4.Controls.Add(gridFeeds);
            ConfigureConnGrid(gridFeeds);
            gridFeeds.Columns.AddRange(new DataGridViewColumn[] { Column2, c1, c2 });
            Column2.HeaderText  = "#"; Column2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            Column2.FillWeight  = 10;  Column2.ReadOnly = true;
            c1.HeaderText       = "Port"; c1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            c1.FillWeight       = 40; c1.ReadOnly = true;
            c2.HeaderText       = "Connected Object"; c2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            c2.FillWeight       = 50;
            gridFeeds.CellValueChanged          += gridFeeds_CellValueChanged;
            gridFeeds.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridFeeds.DataError                 += gridAny_DataError;

            TabPage5.Text       = "Outlets";
            TabPage5.Controls.Add(gridProducts);
            ConfigureConnGrid(gridProducts);
            gridProducts.Columns.AddRange(new DataGridViewColumn[] { Column3, DataGridViewTextBoxColumn1, DataGridViewComboBoxColumn1 });
            Column3.HeaderText  = "#"; Column3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            Column3.FillWeight  = 10;  Column3.ReadOnly = true;
            DataGridViewTextBoxColumn1.HeaderText = "Port";
            DataGridViewTextBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            DataGridViewTextBoxColumn1.FillWeight = 40; DataGridViewTextBoxColumn1.ReadOnly = true;
            DataGridViewComboBoxColumn1.HeaderText = "Connected Object";
            DataGridViewComboBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            DataGridViewComboBoxColumn1.FillWeight = 50;
            gridProducts.CellValueChanged          += gridProducts_CellValueChanged;
            gridProducts.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridProducts.DataError                 += gridAny_DataError;

            // ── Tab 2: Parameters ──────────────────────────────────────────
            tabPageParams.Text  = "Parameters";
            tabPageParams.Controls.Add(gridInput);
            ConfigureParamGrid(gridInput);
            gridInput.Columns.AddRange(new DataGridViewColumn[] {
                DataGridViewTextBoxColumn3, DataGridViewTextBoxColumn4, DataGridViewTextBoxColumn5 });
            DataGridViewTextBoxColumn3.HeaderText  = "Parameter";
            DataGridViewTextBoxColumn3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            DataGridViewTextBoxColumn3.FillWeight   = 50; DataGridViewTextBoxColumn3.ReadOnly = true;
            DataGridViewTextBoxColumn4.HeaderText  = "Value";
            DataGridViewTextBoxColumn4.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            DataGridViewTextBoxColumn4.FillWeight   = 25;
            DataGridViewTextBoxColumn5.HeaderText  = "Unit";
            DataGridViewTextBoxColumn5.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            DataGridViewTextBoxColumn5.FillWeight   = 25; DataGridViewTextBoxColumn5.ReadOnly = true;
            gridInput.CellValueChanged          += gridInput_CellValueChanged;
            gridInput.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridInput.DataError                 += gridAny_DataError;

            // ── Tab 3: Selectivity ──────────────────────────────────────────
            tabPageSelectivity.Text = "Selectivity";
            tabPageSelectivity.Controls.Add(gridSelectivity);
            ConfigureParamGrid(gridSelectivity);
            gridSelectivity.AllowUserToAddRows    = true;
            gridSelectivity.AllowUserToDeleteRows = true;
            gridSelectivity.Columns.AddRange(new DataGridViewColumn[] { col_Ion, col_K });
            col_Ion.HeaderText  = "Ion Pattern";
            col_Ion.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            col_Ion.FillWeight   = 50; col_Ion.ReadOnly = false;
            col_K.HeaderText    = "Selectivity K";
            col_K.AutoSizeMode  = DataGridViewAutoSizeColumnMode.Fill;
            col_K.FillWeight    = 50; col_K.ReadOnly = false;
            gridSelectivity.CellValueChanged += gridSelectivity_CellValueChanged;
            gridSelectivity.DataError        += gridAny_DataError;

            // ── Tab 4: Results (read-only) ──────────────────────────────────
            tabPageResults.Text = "Results";
            tabPageResults.Controls.Add(gridOutput);
            ConfigureParamGrid(gridOutput);
            gridOutput.ReadOnly = true;
            gridOutput.Columns.AddRange(new DataGridViewColumn[] {
                dataGridViewTextBoxColumn2, dataGridViewTextBoxColumn6, Column1 });
            dataGridViewTextBoxColumn2.HeaderText  = "Property";
            dataGridViewTextBoxColumn2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewTextBoxColumn2.FillWeight   = 50; dataGridViewTextBoxColumn2.ReadOnly = true;
            dataGridViewTextBoxColumn6.HeaderText  = "Value";
            dataGridViewTextBoxColumn6.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewTextBoxColumn6.FillWeight   = 25;
            Column1.HeaderText  = "Unit";
            Column1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            Column1.FillWeight   = 25; Column1.ReadOnly = true;

            // ── Tab 5: Annotations ──────────────────────────────────────────
            tabPage3.Text       = "Annotations";
            rtbAnnotations.Dock = DockStyle.Fill;
            rtbAnnotations.TextChanged += rtbAnnotations_TextChanged;
            tabPage3.Controls.Add(rtbAnnotations);

            // ────────────────────────────────────────────────────────────────
            // gbPropPack – Property Package
            // ────────────────────────────────────────────────────────────────
            gbPropPack.Anchor   = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gbPropPack.Controls.AddRange(new Control[] { btnConfigurePP, cbPropPack, lblPropPack });
            gbPropPack.Location = new Point(10, 536);
            gbPropPack.Size     = new Size(460, 54);
            gbPropPack.TabStop  = false;
            gbPropPack.Text     = "Property Package";

            lblPropPack.AutoSize  = true;
            lblPropPack.Location  = new Point(9, 20);
            lblPropPack.Text      = "Property Package";

            cbPropPack.Anchor     = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            cbPropPack.DropDownStyle = ComboBoxStyle.DropDownList;
            cbPropPack.FormattingEnabled = true;
            cbPropPack.Location   = new Point(120, 17);
            cbPropPack.Size       = new Size(215, 21);
            cbPropPack.SelectedIndexChanged += cbPropPack_SelectedIndexChanged;

            btnConfigurePP.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnConfigurePP.Location = new Point(341, 15);
            btnConfigurePP.Size   = new Size(110, 25);
            btnConfigurePP.Text   = "Configure...";
            btnConfigurePP.Click += btnConfigurePP_Click;

            // ────────────────────────────────────────────────────────────────
            // Form
            // ────────────────────────────────────────────────────────────────
            AutoScaleDimensions = new SizeF(96f, 96f);
            AutoScaleMode       = AutoScaleMode.Dpi;
            ClientSize          = new Size(480, 600);
            Controls.Add(tabControl1);
            Controls.Add(gbPropPack);
            Controls.Add(GroupBox5);
            DockAreas           = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight;
            Text                = "Ion Exchange Unit";
            Load               += Form_Load;

            // ── ResumeLayout ────────────────────────────────────────────────
            gbPropPack.ResumeLayout(false); gbPropPack.PerformLayout();
            GroupBox5.ResumeLayout(false); GroupBox5.PerformLayout();
            tabControl1.ResumeLayout(false);
            tabPage1.ResumeLayout(false);
            TabControl2.ResumeLayout(false);
            TabPage4.ResumeLayout(false);
            TabPage5.ResumeLayout(false);
            tabPageParams.ResumeLayout(false);
            tabPageSelectivity.ResumeLayout(false);
            tabPageResults.ResumeLayout(false);
            tabPage3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(gridFeeds)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(gridProducts)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(gridInput)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(gridSelectivity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(gridOutput)).EndInit();
            ResumeLayout(false);
        }

        // ── Grid configuration helpers ───────────────────────────────────────

        static void ConfigureConnGrid(DataGridView g)
        {
            // Shared look for the two connection grids: fixed row set, no row headers, columns
            // filling the width.
            g.Dock = DockStyle.Fill;
            g.AllowUserToAddRows    = false;
            g.AllowUserToDeleteRows = false;
            g.AllowUserToResizeRows = false;
            g.RowHeadersVisible     = false;
            g.SelectionMode         = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor       = SystemColors.Window;
            g.BorderStyle           = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            g.AutoSizeColumnsMode   = DataGridViewAutoSizeColumnsMode.Fill;
        }

        /// <summary>
        /// Same settings as the connection grids plus a 22-pixel row height. It is called before
        /// columns are added, so the selectivity grid can re-enable adding and deleting rows
        /// afterwards.
        /// </summary>
        static void ConfigureParamGrid(DataGridView g)
        {
            g.Dock = DockStyle.Fill;
            g.AllowUserToAddRows    = false;
            g.AllowUserToDeleteRows = false;
            g.AllowUserToResizeRows = false;
            g.RowHeadersVisible     = false;
            g.SelectionMode         = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor       = SystemColors.Window;
            g.BorderStyle           = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            g.AutoSizeColumnsMode   = DataGridViewAutoSizeColumnsMode.Fill;
            g.RowTemplate.Height    = 22;
        }
    }
}
