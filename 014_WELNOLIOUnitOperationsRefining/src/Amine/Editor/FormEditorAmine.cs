/*
 * Shows and edits one amine treating unit operation, held in SimObject, inside a dockable window.
 * UpdateInfo reads the flowsheet's unit system and number format, then fills the header labels,
 * the inlet and outlet connection grids, the parameter grid and the results grid. It clears Loaded
 * while filling so that the change handlers ignore the events the filling itself raises. Parameter
 * edits go through ApplyPropertyChange, which converts display units and percentages back to SI
 * values and fractions on SimObject.Config. Stream choices go through ConnectionChanged, which
 * rewires graphic objects on the flowsheet, and then UpdateInfo rebuilds the form from the new
 * state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.Amine.Editor
{
    public class FormEditorAmine : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// Must be assigned before the form loads, because Form_Load calls UpdateInfo, which reads
        /// SimObject straight away.
        /// </summary>
        public AmineUnitOperation SimObject;
        /// <summary>
        /// False while UpdateInfo repopulates controls; each change handler returns early while it
        /// is false, so programmatic row adds and text sets are not written back to SimObject.
        /// </summary>
        public bool Loaded;
        /// <summary>
        /// Cached by UpdateInfo and used both to display values and to convert typed values back to
        /// SI, so display and parsing use the same unit system.
        /// </summary>
        private Units units;
        private string nf;

        /// <summary>
        /// These keys are stored as the Tag of each parameter row and matched in
        /// ApplyPropertyChange; a row's label text plays no part in the lookup.
        /// </summary>
        private const string P_T = "Config.OperatingTemperature";
        private const string P_P = "Config.OperatingPressure";
        private const string P_H2S_REM = "Config.H2SRemovalFraction";
        private const string P_CO2_REM = "Config.CO2RemovalFraction";
        private const string P_HC_SLIP = "Config.HydrocarbonSlipFraction";
        private const string P_AMINE = "Config.AmineCirculationLmolPerMolH2S";
        private const string P_H2S_CPD = "Config.H2SCompound";
        private const string P_CO2_CPD = "Config.CO2Compound";

        public FormEditorAmine()
        {
            this.InitializeComponent();
            // Runs after InitializeComponent, so the global setting replaces the DockLeft hint
            // assigned there.
            this.ShowHint = (WeifenLuo.WinFormsUI.Docking.DockState)WELNOLIO.GlobalSettings.Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            this.UpdateInfo();
            WELNOLIO.ExtensionMethods.FormExtensions.ChangeDefaultFont((Form)this);
        }

        public void UpdateInfo()
        {
            units = (Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Must precede the control updates below: setting lblTag and rtbAnnotations raises
            // TextChanged, and adding grid rows can raise CellValueChanged.
            Loaded = false;
            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;

            // Status precedence is calculated, then inactive, then error, then not calculated. An
            // error message of 80 characters shows only its first 50 followed by "...".
            if (SimObject.Calculated) { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated.ToString() + ")"; lblStatus.ForeColor = Color.Blue; }
            else if (!SimObject.GraphicObject.Active) { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo"); lblStatus.ForeColor = Color.Gray; }
            else if (SimObject.ErrorMessage?.Length > 0) { var em = SimObject.ErrorMessage; lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (em.Length > 50 ? em.Substring(0, 50) + "..." : em) + ")"; lblStatus.ForeColor = Color.Red; }
            else { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado"); lblStatus.ForeColor = Color.Black; }

            lblConnectedTo.Text = "";
            // When both a spec and an adjust are attached, the adjust's tag is shown because it is
            // assigned second.
            if (SimObject.IsSpecAttached) lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached) lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // One combo template is shared by both connection grids; its first item is the empty
            // string, which ConnectionChanged treats as a request to disconnect.
            var matList = new DataGridViewComboBoxCell();
            matList.Items.Add("");
            matList.Items.AddRange(SimObject.FlowSheet.SimulationObjects.Values.Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream).Select(x2 => x2.GraphicObject.Tag).ToArray());
            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = matList;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = matList;

            gridFeeds.Rows.Clear();
            int i = 0;
            // Column 0 holds the connector's position in InputConnectors; the CellValueChanged
            // handlers read it back to find the connector. Column 2 holds the upstream object's
            // tag, or "" when the port is free.
            foreach (var c in SimObject.GraphicObject.InputConnectors) { gridFeeds.Rows.Add(i, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedFrom.Tag : ""); i++; }
            gridProducts.Rows.Clear();
            i = 0;
            foreach (var c in SimObject.GraphicObject.OutputConnectors) { gridProducts.Rows.Add(i, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedTo.Tag : ""); i++; }
            PopulateParameters();
            PopulateResults();
            Loaded = true;
        }

        private void PopulateParameters()
        {
            gridInput.Rows.Clear();
            var c = SimObject.Config;
            // Compound names are sorted case-insensitively, so "co2" and "CO2" sort together
            // regardless of case.
            var cpds = SimObject.FlowSheet.SelectedCompounds.Keys.OrderBy(k => k, StringComparer.OrdinalIgnoreCase).ToArray();

            EditorGridHelpers.AddTextRow(gridInput, "Operating Temperature", c.OperatingTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_T);
            EditorGridHelpers.AddTextRow(gridInput, "Operating Pressure", c.OperatingPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_P);
            // Fractions are shown as percentages, so a stored 0.95 appears as 95;
            // ApplyPropertyChange divides by 100 on the way back.
            EditorGridHelpers.AddTextRow(gridInput, "H2S Removal", (c.H2SRemovalFraction * 100.0).ToString(nf), "%", P_H2S_REM);
            EditorGridHelpers.AddTextRow(gridInput, "CO2 Removal", (c.CO2RemovalFraction * 100.0).ToString(nf), "%", P_CO2_REM);
            EditorGridHelpers.AddTextRow(gridInput, "Hydrocarbon Slip", (c.HydrocarbonSlipFraction * 100.0).ToString(nf), "%", P_HC_SLIP);
            EditorGridHelpers.AddTextRow(gridInput, "Amine Circulation", c.AmineCirculationLmolPerMolH2S.ToString(nf), "L/mol H2S", P_AMINE);
            // A null compound is shown as an empty selection rather than leaving the combo without
            // a value.
            EditorGridHelpers.AddComboRow(gridInput, "H2S Compound", cpds, c.H2SCompound ?? "", "", P_H2S_CPD);
            EditorGridHelpers.AddComboRow(gridInput, "CO2 Compound", cpds, c.CO2Compound ?? "", "", P_CO2_CPD);

            // Tooltips are matched to rows by the label text in column 0, so these keys must equal
            // the labels passed to AddTextRow and AddComboRow above.
            EditorGridHelpers.ApplyTooltips(gridInput, new Dictionary<string, string>
            {
                { "Operating Temperature", "Absorber operating temperature. Lower T favours acid-gas pickup but increases hydrocarbon co-absorption." },
                { "Operating Pressure", "Absorber operating pressure. Higher P increases acid-gas partial pressure and absorption driving force." },
                { "H2S Removal", "Fraction of feed H2S absorbed by the amine solvent and sent to the acid-gas stream." },
                { "CO2 Removal", "Fraction of feed CO2 absorbed by the amine solvent and sent to the acid-gas stream." },
                { "Hydrocarbon Slip", "Fraction of inlet hydrocarbons that slip into the acid-gas stream due to co-absorption in the rich amine." },
                { "Amine Circulation", "Lean amine circulation expressed per mole of H2S in the feed. Sets solvent rate and regeneration duty." },
                { "H2S Compound", "Compound in the selected package representing hydrogen sulphide; used to identify H2S in the feed." },
                { "CO2 Compound", "Compound in the selected package representing carbon dioxide; used to identify CO2 in the feed." }
            });
        }

        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var r = SimObject.Results;

            // Before any calculation Results is null, and the grid shows only a single placeholder
            // row.
            if (r == null)
            {
                EditorGridHelpers.AddResultRow(gridOutput, "(No results - run Calculate)", "", "");
                return;
            }

            EditorGridHelpers.AddResultHeader(gridOutput, "Feed");
            // Flows are held in SI and converted to the selected mass and molar flow units; sulfur
            // content and amine circulation below are shown unconverted with fixed unit labels.
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Mass Flow", r.FeedMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow", r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);

            EditorGridHelpers.AddResultHeader(gridOutput, "Products");
            EditorGridHelpers.AddResultRow(gridOutput, "Sweet Gas Mass Flow", r.SweetGasMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Acid Gas Mass Flow", r.AcidGasMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "H2S Removed", r.H2SRemovedKgPerS.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "CO2 Removed", r.CO2RemovedKgPerS.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Sweet Gas Sulfur", r.SweetGasSulfurWtPct.ToString(nf), "wt%");
            EditorGridHelpers.AddResultRow(gridOutput, "Amine Circulation", r.AmineCirculationLPerS.ToString(nf), "L/s");

            EditorGridHelpers.ApplyTooltips(gridOutput, new Dictionary<string, string>
            {
                { "H2S Removed", "Mass rate of H2S transferred from the feed gas into the rich amine / acid-gas stream." },
                { "CO2 Removed", "Mass rate of CO2 transferred from the feed gas into the rich amine / acid-gas stream." },
                { "Sweet Gas Sulfur", "Residual sulfur content in the treated (sweet) gas leaving the absorber overhead." },
                { "Amine Circulation", "Volumetric solvent circulation rate derived from the per-mol-H2S ratio and feed H2S load." }
            });
        }

        /// <summary>
        /// Writes one edited value into SimObject.Config, chosen by the row tag. Temperature and
        /// pressure are converted from display units to SI, percentage rows are divided by 100
        /// (entering 2.5 stores 0.025), circulation is stored as typed, and compound rows store the
        /// raw text, including "". An empty tag or a tag not in the switch changes nothing.
        /// </summary>
        private void ApplyPropertyChange(string tag, string val)
        {
            if (string.IsNullOrEmpty(tag)) return;
            var c = SimObject.Config;
            double num;
            // Text that does not parse as a number leaves a numeric parameter unchanged.
            if (tag != P_H2S_CPD && tag != P_CO2_CPD && !double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out num)) return;
            switch (tag)
            {
                // Input is parsed with the current culture, matching how values are displayed.
                case P_T: double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out num); c.OperatingTemperature = num.ConvertToSI(units.temperature); break;
                case P_P: double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out num); c.OperatingPressure = num.ConvertToSI(units.pressure); break;
                case P_H2S_REM: double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out num); c.H2SRemovalFraction = num / 100.0; break;
                case P_CO2_REM: double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out num); c.CO2RemovalFraction = num / 100.0; break;
                case P_HC_SLIP: double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out num); c.HydrocarbonSlipFraction = num / 100.0; break;
                case P_AMINE: double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out num); c.AmineCirculationLmolPerMolH2S = num; break;
                case P_H2S_CPD: c.H2SCompound = val; break;
                case P_CO2_CPD: c.CO2Compound = val; break;
            }
        }

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            // Only the Value column (index 1) is editable; a negative row index means the header
            // row.
            if (e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            // Refreshes the flowsheet interface after each accepted edit; the editor's own grids
            // are not rebuilt here.
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Combo cells are committed as soon as a choice is made, so CellValueChanged fires at once
        /// instead of waiting for the cell to lose focus; text cells still commit on leaving the
        /// cell.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (System.Windows.Forms.DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Every data error raised by the three editable grids is marked as cancelled, and this
            // handler shows no message.
            e.Cancel = true;
        }

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            if (e.ColumnIndex != 2) return;
            // The hidden id column maps the row back to its connector, so the mapping holds
            // however the rows are displayed.
            int index = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
            string val = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            ConnectionChanged(SimObject.GraphicObject.InputConnectors[index], "In", val);
            // The full rebuild makes the grids show the actual connection state, so a rejected
            // choice reverts to the previous stream tag.
            UpdateInfo();
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            if (e.ColumnIndex != 2) return;
            int index = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
            string val = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            ConnectionChanged(SimObject.GraphicObject.OutputConnectors[index], "Out", val);
            UpdateInfo();
        }

        /// <summary>
        /// Applies a stream choice to one port. An empty value on an attached port disconnects it,
        /// and an empty value on a free port does nothing. Otherwise the stream is looked up by tag
        /// and linked at port 0 on its side and at this connector's index on the unit's side.
        /// Failures from the flowsheet are shown as messages rather than thrown.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            var gobj = SimObject.GraphicObject;
            var flowsheet = SimObject.GetFlowsheet();
            if (connector.IsAttached && value == "")
            {
                try
                {
                    // For an inlet, the upstream object is the source of the link; for an outlet,
                    // this unit is the source.
                    if (direction == "In") flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gobj);
                    else flowsheet.DisconnectObjects(gobj, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex) { flowsheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                flowsheet.UpdateInterface();
                return;
            }

            if (value == "") return;
            var other = flowsheet.GetFlowsheetSimulationObject(value).GraphicObject;
            if (direction == "In")
            {
                // This check runs before the existing link is removed, so choosing a stream that
                // is already in use leaves the port's current connection untouched.
                if (connector.IsEnergyConnector ? other.InputConnectors[0].IsAttached : other.OutputConnectors[0].IsAttached)
                { flowsheet.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                if (connector.IsAttached)
                {
                    try { flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gobj); }
                    catch (Exception ex) { flowsheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                // An energy inlet is linked from this unit to the other object's input 0, while a
                // material inlet is linked from the other object's output 0.
                if (connector.IsEnergyConnector)
                {
                    if (other.InputConnectors[0].IsAttached) { flowsheet.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try { flowsheet.ConnectObjects(gobj, other, 0, 0); }
                    catch (Exception ex) { flowsheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                    flowsheet.UpdateInterface();
                    return;
                }
                if (other.OutputConnectors[0].IsAttached) { flowsheet.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                // The target index is this connector's position in InputConnectors; for example,
                // the second inlet port connects at index 1.
                try { flowsheet.ConnectObjects(other, gobj, 0, gobj.InputConnectors.IndexOf(connector)); }
                catch (Exception ex) { flowsheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                flowsheet.UpdateInterface();
                return;
            }

            // For an outlet the chosen stream's inlet must be free; this is checked before the
            // current link is removed, so a rejection keeps the existing connection.
            if (other.InputConnectors[0].IsAttached) { flowsheet.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
            try
            {
                // The disconnect and the connect share one try block, so if the disconnect throws,
                // the new connection is not attempted.
                if (connector.IsAttached) flowsheet.DisconnectObjects(gobj, connector.AttachedConnector.AttachedTo);
                flowsheet.ConnectObjects(gobj, other, gobj.OutputConnectors.IndexOf(connector), 0);
            }
            catch (Exception ex) { flowsheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
            flowsheet.UpdateInterface();
        }

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // The hint appears below the tag box for 3000 ms; renames are applied only by the
            // KeyUp handler.
            if (Loaded) ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new Point(0, lblTag.Height + 3), 3000);
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            // The tag is committed only on Enter; the other open editors and this window's title
            // are refreshed so they show the new name.
            if (e.KeyCode == Keys.Return && Loaded)
            {
                this.SimObject.GraphicObject.Tag = lblTag.Text;
                this.SimObject.FlowSheet.UpdateOpenEditForms();
                this.Text = this.SimObject.GraphicObject.Tag + " (" + this.SimObject.GetDisplayName() + ")";
                ((Interfaces.IFlowsheetGUI)this.SimObject.FlowSheet).UpdateInterface();
            }
        }

        #region Designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the header group and four tabs: connections, parameters, results and annotations.
        /// The grid columns are configured by the two static helpers below, and change, dirty-state
        /// and data-error handlers are attached to the three editable grids. The annotations box
        /// writes its text back to SimObject only when Loaded is true.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.GroupBox5 = new System.Windows.Forms.GroupBox();
            this.lblTag = new System.Windows.Forms.TextBox();
            this.lblConnectedTo = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.Label13 = new System.Windows.Forms.Label();
            this.Label12 = new System.Windows.Forms.Label();
            this.Label11 = new System.Windows.Forms.Label();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.TabControl2 = new System.Windows.Forms.TabControl();
            this.TabPage4 = new System.Windows.Forms.TabPage();
            this.gridFeeds = new System.Windows.Forms.DataGridView();
            this.colFId = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colFName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colFStream = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.TabPage5 = new System.Windows.Forms.TabPage();
            this.gridProducts = new System.Windows.Forms.DataGridView();
            this.colPId = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPStream = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.tabPageParams = new System.Windows.Forms.TabPage();
            this.gridInput = new System.Windows.Forms.DataGridView();
            this.colIP = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colIV = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colIU = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tabPageResults = new System.Windows.Forms.TabPage();
            this.gridOutput = new System.Windows.Forms.DataGridView();
            this.colOP = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colOV = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colOU = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.rtbAnnotations = new System.Windows.Forms.RichTextBox();
            this.ToolTipChangeTag = new System.Windows.Forms.ToolTip(this.components);
            this.GroupBox5.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.TabControl2.SuspendLayout();
            this.TabPage4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridFeeds)).BeginInit();
            this.TabPage5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridProducts)).BeginInit();
            this.tabPageParams.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridInput)).BeginInit();
            this.tabPageResults.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridOutput)).BeginInit();
            this.tabPage3.SuspendLayout();
            this.SuspendLayout();
            // 
            // GroupBox5
            // 
            this.GroupBox5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.GroupBox5.Controls.Add(this.lblTag);
            this.GroupBox5.Controls.Add(this.lblConnectedTo);
            this.GroupBox5.Controls.Add(this.lblStatus);
            this.GroupBox5.Controls.Add(this.Label13);
            this.GroupBox5.Controls.Add(this.Label12);
            this.GroupBox5.Controls.Add(this.Label11);
            this.GroupBox5.Location = new System.Drawing.Point(10, 6);
            this.GroupBox5.Size = new System.Drawing.Size(398, 98);
            this.GroupBox5.TabStop = false;
            this.GroupBox5.Text = "General Info";
            // 
            // lblTag
            // 
            this.lblTag.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTag.Location = new System.Drawing.Point(133, 19);
            this.lblTag.Size = new System.Drawing.Size(259, 20);
            this.lblTag.TextChanged += new System.EventHandler(this.lblTag_TextChanged);
            this.lblTag.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lblTag_KeyUp);
            // 
            // lblConnectedTo
            // 
            this.lblConnectedTo.AutoSize = true;
            this.lblConnectedTo.Location = new System.Drawing.Point(132, 72);
            this.lblConnectedTo.Text = "";
            // 
            // lblStatus
            // 
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(132, 47);
            this.lblStatus.Text = "";
            // 
            // Label13
            // 
            this.Label13.AutoSize = true;
            this.Label13.Location = new System.Drawing.Point(9, 72);
            this.Label13.Text = "Linked to";
            // 
            // Label12
            // 
            this.Label12.AutoSize = true;
            this.Label12.Location = new System.Drawing.Point(9, 47);
            this.Label12.Text = "Status";
            // 
            // Label11
            // 
            this.Label11.AutoSize = true;
            this.Label11.Location = new System.Drawing.Point(9, 22);
            this.Label11.Text = "Object";
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPageParams);
            this.tabControl1.Controls.Add(this.tabPageResults);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new System.Drawing.Point(10, 109);
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(398, 555);
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.TabControl2);
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Text = "Connections";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // TabControl2
            // 
            this.TabControl2.Controls.Add(this.TabPage4);
            this.TabControl2.Controls.Add(this.TabPage5);
            this.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            // 
            // TabPage4
            // 
            this.TabPage4.Controls.Add(this.gridFeeds);
            this.TabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage4.Text = "Inlet Ports";
            this.TabPage4.UseVisualStyleBackColor = true;
            // 
            // gridFeeds
            // 
            ConfigureConnectionGrid(this.gridFeeds, this.colFId, this.colFName, this.colFStream);
            this.gridFeeds.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // TabPage5
            // 
            this.TabPage5.Controls.Add(this.gridProducts);
            this.TabPage5.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage5.Text = "Outlet Ports";
            this.TabPage5.UseVisualStyleBackColor = true;
            // 
            // gridProducts
            // 
            ConfigureConnectionGrid(this.gridProducts, this.colPId, this.colPName, this.colPStream);
            this.gridProducts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // tabPageParams
            // 
            this.tabPageParams.Controls.Add(this.gridInput);
            this.tabPageParams.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.UseVisualStyleBackColor = true;
            // 
            // gridInput
            // 
            ConfigurePVUGrid(this.gridInput, this.colIP, this.colIV, this.colIU);
            this.gridInput.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // tabPageResults
            // 
            this.tabPageResults.Controls.Add(this.gridOutput);
            this.tabPageResults.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageResults.Text = "Results";
            this.tabPageResults.UseVisualStyleBackColor = true;
            // 
            // gridOutput
            // 
            ConfigurePVUGrid(this.gridOutput, this.colOP, this.colOV, this.colOU);
            this.gridOutput.ReadOnly = true;
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.rtbAnnotations);
            this.tabPage3.Text = "Annotations";
            this.tabPage3.UseVisualStyleBackColor = true;
            // 
            // rtbAnnotations
            // 
            this.rtbAnnotations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };
            // 
            // ToolTipChangeTag
            // 
            this.ToolTipChangeTag.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.ToolTipChangeTag.ToolTipTitle = "Info";
            // 
            // FormEditorAmine
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(416, 680);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = ((WeifenLuo.WinFormsUI.Docking.DockAreas)(((((WeifenLuo.WinFormsUI.Docking.DockAreas.Float | WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft) 
            | WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight) 
            | WeifenLuo.WinFormsUI.Docking.DockAreas.DockTop) 
            | WeifenLuo.WinFormsUI.Docking.DockAreas.DockBottom)));
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.Name = "FormEditorAmine";
            this.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockLeft;
            this.Text = "Shortcut Amine Treater";
            this.Load += new System.EventHandler(this.Form_Load);
            this.GroupBox5.ResumeLayout(false);
            this.GroupBox5.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.TabControl2.ResumeLayout(false);
            this.TabPage4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridFeeds)).EndInit();
            this.TabPage5.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridProducts)).EndInit();
            this.tabPageParams.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridInput)).EndInit();
            this.tabPageResults.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridOutput)).EndInit();
            this.tabPage3.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Column order is fixed as id, name, stream; UpdateInfo and the CellValueChanged handlers
        /// rely on Columns[2] being the combo column and Cells[0] holding the connector index.
        /// </summary>
        private static void ConfigureConnectionGrid(DataGridView g, DataGridViewTextBoxColumn id, DataGridViewTextBoxColumn name, DataGridViewComboBoxColumn stream)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            id.HeaderText = "id"; id.Visible = false;
            name.HeaderText = "Name"; name.ReadOnly = true;
            stream.HeaderText = "Material Stream";
            g.Columns.AddRange(new DataGridViewColumn[] { id, name, stream });
        }

        /// <summary>
        /// Only the Value column (index 1) is left editable, which matches the column check in
        /// gridInput_CellValueChanged. The fill weights 60, 40 and 25 split the width roughly 48%,
        /// 32% and 20%.
        /// </summary>
        private static void ConfigurePVUGrid(DataGridView g, DataGridViewTextBoxColumn p, DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            p.HeaderText = "Parameter"; p.FillWeight = 60f; p.ReadOnly = true;
            v.HeaderText = "Value"; v.FillWeight = 40f;
            u.HeaderText = "Units"; u.FillWeight = 25f; u.ReadOnly = true;
            // Shading the read-only Parameter and Units columns with the control colour leaves the
            // Value column as the only cell that looks editable.
            p.DefaultCellStyle.BackColor = SystemColors.Control;
            u.DefaultCellStyle.BackColor = SystemColors.Control;
            g.Columns.AddRange(new DataGridViewColumn[] { p, v, u });
        }

        private System.ComponentModel.IContainer components;
        public System.Windows.Forms.GroupBox GroupBox5;
        public System.Windows.Forms.TextBox lblTag;
        public System.Windows.Forms.Label lblConnectedTo;
        public System.Windows.Forms.Label lblStatus;
        public System.Windows.Forms.Label Label11;
        public System.Windows.Forms.Label Label12;
        public System.Windows.Forms.Label Label13;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPageParams;
        private System.Windows.Forms.TabPage tabPageResults;
        private System.Windows.Forms.TabPage tabPage3;
        internal System.Windows.Forms.TabControl TabControl2;
        internal System.Windows.Forms.TabPage TabPage4;
        internal System.Windows.Forms.TabPage TabPage5;
        internal System.Windows.Forms.DataGridView gridFeeds, gridProducts;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colFId, colFName, colPId, colPName;
        internal System.Windows.Forms.DataGridViewComboBoxColumn colFStream, colPStream;
        public System.Windows.Forms.DataGridView gridInput, gridOutput;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colIP, colIV, colIU, colOP, colOV, colOU;
        public System.Windows.Forms.RichTextBox rtbAnnotations;
        internal System.Windows.Forms.ToolTip ToolTipChangeTag;

        #endregion
    }
}
