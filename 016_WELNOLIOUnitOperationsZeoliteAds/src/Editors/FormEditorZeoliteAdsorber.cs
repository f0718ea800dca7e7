/*
 * Provides a dockable editor window for a zeolite adsorber unit operation. It shows and edits the
 * object's stream connections, its configuration, its per-component isotherm parameters, its
 * results, its annotation and its property package. UpdateInfo refills every tab from SimObject.
 * It clears Loaded first and sets it again last, so the change handlers ignore the events raised
 * while the controls are being filled. Each Parameters row carries a tag string, and
 * ApplyParameterChange uses that tag to write the edited value into SimObject.Config, converting
 * from display units to SI. Connection edits go through ConnectionChanged and then rebuild the
 * whole form with UpdateInfo.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;

using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.UnitOperations;

using WeifenLuo.WinFormsUI.Docking;
using WELNOLIO.Thermodynamics;

namespace WELNOLIO.UnitOperations.ZeoliteAdsorber.Editors
{
    /// <summary>
    /// A docking editor bound to one ZeoliteAdsorberUnitOperation. SimObject must be assigned
    /// before the form loads, because the Load handler reads it straight away.
    /// </summary>
    public class FormEditorZeoliteAdsorber : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// The unit operation being edited. Every Populate method reads from it, and every change
        /// handler writes back into it or into its Config.
        /// </summary>
        public ZeoliteAdsorberUnitOperation SimObject;

        /// <summary>
        /// Guard flag that UpdateInfo keeps false while it refills the controls. All edit handlers
        /// return early while it is false, so values written by code are never applied back to the
        /// model and never trigger connection changes.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// Unit system captured on every refresh. The same object converts values to display units
        /// and parses edits back, so a value always round-trips through one unit.
        /// </summary>
        private SharedClasses.SystemsOfUnits.Units units;
        /// <summary>
        /// Number format string from the flowsheet options, used to format the editable parameter
        /// and isotherm values.
        /// </summary>
        private string nf;

        // Parameter tags
        private const string P_OP_MODE   = "OperationMode";
        private const string P_ISO_MODEL = "IsothermModel";
        private const string P_REGEN     = "RegenMode";
        private const string P_PRESET    = "Preset";
        /// <summary>
        /// This tag's row holds a text choice rather than an enum name; ApplyParameterChange maps
        /// "Inlet Stream" to true and any other text to false.
        /// </summary>
        private const string P_USE_T     = "UseInletT";
        private const string P_ADS_T     = "AdsT";
        private const string P_DES_P     = "DesP";
        private const string P_DES_T     = "DesT";
        private const string P_MASS      = "AdsMass";
        private const string P_VOID      = "VoidFrac";
        private const string P_BDEN      = "BulkDen";
        /// <summary>
        /// This tag's value is parsed as a double and then cast to int when stored.
        /// </summary>
        private const string P_BEDS      = "NumBeds";
        private const string P_VDIA      = "VesselDia";
        private const string P_BLEN      = "BedLen";
        private const string P_PDIA      = "PartDia";
        private const string P_PSPH      = "PartSph";
        private const string P_CYCLE     = "CycleTime";
        private const string P_PURGE     = "PurgeFrac";
        private const string P_PRESF     = "PressFrac";

        // Controls
        private System.ComponentModel.IContainer components;
        private GroupBox GroupBox5;
        /// <summary>
        /// A TextBox despite its name; typing only shows a hint, and the new tag is stored when
        /// Enter is pressed.
        /// </summary>
        private TextBox lblTag;
        private Label lblStatus;
        private Label lblConnectedTo;
        private Label Label11;
        private Label Label12;
        private Label Label13;
        /// <summary>
        /// Tooltip shown under the tag box while it is being edited.
        /// </summary>
        private ToolTip ToolTipChangeTag;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabPageParams;
        private TabPage tabPageIsotherm;
        private TabPage tabPageResults;
        private TabPage tabPage3;
        private TabControl TabControl2;
        private TabPage TabPage4;
        private TabPage TabPage5;
        /// <summary>
        /// Columns are: connector index (int), port name, and a combo of stream tags. The handler
        /// reads the index back from column 0 to find the connector.
        /// </summary>
        private DataGridView gridFeeds;
        private DataGridViewTextBoxColumn Column2;
        private DataGridViewTextBoxColumn c1;
        private DataGridViewComboBoxColumn c2;
        private DataGridView gridProducts;
        private DataGridViewTextBoxColumn Column3;
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn1;
        private DataGridViewComboBoxColumn DataGridViewComboBoxColumn1;
        /// <summary>
        /// Three columns: label, value and unit. Only column 1 is editable, and only edits in that
        /// column are handled.
        /// </summary>
        private DataGridView gridInput;
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn3;
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn4;
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn5;
        /// <summary>
        /// Column order matters. Index 0 is the component, 1–3 are site 1, 4–6 are site 2, and 7–8
        /// are the Freundlich constants. PopulateIsotherm and the edit handler both address these
        /// columns by number.
        /// </summary>
        private DataGridView gridIsotherm;
        private DataGridViewTextBoxColumn colIsoComp;
        private DataGridViewTextBoxColumn colIsoQsat1;
        private DataGridViewTextBoxColumn colIsoB0_1;
        private DataGridViewTextBoxColumn colIsoDH1;
        private DataGridViewTextBoxColumn colIsoQsat2;
        private DataGridViewTextBoxColumn colIsoB0_2;
        private DataGridViewTextBoxColumn colIsoDH2;
        private DataGridViewTextBoxColumn colIsoKF;
        private DataGridViewTextBoxColumn colIsoNF;
        /// <summary>
        /// Read-only results grid with property, value and unit columns.
        /// </summary>
        private DataGridView gridOutput;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn6;
        private DataGridViewTextBoxColumn Column1;
        private RichTextBox rtbAnnotations;
        private GroupBox gbPropPack;
        private Label lblPropPack;
        private ComboBox cbPropPack;
        private Button btnConfigurePP;

        // Parameter tooltips
        private static readonly Dictionary<string, string> _tooltipParams = new Dictionary<string, string>
        {
            { "Operation Mode",
              "'Equilibrium' — ideal equilibrium theory (fast, single-stage).\n" +
              "'PSACycle' — simulates a full Pressure Swing Adsorption multi-step cycle." },

            { "Isotherm Model",
              "Adsorption equilibrium model:\n" +
              "  • Langmuir — single-site monolayer adsorption.\n" +
              "  • DualSiteLangmuir — two distinct adsorption site types.\n" +
              "  • Freundlich — empirical power-law, good for heterogeneous surfaces." },

            { "Regeneration Mode",
              "'PressureSwing' — regenerate by reducing pressure.\n" +
              "'TemperatureSwing' — regenerate by heating the bed.\n" +
              "'Combined' — both pressure and temperature are changed." },

            { "Zeolite Preset",
              "Select a standard zeolite type to auto-fill isotherm parameters, " +
              "or 'Custom' to enter isotherm parameters manually." },

            { "Temperature Source",
              "'Inlet Stream' — adsorption temperature is taken from the feed.\n" +
              "'Specified' — use the Adsorption Temperature value below." },

            { "Adsorption Temperature",
              "Operating temperature for the adsorption step. " +
              "Active only when Temperature Source is 'Specified'." },

            { "Desorption Pressure",
              "Pressure during the regeneration (desorption) step." },

            { "Desorption Temperature",
              "Temperature during the Temperature Swing regeneration step." },

            { "Adsorbent Mass",
              "Total dry mass of zeolite packed across all beds." },

            { "Void Fraction",
              "Interparticle void fraction of the packed bed (0–1). " +
              "Typical values: 0.35–0.45." },

            { "Bulk Density",
              "Bulk density of the packed adsorbent bed." },

            { "Number of Beds",
              "Number of parallel adsorber vessels operating in the cycle." },

            { "Vessel Inner Diameter",
              "Internal diameter of each adsorber vessel. Used for Ergun pressure drop calculation." },

            { "Bed Length",
              "Length of the adsorbent bed inside each vessel." },

            { "Particle Diameter",
              "Equivalent sphere diameter of the adsorbent particles. " +
              "Used in the Ergun equation for pressure drop." },

            { "Particle Sphericity",
              "Shape factor relative to a perfect sphere (0–1). 1 = perfect sphere, 0.8–0.9 for typical extrudates." },

            { "Cycle Time",
              "Total duration of one complete adsorption–desorption cycle [s]." },

            { "Purge Fraction",
              "Fraction of cycle time used for the purge (counter-current rinse) step (0–1)." },

            { "Pressurisation Fraction",
              "Fraction of cycle time used for bed re-pressurisation (0–1)." }
        };

        // Results sheet tooltips
        private static readonly Dictionary<string, string> _tooltipResults = new Dictionary<string, string>
        {
            { "Feed Molar Flow",       "Total molar flow rate of the combined feed entering the adsorber." },
            { "Raffinate Molar Flow",  "Molar flow rate of the raffinate (lighter/less-adsorbed) product stream." },
            { "Desorbate Molar Flow",  "Molar flow rate of the desorbate (heavier/more-adsorbed) product stream." },
            { "Key Component",         "The component identified as the primary adsorbate for recovery and purity reporting." },
            { "Recovery",              "Fraction of the key component in the feed that is recovered in the desorbate stream [%]." },
            { "Purity – Desorbate",    "Mole fraction of the key component in the desorbate product [mol%]." },
            { "Purity – Raffinate",    "Mole fraction of the key component in the raffinate product [mol%]." },
            { "Heat of Adsorption",    "Net heat released (negative) or absorbed during the adsorption step." },
            { "Bed Pressure Drop",     "Pressure drop across the adsorbent bed, calculated via the Ergun equation." },
            { "Purge Molar Flow",      "Molar flow rate of gas used during the purge step." }
        };

        /// <summary>
        /// Builds the controls and sets the docking position.
        /// </summary>
        public FormEditorZeoliteAdsorber()
        {
            // Creates the controls and wires every event handler; no data is loaded until the
            // form's Load event.
            InitializeComponent();
            // The default docking state comes from a global setting stored as a number and cast to
            // DockState.
            ShowHint = (WeifenLuo.WinFormsUI.Docking.DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        // ──────────────────────────────────────────────────────────
        // Load / Update
        // ──────────────────────────────────────────────────────────

        private void Form_Load(object sender, EventArgs e)
        {
            // Fills the form before the font is adjusted, so the font change also applies to the
            // rows just created.
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Rebuilds every part of the form from SimObject. It is called on load and after each
        /// connection edit, and it is public so the form can be refreshed from outside.
        /// </summary>
        public void UpdateInfo()
        {
            // Read again on each refresh so that a change of unit system or number format shows up
            // the next time the form updates.
            units = (SharedClasses.SystemsOfUnits.Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf    = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Cleared before any control is written, so the rows added below do not reach the edit
            // handlers.
            Loaded = false;

            // The window title combines the object's tag with its display name, for example "ADS-1
            // (Zeolite Adsorber)".
            Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;

            // ── Status ────────────────────────────────────────────
            if (SimObject.Calculated)
            {
                // The branches are checked in this order: calculated, then inactive, then error,
                // then not calculated. A calculated object therefore shows as calculated even if
                // it is also inactive or still holds an error text.
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado")
                               + " (" + SimObject.LastUpdated.ToString() + ")";
                lblStatus.ForeColor = Color.Blue;
            }
            else if (!SimObject.GraphicObject.Active)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = Color.Gray;
            }
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                // Long errors are cut short. An 80-character message shows its first 50 characters
                // followed by "…"; a message of 50 characters or fewer is shown whole.
                var err = SimObject.ErrorMessage;
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro")
                               + " (" + (err.Length > 50 ? err.Substring(0, 50) + "…" : err) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            // ── Linked to ─────────────────────────────────────────
            lblConnectedTo.Text = "";
            // If both a specification and an adjust are attached, the adjust tag wins, because it
            // is written second.
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // ── Connection combos ─────────────────────────────────
            var cellTpl = new DataGridViewComboBoxCell();
            // The empty first item stands for "not connected"; choosing it makes ConnectionChanged
            // detach the port. The remaining items are the tags of all material streams on the
            // flowsheet.
            cellTpl.Items.Add("");
            cellTpl.Items.AddRange(SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                .Select(x => x.GraphicObject.Tag)
                .ToArray());

            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate    = cellTpl;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = cellTpl;

            // Rows are rebuilt one per input connector, in connector order. Since Loaded is false,
            // these additions do not trigger a connection change.
            gridFeeds.Rows.Clear();
            int i = 0;
            foreach (var c in SimObject.GraphicObject.InputConnectors)
            {
                // Column 0 receives the loop index as an int, and gridFeeds_CellValueChanged casts
                // it back to pick the same connector. An unattached port shows "".
                gridFeeds.Rows.Add(i, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedFrom.Tag : "");
                i++;
            }

            gridProducts.Rows.Clear();
            i = 0;
            foreach (var c in SimObject.GraphicObject.OutputConnectors)
            {
                // Output rows show the downstream object, which is AttachedTo instead of
                // AttachedFrom.
                gridProducts.Rows.Add(i, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedTo.Tag : "");
                i++;
            }

            // The remaining tabs are refilled in turn, each reading from SimObject with the units
            // and format captured above.
            PopulateParameters();
            PopulateIsotherm();
            PopulateResults();
            PopulatePropPacks();

            // Annotation
            rtbAnnotations.Text = SimObject.Annotation;

            // Set last, so user edits are handled only after every control holds model values.
            Loaded = true;
        }

        // ──────────────────────────────────────────────────────────
        // Populate: Parameters tab
        // ──────────────────────────────────────────────────────────

        private void PopulateParameters()
        {
            // The Parameters grid is rebuilt from scratch on every refresh; no row is reused.
            gridInput.Rows.Clear();
            var cfg = SimObject.Config;

            // Section: Model selection
            EditorGridHelpers.AddSectionHeader(gridInput, "Model Selection");
            // Each combo's item strings match the enum member names, so Enum.TryParse in
            // ApplyParameterChange can turn the chosen text straight back into the enum.
            EditorGridHelpers.AddComboRow(gridInput, "Operation Mode",   new[] { "Equilibrium", "PSACycle" },          cfg.OperationMode.ToString(),  "", P_OP_MODE);
            EditorGridHelpers.AddComboRow(gridInput, "Isotherm Model",   new[] { "Langmuir", "DualSiteLangmuir", "Freundlich" }, cfg.IsothermModel.ToString(), "", P_ISO_MODEL);
            EditorGridHelpers.AddComboRow(gridInput, "Regeneration Mode",new[] { "PressureSwing", "TemperatureSwing", "Combined" }, cfg.RegenerationMode.ToString(), "", P_REGEN);
            EditorGridHelpers.AddComboRow(gridInput, "Zeolite Preset",   new[] { "Custom", "Zeolite3A", "Zeolite4A", "Zeolite5A", "Zeolite13X" }, cfg.Preset.ToString(), "", P_PRESET);

            // Section: adsorption conditions
            EditorGridHelpers.AddSectionHeader(gridInput, "Adsorption Conditions");
            // The boolean setting is shown as one of two text choices, which ApplyParameterChange
            // maps back to the boolean.
            EditorGridHelpers.AddComboRow(gridInput, "Temperature Source", new[] { "Inlet Stream", "Specified" },
                        cfg.UseInletTemperature ? "Inlet Stream" : "Specified", "", P_USE_T);
            // The stored SI value is converted to the current display unit, and the same unit
            // string goes into the unit column.
            EditorGridHelpers.AddTextRow(gridInput, "Adsorption Temperature",
                       cfg.AdsorptionTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_ADS_T);

            // Section: desorption
            EditorGridHelpers.AddSectionHeader(gridInput, "Desorption / Regeneration");
            EditorGridHelpers.AddTextRow(gridInput, "Desorption Pressure",
                       cfg.DesorptionPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_DES_P);
            EditorGridHelpers.AddTextRow(gridInput, "Desorption Temperature",
                       cfg.DesorptionTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_DES_T);

            // Section: bed
            EditorGridHelpers.AddSectionHeader(gridInput, "Bed");
            EditorGridHelpers.AddTextRow(gridInput, "Adsorbent Mass",
                       cfg.Bed.AdsorbentMass.ConvertFromSI(units.mass).ToString(nf), units.mass, P_MASS);
            // Dimensionless values are shown without conversion and labelled "-".
            EditorGridHelpers.AddTextRow(gridInput, "Void Fraction",
                       cfg.Bed.VoidFraction.ToString(nf), "-", P_VOID);
            EditorGridHelpers.AddTextRow(gridInput, "Bulk Density",
                       cfg.Bed.BulkDensity.ConvertFromSI(units.density).ToString(nf), units.density, P_BDEN);
            EditorGridHelpers.AddTextRow(gridInput, "Number of Beds",
                       cfg.Bed.NumberOfBeds.ToString(), "-", P_BEDS);

            // Section: vessel geometry (Ergun)
            EditorGridHelpers.AddSectionHeader(gridInput, "Vessel Sizing (Pressure Drop)");
            EditorGridHelpers.AddTextRow(gridInput, "Vessel Inner Diameter",
                       cfg.Bed.VesselDiameter.ConvertFromSI(units.diameter).ToString(nf), units.diameter, P_VDIA);
            // Bed Length and Particle Diameter reuse the diameter unit, which is also the unit
            // ApplyParameterChange converts them back from.
            EditorGridHelpers.AddTextRow(gridInput, "Bed Length",
                       cfg.Bed.BedLength.ConvertFromSI(units.diameter).ToString(nf), units.diameter, P_BLEN);
            EditorGridHelpers.AddTextRow(gridInput, "Particle Diameter",
                       cfg.Bed.ParticleDiameter.ConvertFromSI(units.diameter).ToString(nf), units.diameter, P_PDIA);
            EditorGridHelpers.AddTextRow(gridInput, "Particle Sphericity",
                       cfg.Bed.ParticleSphericity.ToString(nf), "-", P_PSPH);

            // Section: cycle
            EditorGridHelpers.AddSectionHeader(gridInput, "Cycle");
            // Cycle Time is shown and stored in seconds, with no unit conversion.
            EditorGridHelpers.AddTextRow(gridInput, "Cycle Time",
                       cfg.CycleTime.ToString(nf), "s", P_CYCLE);
            EditorGridHelpers.AddTextRow(gridInput, "Purge Fraction",
                       cfg.PurgeFraction.ToString(nf), "-", P_PURGE);
            EditorGridHelpers.AddTextRow(gridInput, "Pressurisation Fraction",
                       cfg.PressurisationTimeFraction.ToString(nf), "-", P_PRESF);

            // Gray the adsorption-temperature row when using inlet stream
            ApplyTemperatureRowStyle();
            // The dictionary keys repeat the row label strings used above, so a label and its key
            // need to change together.
            EditorGridHelpers.ApplyTooltips(gridInput, _tooltipParams);
        }

        /// <summary>
        /// Greys out the Adsorption Temperature row and makes it read-only when the inlet
        /// temperature is used. It reads Config, not the grid, so it must run after
        /// ApplyParameterChange has stored the new choice.
        /// </summary>
        private void ApplyTemperatureRowStyle()
        {
            bool useInlet = SimObject.Config.UseInletTemperature;
            foreach (DataGridViewRow row in gridInput.Rows)
            {
                if (row.Tag?.ToString() == P_ADS_T)
                {
                    // Color.Empty drops the override so the row returns to the grid's default text
                    // colour.
                    row.DefaultCellStyle.ForeColor = useInlet ? Color.Gray : Color.Empty;
                    // Only the value cell is locked; the label and unit cells stay as they were.
                    row.Cells[1].ReadOnly = useInlet;
                }
            }
        }

        // ──────────────────────────────────────────────────────────
        // Populate: Isotherm Parameters tab
        // ──────────────────────────────────────────────────────────

        private void PopulateIsotherm()
        {
            // Rebuilds the isotherm grid. Row i always matches ComponentData[i], which
            // gridIsotherm_CellValueChanged relies on.
            gridIsotherm.Rows.Clear();
            var cfg = SimObject.Config;

            if (cfg.ComponentData.Count == 0)
            {
                // Placeholder row shown when there is no component data. Its row index 0 is not
                // below ComponentData.Count (which is 0), so the edit handler ignores any edit to
                // it. Column visibility is left unchanged in this case.
                gridIsotherm.Rows.Add("–", "No feed stream connected yet.", "", "", "", "", "", "", "");
                return;
            }

            // Site-1 columns are always visible. Site-2 columns appear only for DualSiteLangmuir,
            // and the Freundlich columns only for Freundlich.
            bool dual      = cfg.IsothermModel == IsothermModel.DualSiteLangmuir;
            bool freundlich = cfg.IsothermModel == IsothermModel.Freundlich;

            // Show/hide site-2 and Freundlich columns
            for (int c = 4; c <= 6; c++)
                gridIsotherm.Columns[c].Visible = dual;
            gridIsotherm.Columns[7].Visible = freundlich;
            gridIsotherm.Columns[8].Visible = freundlich;

            foreach (var cd in cfg.ComponentData)
            {
                // b0 values are written in "E3" scientific notation. For example, 0.00001234
                // becomes "1.234E-005" (three decimals and a three-digit exponent). The other
                // values use the flowsheet number format.
                gridIsotherm.Rows.Add(
                    cd.ComponentName,
                    cd.qSat1.ToString(nf),
                    cd.b0_1.ToString("E3"),
                    cd.dH1.ToString(nf),
                    cd.qSat2.ToString(nf),
                    cd.b0_2.ToString("E3"),
                    cd.dH2.ToString(nf),
                    cd.KF.ToString(nf),
                    cd.nF.ToString(nf)
                );
            }
        }

        // ──────────────────────────────────────────────────────────
        // Populate: Results tab
        // ──────────────────────────────────────────────────────────

        private void PopulateResults()
        {
            // Rebuilt on every refresh. When Results is null, the grid stays empty.
            gridOutput.Rows.Clear();
            var r = SimObject.Results;
            if (r == null) return;

            EditorGridHelpers.AddResultHeader(gridOutput, "Streams");
            // Flows are converted from SI to the display molar-flow unit and shown with four
            // decimals.
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow",      r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString("F4"),      units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Raffinate Molar Flow", r.RaffinateMolarFlow.ConvertFromSI(units.molarflow).ToString("F4"),  units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Desorbate Molar Flow", r.DesorbateMolarFlow.ConvertFromSI(units.molarflow).ToString("F4"),  units.molarflow);

            EditorGridHelpers.AddResultHeader(gridOutput, "Separation Performance");
            EditorGridHelpers.AddResultRow(gridOutput, "Key Component",         r.KeyComponentName,                                    "");
            // Stored as a fraction and shown as a percentage; 0.9523 becomes "95.23".
            EditorGridHelpers.AddResultRow(gridOutput, "Recovery",              (r.KeyComponentRecovery * 100).ToString("F2"),         "%");
            EditorGridHelpers.AddResultRow(gridOutput, "Purity – Desorbate",    (r.KeyComponentPurityDesorbate  * 100).ToString("F2"), "mol%");
            EditorGridHelpers.AddResultRow(gridOutput, "Purity – Raffinate",    (r.KeyComponentPurityRaffinate  * 100).ToString("F2"), "mol%");
            // The stored value is divided by 1000 before the heat-flow unit conversion, so 25000
            // enters ConvertFromSI as 25.
            EditorGridHelpers.AddResultRow(gridOutput, "Heat of Adsorption",    (r.HeatOfAdsorption / 1000.0).ConvertFromSI(units.heatflow).ToString("F3"), units.heatflow);

            // These two rows appear only for strictly positive values; a zero or negative pressure
            // drop or purge flow is not shown.
            if (r.PressureDrop > 0)
                EditorGridHelpers.AddResultRow(gridOutput, "Bed Pressure Drop", r.PressureDrop.ConvertFromSI(units.deltaP).ToString("F4"), units.deltaP);
            if (r.PurgeMolarFlow > 0)
                EditorGridHelpers.AddResultRow(gridOutput, "Purge Molar Flow",  r.PurgeMolarFlow.ConvertFromSI(units.molarflow).ToString("F4"), units.molarflow);

            if (r.ComponentResults.Count > 0)
            {
                EditorGridHelpers.AddResultHeader(gridOutput, "Per-Component Loadings");
                foreach (var cr in r.ComponentResults)
                {
                    // Loadings and working capacities are shown as stored, in mol/kg, with no unit
                    // conversion.
                    EditorGridHelpers.AddResultRow(gridOutput, cr.ComponentName + "  q_ads",  cr.LoadingAdsorption.ToString("F4"), "mol/kg");
                    EditorGridHelpers.AddResultRow(gridOutput, cr.ComponentName + "  Δq",      cr.WorkingCapacity.ToString("F4"),   "mol/kg");
                    EditorGridHelpers.AddResultRow(gridOutput, cr.ComponentName + "  F_raff", cr.RaffinateMolarFlow.ConvertFromSI(units.molarflow).ToString("F4"), units.molarflow);
                    EditorGridHelpers.AddResultRow(gridOutput, cr.ComponentName + "  F_des",  cr.DesorbateMolarFlow.ConvertFromSI(units.molarflow).ToString("F4"),  units.molarflow);
                }
            }

            if (r.CycleSteps.Count > 0)
            {
                EditorGridHelpers.AddResultHeader(gridOutput, "PSA Cycle Steps");
                foreach (var step in r.CycleSteps)
                {
                    // Each cycle step puts duration and end pressure together in the value column,
                    // for example "12.0 s  |  1.013 " followed by the pressure unit. The unit
                    // column is left empty.
                    EditorGridHelpers.AddResultRow(gridOutput, step.StepName,
                                 step.Duration.ToString("F1") + " s  |  " +
                                 step.EndPressure.ConvertFromSI(units.pressure).ToString("F3") + " " + units.pressure,
                                 "");
                }
            }

            EditorGridHelpers.ApplyTooltips(gridOutput, _tooltipResults);
        }

        // ──────────────────────────────────────────────────────────
        // Cell edit handlers
        // ──────────────────────────────────────────────────────────

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only edits in the value column of a real row are handled, and only once the form has
            // loaded.
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;

            var row      = gridInput.Rows[e.RowIndex];
            string tag   = row.Tag?.ToString();
            // An empty cell reaches ApplyParameterChange as "".
            string val   = row.Cells[1].Value?.ToString() ?? "";

            // The value is stored first, because the follow-up refreshes below read Config, not
            // the grid.
            ApplyParameterChange(tag, val);

            // React to changes that change other UI elements
            if (tag == P_USE_T)    ApplyTemperatureRowStyle();
            // A preset change redraws the isotherm grid. For "Custom" this is the only redraw,
            // since ApplyPreset returns early for that preset.
            if (tag == P_PRESET)   PopulateIsotherm();
            // The model choice sets which isotherm columns are visible, so the grid is redrawn.
            if (tag == P_ISO_MODEL) PopulateIsotherm();

            // Lets the flowsheet refresh its own interface after each parameter edit.
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Stores one edited value into SimObject.Config, chosen by the row tag. Numeric values are
        /// converted from the current display units into SI where the field has a unit.
        /// </summary>
        private void ApplyParameterChange(string tag, string val)
        {
            // Rows without a tag are ignored.
            if (string.IsNullOrEmpty(tag)) return;

            var cfg = SimObject.Config;

            // Parsed once for every tag with the current culture, the same culture the values are
            // shown in. If the text does not parse, d stays 0 and the numeric cases
            // below store that 0. The enum and choice cases read val instead.
            double.TryParse(val, System.Globalization.NumberStyles.Any,
                            System.Globalization.CultureInfo.CurrentCulture, out double d);

            // A tag not listed here changes nothing.
            switch (tag)
            {
                case P_OP_MODE:
                    // Enum.TryParse is case-sensitive by default. Text that does not parse leaves
                    // the enum setting unchanged, unlike the numeric cases.
                    if (Enum.TryParse(val, out OperationMode om)) cfg.OperationMode = om;
                    break;
                case P_ISO_MODEL:
                    if (Enum.TryParse(val, out IsothermModel im)) cfg.IsothermModel = im;
                    break;
                case P_REGEN:
                    if (Enum.TryParse(val, out RegenerationMode rm)) cfg.RegenerationMode = rm;
                    break;
                case P_PRESET:
                    if (Enum.TryParse(val, out ZeolitePreset zp))
                    {
                        cfg.Preset = zp;
                        // The preset is stored first and then its isotherm values are copied into
                        // the component data.
                        ApplyPreset(zp);
                    }
                    break;
                case P_USE_T:
                    // Only the exact text "Inlet Stream" selects the inlet temperature; any other
                    // value means "Specified".
                    cfg.UseInletTemperature = (val == "Inlet Stream");
                    break;
                case P_ADS_T:
                    // Display-unit value converted back to SI. For example, an entry of 25 with °C
                    // selected is stored as the SI equivalent, not as 25.
                    cfg.AdsorptionTemperature = d.ConvertToSI(units.temperature);
                    break;
                case P_DES_P:
                    cfg.DesorptionPressure = d.ConvertToSI(units.pressure);
                    break;
                case P_DES_T:
                    cfg.DesorptionTemperature = d.ConvertToSI(units.temperature);
                    break;
                case P_MASS:
                    cfg.Bed.AdsorbentMass = d.ConvertToSI(units.mass);
                    break;
                case P_VOID:
                    cfg.Bed.VoidFraction = d;
                    break;
                case P_BDEN:
                    cfg.Bed.BulkDensity = d.ConvertToSI(units.density);
                    break;
                case P_BEDS:
                    // The fractional part is dropped: "2.7" is stored as 2 beds, and unparsable
                    // text is stored as 0.
                    cfg.Bed.NumberOfBeds = (int)d;
                    break;
                case P_VDIA:
                    cfg.Bed.VesselDiameter = d.ConvertToSI(units.diameter);
                    break;
                case P_BLEN:
                    // Converted with the diameter unit, matching how PopulateParameters displays
                    // it.
                    cfg.Bed.BedLength = d.ConvertToSI(units.diameter);
                    break;
                case P_PDIA:
                    cfg.Bed.ParticleDiameter = d.ConvertToSI(units.diameter);
                    break;
                case P_PSPH:
                    cfg.Bed.ParticleSphericity = d;
                    break;
                case P_CYCLE:
                    // Seconds, with no conversion.
                    cfg.CycleTime = d;
                    break;
                case P_PURGE:
                    cfg.PurgeFraction = d;
                    break;
                case P_PRESF:
                    cfg.PressurisationTimeFraction = d;
                    break;
            }
        }

        /// <summary>
        /// Writes an edited isotherm row back into the matching ComponentData entry. Unlike the
        /// Parameters grid, it does not ask the flowsheet to update its interface.
        /// </summary>
        private void gridIsotherm_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.RowIndex < 0) return;

            var cfg = SimObject.Config;
            // Also rejects the placeholder row added when there is no component data.
            if (e.RowIndex >= cfg.ComponentData.Count) return;

            var cd  = cfg.ComponentData[e.RowIndex];
            var row = gridIsotherm.Rows[e.RowIndex];

            // Local helper that parses one cell of the edited row with the current culture, the
            // same culture the values were formatted in.
            bool TryReadCell(int col, out double v)
            {
                return double.TryParse(row.Cells[col].Value?.ToString(),
                    System.Globalization.NumberStyles.Any,
                    System.Globalization.CultureInfo.CurrentCulture, out v);
            }

            // All eight numeric cells are read back on any edit, not just the edited one, and
            // hidden columns still hold what PopulateIsotherm wrote. A cell that does not parse
            // leaves its field unchanged.
            if (TryReadCell(1, out double q1)) cd.qSat1 = q1;
            if (TryReadCell(2, out double b1)) cd.b0_1 = b1;
            if (TryReadCell(3, out double dh1)) cd.dH1 = dh1;
            if (TryReadCell(4, out double q2)) cd.qSat2 = q2;
            if (TryReadCell(5, out double b2)) cd.b0_2 = b2;
            if (TryReadCell(6, out double dh2)) cd.dH2 = dh2;
            if (TryReadCell(7, out double kf)) cd.KF = kf;
            if (TryReadCell(8, out double nF)) cd.nF = nF;
        }

        // ──────────────────────────────────────────────────────────
        // Preset handling
        // ──────────────────────────────────────────────────────────

        private void ApplyPreset(ZeolitePreset preset)
        {
            // "Custom" leaves the current isotherm values as they are.
            if (preset == ZeolitePreset.Custom) return;

            // The preset table depends on both the preset and the selected isotherm model, and its
            // keys are component names.
            var presetData = IsothermModels.GetPresetParameters(preset, SimObject.Config.IsothermModel);
            foreach (var kv in presetData)
            {
                var cd = SimObject.Config.GetComponentData(kv.Key);
                // Preset components not present in this configuration are skipped.
                if (cd == null) continue;
                // Only the two Langmuir sites are copied; KF and nF keep their current values.
                cd.qSat1 = kv.Value.qSat1;
                cd.b0_1  = kv.Value.b0_1;
                cd.dH1   = kv.Value.dH1;
                cd.qSat2 = kv.Value.qSat2;
                cd.b0_2  = kv.Value.b0_2;
                cd.dH2   = kv.Value.dH2;
            }

            // Redraws the grid so the copied values appear.
            PopulateIsotherm();
        }

        // ──────────────────────────────────────────────────────────
        // Other grid event handlers
        // ──────────────────────────────────────────────────────────

        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // A combo selection is committed as soon as it is made, so CellValueChanged fires
            // right away instead of waiting for the cell to lose focus.
            var grid = (DataGridView)sender;
            if (grid.IsCurrentCellDirty && grid.CurrentCell is DataGridViewComboBoxCell)
                grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Cancelling suppresses the grid's default error dialog, for example when a combo cell
            // holds a value missing from its item list.
            e.Cancel = true;
        }

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only the "Connected Object" column, and only after loading.
            if (!Loaded || e.ColumnIndex != 2 || e.RowIndex < 0) return;
            // Column 0 holds the boxed int index written by UpdateInfo.
            int portIndex = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
            string connValue = gridFeeds.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            ConnectionChanged(SimObject.GraphicObject.InputConnectors[portIndex], "In", connValue);
            // The whole form is rebuilt so every grid reflects the new connection state.
            UpdateInfo();
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Same flow as the feed grid, applied to the output connectors.
            if (!Loaded || e.ColumnIndex != 2 || e.RowIndex < 0) return;
            int portIndex = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
            string connValue = gridProducts.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            ConnectionChanged(SimObject.GraphicObject.OutputConnectors[portIndex], "Out", connValue);
            UpdateInfo();
        }

        /// <summary>
        /// Applies one port change. An empty value detaches the port. Otherwise the chosen object
        /// is connected, after first checking that the needed port on that object is free. Every
        /// flowsheet error is reported as a message instead of being thrown.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            var mygraphic = SimObject.GraphicObject;
            var flowsheet = SimObject.GetFlowsheet();

            // Clearing an attached port only disconnects it; the direction decides which side is
            // the source.
            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In")
                        flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, mygraphic);
                    else
                        flowsheet.DisconnectObjects(mygraphic, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex) { flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                flowsheet.UpdateInterface();
                return;
            }

            // Clearing a port that is already free does nothing.
            if (value == "") return;

            // Looks up the chosen object by its tag, which comes from the combo list built in
            // UpdateInfo.
            var otherGraphic = flowsheet.GetFlowsheetSimulationObject(value).GraphicObject;

            if (direction == "In")
            {
                // An input port's existing link is removed before the new one is checked.
                if (connector.IsAttached)
                {
                    try { flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, mygraphic); }
                    catch (Exception ex) { flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                }

                // For an energy port, the link runs from this object into the chosen object's
                // first input, so that input must be free.
                if (connector.IsEnergyConnector)
                {
                    if (otherGraphic.InputConnectors[0].IsAttached)
                    {
                        flowsheet.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                        return;
                    }
                    try { flowsheet.ConnectObjects(mygraphic, otherGraphic, 0, 0); }
                    catch (Exception ex) { flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                }
                else
                {
                    // For a material feed, the chosen object's first output must be free. It is
                    // then linked to this connector's position in the input list.
                    if (otherGraphic.OutputConnectors[0].IsAttached)
                    {
                        flowsheet.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                        return;
                    }
                    try { flowsheet.ConnectObjects(otherGraphic, mygraphic, 0, mygraphic.InputConnectors.IndexOf(connector)); }
                    catch (Exception ex) { flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                }
            }
            else
            {
                // For products, the chosen object's first input is checked before anything is
                // detached, so a rejected choice leaves the current link in place.
                if (otherGraphic.InputConnectors[0].IsAttached)
                {
                    flowsheet.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                    return;
                }
                try
                {
                    // Detaching and reconnecting happen in one try block, so an error at either
                    // step is reported by the same message.
                    if (connector.IsAttached)
                        flowsheet.DisconnectObjects(mygraphic, connector.AttachedConnector.AttachedTo);
                    flowsheet.ConnectObjects(mygraphic, otherGraphic,
                        mygraphic.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex) { flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
            }

            // Lets the flowsheet refresh after any connect attempt, whether it succeeded or not.
            flowsheet.UpdateInterface();
        }

        private void rtbAnnotations_TextChanged(object sender, EventArgs e)
        {
            // The annotation is stored on every text change, but only after the form has loaded.
            if (Loaded) SimObject.Annotation = rtbAnnotations.Text;
        }

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // Shows the hint below the tag box for 3000 ms on each change.
            if (Loaded)
                ToolTipChangeTag.Show("Press ENTER to commit changes.", this.lblTag, new System.Drawing.Point(0, this.lblTag.Height + 3), 3000);
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            // The tag is stored only on Enter; the flowsheet then refreshes its open editors.
            if (e.KeyCode == Keys.Return && Loaded)
            {
                SimObject.GraphicObject.Tag = lblTag.Text;
                SimObject.FlowSheet.UpdateOpenEditForms();
            }
        }

        // ──────────────────────────────────────────────────────────
        // Property Package
        // ──────────────────────────────────────────────────────────

        private void PopulatePropPacks()
        {
            // Tags of all property packages on the flowsheet, in their dictionary order.
            var ppNames = SimObject.FlowSheet.PropertyPackages.Values
                .Select(x => x.Tag).ToArray();

            cbPropPack.Items.Clear();
            cbPropPack.Items.AddRange(ppNames);

            // The object's current package is selected by tag; otherwise the first entry is
            // selected. Because Loaded is false during UpdateInfo, that default selection is only
            // displayed and is not assigned to SimObject.
            if (SimObject.PropertyPackage != null)
                cbPropPack.SelectedItem = SimObject.PropertyPackage.Tag;
            else if (cbPropPack.Items.Count > 0)
                cbPropPack.SelectedIndex = 0;
        }

        private void cbPropPack_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Selections made by code during refresh are ignored.
            if (!Loaded) return;
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            // The package is matched by tag; if several share a tag, the first match is used.
            SimObject.PropertyPackage = SimObject.FlowSheet.PropertyPackages.Values
                .FirstOrDefault(x => x.Tag == tag);
        }

        private void btnConfigurePP_Click(object sender, EventArgs e)
        {
            // Opens the editor of whichever package is currently selected in the combo, even if it
            // is not yet assigned.
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            var pp = SimObject.FlowSheet.PropertyPackages.Values.FirstOrDefault(x => x.Tag == tag);
            pp?.DisplayEditingForm();
        }

        // ──────────────────────────────────────────────────────────
        // Dispose
        // ──────────────────────────────────────────────────────────

        protected override void Dispose(bool disposing)
        {
            // The components container owns the tag tooltip, so disposing it releases that tooltip
            // as well.
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }

        // ──────────────────────────────────────────────────────────
        // Layout
        // ──────────────────────────────────────────────────────────

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            GroupBox5 = new GroupBox();
            lblTag = new TextBox();
            lblStatus = new Label();
            lblConnectedTo = new Label();
            Label11 = new Label();
            Label12 = new Label();
            Label13 = new Label();
            ToolTipChangeTag = new ToolTip(components);
            gbPropPack = new GroupBox();
            lblPropPack = new Label();
            cbPropPack = new ComboBox();
            btnConfigurePP = new Button();
            tabControl1 = new TabControl();
            tabPage1 = new TabPage();
            tabPageParams = new TabPage();
            tabPageIsotherm = new TabPage();
            tabPageResults = new TabPage();
            tabPage3 = new TabPage();
            TabControl2 = new TabControl();
            TabPage4 = new TabPage();
            TabPage5 = new TabPage();
            gridFeeds = new DataGridView();
            Column2 = new DataGridViewTextBoxColumn();
            c1 = new DataGridViewTextBoxColumn();
            c2 = new DataGridViewComboBoxColumn();
            gridProducts = new DataGridView();
            Column3 = new DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
            DataGridViewComboBoxColumn1 = new DataGridViewComboBoxColumn();
            gridInput = new DataGridView();
            DataGridViewTextBoxColumn3 = new DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn4 = new DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn5 = new DataGridViewTextBoxColumn();
            gridIsotherm = new DataGridView();
            colIsoComp = new DataGridViewTextBoxColumn();
            colIsoQsat1 = new DataGridViewTextBoxColumn();
            colIsoB0_1 = new DataGridViewTextBoxColumn();
            colIsoDH1 = new DataGridViewTextBoxColumn();
            colIsoQsat2 = new DataGridViewTextBoxColumn();
            colIsoB0_2 = new DataGridViewTextBoxColumn();
            colIsoDH2 = new DataGridViewTextBoxColumn();
            colIsoKF = new DataGridViewTextBoxColumn();
            colIsoNF = new DataGridViewTextBoxColumn();
            gridOutput = new DataGridView();
            dataGridViewTextBoxColumn2 = new DataGridViewTextBoxColumn();
            dataGridViewTextBoxColumn6 = new DataGridViewTextBoxColumn();
            Column1 = new DataGridViewTextBoxColumn();
            rtbAnnotations = new RichTextBox();
            gbPropPack.SuspendLayout();
            GroupBox5.SuspendLayout();
            tabControl1.SuspendLayout();
            tabPage1.SuspendLayout();
            TabControl2.SuspendLayout();
            TabPage4.SuspendLayout();
            TabPage5.SuspendLayout();
            tabPageParams.SuspendLayout();
            tabPageIsotherm.SuspendLayout();
            tabPageResults.SuspendLayout();
            tabPage3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)gridFeeds).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridProducts).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridInput).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridIsotherm).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridOutput).BeginInit();
            SuspendLayout();

            // General info
            GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            GroupBox5.Controls.AddRange(new Control[] { lblTag, lblConnectedTo, lblStatus, Label13, Label12, Label11 });
            GroupBox5.Location = new System.Drawing.Point(10, 6);
            GroupBox5.Size = new System.Drawing.Size(460, 98);
            GroupBox5.TabStop = false;
            GroupBox5.Text = "General Info";

            lblTag.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblTag.Location = new System.Drawing.Point(133, 19);
            lblTag.Size = new System.Drawing.Size(320, 20);
            lblTag.TextChanged += lblTag_TextChanged;
            lblTag.KeyUp += lblTag_KeyUp;

            lblStatus.AutoSize = true;
            lblStatus.Location = new System.Drawing.Point(133, 47);
            lblStatus.Text = "–";

            lblConnectedTo.AutoSize = true;
            lblConnectedTo.Location = new System.Drawing.Point(133, 72);
            lblConnectedTo.Text = "–";

            Label11.AutoSize = true;
            Label11.Location = new System.Drawing.Point(9, 22);
            Label11.Text = "Object";

            Label12.AutoSize = true;
            Label12.Location = new System.Drawing.Point(9, 47);
            Label12.Text = "Status";

            Label13.AutoSize = true;
            Label13.Location = new System.Drawing.Point(9, 72);
            Label13.Text = "Linked to";

            // Tabs
            tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            tabControl1.Location = new System.Drawing.Point(10, 110);
            tabControl1.Size = new System.Drawing.Size(460, 390);
            tabControl1.Controls.AddRange(new Control[] { tabPage1, tabPageParams, tabPageIsotherm, tabPageResults, tabPage3 });

            // Connections
            tabPage1.Text = "Connections";
            tabPage1.Controls.Add(TabControl2);
            TabControl2.Dock = DockStyle.Fill;
            TabControl2.Controls.AddRange(new Control[] { TabPage4, TabPage5 });

            TabPage4.Text = "Feeds";
            TabPage4.Controls.Add(gridFeeds);
            ConfigureConnGrid(gridFeeds);
            gridFeeds.Columns.AddRange(new DataGridViewColumn[] { Column2, c1, c2 });
            Column2.HeaderText = "#";
            Column2.Width = 30;
            Column2.ReadOnly = true;
            c1.HeaderText = "Port";
            c1.Width = 160;
            c1.ReadOnly = true;
            c2.HeaderText = "Connected Object";
            c2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            gridFeeds.CellValueChanged += gridFeeds_CellValueChanged;
            gridFeeds.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridFeeds.DataError += gridAny_DataError;

            TabPage5.Text = "Products";
            TabPage5.Controls.Add(gridProducts);
            ConfigureConnGrid(gridProducts);
            gridProducts.Columns.AddRange(new DataGridViewColumn[] { Column3, DataGridViewTextBoxColumn1, DataGridViewComboBoxColumn1 });
            Column3.HeaderText = "#";
            Column3.Width = 30;
            Column3.ReadOnly = true;
            DataGridViewTextBoxColumn1.HeaderText = "Port";
            DataGridViewTextBoxColumn1.Width = 160;
            DataGridViewTextBoxColumn1.ReadOnly = true;
            DataGridViewComboBoxColumn1.HeaderText = "Connected Object";
            DataGridViewComboBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            gridProducts.CellValueChanged += gridProducts_CellValueChanged;
            gridProducts.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridProducts.DataError += gridAny_DataError;

            // Parameters
            tabPageParams.Text = "Parameters";
            tabPageParams.Controls.Add(gridInput);
            ConfigureParamGrid(gridInput);
            gridInput.Columns.AddRange(new DataGridViewColumn[] { DataGridViewTextBoxColumn3, DataGridViewTextBoxColumn4, DataGridViewTextBoxColumn5 });
            DataGridViewTextBoxColumn3.HeaderText = "Parameter";
            DataGridViewTextBoxColumn3.Width = 220;
            DataGridViewTextBoxColumn3.ReadOnly = true;
            DataGridViewTextBoxColumn3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            DataGridViewTextBoxColumn4.HeaderText = "Value";
            DataGridViewTextBoxColumn4.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            DataGridViewTextBoxColumn5.HeaderText = "Unit";
            DataGridViewTextBoxColumn5.Width = 80;
            DataGridViewTextBoxColumn5.ReadOnly = true;
            DataGridViewTextBoxColumn5.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            gridInput.CellValueChanged += gridInput_CellValueChanged;
            gridInput.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridInput.DataError += gridAny_DataError;

            // Isotherm parameters
            tabPageIsotherm.Text = "Isotherm Parameters";
            tabPageIsotherm.Controls.Add(gridIsotherm);
            ConfigureParamGrid(gridIsotherm);
            gridIsotherm.Columns.AddRange(new DataGridViewColumn[] { colIsoComp, colIsoQsat1, colIsoB0_1, colIsoDH1, colIsoQsat2, colIsoB0_2, colIsoDH2, colIsoKF, colIsoNF });
            colIsoComp.HeaderText = "Component";
            colIsoComp.Width = 130;
            colIsoComp.ReadOnly = true;
            colIsoQsat1.HeaderText = "qSat₁ mol/kg";
            colIsoQsat1.Width = 90;
            colIsoB0_1.HeaderText = "b₀₁ 1/Pa";
            colIsoB0_1.Width = 90;
            colIsoDH1.HeaderText = "ΔH₁ J/mol";
            colIsoDH1.Width = 90;
            colIsoQsat2.HeaderText = "qSat₂ mol/kg";
            colIsoQsat2.Width = 90;
            colIsoB0_2.HeaderText = "b₀₂ 1/Pa";
            colIsoB0_2.Width = 90;
            colIsoDH2.HeaderText = "ΔH₂ J/mol";
            colIsoDH2.Width = 90;
            colIsoKF.HeaderText = "KF mol/kg/Pa^(1/n)";
            colIsoKF.Width = 120;
            colIsoNF.HeaderText = "n [-]";
            colIsoNF.Width = 55;
            gridIsotherm.CellValueChanged += gridIsotherm_CellValueChanged;
            gridIsotherm.DataError += gridAny_DataError;

            // Results
            tabPageResults.Text = "Results";
            tabPageResults.Controls.Add(gridOutput);
            ConfigureParamGrid(gridOutput);
            gridOutput.ReadOnly = true;
            gridOutput.Columns.AddRange(new DataGridViewColumn[] { dataGridViewTextBoxColumn2, dataGridViewTextBoxColumn6, Column1 });
            dataGridViewTextBoxColumn2.HeaderText = "Property";
            dataGridViewTextBoxColumn2.Width = 220;
            dataGridViewTextBoxColumn2.ReadOnly = true;
            dataGridViewTextBoxColumn2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewTextBoxColumn6.HeaderText = "Value";
            dataGridViewTextBoxColumn6.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewTextBoxColumn6.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            Column1.HeaderText = "Unit";
            Column1.Width = 80;
            Column1.ReadOnly = true;

            // Annotations
            tabPage3.Text = "Annotations";
            rtbAnnotations.Dock = DockStyle.Fill;
            rtbAnnotations.TextChanged += rtbAnnotations_TextChanged;
            tabPage3.Controls.Add(rtbAnnotations);

            AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            AutoScaleMode = AutoScaleMode.Dpi;

            // Property package
            gbPropPack.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gbPropPack.Controls.AddRange(new Control[] { btnConfigurePP, cbPropPack, lblPropPack });
            gbPropPack.Location = new System.Drawing.Point(10, 506);
            gbPropPack.Size = new System.Drawing.Size(460, 54);
            gbPropPack.TabStop = false;
            gbPropPack.Text = "Property Package";

            lblPropPack.AutoSize = true;
            lblPropPack.Location = new System.Drawing.Point(9, 20);
            lblPropPack.Text = "Property Package";

            cbPropPack.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            cbPropPack.DropDownStyle = ComboBoxStyle.DropDownList;
            cbPropPack.FormattingEnabled = true;
            cbPropPack.Location = new System.Drawing.Point(120, 17);
            cbPropPack.Size = new System.Drawing.Size(215, 21);
            cbPropPack.SelectedIndexChanged += cbPropPack_SelectedIndexChanged;

            btnConfigurePP.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnConfigurePP.Location = new System.Drawing.Point(341, 15);
            btnConfigurePP.Size = new System.Drawing.Size(110, 25);
            btnConfigurePP.Text = "Configure...";
            btnConfigurePP.Click += btnConfigurePP_Click;

            // Form
            ClientSize = new System.Drawing.Size(480, 570);
            Controls.Add(tabControl1);
            Controls.Add(gbPropPack);
            Controls.Add(GroupBox5);
            DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight;
            Text = "Zeolite Adsorber";
            Load += Form_Load;

            gbPropPack.ResumeLayout(false);
            gbPropPack.PerformLayout();
            GroupBox5.ResumeLayout(false);
            GroupBox5.PerformLayout();
            tabControl1.ResumeLayout(false);
            tabPage1.ResumeLayout(false);
            TabControl2.ResumeLayout(false);
            TabPage4.ResumeLayout(false);
            TabPage5.ResumeLayout(false);
            tabPageParams.ResumeLayout(false);
            tabPageIsotherm.ResumeLayout(false);
            tabPageResults.ResumeLayout(false);
            tabPage3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)gridFeeds).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridProducts).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridInput).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridIsotherm).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridOutput).EndInit();
            ResumeLayout(false);
        }

        // ──────────────────────────────────────────────────────────
        // Grid configuration helpers
        // ──────────────────────────────────────────────────────────

        private static void ConfigureConnGrid(DataGridView g)
        {
            // Shared settings for the feed and product grids. Users cannot add or delete rows, so
            // each row keeps matching one connector.
            g.Dock                      = DockStyle.Fill;
            g.AllowUserToAddRows        = false;
            g.AllowUserToDeleteRows     = false;
            g.AllowUserToResizeRows     = false;
            g.RowHeadersVisible         = false;
            g.SelectionMode             = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor           = SystemColors.Window;
            g.BorderStyle               = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
        }

        /// <summary>
        /// Shared settings for the parameter, isotherm and results grids; the same settings as the
        /// connection grids, plus a fixed row height.
        /// </summary>
        private static void ConfigureParamGrid(DataGridView g)
        {
            g.Dock                        = DockStyle.Fill;
            g.AllowUserToAddRows          = false;
            g.AllowUserToDeleteRows       = false;
            g.AllowUserToResizeRows       = false;
            g.RowHeadersVisible           = false;
            g.SelectionMode               = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor             = SystemColors.Window;
            g.BorderStyle                 = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            // Fixed row height of 22 pixels for every row created from the template.
            g.RowTemplate.Height          = 22;
        }
    }
}
