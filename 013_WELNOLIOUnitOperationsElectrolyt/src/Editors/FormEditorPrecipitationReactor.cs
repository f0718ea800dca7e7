/*
 * Builds a dockable editor window for a precipitation reactor unit operation and keeps it in step
 * with the simulation object held in SimObject. UpdateInfo reads the object's state into the
 * general-info labels, five grids, the annotation box and the property-package combo, converting
 * SI values into the flowsheet's selected unit system. Edits flow back through the grid, text and
 * combo event handlers, which convert units back to SI and write to SimObject.Config, the
 * flowsheet connections, the tag, the annotation or the property package. The Loaded flag is
 * shared by all of these: it is false while controls are filled from code, so those fills are not
 * written back as user edits.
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
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.UnitOperations.ElectrolyteOps;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using SkiaSharp;
using WeifenLuo.WinFormsUI.Docking;

namespace WELNOLIO.UnitOperations.ElectrolyteOps.Editors
{
    public class FormEditorPrecipitationReactor : DockContent
    {
        /// <summary>
        /// The simulation object being edited; it must be assigned before the form loads, because
        /// UpdateInfo dereferences it at once.
        /// </summary>
        public PrecipitationReactorUnitOperation SimObject;
        /// <summary>
        /// False while UpdateInfo or a parameter rebuild fills controls; every handler that writes
        /// back to SimObject returns early while it is false.
        /// </summary>
        public bool Loaded;

        /// <summary>
        /// Unit system and number format, cached by UpdateInfo; every SI-to-display conversion and
        /// every parse back to SI uses them.
        /// </summary>
        private Units units;
        private string nf;

        /// <summary>
        /// Keys stored in each parameter row's Tag, so gridInput_CellValueChanged can identify a
        /// row without relying on its visible label.
        /// </summary>
        private const string P_USEIT = "UseInletT";
        private const string P_TOUT  = "OutletT";
        private const string P_USEP  = "UseInletP";
        private const string P_PFIX  = "FixedP";
        private const string P_ACT   = "ActivityModel";

        private IContainer components;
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
        private TabPage tabPagePrecipitates;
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
        private DataGridView gridPrecipitates;
        private DataGridViewTextBoxColumn colPptName;
        private DataGridViewTextBoxColumn colPptFormula;
        private DataGridViewTextBoxColumn colPptQKsp;
        private DataGridViewTextBoxColumn colPptPrecip;
        private DataGridViewTextBoxColumn colPptMol;
        private DataGridViewTextBoxColumn colPptKgh;
        private DataGridView gridOutput;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn6;
        private DataGridViewTextBoxColumn Column1;
        private RichTextBox rtbAnnotations;
        private GroupBox gbPropPack;
        private Label lblPropPack;
        private ComboBox cbPropPack;
        private Button btnConfigurePP;

        /// <summary>
        /// ShowHint sets where the window first docks, taken from the application-wide
        /// default-editor-location setting.
        /// </summary>
        public FormEditorPrecipitationReactor()
        {
            InitializeComponent();
            ShowHint = (DockState)Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Call order matters here: units and nf are set first because the Populate methods read
        /// them. Loaded is cleared before any control is filled and set again only at the end.
        /// </summary>
        public void UpdateInfo()
        {
            units = (Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            Loaded = false;
            Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;

            // Status is chosen by priority: calculated, then inactive, then error, otherwise not
            // calculated. A calculated object is therefore shown as calculated even if it also
            // carries an error message.
            if (SimObject.Calculated)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated.ToString() + ")";
                lblStatus.ForeColor = Color.Blue;
            }
            else if (!SimObject.GraphicObject.Active)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = Color.Gray;
            }
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                string msg = SimObject.ErrorMessage;
                // Long messages are cut to 50 characters plus an ellipsis; an 80-character message
                // shows its first 50 characters followed by "…".
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (msg.Length > 50 ? msg.Substring(0, 50) + "…" : msg) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            // If both a spec and an adjust are attached, the adjust's tag overwrites the spec's,
            // so only the adjust is shown.
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            PopulateConnections();
            PopulateParameters();
            PopulatePrecipitates();
            PopulateResults();
            PopulatePropPacks();
            rtbAnnotations.Text = SimObject.Annotation;

            Loaded = true;
        }

        private void PopulateConnections()
        {
            // One combo template, used for both connection grids, lists an empty entry followed by
            // every material stream tag. Choosing the empty entry sends an empty tag to the change
            // handlers.
            var comboCell = new DataGridViewComboBoxCell();
            comboCell.Items.Add("");
            comboCell.Items.AddRange(SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                .Select(x => x.GraphicObject.Tag).ToArray());
            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = comboCell;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = comboCell;

            gridFeeds.Rows.Clear();
            // The row index equals the connector's position in the connector list. The
            // CellValueChanged handlers pass e.RowIndex to the flowsheet as the port number, so
            // rows must stay in connector order.
            int ii = 0;
            foreach (var c in SimObject.GraphicObject.InputConnectors)
            {
                // Feeds show the object the stream comes from; products (below) show the object
                // the stream goes to.
                string conn = c.IsAttached ? c.AttachedConnector.AttachedFrom.Tag : "";
                gridFeeds.Rows.Add(ii, c.ConnectorName, conn);
                ii++;
            }

            gridProducts.Rows.Clear();
            ii = 0;
            foreach (var c in SimObject.GraphicObject.OutputConnectors)
            {
                string conn = c.IsAttached ? c.AttachedConnector.AttachedTo.Tag : "";
                gridProducts.Rows.Add(ii, c.ConnectorName, conn);
                ii++;
            }
        }

        /// <summary>
        /// The two Outlet rows are greyed out when the matching Use Inlet option is Yes; only their
        /// text colour changes. Values are shown in display units and formatted with nf in the
        /// invariant culture.
        /// </summary>
        private void PopulateParameters()
        {
            gridInput.Rows.Clear();

            AddComboRow(gridInput, "Use Inlet Temperature", P_USEIT,
                new[] { "Yes", "No" }, SimObject.Config.UseInletTemperature ? 0 : 1);

            var tOut = Converter.ConvertFromSI(units.temperature, SimObject.Config.OutletTemperature);
            AddTextRow(gridInput, "Outlet Temperature", P_TOUT,
                tOut.ToString(nf, CultureInfo.InvariantCulture),
                units.temperature,
                SimObject.Config.UseInletTemperature);

            AddComboRow(gridInput, "Use Inlet Pressure", P_USEP,
                new[] { "Yes", "No" }, SimObject.Config.UseInletPressure ? 0 : 1);

            var pOut = Converter.ConvertFromSI(units.pressure, SimObject.Config.FixedPressure);
            AddTextRow(gridInput, "Outlet Pressure", P_PFIX,
                pOut.ToString(nf, CultureInfo.InvariantCulture),
                units.pressure,
                SimObject.Config.UseInletPressure);

            AddComboRow(gridInput, "Activity Coefficient Model", P_ACT,
                new[] { "Ideal", "Debye-Huckel", "Davies" }, (int)SimObject.Config.ActivityModel);

            ApplyTooltips(gridInput, _tooltipParams);
        }

        /// <summary>
        /// The grid stays empty when there are no results yet. NaN entries show as a dash.
        /// </summary>
        private void PopulatePrecipitates()
        {
            gridPrecipitates.Rows.Clear();
            var results = SimObject.Results;
            if (results == null || results.PrecipitateResults == null) return;

            foreach (var pr in results.PrecipitateResults)
            {
                // Very large ratios are capped in the display: 2.5e7 shows as ">1e6", while 3.2
                // shows as "3.2".
                string qksp = double.IsNaN(pr.SupersaturationRatio)
                    ? "—"
                    : pr.SupersaturationRatio > 1e6
                        ? ">1e6"
                        : pr.SupersaturationRatio.ToString("G4");
                string mol = double.IsNaN(pr.PrecipitatedMoles)
                    ? "—"
                    : pr.PrecipitatedMoles.ToString("G4", CultureInfo.InvariantCulture);
                // PrecipitatedMass is multiplied by 3600 for the kg/h column. For example, 0.002
                // per second becomes 7.2 per hour.
                string kgh = double.IsNaN(pr.PrecipitatedMass)
                    ? "—"
                    : (pr.PrecipitatedMass * 3600.0).ToString("G4", CultureInfo.InvariantCulture);
                gridPrecipitates.Rows.Add(
                    pr.SolidName ?? "",
                    pr.Formula ?? "",
                    qksp,
                    pr.Precipitates ? "Yes" : "No",
                    mol,
                    kgh);
            }
        }

        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var results = SimObject.Results;
            // Without results a single placeholder row is shown, and tooltips are not applied.
            if (results == null)
            {
                gridOutput.Rows.Add("No results", "—", "");
                return;
            }

            Row("Outlet Liquid Temperature", Converter.ConvertFromSI(units.temperature, results.OutletLiquidTemperature), units.temperature);
            Row("Outlet Pressure", Converter.ConvertFromSI(units.pressure, results.OutletPressure), units.pressure);
            Row("Liquid Molar Flow", Converter.ConvertFromSI(units.molarflow, results.OutletLiquidMolarFlow), units.molarflow);
            Row("Solid Mass Flow", Converter.ConvertFromSI(units.massflow, results.OutletSolidMassFlow), units.massflow);

            // pH and ionic strength rows are added only when these values are not NaN, so the row
            // count can vary between runs.
            if (!double.IsNaN(results.EstimatedPH))
                gridOutput.Rows.Add("Estimated pH", results.EstimatedPH.ToString("F2", CultureInfo.InvariantCulture), "—");
            if (!double.IsNaN(results.IonicStrength))
                gridOutput.Rows.Add("Ionic Strength", results.IonicStrength.ToString("G4", CultureInfo.InvariantCulture), "mol/L");

            ApplyTooltips(gridOutput, _tooltipResults);
        }

        private void PopulatePropPacks()
        {
            // Because UpdateInfo calls this while Loaded is false, setting SelectedItem or
            // SelectedIndex here does not reach cbPropPack_SelectedIndexChanged's write-back.
            var packs = SimObject.FlowSheet.PropertyPackages.Values.Select(x => x.Tag).ToArray();
            cbPropPack.Items.Clear();
            cbPropPack.Items.AddRange(packs);
            if (SimObject.PropertyPackage != null)
                cbPropPack.SelectedItem = SimObject.PropertyPackage.Tag;
            else if (cbPropPack.Items.Count > 0)
                cbPropPack.SelectedIndex = 0;
        }

        /// <summary>
        /// Looks up the package by tag and assigns it. If no package has that tag, FirstOrDefault
        /// returns null and null is assigned.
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
        /// Opens the editing form of the package currently chosen in the combo, which may differ
        /// from SimObject.PropertyPackage. Nothing happens when the tag matches no package.
        /// </summary>
        private void btnConfigurePP_Click(object sender, EventArgs e)
        {
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            var pp = SimObject.FlowSheet.PropertyPackages.Values.FirstOrDefault(x => x.Tag == tag);
            pp?.DisplayEditingForm();
        }

        /// <summary>
        /// Matches each row's first-cell text against the dictionary keys. Row labels in the
        /// Populate methods must therefore equal these keys exactly, or the tooltip is silently
        /// omitted.
        /// </summary>
        private static void ApplyTooltips(DataGridView grid, Dictionary<string, string> tips)
        {
            foreach (DataGridViewRow row in grid.Rows)
            {
                if (row.Cells.Count == 0) continue;
                string param = row.Cells[0].Value?.ToString();
                if (param != null && tips.TryGetValue(param, out string tip))
                    row.Cells[0].ToolTipText = tip;
            }
        }

        /// <summary>
        /// Keys must match the labels passed to AddComboRow and AddTextRow in PopulateParameters.
        /// </summary>
        private static readonly Dictionary<string, string> _tooltipParams = new Dictionary<string, string>
        {
            ["Use Inlet Temperature"] = "Yes: the reaction temperature is taken from the inlet stream.\nNo: use the Outlet Temperature value specified below.",
            ["Outlet Temperature"]    = "Fixed operating temperature for the precipitation calculation, active only when 'Use Inlet Temperature' is No.",
            ["Use Inlet Pressure"]    = "Yes: outlet pressure equals the inlet stream pressure.\nNo: use the fixed Outlet Pressure specified below.",
            ["Outlet Pressure"]       = "Fixed outlet pressure, active only when 'Use Inlet Pressure' is No.",
            ["Activity Coefficient Model"] = "Thermodynamic model for ionic activity coefficients:\n" +
                                             "  • Ideal — γ = 1 for all ions.\n" +
                                             "  • Debye-Hückel — suitable for ionic strength < 0.1 mol/L.\n" +
                                             "  • Davies — extended model, suitable up to ~0.5 mol/L.",
        };

        /// <summary>
        /// Keys must match the names passed to Row and the literal labels in PopulateResults.
        /// </summary>
        private static readonly Dictionary<string, string> _tooltipResults = new Dictionary<string, string>
        {
            ["Outlet Liquid Temperature"] = "Temperature of the liquid phase outlet stream after precipitation.",
            ["Outlet Pressure"]           = "Pressure of the outlet streams.",
            ["Liquid Molar Flow"]         = "Molar flow rate of the liquid phase outlet stream.",
            ["Solid Mass Flow"]           = "Total mass flow rate of all precipitated solid phases.",
            ["Estimated pH"]              = "Estimated pH of the liquid outlet based on charge-balance equilibrium.",
            ["Ionic Strength"]            = "Ionic strength of the outlet solution (mol/L). Governs the magnitude of activity corrections.",
        };

        /// <summary>
        /// Only edits to the Connected Object column are acted on. The chosen tag is resolved to a
        /// graphic object and connected from that object to input port e.RowIndex of this unit; an
        /// unmatched tag resolves to null, which is passed on.
        /// </summary>
        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != 2) return;
            string tag = gridFeeds.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            SimObject.FlowSheet.ConnectObjects(
                SimObject.FlowSheet.SimulationObjects.Values.FirstOrDefault(x => x.GraphicObject.Tag == tag)?.GraphicObject,
                SimObject.GraphicObject, 0, e.RowIndex);
        }

        /// <summary>
        /// Mirror of the feed handler, connecting output port e.RowIndex of this unit to the chosen
        /// object's first input.
        /// </summary>
        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != 2) return;
            string tag = gridProducts.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            SimObject.FlowSheet.ConnectObjects(
                SimObject.GraphicObject,
                SimObject.FlowSheet.SimulationObjects.Values.FirstOrDefault(x => x.GraphicObject.Tag == tag)?.GraphicObject,
                e.RowIndex, 0);
        }

        /// <summary>
        /// The row's Tag, not its label, selects which config field to update, and only the Value
        /// column triggers a write.
        /// </summary>
        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.RowIndex < 0 || e.ColumnIndex != 1) return;
            var row = gridInput.Rows[e.RowIndex];
            string tag = row.Tag as string;
            string v = row.Cells[1].Value?.ToString() ?? "";

            if (tag == P_USEIT)
            {
                SimObject.Config.UseInletTemperature = v == "Yes";
                // The rebuild is posted with BeginInvoke, so rows are not cleared and re-added
                // while the grid is still raising this event. Clearing Loaded during the rebuild
                // keeps it from feeding back into this handler. The rebuild refreshes the grey
                // state of the Outlet Temperature row.
                BeginInvoke((Action)(() =>
                {
                    Loaded = false;
                    PopulateParameters();
                    Loaded = true;
                }));
                return;
            }
            if (tag == P_TOUT)
            {
                // Parses with the invariant culture, then converts from display units to SI. Text
                // that fails to parse leaves the stored value unchanged.
                if (double.TryParse(v, NumberStyles.Any, CultureInfo.InvariantCulture, out var d))
                    SimObject.Config.OutletTemperature = Converter.ConvertToSI(units.temperature, d);
            }
            else if (tag == P_USEP)
            {
                SimObject.Config.UseInletPressure = v == "Yes";
                BeginInvoke((Action)(() =>
                {
                    Loaded = false;
                    PopulateParameters();
                    Loaded = true;
                }));
            }
            else if (tag == P_PFIX)
            {
                if (double.TryParse(v, NumberStyles.Any, CultureInfo.InvariantCulture, out var d))
                    SimObject.Config.FixedPressure = Converter.ConvertToSI(units.pressure, d);
            }
            else if (tag == P_ACT)
            {
                // The option order here must match the list in PopulateParameters and the enum's
                // numeric order, because the array index is cast directly to the enum.
                int idx = Array.IndexOf(new[] { "Ideal", "Debye-Huckel", "Davies" }, v);
                SimObject.Config.ActivityModel = (ActivityCoefficientModel)idx;
            }
        }

        /// <summary>
        /// Commits combo edits as soon as a selection is made, so CellValueChanged fires on
        /// selection rather than when the cell loses focus. Text cells are left to commit normally.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var dgv = (DataGridView)sender;
            if (dgv.IsCurrentCellDirty && dgv.CurrentCell is DataGridViewComboBoxCell)
                dgv.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Cancelling suppresses the grid's default error dialog, for example when a cell value is
        /// not among its combo items.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) => e.Cancel = true;

        /// <summary>
        /// Writes each keystroke to the object's tag, except while the form is being populated.
        /// </summary>
        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            if (!Loaded) return;
            SimObject.GraphicObject.Tag = lblTag.Text;
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e) { }

        private void rtbAnnotations_TextChanged(object sender, EventArgs e)
        {
            if (Loaded) SimObject.Annotation = rtbAnnotations.Text;
        }

        /// <summary>
        /// Disposes the component container, which owns the tooltip, before the base form releases
        /// its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the whole control tree in code, placing the info group at the top, the tab
        /// control in the middle and the property-package group at the bottom. It also wires every
        /// event handler. Layout is suspended and each grid is put in BeginInit first; all are
        /// resumed or ended at the close, so that sizing and anchoring are applied once.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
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
            tabPagePrecipitates = new TabPage();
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
            gridPrecipitates = new DataGridView();
            colPptName = new DataGridViewTextBoxColumn();
            colPptFormula = new DataGridViewTextBoxColumn();
            colPptQKsp = new DataGridViewTextBoxColumn();
            colPptPrecip = new DataGridViewTextBoxColumn();
            colPptMol = new DataGridViewTextBoxColumn();
            colPptKgh = new DataGridViewTextBoxColumn();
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
            tabPagePrecipitates.SuspendLayout();
            tabPageResults.SuspendLayout();
            tabPage3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)gridFeeds).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridProducts).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridInput).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridPrecipitates).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridOutput).BeginInit();
            SuspendLayout();

            // GroupBox5 — General Info
            GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            GroupBox5.Controls.AddRange(new Control[] { lblTag, lblConnectedTo, lblStatus, Label13, Label12, Label11 });
            GroupBox5.Location = new Point(10, 6);
            GroupBox5.Size = new Size(460, 98);
            GroupBox5.TabStop = false;
            GroupBox5.Text = "General Info";

            lblTag.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblTag.Location = new Point(133, 19);
            lblTag.Size = new Size(320, 20);
            lblTag.TextChanged += lblTag_TextChanged;
            lblTag.KeyUp += lblTag_KeyUp;

            lblStatus.AutoSize = true;
            lblStatus.Location = new Point(133, 47);
            lblStatus.Text = "–";

            lblConnectedTo.AutoSize = true;
            lblConnectedTo.Location = new Point(133, 72);
            lblConnectedTo.Text = "–";

            Label11.AutoSize = true;
            Label11.Location = new Point(9, 22);
            Label11.Text = "Object";
            Label12.AutoSize = true;
            Label12.Location = new Point(9, 47);
            Label12.Text = "Status";
            Label13.AutoSize = true;
            Label13.Location = new Point(9, 72);
            Label13.Text = "Linked to";

            // tabControl1
            tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            tabControl1.Location = new Point(10, 110);
            tabControl1.Size = new Size(460, 390);
            tabControl1.Controls.AddRange(new TabPage[] { tabPage1, tabPageParams, tabPagePrecipitates, tabPageResults, tabPage3 });

            // Tab 1 — Connections
            tabPage1.Text = "Connections";
            tabPage1.Controls.Add(TabControl2);
            TabControl2.Dock = DockStyle.Fill;
            TabControl2.Controls.AddRange(new TabPage[] { TabPage4, TabPage5 });

            TabPage4.Text = "Feeds";
            TabPage4.Controls.Add(gridFeeds);
            ConfigureConnGrid(gridFeeds);
            gridFeeds.Columns.AddRange(new DataGridViewColumn[] { Column2, c1, c2 });
            Column2.HeaderText = "#";        Column2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; Column2.FillWeight = 10; Column2.ReadOnly = true;
            c1.HeaderText = "Port";          c1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; c1.FillWeight = 40; c1.ReadOnly = true;
            c2.HeaderText = "Connected Object"; c2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; c2.FillWeight = 50;
            gridFeeds.CellValueChanged += gridFeeds_CellValueChanged;
            gridFeeds.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridFeeds.DataError += gridAny_DataError;

            TabPage5.Text = "Products";
            TabPage5.Controls.Add(gridProducts);
            ConfigureConnGrid(gridProducts);
            gridProducts.Columns.AddRange(new DataGridViewColumn[] { Column3, DataGridViewTextBoxColumn1, DataGridViewComboBoxColumn1 });
            Column3.HeaderText = "#";        Column3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; Column3.FillWeight = 10; Column3.ReadOnly = true;
            DataGridViewTextBoxColumn1.HeaderText = "Port"; DataGridViewTextBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewTextBoxColumn1.FillWeight = 40; DataGridViewTextBoxColumn1.ReadOnly = true;
            DataGridViewComboBoxColumn1.HeaderText = "Connected Object"; DataGridViewComboBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewComboBoxColumn1.FillWeight = 50;
            gridProducts.CellValueChanged += gridProducts_CellValueChanged;
            gridProducts.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridProducts.DataError += gridAny_DataError;

            // Tab 2 — Parameters
            tabPageParams.Text = "Parameters";
            tabPageParams.Controls.Add(gridInput);
            ConfigureParamGrid(gridInput);
            gridInput.Columns.AddRange(new DataGridViewColumn[] { DataGridViewTextBoxColumn3, DataGridViewTextBoxColumn4, DataGridViewTextBoxColumn5 });
            DataGridViewTextBoxColumn3.HeaderText = "Parameter"; DataGridViewTextBoxColumn3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewTextBoxColumn3.FillWeight = 50; DataGridViewTextBoxColumn3.ReadOnly = true;
            DataGridViewTextBoxColumn4.HeaderText = "Value";     DataGridViewTextBoxColumn4.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewTextBoxColumn4.FillWeight = 25;
            DataGridViewTextBoxColumn5.HeaderText = "Unit";      DataGridViewTextBoxColumn5.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewTextBoxColumn5.FillWeight = 25; DataGridViewTextBoxColumn5.ReadOnly = true;
            gridInput.CellValueChanged += gridInput_CellValueChanged;
            gridInput.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridInput.DataError += gridAny_DataError;

            // Tab 3 — Precipitates
            tabPagePrecipitates.Text = "Precipitates";
            tabPagePrecipitates.Controls.Add(gridPrecipitates);
            ConfigureParamGrid(gridPrecipitates);
            gridPrecipitates.ReadOnly = true;
            gridPrecipitates.Columns.AddRange(new DataGridViewColumn[] {
                colPptName, colPptFormula, colPptQKsp, colPptPrecip, colPptMol, colPptKgh });
            colPptName.HeaderText    = "Solid Name";  colPptName.AutoSizeMode    = DataGridViewAutoSizeColumnMode.Fill; colPptName.FillWeight    = 25;
            colPptFormula.HeaderText = "Formula";     colPptFormula.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; colPptFormula.FillWeight = 10;
            colPptQKsp.HeaderText    = "Q/Ksp";       colPptQKsp.AutoSizeMode    = DataGridViewAutoSizeColumnMode.Fill; colPptQKsp.FillWeight    = 15;
            colPptPrecip.HeaderText  = "Precipitates?"; colPptPrecip.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; colPptPrecip.FillWeight  = 15;
            colPptMol.HeaderText     = "mol/s";       colPptMol.AutoSizeMode     = DataGridViewAutoSizeColumnMode.Fill; colPptMol.FillWeight     = 17;
            colPptKgh.HeaderText     = "kg/h";        colPptKgh.AutoSizeMode     = DataGridViewAutoSizeColumnMode.Fill; colPptKgh.FillWeight     = 18;
            gridPrecipitates.DataError += gridAny_DataError;

            // Tab 4 — Results
            tabPageResults.Text = "Results";
            tabPageResults.Controls.Add(gridOutput);
            ConfigureParamGrid(gridOutput);
            gridOutput.ReadOnly = true;
            gridOutput.Columns.AddRange(new DataGridViewColumn[] { dataGridViewTextBoxColumn2, dataGridViewTextBoxColumn6, Column1 });
            dataGridViewTextBoxColumn2.HeaderText = "Property"; dataGridViewTextBoxColumn2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; dataGridViewTextBoxColumn2.FillWeight = 50; dataGridViewTextBoxColumn2.ReadOnly = true;
            dataGridViewTextBoxColumn6.HeaderText = "Value";    dataGridViewTextBoxColumn6.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; dataGridViewTextBoxColumn6.FillWeight = 25;
            Column1.HeaderText = "Unit";           Column1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; Column1.FillWeight = 25; Column1.ReadOnly = true;

            // Tab 5 — Annotations
            tabPage3.Text = "Annotations";
            rtbAnnotations.Dock = DockStyle.Fill;
            rtbAnnotations.TextChanged += rtbAnnotations_TextChanged;
            tabPage3.Controls.Add(rtbAnnotations);

            // gbPropPack
            gbPropPack.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gbPropPack.Controls.AddRange(new Control[] { btnConfigurePP, cbPropPack, lblPropPack });
            gbPropPack.Location = new Point(10, 506);
            gbPropPack.Size = new Size(460, 54);
            gbPropPack.TabStop = false;
            gbPropPack.Text = "Property Package";

            lblPropPack.AutoSize = true;
            lblPropPack.Location = new Point(9, 20);
            lblPropPack.Text = "Property Package";
            cbPropPack.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            cbPropPack.DropDownStyle = ComboBoxStyle.DropDownList;
            cbPropPack.FormattingEnabled = true;
            cbPropPack.Location = new Point(120, 17);
            cbPropPack.Size = new Size(215, 21);
            cbPropPack.SelectedIndexChanged += cbPropPack_SelectedIndexChanged;
            btnConfigurePP.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnConfigurePP.Location = new Point(341, 15);
            btnConfigurePP.Size = new Size(110, 25);
            btnConfigurePP.Text = "Configure...";
            btnConfigurePP.Click += btnConfigurePP_Click;

            // Form
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(480, 570);
            Controls.Add(tabControl1);
            Controls.Add(gbPropPack);
            Controls.Add(GroupBox5);
            DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight;
            Text = "Precipitation Reactor";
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
            tabPagePrecipitates.ResumeLayout(false);
            tabPageResults.ResumeLayout(false);
            tabPage3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)gridFeeds).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridProducts).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridInput).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridPrecipitates).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridOutput).EndInit();
            ResumeLayout(false);
        }

        /// <summary>
        /// Shared settings for the feed and product grids: fill the tab, fixed rows, no row
        /// headers, and columns sized by their fill weights.
        /// </summary>
        private static void ConfigureConnGrid(DataGridView g)
        {
            g.Dock = DockStyle.Fill;
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.AllowUserToResizeRows = false;
            g.RowHeadersVisible = false;
            g.SelectionMode = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor = SystemColors.Window;
            g.BorderStyle = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
        }

        /// <summary>
        /// Same settings as ConfigureConnGrid, plus a fixed 22-pixel row height for the parameter,
        /// precipitate and result grids.
        /// </summary>
        private static void ConfigureParamGrid(DataGridView g)
        {
            g.Dock = DockStyle.Fill;
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.AllowUserToResizeRows = false;
            g.RowHeadersVisible = false;
            g.SelectionMode = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor = SystemColors.Window;
            g.BorderStyle = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.RowTemplate.Height = 22;
        }

        /// <summary>
        /// Adds a label/value/unit row and tags it with its key. readOnly only greys the text; it
        /// does not block editing.
        /// </summary>
        private static void AddTextRow(DataGridView g, string label, string tag, string val, string unit, bool readOnly = false)
        {
            int i = g.Rows.Add(label, val, unit);
            g.Rows[i].Tag = tag;
            if (readOnly)
                g.Rows[i].DefaultCellStyle.ForeColor = Color.Gray;
        }

        /// <summary>
        /// The selected index is clamped into range before use: with three options, sel 5 gives
        /// index 2 and sel -1 gives index 0. The row is first added as text, then its value cell is
        /// replaced with a combo cell holding the options.
        /// </summary>
        private static void AddComboRow(DataGridView g, string label, string tag, string[] options, int sel)
        {
            int i = g.Rows.Add(label, options[Math.Max(0, Math.Min(sel, options.Length - 1))], "");
            g.Rows[i].Tag = tag;
            var cell = new DataGridViewComboBoxCell();
            cell.Items.AddRange(options);
            cell.Value = options[Math.Max(0, Math.Min(sel, options.Length - 1))];
            g.Rows[i].Cells[1] = cell;
        }

        /// <summary>
        /// Appends one result row, showing a dash for NaN and otherwise the value formatted with nf
        /// in the invariant culture.
        /// </summary>
        private void Row(string name, double val, string unit)
        {
            gridOutput.Rows.Add(name,
                double.IsNaN(val) ? "—" : val.ToString(nf, CultureInfo.InvariantCulture),
                unit);
        }
    }
}
