/*
 * Gives a docked Windows Forms editor for a reverse osmosis unit operation, showing its stream
 * connections, membrane parameters, calculated results, property package and annotations.
 * UpdateInfo reads the simulation object and fills every grid and control while the Loaded flag is
 * false. Edits then flow back through the change handlers, which act only once Loaded is true.
 * Parameter rows carry a key in Row.Tag that gridInput_CellValueChanged matches to pick which
 * Config field to set. Numbers are shown in the flowsheet's unit system and number format and
 * parsed back with the invariant culture.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.SharedClasses.UnitOperations;
using WeifenLuo.WinFormsUI.Docking;

namespace WELNOLIO.UnitOperations.ElectrolyteOps.Editors
{
    /// <summary>
    /// Editor window bound to one ReverseOsmosisUnitOperation; SimObject must be assigned before
    /// the form loads, because Form_Load calls UpdateInfo, which reads it straight away.
    /// </summary>
    public class FormEditorReverseOsmosis : DockContent
    {
        /// <summary>
        /// Unit operation being edited; every populate method and every handler reads or writes
        /// through it.
        /// </summary>
        public ReverseOsmosisUnitOperation SimObject;
        /// <summary>
        /// Guard flag: false while controls are being filled, so handlers that react to
        /// programmatic changes skip writing back to SimObject.
        /// </summary>
        public bool Loaded;
        /// <summary>
        /// Unit system captured in UpdateInfo and used for pressure and heat-flow conversions both
        /// when displaying and when parsing edits.
        /// </summary>
        private SharedClasses.SystemsOfUnits.Units units;
        /// <summary>
        /// Number format string taken from the flowsheet options and applied to every displayed
        /// value.
        /// </summary>
        private string nf;

        // ── Parameter keys ──
        private const string P_MEMTYPE  = "MembraneType";
        /// <summary>
        /// These keys are stored in each parameter row's Tag, and gridInput_CellValueChanged
        /// switches on them, so a key must match between the row builder and the switch.
        /// </summary>
        private const string P_AREA     = "Area";
        private const string P_LP       = "WaterPermeability";
        private const string P_PSPEC    = "PressureSpec";
        private const string P_TMP      = "TMP";
        private const string P_FEEDP    = "FeedPressure";
        private const string P_PERMP    = "PermeatePressure";
        private const string P_REJECT   = "DefaultRejection";
        private const string P_CPF      = "CPF";

        // ── Designer fields ──
        private System.ComponentModel.IContainer components = null;
        private GroupBox GroupBox5;
        private TextBox lblTag;
        private Label lblStatus;
        private Label lblConnectedTo;
        private Label Label11;
        private Label Label12;
        private Label Label13;
        private ToolTip ToolTipChangeTag;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabPageParams;
        private TabPage tabPageResults;
        private TabPage tabPage3;
        private TabControl TabControl2;
        private TabPage TabPage4;
        private TabPage TabPage5;
        private DataGridView gridFeeds;
        private DataGridViewTextBoxColumn Column2;
        private DataGridViewTextBoxColumn c1;
        private DataGridViewComboBoxColumn c2;
        private DataGridView gridProducts;
        private DataGridViewTextBoxColumn Column3;
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn1;
        private DataGridViewComboBoxColumn DataGridViewComboBoxColumn1;
        private DataGridView gridInput;
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn3;
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn4;
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn5;
        private DataGridView gridOutput;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn6;
        private DataGridViewTextBoxColumn Column1;
        private RichTextBox rtbAnnotations;
        private GroupBox gbPropPack;
        private Label lblPropPack;
        private ComboBox cbPropPack;
        private Button btnConfigurePP;

        public FormEditorReverseOsmosis()
        {
            this.InitializeComponent();
            // Initial dock position comes from the global settings value, cast to the docking
            // library's DockState.
            this.ShowHint = (DockState)Settings.DefaultEditFormLocation;
        }

        // ─────────────────────────────────────────────────────────────
        // Load / Update
        // ─────────────────────────────────────────────────────────────

        private void Form_Load(object sender, EventArgs e)
        {
            // UpdateInfo has to run here and not in the constructor, since SimObject is set after
            // construction.
            this.UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Refreshes the whole form from SimObject; it can be called again later to re-sync the
        /// display after a recalculation.
        /// </summary>
        public void UpdateInfo()
        {
            // Unit system and number format are re-read on each refresh, so a change in flowsheet
            // options shows up on the next call.
            units = (SharedClasses.SystemsOfUnits.Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf    = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Cleared before any control is touched, so the TextChanged, SelectedIndexChanged and
            // CellValueChanged handlers fired by filling controls do not write the same values
            // back.
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;

            // Status precedence runs in this order: calculated, then inactive, then error, then
            // not calculated. A calculated object shows as calculated even if it is also inactive.
            if (SimObject.Calculated)
            {
                // The argument is a translation key looked up through the flowsheet; the
                // last-updated time stamp is added in parentheses.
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
                // Error text longer than 50 characters is cut to its first 50 and followed by an
                // ellipsis, so a 120-character message shows 50 characters plus the ellipsis.
                var msg = SimObject.ErrorMessage;
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") +
                                 " (" + (msg.Length > 50 ? msg.Substring(0, 50) + "…" : msg) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            // When both a spec and an adjust are attached, the adjust tag wins, because it is
            // assigned second.
            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // Each populate step rebuilds its grid or list from scratch; annotations are copied
            // last, and only then is Loaded set again.
            this.PopulateConnections();
            this.PopulateParameters();
            this.PopulateResults();
            this.PopulatePropPacks();
            rtbAnnotations.Text = SimObject.Annotation;

            Loaded = true;
        }

        // ─────────────────────────────────────────────────────────────
        // Connections
        // ─────────────────────────────────────────────────────────────

        private void PopulateConnections()
        {
            // One combo template, holding an empty entry plus the tag of every material stream, is
            // shared by the connection columns of both grids. The empty entry lets a port show as
            // unconnected.
            var cell = new DataGridViewComboBoxCell();
            cell.Items.Add("");
            cell.Items.AddRange(
                SimObject.FlowSheet.SimulationObjects.Values
                    .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                    .Select(x => x.GraphicObject.Tag)
                    .ToArray());

            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate    = cell;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = cell;

            gridFeeds.Rows.Clear();
            int i = 0;
            // The row index equals the port's position in InputConnectors; the change handlers
            // pass e.RowIndex back as the connector index, so row order must follow connector
            // order.
            foreach (var port in SimObject.GraphicObject.InputConnectors)
            {
                // Feed ports show the tag of the object the attached connector comes from, and
                // product ports show the tag of the object it goes to.
                string val = port.IsAttached ? port.AttachedConnector.AttachedFrom.Tag : "";
                gridFeeds.Rows.Add(new object[] { i, port.ConnectorName, val });
                i++;
            }

            gridProducts.Rows.Clear();
            i = 0;
            foreach (var port in SimObject.GraphicObject.OutputConnectors)
            {
                string val = port.IsAttached ? port.AttachedConnector.AttachedTo.Tag : "";
                gridProducts.Rows.Add(new object[] { i, port.ConnectorName, val });
                i++;
            }
        }

        // ─────────────────────────────────────────────────────────────
        // Parameters
        // ─────────────────────────────────────────────────────────────

        // Descriptive tooltips shown as hover hints for each parameter row.
        private static readonly Dictionary<string, string> _tooltipParams =
            new Dictionary<string, string>
        {
            ["Membrane Type"] =
                "RO (Reverse Osmosis) rejects nearly all solutes.\n" +
                "NF (Nanofiltration) allows small uncharged molecules through.\n" +
                "UF (Ultrafiltration) only retains macromolecules and particles.",

            ["Membrane Area"] =
                "Total active membrane area available for water transport [m²].",

            ["Water Permeability"] =
                "Membrane water permeability coefficient A [L/m²/h/bar]. " +
                "Higher values indicate a more permeable membrane.",

            ["Pressure Spec"] =
                "'Fixed TMP' — specify the transmembrane pressure directly.\n" +
                "'Fixed Feed Pressure' — TMP is derived from feed minus permeate pressure.",

            ["TMP"] =
                "Transmembrane Pressure: the net driving force for water permeation across the membrane. " +
                "Active when Pressure Spec is 'Fixed TMP'.",

            ["Feed Pressure"] =
                "Pressure of the feed water entering the membrane module. " +
                "Active when Pressure Spec is 'Fixed Feed Pressure'.",

            ["Permeate Pressure"] =
                "Pressure on the product-water (permeate) side of the membrane.",

            ["Default Rejection"] =
                "Fraction of dissolved solutes rejected by the membrane (0–1). " +
                "Used for components without individual rejection data.",

            ["Concentration Polarization Factor"] =
                "Factor ≥ 1 accounting for solute accumulation at the membrane surface, " +
                "which locally raises osmotic pressure and reduces effective driving force."
        };

        // Descriptive tooltips shown for result rows.
        private static readonly Dictionary<string, string> _tooltipResults =
            new Dictionary<string, string>
        {
            ["Feed Osmotic Pressure"] =
                "Osmotic pressure of the feed stream, calculated from solute concentrations.",

            ["Brine Osmotic Pressure"] =
                "Osmotic pressure of the concentrate (brine) leaving the membrane.",

            ["Net Driving Pressure"] =
                "TMP minus the osmotic pressure difference across the membrane. " +
                "This is the effective driving force for water flux.",

            ["Water Flux"] =
                "Water permeation rate per unit membrane area [L/m²/h].",

            ["Recovery"] =
                "Fraction of feed water converted to permeate (product) [%].",

            ["Salt Passage"] =
                "Fraction of dissolved solutes that pass through the membrane into the permeate [%].",

            ["Permeate Flow"] =
                "Volumetric flow rate of the product water stream [m³/h].",

            ["Brine Flow"] =
                "Volumetric flow rate of the concentrated reject stream [m³/h].",

            ["Energy Consumption"] =
                "Electrical energy required to pressurise the feed stream."
        };

        /// <summary>
        /// Builds the parameter grid from SimObject.Config, one row per key, converting stored
        /// values into display units. It is also re-run after a pressure-spec change to update
        /// which pressure row is greyed.
        /// </summary>
        private void PopulateParameters()
        {
            gridInput.Rows.Clear();

            // The combo index is the enum's integer value, so the option order RO, NF, UF must
            // match the order of ROMembraneType's values.
            AddComboRow(gridInput, "Membrane Type", P_MEMTYPE,
                new[] { "RO", "NF", "UF" },
                (int)SimObject.Config.MembraneType);

            AddTextRow(gridInput, "Membrane Area", P_AREA,
                SimObject.Config.MembraneArea.ToString(nf, CultureInfo.InvariantCulture), "m²");

            // Converts the stored permeability with the factor 3.6e11 (1e5 Pa per bar × 3600 s per
            // hour × 1000 L per m³), turning m/(s·Pa) into L/(m²·h·bar); for example 1e-12
            // displays as 0.36. The edit handler divides by the same factor.
            double LpL = SimObject.Config.WaterPermeability * (1e5 * 3600.0 * 1000.0);
            AddTextRow(gridInput, "Water Permeability", P_LP,
                LpL.ToString(nf, CultureInfo.InvariantCulture), "L/(m²·h·bar)");

            // Chooses which pressure row is greyed: with Fixed TMP the feed pressure row is grey,
            // otherwise the TMP row is grey. Permeate pressure is never greyed.
            bool fixedTMP = SimObject.Config.PressureSpec == ROPressureSpec.FixedTransmembrane;

            AddComboRow(gridInput, "Pressure Spec", P_PSPEC,
                new[] { "Fixed TMP", "Fixed Feed Pressure" },
                fixedTMP ? 0 : 1);

            double tmp = Converter.ConvertFromSI(units.pressure, SimObject.Config.TransmembranePressure);
            AddTextRow(gridInput, "TMP", P_TMP,
                tmp.ToString(nf, CultureInfo.InvariantCulture), units.pressure, readOnly: !fixedTMP);

            double feedP = Converter.ConvertFromSI(units.pressure, SimObject.Config.FeedPressure);
            AddTextRow(gridInput, "Feed Pressure", P_FEEDP,
                feedP.ToString(nf, CultureInfo.InvariantCulture), units.pressure, readOnly: fixedTMP);

            double permP = Converter.ConvertFromSI(units.pressure, SimObject.Config.PermeatePressure);
            AddTextRow(gridInput, "Permeate Pressure", P_PERMP,
                permP.ToString(nf, CultureInfo.InvariantCulture), units.pressure);

            AddTextRow(gridInput, "Default Rejection", P_REJECT,
                SimObject.Config.DefaultRejection.ToString(nf, CultureInfo.InvariantCulture), "—");

            AddTextRow(gridInput, "Concentration Polarization Factor", P_CPF,
                SimObject.Config.ConcentrationPolarizationFactor.ToString(nf, CultureInfo.InvariantCulture), "—");

            // Tooltips are matched by the label text in column 0, so the labels used here must
            // equal the keys of _tooltipParams.
            ApplyTooltips(gridInput, _tooltipParams);
        }

        // ─────────────────────────────────────────────────────────────
        // Results
        // ─────────────────────────────────────────────────────────────

        private void PopulateResults()
        {
            // Results are rebuilt on each refresh; a null Results object gives a single
            // placeholder row and skips the tooltips.
            gridOutput.Rows.Clear();
            var r = SimObject.Results;

            if (r == null)
            {
                gridOutput.Rows.Add(new object[] { "No results yet", "—", "" });
                return;
            }

            // Pressures go through the unit converter; the other rows use fixed scale factors in
            // the calls below.
            AddResultRow("Feed Osmotic Pressure",   r.FeedOsmoticPressure,  units.pressure, convertP: true);
            AddResultRow("Brine Osmotic Pressure",  r.BrineOsmoticPressure, units.pressure, convertP: true);
            AddResultRow("Net Driving Pressure",    r.NetDrivingPressure,   units.pressure, convertP: true);
            // Flux is scaled by 3.6e6 (3600 s per hour × 1000 L per m³), so 1e-5 m/s shows as 36
            // L/(m²·h).
            AddResultRow("Water Flux",              r.WaterFlux,            "L/(m²·h)",     scale: 3.6e6);
            // Fractions are shown as percent: 0.45 shows as 45.
            AddResultRow("Recovery",                r.Recovery * 100,       "%");
            AddResultRow("Salt Passage",            r.SaltPassage * 100,    "%");
            // Flows are multiplied by 3600 to turn per-second values into per-hour values: 0.01
            // shows as 36 m³/h.
            AddResultRow("Permeate Flow",           r.PermeateFlow * 3600,  "m³/h");
            AddResultRow("Brine Flow",              r.BrineFlow * 3600,     "m³/h");
            // Energy is divided by 1000 before the heat-flow unit conversion is applied.
            AddResultRow("Energy Consumption",      Converter.ConvertFromSI(units.heatflow, r.EnergyConsumption / 1000.0),
                         units.heatflow);

            ApplyTooltips(gridOutput, _tooltipResults);
        }

        /// <summary>
        /// Formats one result row. NaN passes through unconverted and shows as a dash; otherwise
        /// convertP chooses pressure unit conversion and scale is ignored, or else the value is
        /// multiplied by scale.
        /// </summary>
        private void AddResultRow(string name, double valSI, string unit, bool convertP = false, double scale = 1.0)
        {
            double disp = double.IsNaN(valSI) ? valSI
                : convertP ? Converter.ConvertFromSI(units.pressure, valSI)
                           : valSI * scale;
            string valStr = double.IsNaN(disp) ? "—"
                : disp.ToString(nf, CultureInfo.InvariantCulture);
            gridOutput.Rows.Add(new object[] { name, valStr, unit });
        }

        // ─────────────────────────────────────────────────────────────
        // Property package
        // ─────────────────────────────────────────────────────────────

        private void PopulatePropPacks()
        {
            // Lists the tags of all property packages; if two packages share a tag, the first
            // match is used when a selection is resolved.
            var pps = SimObject.FlowSheet.PropertyPackages.Values.Select(x => x.Tag).ToArray();
            cbPropPack.Items.Clear();
            cbPropPack.Items.AddRange(pps);

            // This runs while Loaded is false, so selecting the first entry for an object without
            // a package changes only the display; SimObject.PropertyPackage stays null until the
            // user picks one.
            if (SimObject.PropertyPackage != null)
                cbPropPack.SelectedItem = SimObject.PropertyPackage.Tag;
            else if (cbPropPack.Items.Count > 0)
                cbPropPack.SelectedIndex = 0;
        }

        /// <summary>
        /// Assigns the package whose tag matches the selection. A missing match assigns null
        /// through FirstOrDefault.
        /// </summary>
        private void cbPropPack_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!Loaded) return;
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            SimObject.PropertyPackage = SimObject.FlowSheet.PropertyPackages.Values
                .FirstOrDefault(x => x.Tag == tag);
        }

        /// <summary>
        /// Opens the editing form of the selected package; it does nothing when nothing is selected
        /// or no package has that tag.
        /// </summary>
        private void btnConfigurePP_Click(object sender, EventArgs e)
        {
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            var pp = SimObject.FlowSheet.PropertyPackages.Values.FirstOrDefault(x => x.Tag == tag);
            pp?.DisplayEditingForm();
        }

        // ─────────────────────────────────────────────────────────────
        // Tooltip helpers
        // ─────────────────────────────────────────────────────────────

        /// <summary>
        /// Sets <see cref="DataGridViewCell.ToolTipText"/> for each row in <paramref name="grid"/>
        /// whose cell-0 value (the row label) has an entry in <paramref name="tips"/>.
        /// </summary>
        private static void ApplyTooltips(DataGridView grid,
                                         Dictionary<string, string> tips)
        {
            // Rows whose label is null or has no dictionary entry keep their tooltip unchanged.
            foreach (DataGridViewRow row in grid.Rows)
            {
                if (row.Cells.Count == 0) continue;
                string label = row.Cells[0].Value?.ToString();
                if (label != null && tips.TryGetValue(label, out string tip))
                    row.Cells[0].ToolTipText = tip;
            }
        }

        // ─────────────────────────────────────────────────────────────
        // Grid row helpers
        // ─────────────────────────────────────────────────────────────

        /// <summary>Adds a plain-text row; rows flagged read-only are shown in grey.</summary>
        private static void AddTextRow(DataGridView g, string label, string tag,
                                        string val, string unit, bool readOnly = false)
        {
            // The key stored in the row Tag is what gridInput_CellValueChanged switches on. The
            // readOnly flag changes only the text colour of the row.
            int idx = g.Rows.Add(new object[] { label, val, unit });
            g.Rows[idx].Tag = tag;
            if (readOnly)
                g.Rows[idx].DefaultCellStyle.ForeColor = Color.Gray;
        }

        /// <summary>
        /// Adds a row whose value cell is a <see cref="DataGridViewComboBoxCell"/>.
        /// </summary>
        private static void AddComboRow(DataGridView g, string label, string tag,
                                         string[] options, int sel)
        {
            // Clamps the selection into the option range, so 5 with three options selects index 2
            // and -1 selects index 0.
            int safeSel = Math.Max(0, Math.Min(sel, options.Length - 1));
            int idx = g.Rows.Add(new object[] { label, options[safeSel], "" });
            g.Rows[idx].Tag = tag;

            // The row is first added with plain text, then its value cell is swapped for a combo
            // cell holding the same options and the clamped choice.
            var combo = new DataGridViewComboBoxCell();
            combo.Items.AddRange(options);
            combo.Value = options[safeSel];
            g.Rows[idx].Cells[1] = combo;
        }

        // ─────────────────────────────────────────────────────────────
        // Grid cell event handlers
        // ─────────────────────────────────────────────────────────────

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only changes to the connection column (index 2) count. An empty or unmatched tag
            // passes null as the source object to ConnectObjects. The stream's output connector 0
            // is joined to this unit's input connector at the row index.
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != 2) return;
            string portTag = gridFeeds.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            SimObject.FlowSheet.ConnectObjects(
                SimObject.FlowSheet.SimulationObjects.Values
                    .FirstOrDefault(x => x.GraphicObject.Tag == portTag)
                    ?.GraphicObject, SimObject.GraphicObject, 0, e.RowIndex);
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Mirror of the feed handler: this unit's output connector at the row index is joined
            // to the chosen stream's input connector 0.
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != 2) return;
            string portTag = gridProducts.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            SimObject.FlowSheet.ConnectObjects(
                SimObject.GraphicObject,
                SimObject.FlowSheet.SimulationObjects.Values
                    .FirstOrDefault(x => x.GraphicObject.Tag == portTag)
                    ?.GraphicObject, e.RowIndex, 0);
        }

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only the value column (index 1) is handled; the row's Tag key selects the Config
            // field to update.
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != 1) return;
            var row = gridInput.Rows[e.RowIndex];
            string tag = row.Tag as string;
            string val = row.Cells[1].Value?.ToString() ?? "";

            switch (tag)
            {
                case P_MEMTYPE:
                    // The combo text is mapped back to the enum by its position in the same option
                    // list used in PopulateParameters.
                    SimObject.Config.MembraneType =
                        (ROMembraneType)Array.IndexOf(new[] { "RO", "NF", "UF" }, val);
                    break;

                case P_AREA:
                    // Every numeric case parses with the invariant culture; text that fails to
                    // parse leaves the Config value unchanged.
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double area))
                        SimObject.Config.MembraneArea = area;
                    break;

                case P_LP:
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double lpl))
                        SimObject.Config.WaterPermeability = lpl / (1e5 * 3600.0 * 1000.0);
                    break;

                case P_PSPEC:
                    SimObject.Config.PressureSpec = val == "Fixed TMP" ? ROPressureSpec.FixedTransmembrane : ROPressureSpec.FixedFeedPressure;
                    // Refresh the fixed/disabled state of the other pressure rows
                    BeginInvoke((Action)(() =>
                    {
                        Loaded = false;
                        PopulateParameters();
                        Loaded = true;
                    }));
                    break;

                case P_TMP:
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double tmp))
                        SimObject.Config.TransmembranePressure = Converter.ConvertToSI(units.pressure, tmp);
                    break;

                case P_FEEDP:
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double fp))
                        SimObject.Config.FeedPressure = Converter.ConvertToSI(units.pressure, fp);
                    break;

                case P_PERMP:
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double pp))
                        SimObject.Config.PermeatePressure = Converter.ConvertToSI(units.pressure, pp);
                    break;

                case P_REJECT:
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double rej))
                        SimObject.Config.DefaultRejection = Math.Max(0, Math.Min(1, rej));
                    break;

                case P_CPF:
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double cpf))
                        SimObject.Config.ConcentrationPolarizationFactor = Math.Max(1, cpf);
                    break;
            }
        }

        // ─────────────────────────────────────────────────────────────
        // Grid behaviour (shared)
        // ─────────────────────────────────────────────────────────────

        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // Combo edits are committed at once, so CellValueChanged fires as soon as an item is
            // chosen rather than when the cell loses focus. Text cells still commit on leaving the
            // cell.
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Handling DataError keeps the grid from showing its default error dialog, for example
            // when a cell value is not among its combo items.
            e.Cancel = true;
        }

        // ─────────────────────────────────────────────────────────────
        // Other UI events
        // ─────────────────────────────────────────────────────────────

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // The tag is written on every keystroke once loading is done.
            if (!Loaded) return;
            SimObject.GraphicObject.Tag = lblTag.Text;
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e) { }

        private void rtbAnnotations_TextChanged(object sender, EventArgs e)
        {
            // Annotations are copied back on every text change, but not while the form is filling
            // the box.
            if (Loaded) SimObject.Annotation = rtbAnnotations.Text;
        }

        // ─────────────────────────────────────────────────────────────
        // Designer-generated InitializeComponent
        // ─────────────────────────────────────────────────────────────

        protected override void Dispose(bool disposing)
        {
            // Disposes the container that owns components such as the tag tooltip, then lets the
            // base class release the form.
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls: a general info group, a four-tab control (connections with feed and
        /// product sub-tabs, parameters, results, annotations) and a property package group. The
        /// column order set here (number, port, connection; label, value, unit) is what the
        /// handlers' column indexes rely on.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.GroupBox5 = new GroupBox();
            this.lblTag = new TextBox();
            this.lblStatus = new Label();
            this.lblConnectedTo = new Label();
            this.Label11 = new Label();
            this.Label12 = new Label();
            this.Label13 = new Label();
            this.ToolTipChangeTag = new ToolTip(this.components);
            this.gbPropPack = new GroupBox();
            this.lblPropPack = new Label();
            this.cbPropPack = new ComboBox();
            this.btnConfigurePP = new Button();
            this.tabControl1 = new TabControl();
            this.tabPage1 = new TabPage();
            this.tabPageParams = new TabPage();
            this.tabPageResults = new TabPage();
            this.tabPage3 = new TabPage();
            this.TabControl2 = new TabControl();
            this.TabPage4 = new TabPage();
            this.TabPage5 = new TabPage();
            this.gridFeeds = new DataGridView();
            this.Column2 = new DataGridViewTextBoxColumn();
            this.c1 = new DataGridViewTextBoxColumn();
            this.c2 = new DataGridViewComboBoxColumn();
            this.gridProducts = new DataGridView();
            this.Column3 = new DataGridViewTextBoxColumn();
            this.DataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
            this.DataGridViewComboBoxColumn1 = new DataGridViewComboBoxColumn();
            this.gridInput = new DataGridView();
            this.DataGridViewTextBoxColumn3 = new DataGridViewTextBoxColumn();
            this.DataGridViewTextBoxColumn4 = new DataGridViewTextBoxColumn();
            this.DataGridViewTextBoxColumn5 = new DataGridViewTextBoxColumn();
            this.gridOutput = new DataGridView();
            this.dataGridViewTextBoxColumn2 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn6 = new DataGridViewTextBoxColumn();
            this.Column1 = new DataGridViewTextBoxColumn();
            this.rtbAnnotations = new RichTextBox();

            this.gbPropPack.SuspendLayout();
            this.GroupBox5.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.TabControl2.SuspendLayout();
            this.TabPage4.SuspendLayout();
            this.TabPage5.SuspendLayout();
            this.tabPageParams.SuspendLayout();
            this.tabPageResults.SuspendLayout();
            this.tabPage3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridFeeds)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridProducts)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridInput)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridOutput)).BeginInit();
            this.SuspendLayout();

            // ── GroupBox5 ──
            this.GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.GroupBox5.Controls.AddRange(new Control[] { lblTag, lblConnectedTo, lblStatus, Label13, Label12, Label11 });
            this.GroupBox5.Location = new Point(10, 6);
            this.GroupBox5.Size = new Size(460, 98);
            this.GroupBox5.TabStop = false;
            this.GroupBox5.Text = "General Info";

            // ── lblTag ──
            this.lblTag.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblTag.Location = new Point(133, 19);
            this.lblTag.Size = new Size(320, 20);
            this.lblTag.TextChanged += new EventHandler(this.lblTag_TextChanged);
            this.lblTag.KeyUp += new KeyEventHandler(this.lblTag_KeyUp);

            // ── lblStatus ──
            this.lblStatus.AutoSize = true; this.lblStatus.Location = new Point(133, 47); this.lblStatus.Text = "–";
            // ── lblConnectedTo ──
            this.lblConnectedTo.AutoSize = true; this.lblConnectedTo.Location = new Point(133, 72); this.lblConnectedTo.Text = "–";
            // ── Labels ──
            this.Label11.AutoSize = true; this.Label11.Location = new Point(9, 22); this.Label11.Text = "Object";
            this.Label12.AutoSize = true; this.Label12.Location = new Point(9, 47); this.Label12.Text = "Status";
            this.Label13.AutoSize = true; this.Label13.Location = new Point(9, 72); this.Label13.Text = "Linked to";

            // ── tabControl1 ──
            this.tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.tabControl1.Location = new Point(10, 110);
            this.tabControl1.Size = new Size(460, 390);
            this.tabControl1.Controls.AddRange(new TabPage[] { tabPage1, tabPageParams, tabPageResults, tabPage3 });

            this.tabPage1.Text = "Connections";
            this.tabPage1.Controls.Add(this.TabControl2);
            this.TabControl2.Dock = DockStyle.Fill;
            this.TabControl2.Controls.AddRange(new TabPage[] { TabPage4, TabPage5 });

            this.TabPage4.Text = "Feed";
            this.TabPage4.Controls.Add(this.gridFeeds);
            ConfigureConnGrid(gridFeeds);
            this.gridFeeds.Columns.AddRange(Column2, c1, c2);
            this.Column2.HeaderText = "#";            this.Column2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.Column2.FillWeight = 10f; this.Column2.ReadOnly = true;
            this.c1.HeaderText = "Port";              this.c1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.c1.FillWeight = 40f; this.c1.ReadOnly = true;
            this.c2.HeaderText = "Connected Object";  this.c2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.c2.FillWeight = 50f;
            this.gridFeeds.CellValueChanged += new DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            this.TabPage5.Text = "Products";
            this.TabPage5.Controls.Add(this.gridProducts);
            ConfigureConnGrid(gridProducts);
            this.gridProducts.Columns.AddRange(Column3, DataGridViewTextBoxColumn1, DataGridViewComboBoxColumn1);
            this.Column3.HeaderText = "#";            this.Column3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.Column3.FillWeight = 10f; this.Column3.ReadOnly = true;
            this.DataGridViewTextBoxColumn1.HeaderText = "Port"; this.DataGridViewTextBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.DataGridViewTextBoxColumn1.FillWeight = 40f; this.DataGridViewTextBoxColumn1.ReadOnly = true;
            this.DataGridViewComboBoxColumn1.HeaderText = "Connected Object"; this.DataGridViewComboBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.DataGridViewComboBoxColumn1.FillWeight = 50f;
            this.gridProducts.CellValueChanged += new DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // ── tabPageParams ──
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.Controls.Add(this.gridInput);
            ConfigureParamGrid(gridInput);
            this.gridInput.Columns.AddRange(DataGridViewTextBoxColumn3, DataGridViewTextBoxColumn4, DataGridViewTextBoxColumn5);
            this.DataGridViewTextBoxColumn3.HeaderText = "Parameter"; this.DataGridViewTextBoxColumn3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.DataGridViewTextBoxColumn3.FillWeight = 50f; this.DataGridViewTextBoxColumn3.ReadOnly = true;
            this.DataGridViewTextBoxColumn4.HeaderText = "Value";     this.DataGridViewTextBoxColumn4.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.DataGridViewTextBoxColumn4.FillWeight = 25f;
            this.DataGridViewTextBoxColumn5.HeaderText = "Unit";      this.DataGridViewTextBoxColumn5.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.DataGridViewTextBoxColumn5.FillWeight = 25f; this.DataGridViewTextBoxColumn5.ReadOnly = true;
            this.gridInput.CellValueChanged += new DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // ── tabPageResults ──
            this.tabPageResults.Text = "Results";
            this.tabPageResults.Controls.Add(this.gridOutput);
            ConfigureParamGrid(gridOutput);
            this.gridOutput.ReadOnly = true;
            this.gridOutput.Columns.AddRange(dataGridViewTextBoxColumn2, dataGridViewTextBoxColumn6, Column1);
            this.dataGridViewTextBoxColumn2.HeaderText = "Property";  this.dataGridViewTextBoxColumn2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.dataGridViewTextBoxColumn2.FillWeight = 50f; this.dataGridViewTextBoxColumn2.ReadOnly = true;
            this.dataGridViewTextBoxColumn6.HeaderText = "Value";     this.dataGridViewTextBoxColumn6.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.dataGridViewTextBoxColumn6.FillWeight = 25f;
            this.Column1.HeaderText = "Unit";              this.Column1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; this.Column1.FillWeight = 25f; this.Column1.ReadOnly = true;

            // ── tabPage3 ──
            this.tabPage3.Text = "Annotations";
            this.rtbAnnotations.Dock = DockStyle.Fill;
            this.rtbAnnotations.TextChanged += new EventHandler(this.rtbAnnotations_TextChanged);
            this.tabPage3.Controls.Add(this.rtbAnnotations);

            // ── gbPropPack ──
            this.gbPropPack.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.gbPropPack.Controls.AddRange(new Control[] { btnConfigurePP, cbPropPack, lblPropPack });
            this.gbPropPack.Location = new Point(10, 506);
            this.gbPropPack.Size = new Size(460, 54);
            this.gbPropPack.TabStop = false;
            this.gbPropPack.Text = "Property Package";

            this.lblPropPack.AutoSize = true;
            this.lblPropPack.Location = new Point(9, 20);
            this.lblPropPack.Text = "Property Package";

            this.cbPropPack.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.cbPropPack.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbPropPack.FormattingEnabled = true;
            this.cbPropPack.Location = new Point(120, 17);
            this.cbPropPack.Size = new Size(215, 21);
            this.cbPropPack.SelectedIndexChanged += new EventHandler(this.cbPropPack_SelectedIndexChanged);

            this.btnConfigurePP.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnConfigurePP.Location = new Point(341, 15);
            this.btnConfigurePP.Size = new Size(110, 25);
            this.btnConfigurePP.Text = "Configure...";
            this.btnConfigurePP.Click += new EventHandler(this.btnConfigurePP_Click);

            // ── Form ──
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(480, 570);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.gbPropPack);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight;
            this.Text = "Reverse Osmosis Unit";
            this.Load += new EventHandler(this.Form_Load);

            this.gbPropPack.ResumeLayout(false); this.gbPropPack.PerformLayout();
            this.GroupBox5.ResumeLayout(false); this.GroupBox5.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.TabControl2.ResumeLayout(false);
            this.TabPage4.ResumeLayout(false);
            this.TabPage5.ResumeLayout(false);
            this.tabPageParams.ResumeLayout(false);
            this.tabPageResults.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridFeeds)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridProducts)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridInput)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridOutput)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Shared look for the two connection grids: filled, with no row headers, no added or
        /// deleted rows, and cell selection.
        /// </summary>
        private static void ConfigureConnGrid(DataGridView g)
        {
            g.Dock = DockStyle.Fill;
            g.AllowUserToAddRows = false; g.AllowUserToDeleteRows = false; g.AllowUserToResizeRows = false;
            g.RowHeadersVisible = false; g.SelectionMode = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor = SystemColors.Window; g.BorderStyle = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
        }

        /// <summary>
        /// Same settings as the connection grids, plus a fixed 22-pixel row height for the
        /// parameter and result grids.
        /// </summary>
        private static void ConfigureParamGrid(DataGridView g)
        {
            g.Dock = DockStyle.Fill;
            g.AllowUserToAddRows = false; g.AllowUserToDeleteRows = false; g.AllowUserToResizeRows = false;
            g.RowHeadersVisible = false; g.SelectionMode = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor = SystemColors.Window; g.BorderStyle = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.RowTemplate.Height = 22;
        }
    }
}
