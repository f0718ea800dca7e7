/*
 * Edits one isomerization unit operation in a dockable window. UpdateInfo copies the unit's
 * status, port links, parameters and results into the controls, and holds Loaded false while it
 * refills them so the change events raised along the way write nothing back. Parameter edits go
 * through ApplyPropertyChange, which turns displayed units and percentages back into the stored
 * values on Config. Port edits go through ConnectionChanged, which links or unlinks streams on the
 * flowsheet, after which UpdateInfo rebuilds every grid. SimObject must be set before the form
 * loads, because Form_Load calls UpdateInfo, which reads it straight away.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Globalization;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Interfaces;

namespace WELNOLIO.UnitOperations.Refining.Isomerization.Editor
{
    public class FormEditorIsomerization : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// Unit being edited; every handler reads or writes it directly, so it has to be assigned
        /// before the form is shown.
        /// </summary>
        public IsomerizationUnitOperation SimObject;
        /// <summary>
        /// Gate for every write-back handler: while false, cell, text and annotation changes are
        /// ignored, so filling the controls cannot feed values back into SimObject.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// Unit system and number format saved by the last UpdateInfo; values are shown with them
        /// and typed values are converted back with the same units, so both directions stay
        /// consistent until the next refresh.
        /// </summary>
        SharedClasses.SystemsOfUnits.Units units;
        string nf;

        /// <summary>
        /// Each parameter row carries one of these keys in its Tag, and ApplyPropertyChange
        /// switches on them, so a key must stay unique and be used by both PopulateParameters and
        /// the switch.
        /// </summary>
        const string P_T   = "Config.ReactorTemperature";
        const string P_P   = "Config.ReactorPressure";
        const string P_LHSV= "Config.LHSV";
        const string P_HDUTY="Config.HeaterDutyPerKgFeed";
        const string P_BISO= "Config.BaseIsomerate";
        const string P_BLE = "Config.BaseLightEnds";
        const string P_FRON= "Config.FeedRON";
        const string P_IRON= "Config.IsomerateRON";
        const string P_ISOSUR = "Config.IsomerateSurrogate";
        const string P_LESUR  = "Config.LightEndsSurrogate";
        const string P_SFI = "Config.SFracIsomerate";
        const string P_SFL = "Config.SFracLightEnds";
        const string P_NFI = "Config.NFracIsomerate";
        const string P_NFL = "Config.NFracLightEnds";

        public FormEditorIsomerization()
        {
            InitializeComponent();
            // Runs after InitializeComponent, which sets ShowHint to DockLeft, so the global
            // default location replaces that value; reversing the two lines would lose the
            // setting.
            ShowHint = (WeifenLuo.WinFormsUI.Docking.DockState)WELNOLIO.GlobalSettings.Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            // Fills the controls first, so the font change applies to the complete layout.
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        public void UpdateInfo()
        {
            units = (SharedClasses.SystemsOfUnits.Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Cleared before any control is touched; for example, setting rtbAnnotations.Text
            // below would otherwise fire its TextChanged handler and write the same text back to
            // Annotation.
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;

            // Status is chosen in priority order: a calculated unit shows as calculated even if
            // inactive, then inactive, then an error, and only then not calculated.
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
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                string err = SimObject.ErrorMessage;
                // Long messages are cut so the label stays short: an 80-character error shows its
                // first 50 characters followed by "...".
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (err.Length > 50 ? err.Substring(0, 50) + "..." : err) + ")";
                lblStatus.ForeColor = System.Drawing.Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = System.Drawing.Color.Black;
            }

            // When both a spec and an adjust are attached, the adjust's tag is what remains,
            // because it is assigned last.
            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // One combo cell template is shared by both port grids; its first item is the empty
            // string, which ConnectionChanged reads as a request to unlink, followed by the tag of
            // every material stream in the flowsheet, linked or not.
            var matOpts = new System.Windows.Forms.DataGridViewComboBoxCell();
            matOpts.Items.Add("");
            matOpts.Items.AddRange(
                (from x in SimObject.FlowSheet.SimulationObjects.Values
                 where x.GraphicObject.ObjectType == Interfaces.Enums.GraphicObjects.ObjectType.MaterialStream
                 select x.GraphicObject.Tag).ToArray());

            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = matOpts;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = matOpts;

            // Column 0 holds the connector's position in the connector list, and the
            // CellValueChanged handlers use it to index InputConnectors or OutputConnectors, so
            // rows must be added in list order.
            gridFeeds.Rows.Clear();
            int i = 0;
            foreach (var c in SimObject.GraphicObject.InputConnectors)
            { gridFeeds.Rows.Add(new object[] { i, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedFrom.Tag : "" }); i++; }
            gridProducts.Rows.Clear();
            i = 0;
            foreach (var c in SimObject.GraphicObject.OutputConnectors)
            { gridProducts.Rows.Add(new object[] { i, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedTo.Tag : "" }); i++; }

            PopulateParameters();
            PopulateResults();
            Loaded = true;
        }

        private void PopulateParameters()
        {
            gridInput.Rows.Clear();
            var cfg = SimObject.Config;
            // Surrogate choices are every selected compound key, sorted without regard to case.
            var compNames = SimObject.FlowSheet.SelectedCompounds.Keys
                                    .OrderBy(k => k, StringComparer.OrdinalIgnoreCase).ToArray();

            // Each shown value is the stored one after conversion: temperature and pressure from
            // SI to the chosen units, heater duty divided by 1000 (350000 shows as 350 kJ/kg), and
            // fractions times 100 (0.85 shows as 85); ApplyPropertyChange applies the exact
            // inverse, so the two must change together.
            EditorGridHelpers.AddTextRow(gridInput, "Reactor Temperature",    cfg.ReactorTemperature.ConvertFromSI(units.temperature).ToString(nf),   units.temperature, P_T);
            EditorGridHelpers.AddTextRow(gridInput, "Reactor Pressure",       cfg.ReactorPressure.ConvertFromSI(units.pressure).ToString(nf),        units.pressure,    P_P);
            EditorGridHelpers.AddTextRow(gridInput, "LHSV",                   cfg.LHSV.ToString(nf),                                                  "1/h",             P_LHSV);
            EditorGridHelpers.AddTextRow(gridInput, "Heater Duty per kg Feed",(cfg.HeaterDutyPerKgFeed / 1000.0).ToString(nf),                        "kJ/kg",            P_HDUTY);
            EditorGridHelpers.AddTextRow(gridInput, "Base Isomerate",         (cfg.BaseIsomerate * 100.0).ToString(nf),                               "wt%",              P_BISO);
            EditorGridHelpers.AddTextRow(gridInput, "Base Light Ends",        (cfg.BaseLightEnds * 100.0).ToString(nf),                               "wt%",              P_BLE);
            EditorGridHelpers.AddTextRow(gridInput, "Feed RON",               cfg.FeedRON.ToString(nf),                                               "",                P_FRON);
            EditorGridHelpers.AddTextRow(gridInput, "Isomerate RON",          cfg.IsomerateRON.ToString(nf),                                          "",                P_IRON);
            // A surrogate that is not set appears as an empty selection instead of null.
            EditorGridHelpers.AddComboRow(gridInput, "Isomerate Surrogate",   compNames, cfg.IsomerateSurrogate ?? "", "", P_ISOSUR);
            EditorGridHelpers.AddComboRow(gridInput, "Light Ends Surrogate",  compNames, cfg.LightEndsSurrogate  ?? "", "", P_LESUR);
            EditorGridHelpers.AddTextRow(gridInput, "S Fraction to Isomerate",    (cfg.SFracIsomerate * 100.0).ToString(nf),                             "%",               P_SFI);
            EditorGridHelpers.AddTextRow(gridInput, "S Fraction to Light Ends",   (cfg.SFracLightEnds  * 100.0).ToString(nf),                             "%",               P_SFL);
            EditorGridHelpers.AddTextRow(gridInput, "N Fraction to Isomerate",    (cfg.NFracIsomerate  * 100.0).ToString(nf),                             "%",               P_NFI);
            EditorGridHelpers.AddTextRow(gridInput, "N Fraction to Light Ends",   (cfg.NFracLightEnds  * 100.0).ToString(nf),                             "%",               P_NFL);

            // Keys are the same text as the row labels passed above, so renaming a label means
            // renaming its key here as well.
            var tips = new System.Collections.Generic.Dictionary<string, string>
            {
                { "Reactor Temperature",   "Isomerization reactor inlet temperature. Lower T favours branched-paraffin equilibrium (higher octane)." },
                { "Reactor Pressure",      "Reactor operating pressure. Higher P suppresses cracking to light ends on Pt/chlorided-alumina catalysts." },
                { "LHSV",                  "Liquid Hourly Space Velocity (volumetric feed flow / catalyst volume). Lower LHSV increases conversion at the cost of throughput." },
                { "Heater Duty per kg Feed","Specific heat added to bring the feed to reactor inlet temperature." },
                { "Base Isomerate",        "Reference mass yield of isomerate at base conditions before RON-sensitivity corrections." },
                { "Base Light Ends",       "Reference mass yield of C1-C4 light ends (cracking by-products) at base conditions." },
                { "Feed RON",              "Research Octane Number of the feed paraffin cut; sets the starting point for the RON uplift calculation." },
                { "Isomerate RON",         "Target Research Octane Number of the isomerate product; determines the required conversion." },
                { "Isomerate Surrogate",   "Compound used to represent the branched-paraffin isomerate product in the outlet stream." },
                { "Light Ends Surrogate",  "Compound used to represent the light-end cracking by-products." },
                { "S Fraction to Isomerate",   "Fraction of feed sulfur that partitions to the isomerate product stream." },
                { "S Fraction to Light Ends",  "Fraction of feed sulfur that partitions to the light-ends stream." },
                { "N Fraction to Isomerate",   "Fraction of feed nitrogen that partitions to the isomerate product stream." },
                { "N Fraction to Light Ends",  "Fraction of feed nitrogen that partitions to the light-ends stream." },
            };
            EditorGridHelpers.ApplyTooltips(gridInput, tips);
        }

        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var r = SimObject.Results;
            // Before any calculation there are no results, so the grid holds a single hint row and
            // nothing else.
            if (r == null)
            {
                EditorGridHelpers.AddResultRow(gridOutput, "(No results - run Calculate)", "", "");
                return;
            }

            EditorGridHelpers.AddResultHeader(gridOutput, "Feed");
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Mass Flow",  r.FeedMassFlow.ConvertFromSI(units.massflow).ToString(nf),   units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow", r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Temperature",r.FeedTemperature.ConvertFromSI(units.temperature).ToString(nf),units.temperature);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Pressure",   r.FeedPressure.ConvertFromSI(units.pressure).ToString(nf),    units.pressure);

            EditorGridHelpers.AddResultHeader(gridOutput, "Isomerate");
            // The section header is added even when this product is null, leaving an empty section
            // under it.
            if (r.Isomerate != null)
            {
                EditorGridHelpers.AddResultRow(gridOutput, "Mass Flow",  r.Isomerate.MassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
                EditorGridHelpers.AddResultRow(gridOutput, "Sulfur",     r.Isomerate.SulfurWtPct.ToString(nf),    "wt%");
                EditorGridHelpers.AddResultRow(gridOutput, "Nitrogen",   r.Isomerate.NitrogenWtPct.ToString(nf),  "wt%");
            }

            EditorGridHelpers.AddResultHeader(gridOutput, "Light Ends");
            if (r.LightEnds != null)
            {
                EditorGridHelpers.AddResultRow(gridOutput, "Mass Flow",  r.LightEnds.MassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
                EditorGridHelpers.AddResultRow(gridOutput, "Sulfur",     r.LightEnds.SulfurWtPct.ToString(nf),    "wt%");
                EditorGridHelpers.AddResultRow(gridOutput, "Nitrogen",   r.LightEnds.NitrogenWtPct.ToString(nf),  "wt%");
            }

            EditorGridHelpers.AddResultHeader(gridOutput, "RON");
            EditorGridHelpers.AddResultRow(gridOutput, "Feed RON",      r.FeedRON.ToString(nf),     "");
            EditorGridHelpers.AddResultRow(gridOutput, "Isomerate RON", r.IsomerateRON.ToString(nf),"");

            EditorGridHelpers.AddResultHeader(gridOutput, "Duty");
            // The stored duty is divided by 1000 before the heat-flow conversion, so a stored 5000
            // goes into ConvertFromSI as 5.
            EditorGridHelpers.AddResultRow(gridOutput, "Heater Duty",   (r.HeaterDuty / 1000.0).ConvertFromSI(units.heatflow).ToString(nf), units.heatflow);

            // "Sulfur" and "Nitrogen" label rows in both the isomerate and light-ends sections, so
            // each of these tips covers two rows.
            var rTips = new System.Collections.Generic.Dictionary<string, string>
            {
                { "Sulfur",           "Total sulfur content of this product stream (wt%)." },
                { "Nitrogen",         "Total nitrogen content of this product stream (wt%)." },
                { "Feed RON",         "Research Octane Number of the feed paraffin cut." },
                { "Isomerate RON",    "Achieved Research Octane Number of the isomerate product." },
            };
            EditorGridHelpers.ApplyTooltips(gridOutput, rTips);
        }

        /// <summary>
        /// Writes one edited grid value into Config, picking the field by the row's key. A null or
        /// empty key, or a key not in the switch, changes nothing.
        /// </summary>
        private void ApplyPropertyChange(string tag, string val)
        {
            if (string.IsNullOrEmpty(tag)) return;
            var cfg = SimObject.Config;
            // An entry that does not parse leaves a numeric parameter unchanged. Text is read with
            // the current culture, the same culture the values are shown in.
            if (!double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out double d) && tag != P_ISOSUR && tag != P_LESUR) return;
            // The two surrogate keys get past the parse check even when the text is not a number;
            // for them d is unused and the raw text is stored. Numbers are scaled back: 85 typed
            // for Base Isomerate stores 0.85, and 350 for heater duty stores 350000.
            switch (tag)
            {
                case P_T:     cfg.ReactorTemperature = d.ConvertToSI(units.temperature); break;
                case P_P:     cfg.ReactorPressure    = d.ConvertToSI(units.pressure);    break;
                case P_LHSV:  cfg.LHSV               = d;               break;
                case P_HDUTY: cfg.HeaterDutyPerKgFeed= d * 1000.0;     break;
                case P_BISO:  cfg.BaseIsomerate      = d / 100.0;       break;
                case P_BLE:   cfg.BaseLightEnds      = d / 100.0;       break;
                case P_FRON:  cfg.FeedRON            = d;               break;
                case P_IRON:  cfg.IsomerateRON       = d;               break;
                case P_ISOSUR:cfg.IsomerateSurrogate = val;             break;
                case P_LESUR: cfg.LightEndsSurrogate = val;             break;
                case P_SFI:   cfg.SFracIsomerate     = d / 100.0;       break;
                case P_SFL:   cfg.SFracLightEnds     = d / 100.0;       break;
                case P_NFI:   cfg.NFracIsomerate     = d / 100.0;       break;
                case P_NFL:   cfg.NFracLightEnds     = d / 100.0;       break;
            }
        }

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only the Value column of a real row counts; header events with RowIndex -1 and edits
            // to other columns are ignored.
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            // A row without a Tag yields a null key, which ApplyPropertyChange ignores; an empty
            // cell is passed as "", which fails to parse and so leaves a numeric parameter as it
            // was.
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            SimObject.FlowSheet.UpdateInterface();
        }

        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // A combo selection is committed at once, so CellValueChanged fires when the user
            // picks an item, not only when the cell loses focus.
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Every grid error is handled here, so the grid's default error dialog does not appear and
        /// the failing operation is cancelled.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) { e.Cancel = true; }

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 2) return;
            // Reads back the connector index saved in hidden column 0; the cast relies on
            // UpdateInfo having stored an int there.
            int i = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
            string value = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            // UpdateInfo runs after every attempt, so a refused or failed link makes the row show
            // the connector's real state again.
            ConnectionChanged(SimObject.GraphicObject.InputConnectors[i], "In",  value); UpdateInfo();
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 2) return;
            int i = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
            string value = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            // Same as the inlet handler, but for outlet ports; an empty selection unlinks the
            // port.
            ConnectionChanged(SimObject.GraphicObject.OutputConnectors[i], "Out", value); UpdateInfo();
        }

        /// <summary>
        /// Links a port to the chosen stream or unlinks it. An empty value unlinks an attached
        /// port; otherwise the chosen object is found by its tag and linked, but only when its
        /// matching connector is free. Errors from the flowsheet are shown as messages and not
        /// thrown.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            IGraphicObject gobj = SimObject.GraphicObject;
            IFlowsheet fs = SimObject.GetFlowsheet();

            // Clearing a linked port only unlinks it: inlet links are removed from the upstream
            // object, outlet links from the downstream one.
            if (connector.IsAttached && value == "")
            {
                try { if (direction == "In") fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gobj); else fs.DisconnectObjects(gobj, connector.AttachedConnector.AttachedTo); }
                catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                fs.UpdateInterface(); return;
            }
            // An empty selection on a port that is not linked needs no action.
            if (value == "") return;

            // Finds the object by the tag picked in the combo, so the selection has to match a tag
            // exactly.
            ISimulationObject sel = fs.GetFlowsheetSimulationObject(value);
            IGraphicObject selGO = sel.GraphicObject;

            if (direction == "In")
            {
                // The new stream is checked before the existing link is dropped, so a refused
                // stream leaves this port connected as it was.
                if (connector.IsEnergyConnector ? selGO.InputConnectors[0].IsAttached : selGO.OutputConnectors[0].IsAttached)
                { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                if (connector.IsAttached)
                { try { fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gobj); } catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); } }
                // For an energy port this unit is the source and the chosen object's input 0 the
                // target; for a material feed the chosen stream's output 0 feeds this unit's input
                // at the connector's own index.
                if (connector.IsEnergyConnector)
                {
                    // Repeats the check made before the old link was dropped.
                    if (selGO.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try { fs.ConnectObjects(gobj, selGO, 0, 0); } catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                else
                {
                    if (selGO.OutputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try { fs.ConnectObjects(selGO, gobj, 0, gobj.InputConnectors.IndexOf(connector)); } catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
            }
            else
            {
                // An outlet needs the chosen stream's input 0 to be free; this is checked before
                // anything is unlinked, so a refusal leaves the current link in place.
                if (selGO.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                try
                {
                    // Unlink and link share one try, so if the unlink throws, the new link is not
                    // attempted.
                    if (connector.IsAttached) fs.DisconnectObjects(gobj, connector.AttachedConnector.AttachedTo);
                    fs.ConnectObjects(gobj, selGO, gobj.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
            }
            // Refreshes the flowsheet view once after any successful or failed link attempt on a
            // non-empty selection.
            fs.UpdateInterface();
        }

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // Typing only edits the text box; the tooltip, shown for 3000 ms, tells the user the
            // tag is applied on ENTER.
            if (Loaded) ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new System.Drawing.Point(0, lblTag.Height + 3), 3000);
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            // ENTER sets the new tag, refreshes the other open editors, and then updates this
            // window's title from the new tag.
            if (e.KeyCode == Keys.Return && Loaded)
            {
                SimObject.GraphicObject.Tag = lblTag.Text;
                SimObject.FlowSheet.UpdateOpenEditForms();
                this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
                ((WELNOLIO.Interfaces.IFlowsheetGUI)SimObject.FlowSheet).UpdateInterface();
            }
        }

        // --- Designer block ---
        private System.ComponentModel.IContainer components;
        public GroupBox GroupBox5;
        public TextBox lblTag;
        public Label lblConnectedTo;
        public Label lblStatus;
        public Label Label11;
        public Label Label12;
        public Label Label13;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabPageParams;
        private TabPage tabPageResults;
        private TabPage tabPage3;
        internal TabControl TabControl2;
        internal TabPage TabPage4;
        internal TabPage TabPage5;
        /// <summary>
        /// Both port grids use the column order id, name, stream; code elsewhere reads Columns[2]
        /// and Cells[0] by position, so the order set in ConfigureConnectionGrid must not change.
        /// </summary>
        internal DataGridView gridFeeds;
        internal DataGridView gridProducts;
        internal DataGridViewTextBoxColumn colFId;
        internal DataGridViewTextBoxColumn colFName;
        internal DataGridViewTextBoxColumn colPId;
        internal DataGridViewTextBoxColumn colPName;
        internal DataGridViewComboBoxColumn colFStream;
        internal DataGridViewComboBoxColumn colPStream;
        /// <summary>
        /// Columns are Parameter, Value and Units; only Value (index 1) can be edited and is the
        /// only column the change handler reacts to.
        /// </summary>
        public DataGridView gridInput;
        public DataGridView gridOutput;
        internal DataGridViewTextBoxColumn colIP;
        internal DataGridViewTextBoxColumn colIV;
        internal DataGridViewTextBoxColumn colIU;
        internal DataGridViewTextBoxColumn colOP;
        internal DataGridViewTextBoxColumn colOV;
        internal DataGridViewTextBoxColumn colOU;
        public RichTextBox rtbAnnotations;
        internal ToolTip ToolTipChangeTag;

        protected override void Dispose(bool disposing)
        {
            // Disposes the container that owns the tag tooltip before the base class disposes the
            // controls.
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            GroupBox5 = new GroupBox();
            lblTag = new TextBox();
            lblConnectedTo = new Label();
            lblStatus = new Label();
            Label13 = new Label();
            Label12 = new Label();
            Label11 = new Label();
            tabControl1 = new TabControl();
            tabPage1 = new TabPage();
            TabControl2 = new TabControl();
            TabPage4 = new TabPage();
            gridFeeds = new DataGridView();
            colFId = new DataGridViewTextBoxColumn();
            colFName = new DataGridViewTextBoxColumn();
            colFStream = new DataGridViewComboBoxColumn();
            TabPage5 = new TabPage();
            gridProducts = new DataGridView();
            colPId = new DataGridViewTextBoxColumn();
            colPName = new DataGridViewTextBoxColumn();
            colPStream = new DataGridViewComboBoxColumn();
            tabPageParams = new TabPage();
            gridInput = new DataGridView();
            colIP = new DataGridViewTextBoxColumn();
            colIV = new DataGridViewTextBoxColumn();
            colIU = new DataGridViewTextBoxColumn();
            tabPageResults = new TabPage();
            gridOutput = new DataGridView();
            colOP = new DataGridViewTextBoxColumn();
            colOV = new DataGridViewTextBoxColumn();
            colOU = new DataGridViewTextBoxColumn();
            tabPage3 = new TabPage();
            rtbAnnotations = new RichTextBox();
            ToolTipChangeTag = new ToolTip(components);
            GroupBox5.SuspendLayout();
            tabControl1.SuspendLayout();
            tabPage1.SuspendLayout();
            TabControl2.SuspendLayout();
            TabPage4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)gridFeeds).BeginInit();
            TabPage5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)gridProducts).BeginInit();
            tabPageParams.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)gridInput).BeginInit();
            tabPageResults.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)gridOutput).BeginInit();
            tabPage3.SuspendLayout();
            SuspendLayout();

            GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            GroupBox5.Controls.Add(lblTag);
            GroupBox5.Controls.Add(lblConnectedTo);
            GroupBox5.Controls.Add(lblStatus);
            GroupBox5.Controls.Add(Label13);
            GroupBox5.Controls.Add(Label12);
            GroupBox5.Controls.Add(Label11);
            GroupBox5.Location = new System.Drawing.Point(10, 6);
            GroupBox5.Size = new System.Drawing.Size(398, 98);
            GroupBox5.TabStop = false;
            GroupBox5.Text = "General Info";

            lblTag.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblTag.Location = new System.Drawing.Point(133, 19);
            lblTag.Size = new System.Drawing.Size(259, 20);
            lblTag.TextChanged += new EventHandler(lblTag_TextChanged);
            lblTag.KeyUp += new KeyEventHandler(lblTag_KeyUp);

            lblConnectedTo.AutoSize = true; lblConnectedTo.Location = new System.Drawing.Point(132, 72); lblConnectedTo.Text = "";
            lblStatus.AutoSize = true;      lblStatus.Location      = new System.Drawing.Point(132, 47); lblStatus.Text = "";
            Label13.AutoSize = true; Label13.Location = new System.Drawing.Point(9, 72); Label13.Text = "Linked to";
            Label12.AutoSize = true; Label12.Location = new System.Drawing.Point(9, 47); Label12.Text = "Status";
            Label11.AutoSize = true; Label11.Location = new System.Drawing.Point(9, 22); Label11.Text = "Object";

            tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            tabControl1.Controls.Add(tabPage1);
            tabControl1.Controls.Add(tabPageParams);
            tabControl1.Controls.Add(tabPageResults);
            tabControl1.Controls.Add(tabPage3);
            tabControl1.Location = new System.Drawing.Point(10, 109);
            tabControl1.Size = new System.Drawing.Size(398, 555);
            tabControl1.SelectedIndex = 0;

            tabPage1.Controls.Add(TabControl2);
            tabPage1.Padding = new Padding(3);
            tabPage1.Text = "Connections"; tabPage1.UseVisualStyleBackColor = true;

            TabControl2.Controls.Add(TabPage4);
            TabControl2.Controls.Add(TabPage5);
            TabControl2.Dock = DockStyle.Fill;
            TabPage4.Controls.Add(gridFeeds);
            TabPage4.Padding = new Padding(3);
            TabPage4.Text = "Inlet Ports"; TabPage4.UseVisualStyleBackColor = true;
            TabPage5.Controls.Add(gridProducts);
            TabPage5.Padding = new Padding(3);
            TabPage5.Text = "Outlet Ports"; TabPage5.UseVisualStyleBackColor = true;

            ConfigureConnectionGrid(gridFeeds, colFId, colFName, colFStream);
            gridFeeds.CellValueChanged += new DataGridViewCellEventHandler(gridFeeds_CellValueChanged);
            gridFeeds.CurrentCellDirtyStateChanged += new EventHandler(gridAny_CurrentCellDirtyStateChanged);
            gridFeeds.DataError += new DataGridViewDataErrorEventHandler(gridAny_DataError);

            ConfigureConnectionGrid(gridProducts, colPId, colPName, colPStream);
            gridProducts.CellValueChanged += new DataGridViewCellEventHandler(gridProducts_CellValueChanged);
            gridProducts.CurrentCellDirtyStateChanged += new EventHandler(gridAny_CurrentCellDirtyStateChanged);
            gridProducts.DataError += new DataGridViewDataErrorEventHandler(gridAny_DataError);

            tabPageParams.Controls.Add(gridInput);
            tabPageParams.Padding = new Padding(3);
            tabPageParams.Text = "Parameters"; tabPageParams.UseVisualStyleBackColor = true;
            ConfigurePVUGrid(gridInput, colIP, colIV, colIU);
            gridInput.CellValueChanged += new DataGridViewCellEventHandler(gridInput_CellValueChanged);
            gridInput.CurrentCellDirtyStateChanged += new EventHandler(gridAny_CurrentCellDirtyStateChanged);
            gridInput.DataError += new DataGridViewDataErrorEventHandler(gridAny_DataError);

            tabPageResults.Controls.Add(gridOutput);
            tabPageResults.Padding = new Padding(3);
            tabPageResults.Text = "Results"; tabPageResults.UseVisualStyleBackColor = true;
            ConfigurePVUGrid(gridOutput, colOP, colOV, colOU);
            gridOutput.ReadOnly = true;

            tabPage3.Controls.Add(rtbAnnotations);
            tabPage3.Text = "Annotations"; tabPage3.UseVisualStyleBackColor = true;
            rtbAnnotations.Dock = DockStyle.Fill;
            rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = rtbAnnotations.Text; };

            ToolTipChangeTag.ToolTipIcon = ToolTipIcon.Info;
            ToolTipChangeTag.ToolTipTitle = "Info";

            AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            AutoScaleMode  = AutoScaleMode.Dpi;
            ClientSize     = new System.Drawing.Size(416, 680);
            Controls.Add(tabControl1);
            Controls.Add(GroupBox5);
            DockAreas      = WeifenLuo.WinFormsUI.Docking.DockAreas.Float | WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft | WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight | WeifenLuo.WinFormsUI.Docking.DockAreas.DockTop | WeifenLuo.WinFormsUI.Docking.DockAreas.DockBottom;
            Font           = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            Name           = "FormEditorIsomerization";
            ShowHint       = WeifenLuo.WinFormsUI.Docking.DockState.DockLeft;
            Text           = "Shortcut Isomerization Unit";
            Load += new EventHandler(Form_Load);

            GroupBox5.ResumeLayout(false);  GroupBox5.PerformLayout();
            tabControl1.ResumeLayout(false);
            tabPage1.ResumeLayout(false);  TabControl2.ResumeLayout(false);
            TabPage4.ResumeLayout(false);  ((System.ComponentModel.ISupportInitialize)gridFeeds).EndInit();
            TabPage5.ResumeLayout(false);  ((System.ComponentModel.ISupportInitialize)gridProducts).EndInit();
            tabPageParams.ResumeLayout(false); ((System.ComponentModel.ISupportInitialize)gridInput).EndInit();
            tabPageResults.ResumeLayout(false); ((System.ComponentModel.ISupportInitialize)gridOutput).EndInit();
            tabPage3.ResumeLayout(false);
            ResumeLayout(false);
        }

        /// <summary>
        /// Sets up a port grid with fixed rows and adds the columns in the order id, name, stream;
        /// the stream column sits at index 2 and gets its shared combo template in UpdateInfo.
        /// </summary>
        private static void ConfigureConnectionGrid(DataGridView g, DataGridViewTextBoxColumn id, DataGridViewTextBoxColumn name, DataGridViewComboBoxColumn stream)
        {
            g.AllowUserToAddRows = false; g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;  g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            id.HeaderText = "id"; id.Visible = false;
            name.HeaderText = "Name"; name.ReadOnly = true;
            stream.HeaderText = "Material Stream";
            g.Columns.AddRange(new DataGridViewColumn[] { id, name, stream });
        }

        /// <summary>
        /// Sets up a parameter/value/unit grid with fixed rows; only the Value column can be
        /// edited, and the shaded read-only Parameter and Units columns show where input is not
        /// possible.
        /// </summary>
        private static void ConfigurePVUGrid(DataGridView g, DataGridViewTextBoxColumn p, DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
        {
            g.AllowUserToAddRows = false; g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible  = false; g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            p.HeaderText = "Parameter"; p.FillWeight = 60F;  p.ReadOnly = true;
            v.HeaderText = "Value";     v.FillWeight = 40F;
            u.HeaderText = "Units";     u.FillWeight = 25F;  u.ReadOnly = true;
            p.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            u.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            g.Columns.AddRange(new DataGridViewColumn[] { p, v, u });
        }
    }
}
