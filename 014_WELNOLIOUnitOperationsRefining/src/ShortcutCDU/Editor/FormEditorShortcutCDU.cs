/*
 * A docking editor window that shows and edits one shortcut CDU unit operation, held in SimObject,
 * inside the flowsheet UI. UpdateInfo reads the flowsheet's unit system and number format. It then
 * fills the header labels, the inlet/outlet connection grids, the cuts grid, the parameter grid
 * and the results grid, converting every stored SI value into display units. While it fills them,
 * Loaded is false, so the cell-change handlers ignore these programmatic writes. User edits flow
 * back in three ways: parameter cells go through ApplyPropertyChange, the whole cuts grid is
 * rebuilt into Config.Cuts, and stream combo picks go through ConnectionChanged, which connects or
 * disconnects through the flowsheet. SimObject must be assigned before the form loads, because
 * Form_Load calls UpdateInfo, which reads through it.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using WeifenLuo.WinFormsUI.Docking;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.ShortcutCDU.Editor
{
    public class FormEditorShortcutCDU : DockContent
    {
        /// <summary>
        /// The unit operation being edited. It must be set before Load, and every populate and edit
        /// method reads and writes through it.
        /// </summary>
        public ShortcutCDUUnitOperation SimObject;
        /// <summary>
        /// Gate for every change handler. It is false while UpdateInfo fills controls, so filling
        /// grids and text does not write the same values back into the model.
        /// </summary>
        public bool Loaded = false;
        /// <summary>
        /// Cached by each UpdateInfo call. Every conversion in both directions uses these, so
        /// values convert with the unit system and format current at the last refresh.
        /// </summary>
        private SharedClasses.SystemsOfUnits.Units units;
        private string nf;

        /// <summary>
        /// Row tags that link gridInput rows to config fields. AddTextRow stores them on the row
        /// and ApplyPropertyChange switches on them, so both sides must use these same constants.
        /// </summary>
        private const string P_OVERLAP = "Config.OverlapK";
        private const string P_PTOP    = "Config.TopPressure";
        private const string P_PBOT    = "Config.BottomPressure";

        public FormEditorShortcutCDU()
        {
            InitializeComponent();
            // This runs after InitializeComponent, so the configured default dock location
            // overrides the DockLeft hint set in the designer code.
            this.ShowHint = (DockState)Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            // Controls are filled first and the font is applied afterwards, so the newly created
            // rows pick it up.
            this.UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Rebuilds every control from SimObject. The connection handlers also call it after a
        /// connection change, so it must be safe to call repeatedly; each grid is cleared before it
        /// is refilled.
        /// </summary>
        public void UpdateInfo()
        {
            units = (SharedClasses.SystemsOfUnits.Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;

            // Cleared before any control is touched. Assigning rtbAnnotations.Text below would
            // otherwise copy the text straight back into SimObject.Annotation through its
            // TextChanged handler.
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;

            // Status precedence is calculated, then inactive, then error, then not calculated. An
            // 80-character error message, for example, shows its first 50 characters followed by
            // "...".
            if (SimObject.Calculated)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated.ToString() + ")";
                lblStatus.ForeColor = System.Drawing.Color.Blue;
            }
            else if (!SimObject.GraphicObject.Active)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = System.Drawing.Color.Gray;
            }
            else if ((SimObject.ErrorMessage != null) && (SimObject.ErrorMessage.Length > 0))
            {
                var err = SimObject.ErrorMessage; 
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (err.Length > 50 ? err.Substring(0, 50) + "..." : err) + ")";
                lblStatus.ForeColor = System.Drawing.Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = System.Drawing.Color.Black;
            }

            // If both a spec and an adjust are attached, the adjust's tag is shown, because it is
            // assigned second.
            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // fill material stream dropdown with available material streams
            var cellTemplate = new DataGridViewComboBoxCell();
            // The leading blank item is how the user asks for a disconnect: ConnectionChanged
            // treats "" as detach. One template is shared by both stream columns and lists every
            // material stream, including streams already connected elsewhere, which
            // ConnectionChanged then rejects.
            cellTemplate.Items.Add("");
            cellTemplate.Items.AddRange(
                SimObject.FlowSheet.SimulationObjects.Values
                    .Where(x => x.GraphicObject.ObjectType == WELNOLIO.Interfaces.Enums.GraphicObjects.ObjectType.MaterialStream)
                    .Select(x2 => x2.GraphicObject.Tag)
                    .ToArray());
            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = cellTemplate;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = cellTemplate;

            // populate connections tab
            gridFeeds.Rows.Clear();
            // Rows are added in connector order, and the hidden column 0 keeps that index. The
            // change handlers read it back to pick the matching entry in InputConnectors or
            // OutputConnectors.
            int i = 0;
            foreach (var ic in SimObject.GraphicObject.InputConnectors)
            {
                gridFeeds.Rows.Add(i, ic.ConnectorName, ic.IsAttached ? ic.AttachedConnector.AttachedFrom.Tag : "");
                i += 1;
            }
            gridProducts.Rows.Clear();
            i = 0;
            foreach (var oc in SimObject.GraphicObject.OutputConnectors)
            {
                gridProducts.Rows.Add(i, oc.ConnectorName, oc.IsAttached ? oc.AttachedConnector.AttachedTo.Tag : "");
                i += 1;
            }

            // Each of these clears and refills its own grid. They run while Loaded is still false,
            // so their row additions raise no edits.
            this.PopulateCuts();
            this.PopulateParameters();
            this.PopulateResults();

            // Set only after all grids are filled, so edits are handled from this point on.
            Loaded = true;
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// One row per configured cut, in display units. Cells are written as name, TBP, pressure,
        /// temperature, which is the index order gridCuts_CellValueChanged reads back.
        /// </summary>
        private void PopulateCuts()
        {
            gridCuts.Rows.Clear();
            // Update column headers with the current temperature/pressure unit names.
            gridCuts.Columns[1].HeaderText = "Upper TBP [" + units.temperature + "]";
            gridCuts.Columns[2].HeaderText = "Outlet P [" + units.pressure + "]";
            gridCuts.Columns[3].HeaderText = "Outlet T [" + units.temperature + "] (0=auto)";

            foreach (var cut in SimObject.Config.Cuts)
            {
                gridCuts.Rows.Add(
                    cut.Name,
                    cut.UpperTBP.ConvertFromSI(units.temperature).ToString(nf),
                    cut.OutletPressure.ConvertFromSI(units.pressure).ToString(nf),
                    cut.OutletTemperature.ConvertFromSI(units.temperature).ToString(nf));
            }
        }

        /// <summary>
        /// Rebuilds the three editable configuration rows, each tagged with its P_ constant for the
        /// write-back.
        /// </summary>
        private void PopulateParameters()
        {
            gridInput.Rows.Clear();

            var cfg = SimObject.Config;

            // The overlap is a width, so it converts with the temperature-difference unit rather
            // than the temperature unit; this keeps a 10 K width from being shifted by a scale's
            // zero-point offset.
            EditorGridHelpers.AddTextRow(gridInput, "Overlap width",
                cfg.OverlapK.ConvertFromSI(units.deltaT).ToString(nf), units.deltaT, P_OVERLAP);
            EditorGridHelpers.AddTextRow(gridInput, "Top Pressure",
                cfg.TopPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_PTOP);
            EditorGridHelpers.AddTextRow(gridInput, "Bottom Pressure",
                cfg.BottomPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_PBOT);

            // The keys are the same label strings passed to AddTextRow above, so a renamed row
            // label needs its key renamed too.
            EditorGridHelpers.ApplyTooltips(gridInput, new Dictionary<string, string>
            {
                { "Overlap width", "Logistic overlap width between adjacent TBP cuts. 0 gives a sharp split; 5-15 K is typical." },
                { "Top Pressure", "Column overhead (top) pressure. Used to report the pressure profile along the cut train." },
                { "Bottom Pressure", "Column bottom pressure. Bottoms-cut outlet operates at this pressure." }
            });
        }

        /// <summary>
        /// Read-only summary of the last calculation. When Results is null, only a placeholder row
        /// is shown.
        /// </summary>
        private void PopulateResults()
        {
            gridOutput.Rows.Clear();

            var r = SimObject.Results;
            if (r == null)
            {
                EditorGridHelpers.AddResultRow(gridOutput, "(No results - run Calculate)", "", "");
                return;
            }

            EditorGridHelpers.AddResultHeader(gridOutput, "Feed");
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Mass Flow", r.FeedMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow", r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Temperature", r.FeedTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Pressure", r.FeedPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure);
            // Counts are integers shown culture-invariant with no unit, unlike the formatted flows
            // above.
            EditorGridHelpers.AddResultRow(gridOutput, "Pseudocomponent Count", r.PseudocomponentCount.ToString(System.Globalization.CultureInfo.InvariantCulture), "");
            EditorGridHelpers.AddResultRow(gridOutput, "Real Compound Count", r.RealCompoundCount.ToString(System.Globalization.CultureInfo.InvariantCulture), "");

            EditorGridHelpers.AddResultHeader(gridOutput, "Cuts");
            foreach (var cut in r.Cuts)
            {
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Molar Flow", cut.MolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Mass Flow", cut.MassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Average NBP", cut.AverageNBP.ConvertFromSI(units.temperature).ToString(nf), units.temperature);
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Temperature", cut.Temperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature);
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Pressure", cut.Pressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure);
            }

            // Contaminant values are shown exactly as stored, with fixed unit labels and no
            // conversion. Cuts whose Contaminants is null are skipped, so this section can be a
            // header alone.
            EditorGridHelpers.AddResultHeader(gridOutput, "Contaminants");
            foreach (var cut in r.Cuts)
            {
                var cc = cut.Contaminants;
                if (cc == null) continue;
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Sulfur", cc.SulfurWtPct.ToString(nf), "wt%");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Nitrogen", cc.NitrogenWtPct.ToString(nf), "wt%");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Mercaptan S", cc.MercaptanSulfurWtPct.ToString(nf), "wt%");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Ni", cc.NiPpm.ToString(nf), "ppm");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - V", cc.VPpm.ToString(nf), "ppm");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Fe", cc.FePpm.ToString(nf), "ppm");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Na", cc.NaPpm.ToString(nf), "ppm");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - CCR", cc.CCRWtPct.ToString(nf), "wt%");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - Asphaltenes", cc.AsphaltenesWtPct.ToString(nf), "wt%");
                EditorGridHelpers.AddResultRow(gridOutput, cut.Name + " - TAN", cc.TAN.ToString(nf), "mgKOH/g");
            }
        }

        /// <summary>
        /// Writes one typed parameter back into Config in SI. An empty or null tag returns at once,
        /// and a parsed value with an unknown tag is dropped by the switch. For example, if the
        /// pressure unit is bar, typing 2 for Top Pressure stores 200000 Pa.
        /// </summary>
        private void ApplyPropertyChange(string tag, string val)
        {
            if (tag == null || tag == "") return;
            var cfg = SimObject.Config;
            double d;
            // A failed parse leaves the parameter unchanged.
            if (!double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out d)) return;
            switch (tag)
            {
                case P_OVERLAP: cfg.OverlapK = d.ConvertToSI(units.deltaT); break;
                case P_PTOP:    cfg.TopPressure = d.ConvertToSI(units.pressure); break;
                case P_PBOT:    cfg.BottomPressure = d.ConvertToSI(units.pressure); break;
            }
        }

        /// <summary>
        /// Only the Value column (index 1) of a data row counts. A null cell becomes "", which
        /// fails the parse and leaves the parameter as it was.
        /// </summary>
        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Any cell edit rebuilds the whole cut list from the grid rather than patching one entry.
        /// The event args are not read, which is why the RowsRemoved hook can call this with null.
        /// A blank name becomes "Cut", and an empty numeric cell parses to 0 in display units
        /// before it is converted to SI.
        /// </summary>
        private void gridCuts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            SimObject.Config.Cuts.Clear();
            foreach (DataGridViewRow row in gridCuts.Rows)
            {
                if (row.IsNewRow) continue;
                var name = row.Cells[0].Value?.ToString() ?? "Cut";
                var tbp = ParseDouble(row.Cells[1].Value).ConvertToSI(units.temperature);
                var op = ParseDouble(row.Cells[2].Value).ConvertToSI(units.pressure);
                var ot = ParseDouble(row.Cells[3].Value).ConvertToSI(units.temperature);
                SimObject.Config.Cuts.Add(new CDUCutDefinition { Name = name, UpperTBP = tbp, OutletPressure = op, OutletTemperature = ot });
            }
            // Called only after the new cut list is complete, so the connectors are regenerated
            // from the final list.
            SimObject.CreateConnectors();
            SimObject.FlowSheet.UpdateInterface();
        }

        private static double ParseDouble(object v)
        {
            // Null and unparsable input both give 0. Parsing uses the current culture, the one the
            // cells are shown in.
            if (v == null) return 0;
            double d; double.TryParse(v.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, out d); return d;
        }

        /// <summary>
        /// Commits a combo box pick as soon as it is made. Without this, CellValueChanged would
        /// fire only when the cell loses focus, and the connection would not change on selection.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Cancelling suppresses the grid's default error dialog, for example when a cell value is
        /// not among the combo items.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) { e.Cancel = true; }

        /// <summary>
        /// Applies a stream pick on an inlet row and then refreshes the whole form, so the grids
        /// show the flowsheet's real connection state even when the pick was rejected.
        /// </summary>
        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (Loaded && e.ColumnIndex == 2)
            {
                int i = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
                string value = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                ConnectionChanged(SimObject.GraphicObject.InputConnectors[i], "In", value);
                UpdateInfo();
            }
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (Loaded && e.ColumnIndex == 2)
            {
                int i = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
                string value = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                ConnectionChanged(SimObject.GraphicObject.OutputConnectors[i], "Out", value);
                UpdateInfo();
            }
        }

        /// <summary>
        /// Connects or disconnects one port of this object to the stream named by value. With "" it
        /// detaches an attached port or does nothing. Otherwise it looks the stream up by tag and
        /// requires the stream's matching port 0 to be free. Failures from the flowsheet are
        /// reported as messages instead of being thrown.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            var thisObject = SimObject.GraphicObject;
            var fs = SimObject.GetFlowsheet();
            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In") fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, thisObject);
                    else fs.DisconnectObjects(thisObject, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex)
                {
                    fs.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError);
                }
                fs.UpdateInterface();
                return;
            }
            if (value == "") return;
            // Resolves the picked tag to its flowsheet object.
            var other = fs.GetFlowsheetSimulationObject(value).GraphicObject;
            if (direction == "In")
            {
                // The target stream is checked before the current feed is dropped.
                if (connector.IsEnergyConnector ? other.InputConnectors[0].IsAttached : other.OutputConnectors[0].IsAttached)
                {
                    fs.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                    return;
                }
                if (connector.IsAttached)
                {
                    try { fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, thisObject); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                }
                // On an energy port this object is the source: it connects into the stream's input
                // 0, not from the stream's output.
                if (connector.IsEnergyConnector)
                {
                    if (other.InputConnectors[0].IsAttached)
                    {
                        fs.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                        return;
                    }
                    try { fs.ConnectObjects(thisObject, other, 0, 0); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                }
                else
                {
                    if (other.OutputConnectors[0].IsAttached)
                    {
                        fs.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                        return;
                    }
                    // The arguments are source, target, source port, target port; the target port
                    // is this connector's position in InputConnectors.
                    try { fs.ConnectObjects(other, thisObject, 0, thisObject.InputConnectors.IndexOf(connector)); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                }
            }
            else
            {
                // An outlet needs the chosen stream's inlet to be free.
                if (other.InputConnectors[0].IsAttached)
                {
                    fs.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                    return;
                }
                // The disconnect and the connect share one try block; if the connect throws after
                // the disconnect succeeded, the port stays detached.
                try
                {
                    if (connector.IsAttached)
                        fs.DisconnectObjects(thisObject, connector.AttachedConnector.AttachedTo);
                    fs.ConnectObjects(thisObject, other, thisObject.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex)
                {
                    fs.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError);
                }
            }
            fs.UpdateInterface();
        }

        /// <summary>
        /// Only hints that the new tag is not applied yet; the hint shows for 3000 ms just below
        /// the box.
        /// </summary>
        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            if (Loaded)
            {
                ToolTipChangeTag.Show("Press ENTER to commit changes.", (IWin32Window)lblTag, new System.Drawing.Point(0, lblTag.Height + 3), 3000);
            }
        }

        /// <summary>
        /// Enter commits the tag. Other open editors are refreshed so they show the new name, and
        /// this window's title is rebuilt from it.
        /// </summary>
        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return && Loaded)
            {
                SimObject.GraphicObject.Tag = lblTag.Text;
                SimObject.FlowSheet.UpdateOpenEditForms();
                this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
                ((IFlowsheetGUI)SimObject.FlowSheet).UpdateInterface();
            }
        }

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Disposes the designer container, which owns the tooltip, before the base dispose.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the controls, lays them out and wires every handler. Rows are added later by
        /// UpdateInfo, not here.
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
            this.TabPage6 = new System.Windows.Forms.TabPage();
            this.gridCuts = new System.Windows.Forms.DataGridView();
            this.colCName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colCTBP = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colCOutP = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colCOutT = new System.Windows.Forms.DataGridViewTextBoxColumn();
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
            this.TabPage6.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridCuts)).BeginInit();
            this.tabPageParams.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridInput)).BeginInit();
            this.tabPageResults.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridOutput)).BeginInit();
            this.tabPage3.SuspendLayout();
            this.SuspendLayout();
            // 
            // GroupBox5
            // 
            this.GroupBox5.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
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
            this.lblTag.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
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
            this.tabControl1.Size = new System.Drawing.Size(398, 555);
            this.tabControl1.SelectedIndex = 0;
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
            this.TabControl2.Controls.Add(this.TabPage6);
            this.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            // 
            // TabPage4
            // 
            this.TabPage4.Controls.Add(this.gridFeeds);
            this.TabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage4.Text = "Inlet Ports";
            this.TabPage4.UseVisualStyleBackColor = true;
            // 
            // TabPage5
            // 
            this.TabPage5.Controls.Add(this.gridProducts);
            this.TabPage5.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage5.Text = "Outlet Ports";
            this.TabPage5.UseVisualStyleBackColor = true;
            // 
            // TabPage6
            // 
            this.TabPage6.Controls.Add(this.gridCuts);
            this.TabPage6.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage6.Text = "Cuts";
            this.TabPage6.UseVisualStyleBackColor = true;
            // 
            // gridFeeds columns
            // 
            ConfigureConnectionGrid(this.gridFeeds, this.colFId, this.colFName, this.colFStream);
            this.gridFeeds.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // gridProducts columns
            // 
            ConfigureConnectionGrid(this.gridProducts, this.colPId, this.colPName, this.colPStream);
            this.gridProducts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // gridCuts columns
            // 
            ConfigureCutsGrid(this.gridCuts, this.colCName, this.colCTBP, this.colCOutP, this.colCOutT);
            this.gridCuts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridCuts_CellValueChanged);
            // A deleted row changes no cell, so the cut list is rebuilt on the deletion too: on a
            // row with rows after it (not when the closing form empties the grid, nor when showing
            // the page takes out the trailing new row, as Mono's grid does).
            this.gridCuts.RowsRemoved += (s, e) => { if (!this.Disposing && e.RowIndex < this.gridCuts.Rows.Count) this.gridCuts_CellValueChanged(s, null); };
            this.gridCuts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // tabPageParams
            // 
            this.tabPageParams.Controls.Add(this.gridInput);
            this.tabPageParams.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.UseVisualStyleBackColor = true;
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
            ConfigurePVUGrid(this.gridOutput, this.colOP, this.colOV, this.colOU);
            this.gridOutput.ReadOnly = true;
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.rtbAnnotations);
            this.tabPage3.Text = "Annotations";
            this.tabPage3.UseVisualStyleBackColor = true;
            this.rtbAnnotations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };
            // 
            // ToolTipChangeTag
            // 
            this.ToolTipChangeTag.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.ToolTipChangeTag.ToolTipTitle = "Info";
            // 
            // FormEditorShortcutCDU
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
            this.Name = "FormEditorShortcutCDU";
            this.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockLeft;
            this.Text = "Shortcut CDU";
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
            this.TabPage6.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridCuts)).EndInit();
            this.tabPageParams.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridInput)).EndInit();
            this.tabPageResults.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridOutput)).EndInit();
            this.tabPage3.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Connection grids have fixed rows: users cannot add or delete them, and only the stream
        /// column is editable. The id, name and stream columns sit at indices 0, 1 and 2, which
        /// UpdateInfo and the change handlers depend on.
        /// </summary>
        private static void ConfigureConnectionGrid(DataGridView g, DataGridViewTextBoxColumn id, DataGridViewTextBoxColumn name, DataGridViewComboBoxColumn stream)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = System.Windows.Forms.DockStyle.Fill;
            id.HeaderText = "id"; id.Visible = false;
            name.HeaderText = "Name"; name.ReadOnly = true;
            stream.HeaderText = "Material Stream";
            g.Columns.AddRange(id, name, stream);
        }

        /// <summary>
        /// Three-column layout shared by the parameter and result grids. Only Value can be edited,
        /// and the read-only columns are shaded to show that.
        /// </summary>
        private static void ConfigurePVUGrid(DataGridView g, DataGridViewTextBoxColumn p, DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = System.Windows.Forms.DockStyle.Fill;
            p.HeaderText = "Parameter"; p.FillWeight = 60; p.ReadOnly = true;
            v.HeaderText = "Value"; v.FillWeight = 40;
            u.HeaderText = "Units"; u.FillWeight = 25; u.ReadOnly = true;
            p.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            u.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            g.Columns.AddRange(p, v, u);
        }

        /// <summary>
        /// Unlike the other grids, cuts can be added and deleted. The new-row placeholder is
        /// skipped when the cut list is rebuilt.
        /// </summary>
        private static void ConfigureCutsGrid(DataGridView g, DataGridViewTextBoxColumn name, DataGridViewTextBoxColumn tbp, DataGridViewTextBoxColumn outp, DataGridViewTextBoxColumn outt)
        {
            g.AllowUserToAddRows = true;
            g.AllowUserToDeleteRows = true;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = System.Windows.Forms.DockStyle.Fill;
            name.HeaderText = "Name"; name.FillWeight = 30;
            tbp.HeaderText = "Upper TBP"; tbp.FillWeight = 25;
            outp.HeaderText = "Outlet P"; outp.FillWeight = 25;
            outt.HeaderText = "Outlet T (0=auto)"; outt.FillWeight = 30;
            g.Columns.AddRange(name, tbp, outp, outt);
        }

        public System.Windows.Forms.GroupBox GroupBox5;
        /// <summary>
        /// Named as a label but it is an editable TextBox; its text becomes the object's tag when
        /// Enter is pressed.
        /// </summary>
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
        internal System.Windows.Forms.TabPage TabPage6;
        internal System.Windows.Forms.DataGridView gridFeeds;
        internal System.Windows.Forms.DataGridView gridProducts;
        internal System.Windows.Forms.DataGridView gridCuts;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colFId;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colFName;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colPId;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colPName;
        internal System.Windows.Forms.DataGridViewComboBoxColumn colFStream;
        internal System.Windows.Forms.DataGridViewComboBoxColumn colPStream;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colCName;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colCTBP;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colCOutP;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colCOutT;
        public System.Windows.Forms.DataGridView gridInput;
        public System.Windows.Forms.DataGridView gridOutput;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colIP;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colIV;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colIU;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colOP;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colOV;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colOU;
        public System.Windows.Forms.RichTextBox rtbAnnotations;
        internal System.Windows.Forms.ToolTip ToolTipChangeTag;
    }
}
