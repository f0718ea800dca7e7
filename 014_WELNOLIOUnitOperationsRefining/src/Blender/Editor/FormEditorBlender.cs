/*
 * Docked WinForms editor that shows and edits one blender unit operation held in SimObject.
 * UpdateInfo copies the object's state into the header labels, the inlet and outlet connection
 * grids, the parameter grid and the results grid. Loaded is false while the grids are refilled, so
 * the change handlers ignore edits made by code. Changes made by the user flow back the other way.
 * Parameter edits go into Config through ApplyPropertyChange, stream picks go through
 * ConnectionChanged and then trigger a full UpdateInfo, the tag is committed when Enter is
 * pressed, and annotation text is copied as it is typed. SimObject must be assigned before the
 * form loads, because Form_Load calls UpdateInfo.
 */
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects.Process;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.Extras;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.UnitOperations.Refining.Shared;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Units = WELNOLIO.SharedClasses.SystemsOfUnits.Units;

namespace WELNOLIO.UnitOperations.Refining.Blender.Editor
{
    /// <summary>
    /// Editor form for the blender. Every displayed value is re-read from SimObject on each
    /// UpdateInfo call, so the form keeps no copy of the model beyond the cached unit system and
    /// number format.
    /// </summary>
    public class FormEditorBlender : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// Must be set by the caller before the form is shown. Nearly every method dereferences it
        /// without a null check.
        /// </summary>
        public BlenderUnitOperation SimObject;
        /// <summary>
        /// Guard flag for the handlers. It is false from the start of UpdateInfo until every grid
        /// is rebuilt, so filling cells does not write values back or start reconnections.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// Cached by UpdateInfo so that PopulateResults converts SI values into the units currently
        /// selected for the flowsheet.
        /// </summary>
        private Units units;
        /// <summary>
        /// Number format string cached with the units. It is applied to every numeric result cell.
        /// </summary>
        private string nf;

        /// <summary>
        /// Row key that links the Pressure Mode row built in PopulateParameters to the branch in
        /// ApplyPropertyChange. Both sides must use this same constant.
        /// </summary>
        private const string P_PMODE = "Config.PressureMode";

        public FormEditorBlender()
        {
            InitializeComponent();
            // Runs after InitializeComponent, so the dock state from the global settings overrides
            // the DockLeft hint set in the designer code.
            ShowHint = (WeifenLuo.WinFormsUI.Docking.DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            // Fills every control before the default-font change is applied to the form.
            UpdateInfo();
            ExtensionMethods.FormExtensions.ChangeDefaultFont(this);
        }

        public void UpdateInfo()
        {
            units = SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;

            // Cleared before any grid is touched, because Rows.Clear and Rows.Add raise
            // CellValueChanged.
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;

            // Status precedence is calculated, then inactive, then error, then not calculated. A
            // calculated object shows blue even if it is inactive.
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
            else if ((SimObject.ErrorMessage?.Length ?? 0) > 0)
            {
                var err = SimObject.ErrorMessage;
                // Long errors are cut to 50 characters. An 80-character message shows its first 50
                // characters followed by "...".
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (err.Length > 50 ? err.Substring(0, 50) + "..." : err) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            lblConnectedTo.Text = "";
            // When both a spec and an adjust are attached, the adjust's tag wins because it is
            // assigned last.
            if (SimObject.IsSpecAttached)
            {
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            }
            if (SimObject.IsAdjustAttached)
            {
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;
            }

            // One combo template shared by both connection grids. Its first item is an empty
            // entry, which ConnectionChanged treats as a disconnect request; the remaining items
            // are the tags of every material stream in the flowsheet.
            var datasource = new DataGridViewComboBoxCell();
            datasource.Items.Add("");
            datasource.Items.AddRange(SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                .Select(x2 => x2.GraphicObject.Tag).ToArray());

            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = datasource;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = datasource;

            // Each row stores its connector's position in the hidden column 0. The
            // CellValueChanged handlers read it back to index InputConnectors or OutputConnectors.
            // For example, the third inlet gets id 2.
            gridFeeds.Rows.Clear();
            var c = 0;
            foreach (var gsocon in SimObject.GraphicObject.InputConnectors)
            {
                // An attached inlet shows the tag of the object feeding it (AttachedFrom). An
                // unattached one shows the empty entry.
                gridFeeds.Rows.Add(new object[] { c, gsocon.ConnectorName, gsocon.IsAttached ? gsocon.AttachedConnector.AttachedFrom.Tag : "" });
                c += 1;
            }
            gridProducts.Rows.Clear();
            c = 0;
            foreach (var gsocon in SimObject.GraphicObject.OutputConnectors)
            {
                // Outlets show the downstream object's tag (AttachedTo) instead.
                gridProducts.Rows.Add(new object[] { c, gsocon.ConnectorName, gsocon.IsAttached ? gsocon.AttachedConnector.AttachedTo.Tag : "" });
                c += 1;
            }

            // PopulateResults depends on units and nf, which were assigned at the top of this
            // method.
            PopulateParameters();
            PopulateResults();

            Loaded = true;
        }

        private void PopulateParameters()
        {
            gridInput.Rows.Clear();
            var cfg = SimObject.Config;

            // Offers Min and Average, showing Min when Config.PressureMode is null. The units cell
            // is left empty, and P_PMODE is passed so that later edits can be routed by key.
            EditorGridHelpers.AddComboRow(gridInput, "Pressure Mode",
                new[] { "Min", "Average" }, cfg.PressureMode ?? "Min", "", P_PMODE);
            EditorGridHelpers.ApplyTooltips(gridInput, new Dictionary<string, string>
            {
                { "Pressure Mode", "How the outlet pressure is computed from the connected inlets: Min takes the lowest inlet pressure; Average takes the mass-weighted mean." },
            });
        }

        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var r = SimObject.Results;
            // With no results yet, the grid holds a single placeholder row and no section headers.
            if (r == null)
            {
                EditorGridHelpers.AddResultRow(gridOutput, "(No results - run Calculate)", "", "");
                return;
            }

            EditorGridHelpers.AddResultHeader(gridOutput, "Pool");
            EditorGridHelpers.AddResultRow(gridOutput, "Inlets Connected", r.InletsConnected.ToString(), "");
            // Flows, temperature and pressure are held in SI and converted to the selected unit
            // system. The unit label goes into the third column.
            EditorGridHelpers.AddResultRow(gridOutput, "Total Mass Flow", r.TotalMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Total Molar Flow", r.TotalMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Outlet Temperature", r.OutletTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature);
            EditorGridHelpers.AddResultRow(gridOutput, "Outlet Pressure", r.OutletPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure);

            EditorGridHelpers.AddResultHeader(gridOutput, "Contaminants (pooled)");
            // Pool contaminant values are shown as stored, with fixed unit labels and no unit
            // conversion.
            EditorGridHelpers.AddResultRow(gridOutput, "Sulfur", r.Pool.SulfurWtPct.ToString(nf), "wt%");
            EditorGridHelpers.AddResultRow(gridOutput, "Nitrogen", r.Pool.NitrogenWtPct.ToString(nf), "wt%");
            EditorGridHelpers.AddResultRow(gridOutput, "Mercaptan Sulfur", r.Pool.MercaptanSulfurWtPct.ToString(nf), "wt%");
            EditorGridHelpers.AddResultRow(gridOutput, "Ni", r.Pool.NiPpm.ToString(nf), "ppm");
            EditorGridHelpers.AddResultRow(gridOutput, "V", r.Pool.VPpm.ToString(nf), "ppm");
            EditorGridHelpers.AddResultRow(gridOutput, "Fe", r.Pool.FePpm.ToString(nf), "ppm");
            EditorGridHelpers.AddResultRow(gridOutput, "CCR", r.Pool.CCRWtPct.ToString(nf), "wt%");
            EditorGridHelpers.AddResultRow(gridOutput, "Asphaltenes", r.Pool.AsphaltenesWtPct.ToString(nf), "wt%");
            EditorGridHelpers.AddResultRow(gridOutput, "TAN", r.Pool.TAN.ToString(nf), "mgKOH/g");

            EditorGridHelpers.ApplyTooltips(gridOutput, new Dictionary<string, string>
            {
                { "Sulfur", "Mass-weighted pooled total sulfur content of the blended outlet." },
                { "Nitrogen", "Mass-weighted pooled total nitrogen content of the blended outlet." },
                { "Mercaptan Sulfur", "Pooled mercaptan (RSH) sulfur fraction of the blend; subset of total sulfur." },
                { "Ni", "Pooled nickel content of the blend; relevant for downstream catalyst poisoning (FCC/HDT)." },
                { "V", "Pooled vanadium content of the blend; relevant for catalyst deactivation and fouling." },
                { "Fe", "Pooled iron content of the blend; indicator of corrosion/tramp metals carried with the feed." },
                { "CCR", "Pooled Conradson Carbon Residue of the blend; predicts coke make in thermal/catalytic conversion." },
                { "Asphaltenes", "Pooled asphaltene content of the blend; governs stability and fouling propensity." },
                { "TAN", "Pooled Total Acid Number of the blend; drives naphthenic-acid corrosion risk." },
            });
        }

        /// <summary>
        /// Writes one edited value into Config by matching the row key. Null or empty keys, and
        /// keys other than P_PMODE, change nothing. The string is stored as is, so the allowed
        /// values come only from the combo's item list.
        /// </summary>
        private void ApplyPropertyChange(string tag, string val)
        {
            if (string.IsNullOrEmpty(tag)) return;
            var cfg = SimObject.Config;
            if (tag == P_PMODE) { cfg.PressureMode = val; }
        }

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            // Only the Value column (index 1) is editable. Header-row events carry a negative
            // RowIndex and are skipped.
            if (e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            // Lets the flowsheet refresh its views after the configuration change.
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// A combo cell normally commits only when the user leaves the cell. Committing as soon as
        /// it is dirty makes CellValueChanged fire the moment an item is picked.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var grid = (DataGridView)sender;
            if (grid.IsCurrentCellDirty && grid.CurrentCell is DataGridViewComboBoxCell)
                grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Shared DataError handler for all three editable grids.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Cancels the data error event, for example when a cell holds a value that is not in
            // its combo list, rather than letting the grid raise it further.
            e.Cancel = true;
        }

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Column 2 is the stream combo. Before Loaded is set, changes come from UpdateInfo
            // itself and are ignored.
            if (Loaded && e.ColumnIndex == 2)
            {
                // Reads back the connector index stored by UpdateInfo; it is boxed as an int, so
                // the cast matches.
                int num = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
                string val = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                ConnectionChanged(SimObject.GraphicObject.InputConnectors[num], "In", val);
                // Rebuilds the whole form from the model, so the grids show the real connection
                // state after the attempt, including when it was refused.
                UpdateInfo();
            }
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (Loaded && e.ColumnIndex == 2)
            {
                // Same index lookup as the inlet handler, using OutputConnectors.
                int num = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
                string val = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                ConnectionChanged(SimObject.GraphicObject.OutputConnectors[num], "Out", val);
                UpdateInfo();
            }
        }

        /// <summary>
        /// Applies one stream pick to one connector. An empty value detaches an attached connector,
        /// and has no effect if the connector is already unattached. A tag looks up that object,
        /// refuses if its matching port 0 is taken, detaches any current link on this connector,
        /// then connects. Flowsheet errors are shown as messages rather than thrown.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            IGraphicObject graphicObject = SimObject.GraphicObject;
            IFlowsheet flowsheet = SimObject.GetFlowsheet();
            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In")
                    {
                        // For an inlet, the link runs from the upstream object into this blender.
                        flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, graphicObject);
                    }
                    else
                    {
                        flowsheet.DisconnectObjects(graphicObject, connector.AttachedConnector.AttachedTo);
                    }
                }
                catch (Exception ex)
                {
                    flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError);
                }
                flowsheet.UpdateInterface();
            }
            else if (!(value == ""))
            {
                // The value is a tag taken from the combo list and is resolved through the
                // flowsheet.
                IGraphicObject other = flowsheet.GetFlowsheetSimulationObject(value).GraphicObject;
                if (direction == "In")
                {
                    // For an energy inlet, the link is made from this blender's port 0 to the
                    // selected object's input port 0.
                    if (connector.IsEnergyConnector)
                    {
                        // Aborts without changing anything if the chosen object's input 0 is
                        // already in use.
                        if (other.InputConnectors[0].IsAttached)
                        {
                            flowsheet.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                            return;
                        }
                        try
                        {
                            if (connector.IsAttached)
                            {
                                flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, graphicObject);
                            }
                            flowsheet.ConnectObjects(graphicObject, other, 0, 0);
                        }
                        catch (Exception ex)
                        {
                            flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError);
                        }
                    }
                    else
                    {
                        // A material inlet needs the chosen stream's output 0 to be free, since
                        // that port feeds the blender.
                        if (other.OutputConnectors[0].IsAttached)
                        {
                            flowsheet.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                            return;
                        }
                        try
                        {
                            if (connector.IsAttached)
                            {
                                flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, graphicObject);
                            }
                            // The target port is this connector's position. Picking a stream on
                            // the inlet at index 2 calls ConnectObjects(other, blender, 0, 2).
                            flowsheet.ConnectObjects(other, graphicObject, 0, graphicObject.InputConnectors.IndexOf(connector));
                        }
                        catch (Exception ex)
                        {
                            flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError);
                        }
                    }
                }
                else
                {
                    // An outlet needs the chosen stream's input 0 to be free.
                    if (other.InputConnectors[0].IsAttached)
                    {
                        flowsheet.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                        return;
                    }
                    try
                    {
                        if (connector.IsAttached)
                        {
                            flowsheet.DisconnectObjects(graphicObject, connector.AttachedConnector.AttachedTo);
                        }
                        // Connects this blender's outlet at the connector's index to the stream's
                        // input 0.
                        flowsheet.ConnectObjects(graphicObject, other, graphicObject.OutputConnectors.IndexOf(connector), 0);
                    }
                    catch (Exception ex)
                    {
                        flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError);
                    }
                }
                // Runs after any connect attempt, whether or not it succeeded.
                flowsheet.UpdateInterface();
            }
        }

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // Reminds the user that typing alone does not rename the object. The hint is shown
            // just below the box for 3000 ms.
            if (Loaded) ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new Point(0, lblTag.Height + 3), 3000);
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            // The new tag is applied only on Enter; until then, edits stay in the text box.
            if (e.KeyCode == Keys.Return && Loaded)
            {
                SimObject.GraphicObject.Tag = lblTag.Text;
                // Lets other open editors show the new tag before this form's caption is rebuilt.
                SimObject.FlowSheet.UpdateOpenEditForms();
                this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
                ((IFlowsheetGUI)SimObject.FlowSheet).UpdateInterface();
            }
        }

        #region "Designer"
        /// <summary>
        /// Disposes the component container, which owns the tooltip, then the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls in code, suspending layout until all of them are set. The two
        /// connection grids and the two parameter/value/unit grids are configured through shared
        /// helpers before their events are wired. The annotation box copies its text into SimObject
        /// only while Loaded is true.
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

            // GroupBox5
            this.GroupBox5.Anchor = ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right);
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
            // lblTag
            this.lblTag.Anchor = ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right);
            this.lblTag.Location = new System.Drawing.Point(133, 19);
            this.lblTag.Size = new System.Drawing.Size(259, 20);
            this.lblTag.TextChanged += new System.EventHandler(this.lblTag_TextChanged);
            this.lblTag.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lblTag_KeyUp);
            // lblConnectedTo
            this.lblConnectedTo.AutoSize = true;
            this.lblConnectedTo.Location = new System.Drawing.Point(132, 72);
            this.lblConnectedTo.Text = "";
            // lblStatus
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(132, 47);
            this.lblStatus.Text = "";
            // Label13
            this.Label13.AutoSize = true;
            this.Label13.Location = new System.Drawing.Point(9, 72);
            this.Label13.Text = "Linked to";
            // Label12
            this.Label12.AutoSize = true;
            this.Label12.Location = new System.Drawing.Point(9, 47);
            this.Label12.Text = "Status";
            // Label11
            this.Label11.AutoSize = true;
            this.Label11.Location = new System.Drawing.Point(9, 22);
            this.Label11.Text = "Object";

            // tabControl1
            this.tabControl1.Anchor = ((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right));
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPageParams);
            this.tabControl1.Controls.Add(this.tabPageResults);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new System.Drawing.Point(10, 109);
            this.tabControl1.Size = new System.Drawing.Size(398, 555);
            this.tabControl1.SelectedIndex = 0;
            // tabPage1
            this.tabPage1.Controls.Add(this.TabControl2);
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Text = "Connections";
            this.tabPage1.UseVisualStyleBackColor = true;
            // TabControl2
            this.TabControl2.Controls.Add(this.TabPage4);
            this.TabControl2.Controls.Add(this.TabPage5);
            this.TabControl2.Dock = DockStyle.Fill;
            // TabPage4
            this.TabPage4.Controls.Add(this.gridFeeds);
            this.TabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage4.Text = "Inlet Ports";
            this.TabPage4.UseVisualStyleBackColor = true;
            // TabPage5
            this.TabPage5.Controls.Add(this.gridProducts);
            this.TabPage5.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage5.Text = "Outlet Ports";
            this.TabPage5.UseVisualStyleBackColor = true;

            // gridFeeds
            ConfigureConnectionGrid(gridFeeds, colFId, colFName, colFStream);
            this.gridFeeds.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // gridProducts
            ConfigureConnectionGrid(gridProducts, colPId, colPName, colPStream);
            this.gridProducts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // tabPageParams
            this.tabPageParams.Controls.Add(this.gridInput);
            this.tabPageParams.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.UseVisualStyleBackColor = true;
            ConfigurePVUGrid(gridInput, colIP, colIV, colIU);
            this.gridInput.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // tabPageResults
            this.tabPageResults.Controls.Add(this.gridOutput);
            this.tabPageResults.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageResults.Text = "Results";
            this.tabPageResults.UseVisualStyleBackColor = true;
            ConfigurePVUGrid(gridOutput, colOP, colOV, colOU);
            this.gridOutput.ReadOnly = true;

            // tabPage3
            this.tabPage3.Controls.Add(this.rtbAnnotations);
            this.tabPage3.Text = "Annotations";
            this.tabPage3.UseVisualStyleBackColor = true;
            this.rtbAnnotations.Dock = DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };

            // ToolTipChangeTag
            this.ToolTipChangeTag.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.ToolTipChangeTag.ToolTipTitle = "Info";

            // Form
            this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(416, 680);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = ((WeifenLuo.WinFormsUI.Docking.DockAreas)(((((WeifenLuo.WinFormsUI.Docking.DockAreas.Float | WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockTop) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockBottom)));
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f);
            this.Name = "FormEditorBlender";
            this.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockLeft;
            this.Text = "Shortcut Product Blender";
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
        internal System.Windows.Forms.DataGridView gridFeeds;
        internal System.Windows.Forms.DataGridView gridProducts;
        /// <summary>
        /// Column order is id, name, then stream, giving the indices 0 and 2 that the connection
        /// handlers read.
        /// </summary>
        internal System.Windows.Forms.DataGridViewTextBoxColumn colFId, colFName, colPId, colPName;
        internal System.Windows.Forms.DataGridViewComboBoxColumn colFStream, colPStream;
        public System.Windows.Forms.DataGridView gridInput;
        public System.Windows.Forms.DataGridView gridOutput;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colIP, colIV, colIU, colOP, colOV, colOU;
        public System.Windows.Forms.RichTextBox rtbAnnotations;
        internal System.Windows.Forms.ToolTip ToolTipChangeTag;

        /// <summary>
        /// Gives a connection grid fixed rows and three columns in the order id (hidden), name
        /// (read-only) and stream (combo). Adding the columns in this order fixes the indices used
        /// by UpdateInfo and the handlers.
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
        /// Gives a parameter or result grid three columns. Only the Value column is editable, which
        /// matches the column 1 check in gridInput_CellValueChanged. The parameter and unit columns
        /// get the control background colour to mark them as read-only.
        /// </summary>
        private static void ConfigurePVUGrid(DataGridView g, DataGridViewTextBoxColumn p, DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            p.HeaderText = "Parameter"; p.FillWeight = 60; p.ReadOnly = true;
            v.HeaderText = "Value"; v.FillWeight = 40;
            u.HeaderText = "Units"; u.FillWeight = 25; u.ReadOnly = true;
            p.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            u.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            g.Columns.AddRange(new DataGridViewColumn[] { p, v, u });
        }
        #endregion
    }
}
