/*
 * A dockable WinForms editor that shows a neutralization reactor unit operation and writes the
 * user's edits back to it. UpdateInfo reads the unit system and number format from the flowsheet
 * options. It then fills the status labels, the Connections, Parameters and Results grids, the
 * property package list and the annotation box. The Loaded flag is false while this code fills
 * controls, so the change handlers only write to SimObject or reconnect streams when the user
 * edits something. SimObject must be assigned before the form loads, because Form_Load calls
 * UpdateInfo, which dereferences it at once.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.UnitOperations.ElectrolyteOps;

namespace WELNOLIO.UnitOperations.ElectrolyteOps.Editors
{
    public class FormEditorNeutralizationReactor : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>Parameter row tags</summary>
        private const string P_THERMAL  = "ThermalMode";
        /// <summary>
        /// These tags are stored in each parameter row's Tag by AddTextRow and AddComboRow, and
        /// gridInput_CellValueChanged switches on them. Dispatch therefore does not depend on the
        /// visible label text.
        /// </summary>
        private const string P_TOUT     = "OutletT";
        private const string P_USEP     = "UseInletP";
        private const string P_PFIX     = "FixedP";
        private const string P_NINLETS  = "NumInlets";

        // Tooltip dictionaries

        private static readonly Dictionary<string, string> _tooltipParams = new Dictionary<string, string>
        {
            ["Thermal Mode"] =
                "How the reactor handles heat:\n" +
                "  • Use Inlet Temperature — outlet T equals the mixed feed temperature.\n" +
                "  • Isothermal — outlet T is fixed to the value below.\n" +
                "  • Adiabatic — heat is conserved (no external duty).",

            ["Outlet Temperature"] =
                "Target outlet temperature, active only when Thermal Mode is Isothermal.",

            ["Use Inlet Pressure"] =
                "Yes: outlet pressure equals the inlet stream pressure.\n" +
                "No: use the fixed Outlet Pressure specified below.",

            ["Outlet Pressure"] =
                "Fixed outlet pressure, active only when 'Use Inlet Pressure' is No.",

            ["Number of Inlets"] =
                "Number of feed (liquid reagent) streams entering the reactor. " +
                "Make sure the same number of inlet connectors are actually connected.",
        };

        /// <summary>
        /// Keys must equal the column-0 label text exactly, because ApplyTooltips looks rows up by
        /// that text. A label with no key simply gets no tooltip.
        /// </summary>
        private static readonly Dictionary<string, string> _tooltipResults = new Dictionary<string, string>
        {
            ["Outlet Temperature"]   = "Calculated temperature of the mixed outlet stream.",
            ["Outlet Pressure"]      = "Calculated outlet pressure.",
            ["Outlet Molar Flow"]    = "Total molar flow rate of the outlet stream.",
            ["Outlet Mass Flow"]     = "Total mass flow rate of the outlet stream.",
            ["Estimated pH"]         = "Estimated pH of the outlet liquid based on charge-balance equilibrium.",
            ["Net Charge Excess"]    = "Residual charge in meq/L. Near zero indicates a well-balanced solution.",
            ["Heat Duty"]            = "Heat added (positive) or removed (negative) to satisfy the thermal specification.",
            ["Active Inlets"]        = "Number of inlet connectors actually connected and contributing to the calculation.",
        };

        // ── Constructor

        public FormEditorNeutralizationReactor()
        {
            // InitializeComponent builds the controls and attaches every handler before any data
            // is filled in, which is why the handlers check Loaded.
            InitializeComponent();
            // The global default edit-form location is cast straight to a DockState, so the
            // setting's numeric values must line up with that enum.
            this.ShowHint = (WeifenLuo.WinFormsUI.Docking.DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        // ── Load / Update

        private void Form_Load(object sender, EventArgs e)
        {
            // The grids are filled first and the default font is changed afterwards.
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// UpdateInfo can be called again to refresh the whole editor. It clears Loaded first, so
        /// that setting lblTag.Text, rtbAnnotations.Text and the property package selection does
        /// not write back into SimObject.
        /// </summary>
        public void UpdateInfo()
        {
            // units and nf are cached here and used by every Populate method. The parameter
            // handler also uses them when converting typed values back to SI.
            units  = SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem as WELNOLIO.SharedClasses.SystemsOfUnits.Units;
            nf     = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;

            // Status
            if (SimObject.Calculated)
            {
                // Status checks run in a fixed order, so a calculated object shows Calculated even
                // if it is also inactive or has an error message.
                lblStatus.Text      = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated.ToString() + ")";
                lblStatus.ForeColor = Color.Blue;
            }
            else if (!SimObject.GraphicObject.Active)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = Color.Gray;
            }
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                var msg = SimObject.ErrorMessage;
                // Long errors are cut to 50 characters plus an ellipsis, so an 80-character
                // message shows its first 50 characters and then "…".
                lblStatus.Text      = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (msg.Length > 50 ? msg.Substring(0, 50) + "…" : msg) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            // Linked to
            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            // When both a spec and an adjust are attached, the adjust's tag is shown, because it
            // is assigned second.
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // Populate grids
            PopulateConnections();
            // These calls must come after units and nf are set, since each one formats or converts
            // values with them.
            PopulateParameters();
            PopulateResults();
            PopulatePropPacks();

            // Annotation
            rtbAnnotations.Text = SimObject.Annotation;

            // Loaded is set back to true only after every control holds its final value.
            Loaded = true;
        }

        // ── Grid population 

        private void PopulateConnections()
        {
            // Build combobox list of all streams in flowsheet
            var cbCell = new DataGridViewComboBoxCell();
            // The empty first item lets a port appear unconnected. The remaining items are the
            // tags of material streams only.
            cbCell.Items.Add("");
            cbCell.Items.AddRange(SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == WELNOLIO.Interfaces.Enums.GraphicObjects.ObjectType.MaterialStream)
                .Select(x => x.GraphicObject.Tag)
                .ToArray());

            // Feed grid
            var feedCol = (DataGridViewComboBoxColumn)gridFeeds.Columns[2];
            // Each grid row copies this template. If a connected object's tag is not in the list,
            // the grid raises DataError, which gridAny_DataError cancels.
            feedCol.CellTemplate = cbCell;
            gridFeeds.Rows.Clear();
            int idx = 0;
            // Row index equals connector index. The CellValueChanged handlers pass e.RowIndex
            // straight to ConnectObjects as the port number.
            foreach (var ic in SimObject.GraphicObject.InputConnectors)
            {
                // Feed rows show the object the connector comes from, and product rows show the
                // object it goes to.
                string tag = ic.IsAttached ? ic.AttachedConnector.AttachedFrom.Tag : "";
                gridFeeds.Rows.Add(idx, ic.ConnectorName, tag);
                idx++;
            }

            // product grid
            var prodCol = (DataGridViewComboBoxColumn)gridProducts.Columns[2];
            prodCol.CellTemplate = cbCell;
            gridProducts.Rows.Clear();
            idx = 0;
            foreach (var oc in SimObject.GraphicObject.OutputConnectors)
            {
                string tag = oc.IsAttached ? oc.AttachedConnector.AttachedTo.Tag : "";
                gridProducts.Rows.Add(idx, oc.ConnectorName, tag);
                idx++;
            }
        }

        /// <summary>
        /// This method rebuilds every parameter row from SimObject.Config. The input handler also
        /// calls it again, through BeginInvoke, whenever thermal mode or the pressure choice
        /// changes.
        /// </summary>
        private void PopulateParameters()
        {
            gridInput.Rows.Clear();

            // Thermal mode combobox
            AddComboRow(gridInput, "Thermal Mode", P_THERMAL,
                new string[] { "Use Inlet Temperature", "Isothermal", "Adiabatic" },
                (int)SimObject.Config.ThermalMode);

            // Outlet T — editable text
            var tempOut = Converter.ConvertFromSI(units.temperature, SimObject.Config.OutletTemperature);
            // The readOnly flag only greys the text. For example, in Adiabatic mode this row turns
            // gray but stays editable, and a typed value is still stored.
            AddTextRow(gridInput, "Outlet Temperature", P_TOUT,
                tempOut.ToString(nf, CultureInfo.InvariantCulture),
                units.temperature,
                readOnly: SimObject.Config.ThermalMode.Equals(NeutralizationThermalMode.Isothermal) == false);

            // Use inlet P
            AddComboRow(gridInput, "Use Inlet Pressure", P_USEP,
                new string[] { "Yes", "No" },
                SimObject.Config.UseInletPressure ? 0 : 1);

            // Fixed P — editable text
            var pFix = Converter.ConvertFromSI(units.pressure, SimObject.Config.FixedPressure);
            // This row is grayed when the inlet pressure is used, following the same rule as
            // Outlet Temperature.
            AddTextRow(gridInput, "Outlet Pressure", P_PFIX,
                pFix.ToString(nf, CultureInfo.InvariantCulture),
                units.pressure,
                readOnly: SimObject.Config.UseInletPressure);

            // Number of inlets combobox (2–6)
            AddComboRow(gridInput, "Number of Inlets", P_NINLETS,
                new string[] { "2", "3", "4", "5", "6" },
                SimObject.Config.NumberOfInlets - 2);

            // Tooltips are applied only after all rows exist, because ApplyTooltips walks the rows
            // currently in the grid.
            ApplyTooltips(gridInput, _tooltipParams);
        }

        /// <summary>
        /// Values are converted from SI into the selected unit system and formatted with nf.
        /// </summary>
        private void PopulateResults()
        {
            gridOutput.Rows.Clear();

            var res = SimObject.Results;
            // Without results, only one placeholder row is shown and no tooltips are applied.
            if (res == null)
            {
                gridOutput.Rows.Add("No results", "—", "");
                return;
            }

            // Row shows a NaN value as a dash instead of formatting it.
            Row("Outlet Temperature",  Converter.ConvertFromSI(units.temperature,   res.OutletTemperature), units.temperature);
            Row("Outlet Pressure",     Converter.ConvertFromSI(units.pressure,      res.OutletPressure),    units.pressure);
            Row("Outlet Molar Flow",   Converter.ConvertFromSI(units.molarflow,     res.OutletMolarFlow),   units.molarflow);
            Row("Outlet Mass Flow",    Converter.ConvertFromSI(units.massflow,      res.OutletMassFlow),    units.massflow);

            // pH and charge excess bypass unit conversion and appear only when they are not NaN.
            // For example, a pH of 7 is shown as "7.00".
            if (!double.IsNaN(res.EstimatedPH))
                gridOutput.Rows.Add("Estimated pH", res.EstimatedPH.ToString("F2"), "—");

            if (!double.IsNaN(res.NetChargeExcess))
                gridOutput.Rows.Add("Net Charge Excess", res.NetChargeExcess.ToString("G4"), "meq/L");

            // HeatDuty is divided by 1000 before conversion, so a stored 2500 reaches
            // ConvertFromSI as 2.5.
            if (!double.IsNaN(res.HeatDuty))
                Row("Heat Duty", Converter.ConvertFromSI(units.heatflow, res.HeatDuty / 1000.0), units.heatflow);

            // Active Inlets is always listed whenever results exist.
            gridOutput.Rows.Add("Active Inlets", res.ActiveInlets.ToString(), "—");

            ApplyTooltips(gridOutput, _tooltipResults);

            // This local function captures nf from the enclosing method and uses the invariant
            // culture, so decimals always use a dot.
            void Row(string name, double val, string unit) =>
                gridOutput.Rows.Add(name,
                    double.IsNaN(val) ? "—" : val.ToString(nf, CultureInfo.InvariantCulture),
                    unit);
        }

        /// <summary>
        /// This runs while Loaded is false, so choosing a selection here never reassigns
        /// SimObject.PropertyPackage.
        /// </summary>
        private void PopulatePropPacks()
        {
            var tags = SimObject.FlowSheet.PropertyPackages.Values.Select(x => x.Tag).ToArray();
            cbPropPack.Items.Clear();
            cbPropPack.Items.AddRange(tags);

            // If the object has no package, the first listed package is only displayed.
            // SimObject.PropertyPackage stays null until the user picks one.
            if (SimObject.PropertyPackage != null)
                cbPropPack.SelectedItem = SimObject.PropertyPackage.Tag;
            else if (cbPropPack.Items.Count > 0)
                cbPropPack.SelectedIndex = 0;
        }

        // PP changed 

        private void cbPropPack_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Without this guard, filling the combo in PopulatePropPacks would overwrite the
            // object's package.
            if (!Loaded) return;
            var tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            // Packages are matched by tag. If several share a tag, the first one found is used,
            // and no match sets null.
            SimObject.PropertyPackage = SimObject.FlowSheet.PropertyPackages.Values
                .FirstOrDefault(x => x.Tag == tag);
        }

        /// <summary>
        /// This handler does not check Loaded. It opens the editor of whichever package is
        /// selected, and does nothing if there is no selection or no match.
        /// </summary>
        private void btnConfigurePP_Click(object sender, EventArgs e)
        {
            var tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            var pp = SimObject.FlowSheet.PropertyPackages.Values.FirstOrDefault(x => x.Tag == tag);
            pp?.DisplayEditingForm();
        }

        // Tooltip helpers

        private static void ApplyTooltips(DataGridView grid, Dictionary<string, string> tips)
        {
            // A row's label in column 0 is the lookup key. Rows with an empty first cell or a null
            // value are skipped.
            foreach (DataGridViewRow row in grid.Rows)
            {
                if (row.Cells.Count == 0) continue;
                var label = row.Cells[0].Value?.ToString();
                if (label != null && tips.TryGetValue(label, out var tip))
                    row.Cells[0].ToolTipText = tip;
            }
        }

        // Grid helpers

        private static void AddTextRow(DataGridView g, string label, string tag, string val, string unit, bool readOnly = false)
        {
            // The row Tag carries the parameter constant that the input handler dispatches on.
            int i = g.Rows.Add(label, val, unit);
            g.Rows[i].Tag = tag;
            if (readOnly) g.Rows[i].DefaultCellStyle.ForeColor = Color.Gray;
        }

        private static void AddComboRow(DataGridView g, string label, string tag, string[] options, int sel)
        {
            // sel is clamped into the options range, so -1 gives the first item and 5 with three
            // options gives the last. For example, NumberOfInlets 8 maps to index 6, which becomes
            // "6".
            int i = g.Rows.Add(label, options[Math.Max(0, Math.Min(sel, options.Length - 1))], "");
            g.Rows[i].Tag = tag;
            var cell = new DataGridViewComboBoxCell();
            cell.Items.AddRange(options);
            cell.Value = options[Math.Max(0, Math.Min(sel, options.Length - 1))];
            // The value column is a text column, so each combo row swaps in its own combo cell,
            // already holding the selected value.
            g.Rows[i].Cells[1] = cell;
        }

        // ── Cell value changed — all grids

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only edits in the Connected Object column (index 2) reconnect anything.
            if (!Loaded || e.RowIndex < 0) return;
            if (e.ColumnIndex != 2) return;
            string tag = gridFeeds.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            // The stream is looked up by the chosen tag and is null when nothing matches. It is
            // passed as the source, and this unit's port is given by the row index.
            SimObject.FlowSheet.ConnectObjects(
                SimObject.FlowSheet.SimulationObjects.Values.FirstOrDefault(x => x.GraphicObject.Tag == tag)?.GraphicObject,
                SimObject.GraphicObject, 0, e.RowIndex);
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.RowIndex < 0) return;
            if (e.ColumnIndex != 2) return;
            string tag = gridProducts.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            // This mirrors the feeds case: the unit is the source, using the row index as its
            // output port, and the chosen stream is the target.
            SimObject.FlowSheet.ConnectObjects(
                SimObject.GraphicObject,
                SimObject.FlowSheet.SimulationObjects.Values.FirstOrDefault(x => x.GraphicObject.Tag == tag)?.GraphicObject,
                e.RowIndex, 0);
        }

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.RowIndex < 0) return;
            // Only the Value column (index 1) holds editable parameters.
            if (e.ColumnIndex != 1) return;

            var row   = gridInput.Rows[e.RowIndex];
            string tag = row.Tag as string;
            string val = row.Cells[1].Value?.ToString() ?? "";

            switch (tag)
            {
                case P_THERMAL:
                    // The position in this array must follow the enum's numeric order, because
                    // PopulateParameters selects the item by casting ThermalMode to an int.
                    SimObject.Config.ThermalMode = (NeutralizationThermalMode)Array.IndexOf(
                        new[] { "Use Inlet Temperature", "Isothermal", "Adiabatic" }, val);
                    // The rebuild is deferred until the grid has finished handling this edit, so
                    // its rows are not cleared mid-event. Loaded is dropped during the rebuild so
                    // the new rows do not re-enter this handler.
                    BeginInvoke((Action)(() => { Loaded = false; PopulateParameters(); Loaded = true; }));
                    break;

                case P_TOUT:
                    // Text that cannot be parsed leaves the stored temperature unchanged. A parsed
                    // value is converted back to SI before it is stored.
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double tv))
                        SimObject.Config.OutletTemperature = Converter.ConvertToSI(units.temperature, tv);
                    break;

                case P_USEP:
                    // Only the exact text "Yes" means true, and every other value sets a fixed
                    // outlet pressure.
                    SimObject.Config.UseInletPressure = val == "Yes";
                    BeginInvoke((Action)(() => { Loaded = false; PopulateParameters(); Loaded = true; }));
                    break;

                case P_PFIX:
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.InvariantCulture, out double pv))
                        SimObject.Config.FixedPressure = Converter.ConvertToSI(units.pressure, pv);
                    break;

                case P_NINLETS:
                    // Choices are "2" to "6". The value is parsed with the current culture, which
                    // is enough for plain digits.
                    if (int.TryParse(val, out int n))
                    {
                        SimObject.Config.NumberOfInlets = n;
                        // The unit's feed ports follow the new count, and the Connections tab shows them.
                        SimObject.CreateConnectors();
                        // Only the Connections grid is rebuilt. Loaded is cleared around it so
                        // that refilling the combo cells does not call ConnectObjects.
                        Loaded = false; PopulateConnections(); Loaded = true;
                    }
                    break;
            }
        }

        /// <summary>
        /// Committing a combo edit at once fires CellValueChanged as soon as an item is picked.
        /// Text cells still wait until editing ends.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Cancelling the error stops the grid from reporting values missing from a combo list,
            // such as a linked non-stream object's tag.
            e.Cancel = true;
        }

        // ── Tag / annotation ──────────────────────────────────────────────────

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // The tag is renamed on every keystroke once loading has finished.
            if (Loaded) SimObject.GraphicObject.Tag = lblTag.Text;
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
        }

        private void rtbAnnotations_TextChanged(object sender, EventArgs e)
        {
            // Annotation text is copied on every change, but only after UpdateInfo has filled the
            // box.
            if (Loaded) SimObject.Annotation = rtbAnnotations.Text;
        }

        // ── Designer-generated ────────────────────────────────────────────────

        protected override void Dispose(bool disposing)
        {
            // components owns the ToolTip created in InitializeComponent, so it is disposed here
            // together with the form.
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Each grid gets three columns here. Handlers for editing, immediate combo commit and
        /// error suppression are attached to the feeds, products and parameters grids, while the
        /// results grid is made read-only.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            GroupBox5              = new GroupBox();
            lblTag                 = new TextBox();
            lblStatus              = new Label();
            lblConnectedTo         = new Label();
            Label11                = new Label();
            Label12                = new Label();
            Label13                = new Label();
            ToolTipChangeTag       = new ToolTip(components);
            gbPropPack             = new GroupBox();
            lblPropPack            = new Label();
            cbPropPack             = new ComboBox();
            btnConfigurePP         = new Button();
            tabControl1            = new TabControl();
            tabPage1               = new TabPage();
            tabPageParams          = new TabPage();
            tabPageResults         = new TabPage();
            tabPage3               = new TabPage();
            TabControl2            = new TabControl();
            TabPage4               = new TabPage();
            TabPage5               = new TabPage();
            gridFeeds              = new DataGridView();
            Column2                = new DataGridViewTextBoxColumn();
            c1                     = new DataGridViewTextBoxColumn();
            c2                     = new DataGridViewComboBoxColumn();
            gridProducts           = new DataGridView();
            Column3                = new DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
            DataGridViewComboBoxColumn1 = new DataGridViewComboBoxColumn();
            gridInput              = new DataGridView();
            DataGridViewTextBoxColumn3 = new DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn4 = new DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn5 = new DataGridViewTextBoxColumn();
            gridOutput             = new DataGridView();
            dataGridViewTextBoxColumn2 = new DataGridViewTextBoxColumn();
            dataGridViewTextBoxColumn6 = new DataGridViewTextBoxColumn();
            Column1                = new DataGridViewTextBoxColumn();
            rtbAnnotations         = new RichTextBox();
            gbPropPack.SuspendLayout();
            GroupBox5.SuspendLayout();
            tabControl1.SuspendLayout();
            tabPage1.SuspendLayout();
            TabControl2.SuspendLayout();
            TabPage4.SuspendLayout();
            TabPage5.SuspendLayout();
            tabPageParams.SuspendLayout();
            tabPageResults.SuspendLayout();
            tabPage3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)gridFeeds).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridProducts).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridInput).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridOutput).BeginInit();
            SuspendLayout();

            // GroupBox5
            GroupBox5.Anchor   = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            GroupBox5.Controls.AddRange(new Control[] { lblTag, lblConnectedTo, lblStatus, Label13, Label12, Label11 });
            GroupBox5.Location = new Point(10, 6);
            GroupBox5.TabStop  = false;
            GroupBox5.Text     = "General Info";
            GroupBox5.Size     = new Size(460, 98);

            lblTag.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblTag.Location = new Point(133, 19);
            lblTag.Size = new Size(320, 20);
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

            // ── TabControl1
            tabControl1.Anchor   = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            tabControl1.Location = new Point(10, 110);
            tabControl1.Controls.AddRange(new TabPage[] { tabPage1, tabPageParams, tabPageResults, tabPage3 });
            tabControl1.Size     = new Size(460, 390);

            // ── tabPage1 — Connections
            tabPage1.Controls.Add(TabControl2);
            tabPage1.Text = "Connections";

            // inner tab browser
            TabControl2.Controls.AddRange(new TabPage[] { TabPage4, TabPage5 });
            TabControl2.Dock = DockStyle.Fill;

            // Feeds inner tab
            TabPage4.Controls.Add(gridFeeds);
            TabPage4.Text = "Feeds";
            ConfigureConnGrid(gridFeeds);
            gridFeeds.Columns.AddRange(new DataGridViewColumn[] { Column2, c1, c2 });
            Column2.HeaderText = "#"; Column2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; Column2.FillWeight = 10; Column2.ReadOnly = true;
            c1.HeaderText      = "Port"; c1.AutoSizeMode   = DataGridViewAutoSizeColumnMode.Fill; c1.FillWeight = 40; c1.ReadOnly = true;
            c2.HeaderText      = "Connected Object"; c2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; c2.FillWeight = 50;
            gridFeeds.CellValueChanged                 += gridFeeds_CellValueChanged;
            gridFeeds.CurrentCellDirtyStateChanged     += gridAny_CurrentCellDirtyStateChanged;
            gridFeeds.DataError                        += gridAny_DataError;

            // Products inner tab
            TabPage5.Controls.Add(gridProducts);
            TabPage5.Text = "Products";
            ConfigureConnGrid(gridProducts);
            gridProducts.Columns.AddRange(new DataGridViewColumn[] { Column3, DataGridViewTextBoxColumn1, DataGridViewComboBoxColumn1 });
            Column3.HeaderText              = "#"; Column3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; Column3.FillWeight = 10; Column3.ReadOnly = true;
            DataGridViewTextBoxColumn1.HeaderText = "Port"; DataGridViewTextBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewTextBoxColumn1.FillWeight = 40; DataGridViewTextBoxColumn1.ReadOnly = true;
            DataGridViewComboBoxColumn1.HeaderText = "Connected Object"; DataGridViewComboBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewComboBoxColumn1.FillWeight = 50;
            gridProducts.CellValueChanged              += gridProducts_CellValueChanged;
            gridProducts.CurrentCellDirtyStateChanged  += gridAny_CurrentCellDirtyStateChanged;
            gridProducts.DataError                     += gridAny_DataError;

            // ── tabPageParams — Parameters
            tabPageParams.Controls.Add(gridInput);
            tabPageParams.Text = "Parameters";
            ConfigureParamGrid(gridInput);
            gridInput.Columns.AddRange(new DataGridViewColumn[] { DataGridViewTextBoxColumn3, DataGridViewTextBoxColumn4, DataGridViewTextBoxColumn5 });
            DataGridViewTextBoxColumn3.HeaderText = "Parameter"; DataGridViewTextBoxColumn3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewTextBoxColumn3.FillWeight = 50; DataGridViewTextBoxColumn3.ReadOnly = true;
            DataGridViewTextBoxColumn4.HeaderText = "Value";     DataGridViewTextBoxColumn4.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewTextBoxColumn4.FillWeight = 25;
            DataGridViewTextBoxColumn5.HeaderText = "Unit";      DataGridViewTextBoxColumn5.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; DataGridViewTextBoxColumn5.FillWeight = 25; DataGridViewTextBoxColumn5.ReadOnly = true;
            gridInput.CellValueChanged             += gridInput_CellValueChanged;
            gridInput.CurrentCellDirtyStateChanged += gridAny_CurrentCellDirtyStateChanged;
            gridInput.DataError                    += gridAny_DataError;

            // ── tabPageResults — Results
            tabPageResults.Controls.Add(gridOutput);
            tabPageResults.Text = "Results";
            ConfigureParamGrid(gridOutput);
            gridOutput.ReadOnly = true;
            gridOutput.Columns.AddRange(new DataGridViewColumn[] { dataGridViewTextBoxColumn2, dataGridViewTextBoxColumn6, Column1 });
            dataGridViewTextBoxColumn2.HeaderText = "Property"; dataGridViewTextBoxColumn2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; dataGridViewTextBoxColumn2.FillWeight = 50; dataGridViewTextBoxColumn2.ReadOnly = true;
            dataGridViewTextBoxColumn6.HeaderText = "Value";    dataGridViewTextBoxColumn6.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; dataGridViewTextBoxColumn6.FillWeight = 25;
            Column1.HeaderText = "Unit"; Column1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; Column1.FillWeight = 25; Column1.ReadOnly = true;

            // ── tabPage3 — Annotations
            tabPage3.Controls.Add(rtbAnnotations);
            tabPage3.Text     = "Annotations";
            rtbAnnotations.Dock    = DockStyle.Fill;
            rtbAnnotations.TextChanged += rtbAnnotations_TextChanged;

            // ── gbPropPack
            gbPropPack.Anchor   = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gbPropPack.Controls.AddRange(new Control[] { btnConfigurePP, cbPropPack, lblPropPack });
            gbPropPack.Location = new Point(10, 506);
            gbPropPack.Size     = new Size(460, 54);
            gbPropPack.TabStop  = false;
            gbPropPack.Text     = "Property Package";

            lblPropPack.AutoSize = true;
            lblPropPack.Location = new Point(9, 20);
            lblPropPack.Text     = "Property Package";

            cbPropPack.Anchor        = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            cbPropPack.DropDownStyle = ComboBoxStyle.DropDownList;
            cbPropPack.FormattingEnabled = true;
            cbPropPack.Location      = new Point(120, 17);
            cbPropPack.Size          = new Size(215, 21);
            cbPropPack.SelectedIndexChanged += cbPropPack_SelectedIndexChanged;

            btnConfigurePP.Anchor  = AnchorStyles.Top | AnchorStyles.Right;
            btnConfigurePP.Location = new Point(341, 15);
            btnConfigurePP.Size    = new Size(110, 25);
            btnConfigurePP.Text    = "Configure...";
            btnConfigurePP.Click  += btnConfigurePP_Click;

            // ── Form
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode       = AutoScaleMode.Dpi;
            ClientSize          = new Size(480, 570);
            Controls.Add(tabControl1);
            Controls.Add(gbPropPack);
            Controls.Add(GroupBox5);
            DockAreas  = WeifenLuo.WinFormsUI.Docking.DockAreas.Float | WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft | WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight;
            Text       = "Neutralization Reactor";
            Load      += Form_Load;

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
            tabPageResults.ResumeLayout(false);
            tabPage3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)gridFeeds).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridProducts).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridInput).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridOutput).EndInit();
            ResumeLayout(false);
        }

        // Grid factory helpers

        private static void ConfigureConnGrid(DataGridView g)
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
            g.AutoSizeColumnsMode         = DataGridViewAutoSizeColumnsMode.Fill;
        }

        /// <summary>
        /// This matches ConfigureConnGrid except for the fixed 22-pixel row height.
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
            g.AutoSizeColumnsMode         = DataGridViewAutoSizeColumnsMode.Fill;
            g.RowTemplate.Height          = 22;
        }

        // Backing fields

        public NeutralizationReactorUnitOperation SimObject;
        /// <summary>
        /// Loaded is false while code fills the controls. Every change handler except
        /// btnConfigurePP_Click returns early until it is true.
        /// </summary>
        public bool Loaded = false;
        private Units units;
        /// <summary>
        /// nf is the flowsheet's numeric format string, passed to double.ToString together with the
        /// invariant culture.
        /// </summary>
        private string nf;

        // Designer fields

        private System.ComponentModel.IContainer components;

        private GroupBox         GroupBox5;
        private TextBox          lblTag;
        private Label            lblStatus;
        private Label            lblConnectedTo;
        private Label            Label11;
        private Label            Label12;
        private Label            Label13;
        private ToolTip          ToolTipChangeTag;

        private TabControl       tabControl1;
        private TabPage          tabPage1;
        private TabPage          tabPageParams;
        private TabPage          tabPageResults;
        private TabPage          tabPage3;

        private TabControl       TabControl2;
        private TabPage          TabPage4;
        private TabPage          TabPage5;
        private DataGridView     gridFeeds;
        private DataGridViewTextBoxColumn     Column2;
        private DataGridViewTextBoxColumn     c1;
        private DataGridViewComboBoxColumn    c2;
        private DataGridView     gridProducts;
        private DataGridViewTextBoxColumn     Column3;
        private DataGridViewTextBoxColumn     DataGridViewTextBoxColumn1;
        private DataGridViewComboBoxColumn    DataGridViewComboBoxColumn1;
        /// <summary>
        /// The value column of gridInput is a text column. AddComboRow replaces individual cells in
        /// it with combo cells.
        /// </summary>
        private DataGridView     gridInput;
        private DataGridViewTextBoxColumn     DataGridViewTextBoxColumn3;
        private DataGridViewTextBoxColumn     DataGridViewTextBoxColumn4;
        private DataGridViewTextBoxColumn     DataGridViewTextBoxColumn5;
        private DataGridView     gridOutput;
        private DataGridViewTextBoxColumn     dataGridViewTextBoxColumn2;
        private DataGridViewTextBoxColumn     dataGridViewTextBoxColumn6;
        private DataGridViewTextBoxColumn     Column1;
        private RichTextBox      rtbAnnotations;

        private GroupBox         gbPropPack;
        private Label            lblPropPack;
        private ComboBox         cbPropPack;
        private Button           btnConfigurePP;
    }
}
