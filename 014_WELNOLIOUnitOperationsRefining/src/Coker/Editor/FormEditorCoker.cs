/*
 * Provides a dockable editor for a coker unit operation that shows its tag, status, port
 * connections, configuration parameters and calculated results, and writes user edits back to the
 * simulation object. UpdateInfo rebuilds every grid from SimObject and its flowsheet, with the
 * Loaded flag off while rows are added so that the change handlers ignore that work. Edits in the
 * parameter grid go through ApplyPropertyChange, which turns display units back into stored units.
 * Edits in the port grids go through ConnectionChanged, which disconnects and reconnects flowsheet
 * objects and then rebuilds the form. SimObject must be assigned before the form loads, because
 * Form_Load calls UpdateInfo.
 */
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.Refining.Shared;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace WELNOLIO.UnitOperations.Refining.Coker.Editor
{

    public class FormEditorCoker
        : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// The edited unit operation; every handler reads its Config, Results, GraphicObject and
        /// FlowSheet, so it must be non-null before Form_Load runs.
        /// </summary>
        public CokerUnitOperation SimObject;
        /// <summary>
        /// Off while UpdateInfo refills controls and on afterwards; every change handler checks it,
        /// so rows added in code are never mistaken for user edits.
        /// </summary>
        public bool Loaded;

        /// <summary>
        /// Unit system and number format cached by UpdateInfo; ApplyPropertyChange converts typed
        /// values with the units from the last refresh, not from the current flowsheet options.
        /// </summary>
        private WELNOLIO.SharedClasses.SystemsOfUnits.Units units;
        private string nf;

        // Field name constants
        private const string P_T = "Config.HeaterOutletTemperature";
        private const string P_P = "Config.DrumPressure";
        private const string P_HDUTY = "Config.HeaterDutyPerKgFeed";
        private const string P_CCRF = "Config.CokeFromCCRFactor";
        private const string P_GB = "Config.GasBase";
        private const string P_GCCR = "Config.GasCCRSlope";
        private const string P_NB = "Config.NaphthaBase";
        private const string P_NCCR = "Config.NaphthaCCRSlope";
        private const string P_DGTG = "Config.DryGasOfTotalGas";
        private const string P_LGOGO = "Config.LGOofGasOil";
        private const string P_FCCR = "Config.FallbackCCR";
        private const string P_DGSUR = "Config.DryGasSurrogate";
        private const string P_LPGSUR = "Config.LPGSurrogate";
        private const string P_NAPSUR = "Config.NaphthaSurrogate";
        private const string P_LGOSUR = "Config.LGOSurrogate";

        public FormEditorCoker()
        {
            this.InitializeComponent();
            // Runs after InitializeComponent, so the globally configured dock location replaces
            // the DockLeft hint set by the designer code.
            this.ShowHint = (WeifenLuo.WinFormsUI.Docking.DockState)WELNOLIO.GlobalSettings.Settings.DefaultEditFormLocation;
        }

        /// <summary>
        /// Fills the controls on first show; the form is empty until this runs.
        /// </summary>
        private void Form_Load(object sender, EventArgs e)
        {
            this.UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Rebuilds the whole form from SimObject. Both port-grid handlers call it again after a
        /// connection change, so it has to stay safe to call repeatedly and must leave Loaded true
        /// at the end.
        /// </summary>
        public void UpdateInfo()
        {
            this.units = (WELNOLIO.SharedClasses.SystemsOfUnits.Units)this.SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            this.nf = this.SimObject.FlowSheet.FlowsheetOptions.NumberFormat;

            Loaded = false;

            this.Text = this.SimObject.GraphicObject.Tag + " (" + this.SimObject.GetDisplayName() + ")";
            lblTag.Text = this.SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = this.SimObject.Annotation;

            // Status checks run in priority order: a calculated object shows blue even if
            // inactive, and an error only shows when the object is active and not calculated.
            if (this.SimObject.Calculated)
            {
                lblStatus.Text = this.SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + this.SimObject.LastUpdated.ToString() + ")";
                lblStatus.ForeColor = Color.Blue;
            }
            else if (!this.SimObject.GraphicObject.Active)
            {
                lblStatus.Text = this.SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = Color.Gray;
            }
            else if (this.SimObject.ErrorMessage != null && this.SimObject.ErrorMessage != "")
            {
                string Message = this.SimObject.ErrorMessage;
                // Long messages are cut for the label; an 80-character message shows its first 50
                // characters followed by "...".
                lblStatus.Text = this.SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + ((Message.Length > 50) ? Message.Substring(0, 50) + "..." : Message) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = this.SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            this.lblConnectedTo.Text = "";
            if (this.SimObject.IsSpecAttached)
            {
                this.lblConnectedTo.Text = this.SimObject.FlowSheet.SimulationObjects[this.SimObject.AttachedSpecId].GraphicObject.Tag;
            }
            // When both a spec and an adjust are attached, the adjust tag is written second and so
            // is the one displayed.
            if (this.SimObject.IsAdjustAttached)
            {
                this.lblConnectedTo.Text = this.SimObject.FlowSheet.SimulationObjects[this.SimObject.AttachedAdjustId].GraphicObject.Tag;
            }

            // One combo template shared by both port grids: a leading empty entry, which
            // ConnectionChanged treats as disconnect, followed by the tag of every material stream
            // in the flowsheet.
            var dgvcstream = new DataGridViewComboBoxCell();
            dgvcstream.Items.Add("");
            dgvcstream.Items.AddRange(this.SimObject.FlowSheet.SimulationObjects.Values.Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream).Select(x2 => x2.GraphicObject.Tag).ToArray());

            ((DataGridViewComboBoxColumn)this.gridFeeds.Columns[2]).CellTemplate = dgvcstream;
            ((DataGridViewComboBoxColumn)this.gridProducts.Columns[2]).CellTemplate = dgvcstream;

            gridFeeds.Rows.Clear();
            int i = 0;
            foreach (IConnectionPoint cp in this.SimObject.GraphicObject.InputConnectors)
            {
                // The first cell stores the connector's position in InputConnectors; the change
                // handler reads it back as an int to find the connector, so rows must be added in
                // connector order.
                gridFeeds.Rows.Add(new object[] { i, cp.ConnectorName, (cp.IsAttached) ? cp.AttachedConnector.AttachedFrom.Tag : "" });
                i++;
            }

            gridProducts.Rows.Clear();
            i = 0;
            foreach (IConnectionPoint cp in this.SimObject.GraphicObject.OutputConnectors)
            {
                gridProducts.Rows.Add(new object[] { i, cp.ConnectorName, (cp.IsAttached) ? cp.AttachedConnector.AttachedTo.Tag : "" });
                i++;
            }

            this.PopulateParameters();
            this.PopulateResults();

            Loaded = true;
        }

        private void PopulateParameters()
        {
            this.gridInput.Rows.Clear();
            var cfg = this.SimObject.Config;
            // Compound names sorted without regard to case for the surrogate combo lists.
            string[] compounds = this.SimObject.FlowSheet.SelectedCompounds.Keys.OrderBy(k => k, StringComparer.OrdinalIgnoreCase).ToArray();

            EditorGridHelpers.AddTextRow(gridInput, "Heater Outlet Temperature", cfg.HeaterOutletTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_T);
            EditorGridHelpers.AddTextRow(gridInput, "Drum Pressure", cfg.DrumPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_P);
            // Stored per-kg duty is shown divided by 1000 as kJ/kg, so a stored 1500000 shows as
            // 1500.
            EditorGridHelpers.AddTextRow(gridInput, "Heater Duty per kg Feed", (cfg.HeaterDutyPerKgFeed / 1000.0).ToString(nf), "kJ/kg", P_HDUTY);
            EditorGridHelpers.AddTextRow(gridInput, "Coke from CCR Factor", cfg.CokeFromCCRFactor.ToString(nf), "", P_CCRF);
            EditorGridHelpers.AddTextRow(gridInput, "Gas Base", cfg.GasBase.ToString(nf), "wt%", P_GB);
            EditorGridHelpers.AddTextRow(gridInput, "Gas CCR Slope", cfg.GasCCRSlope.ToString(nf), "", P_GCCR);
            EditorGridHelpers.AddTextRow(gridInput, "Naphtha Base", cfg.NaphthaBase.ToString(nf), "wt%", P_NB);
            EditorGridHelpers.AddTextRow(gridInput, "Naphtha CCR Slope", cfg.NaphthaCCRSlope.ToString(nf), "", P_NCCR);
            // Stored as a fraction and shown as a percent: 0.25 shows as 25.
            EditorGridHelpers.AddTextRow(gridInput, "Dry Gas of Total Gas", (cfg.DryGasOfTotalGas * 100.0).ToString(nf), "%", P_DGTG);
            EditorGridHelpers.AddTextRow(gridInput, "LGO of Gas Oil", (cfg.LGOofGasOil * 100.0).ToString(nf), "%", P_LGOGO);
            EditorGridHelpers.AddTextRow(gridInput, "Fallback CCR", cfg.FallbackCCR.ToString(nf), "wt%", P_FCCR);
            // A null surrogate is shown as an empty selection.
            EditorGridHelpers.AddComboRow(gridInput, "Dry Gas Surrogate", compounds, cfg.DryGasSurrogate ?? "", "", P_DGSUR);
            EditorGridHelpers.AddComboRow(gridInput, "LPG Surrogate", compounds, cfg.LPGSurrogate ?? "", "", P_LPGSUR);
            EditorGridHelpers.AddComboRow(gridInput, "Naphtha Surrogate", compounds, cfg.NaphthaSurrogate ?? "", "", P_NAPSUR);
            EditorGridHelpers.AddComboRow(gridInput, "LGO Surrogate", compounds, cfg.LGOSurrogate ?? "", "", P_LGOSUR);

            // Tooltip keys repeat the row labels above; renaming a row label needs the matching
            // key renamed as well.
            EditorGridHelpers.ApplyTooltips(gridInput, new Dictionary<string, string>
            {
                { "Heater Outlet Temperature", "Coker heater coil outlet temperature. Higher T pushes thermal cracking towards lighter products and more gas." },
                { "Drum Pressure", "Coke drum operating pressure. Lower P favours liquid yield (less recycle); higher P raises coke and gas." },
                { "Heater Duty per kg Feed", "Specific heat input to bring vacuum-resid feed to cracking temperature in the heater coils." },
                { "Coke from CCR Factor", "Multiplier on feed Conradson Carbon Residue to estimate coke make (typical 1.5-2.0)." },
                { "Gas Base", "Reference gas (C1-C4) mass yield at base CCR in the yield correlation." },
                { "Gas CCR Slope", "Sensitivity of gas yield to feed CCR; added to Gas Base per wt% CCR." },
                { "Naphtha Base", "Reference naphtha mass yield at base CCR in the yield correlation." },
                { "Naphtha CCR Slope", "Sensitivity of naphtha yield to feed CCR." },
                { "Dry Gas of Total Gas", "Fraction of total gas that is dry gas (C1-C2); remainder reports as LPG." },
                { "LGO of Gas Oil", "Split of total gas oil between Light Gas Oil (this fraction) and Heavy Gas Oil (remainder)." },
                { "Fallback CCR", "CCR value used when the feed stream does not carry a CCR assay." },
                { "Dry Gas Surrogate", "Compound used to represent the dry-gas (C1-C2) product." },
                { "LPG Surrogate", "Compound used to represent the LPG (C3-C4) product." },
                { "Naphtha Surrogate", "Compound used to represent the coker naphtha cut." },
                { "LGO Surrogate", "Compound used to represent the Light Gas Oil cut." }
            });
        }

        private void PopulateResults()
        {
            this.gridOutput.Rows.Clear();
            var r = this.SimObject.Results;
            // With no results yet, the grid holds only one placeholder row and no other rows are
            // built.
            if (r == null)
            {
                EditorGridHelpers.AddResultRow(gridOutput, "(No results - run Calculate)", "", "");
                return;
            }

            EditorGridHelpers.AddResultHeader(gridOutput, "Feed");
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Mass Flow", r.FeedMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow", r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "CCR Used", r.CCRUsedWtPct.ToString(nf), "wt%");

            // Adds a header and a mass-flow row for one product stream, and skips products that
            // are null.
            void AddProd(CokerProductResult p)
            {
                if (p == null) return;
                EditorGridHelpers.AddResultHeader(gridOutput, p.Name);
                EditorGridHelpers.AddResultRow(gridOutput, "Mass Flow", p.MassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            }
            AddProd(r.DryGas);
            AddProd(r.LPG);
            AddProd(r.Naphtha);
            AddProd(r.LGO);
            AddProd(r.HGO);

            EditorGridHelpers.AddResultHeader(gridOutput, "Coke & Duty");
            EditorGridHelpers.AddResultRow(gridOutput, "Coke Mass Flow", r.CokeMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            // Coke yield is stored as a fraction and shown as wt%, so 0.3 shows as 30.
            EditorGridHelpers.AddResultRow(gridOutput, "Coke Yield", (r.CokeYield * 100.0).ToString(nf), "wt%");
            EditorGridHelpers.AddResultRow(gridOutput, "Heater Duty", (r.HeaterDuty / 1000.0).ConvertFromSI(units.heatflow).ToString(nf), units.heatflow);

            EditorGridHelpers.ApplyTooltips(gridOutput, new Dictionary<string, string>
            {
                { "CCR Used", "Conradson Carbon Residue value used in the yield correlation (feed value or fallback)." },
                { "Coke Yield", "Mass fraction of feed that ends up as solid petcoke in the drums." },
                { "Heater Duty", "Total heat added in the coker heater to reach the specified coil outlet temperature." }
            });
        }

        /// <summary>
        /// Writes one edited parameter back to Config. Numeric values are converted from the
        /// displayed units to stored ones (e.g. 25 typed for Dry Gas of Total Gas stores 0.25; 1500
        /// kJ/kg stores 1500000), and the four surrogate keys take the raw text.
        /// </summary>
        private void ApplyPropertyChange(string tag, string val)
        {
            // Rows without a tag, such as those whose Tag is null, change nothing.
            if (string.IsNullOrEmpty(tag)) return;
            var cfg = this.SimObject.Config;
            // Parsing uses the current culture with any number style, matching the nf formatting
            // used for display.
            bool parsed = double.TryParse(val, System.Globalization.NumberStyles.Any, CultureInfo.CurrentCulture, out double dval);
            // Text that does not parse leaves numeric settings unchanged; the surrogate keys skip
            // this check because their values are compound names.
            if (!parsed && tag != P_DGSUR && tag != P_LPGSUR && tag != P_NAPSUR && tag != P_LGOSUR) return;
            switch (tag)
            {
                case P_T: cfg.HeaterOutletTemperature = dval.ConvertToSI(units.temperature); break;
                case P_P: cfg.DrumPressure = dval.ConvertToSI(units.pressure); break;
                case P_HDUTY: cfg.HeaterDutyPerKgFeed = dval * 1000.0; break;
                case P_CCRF: cfg.CokeFromCCRFactor = dval; break;
                case P_GB: cfg.GasBase = dval; break;
                case P_GCCR: cfg.GasCCRSlope = dval; break;
                case P_NB: cfg.NaphthaBase = dval; break;
                case P_NCCR: cfg.NaphthaCCRSlope = dval; break;
                case P_DGTG: cfg.DryGasOfTotalGas = dval / 100.0; break;
                case P_LGOGO: cfg.LGOofGasOil = dval / 100.0; break;
                case P_FCCR: cfg.FallbackCCR = dval; break;
                case P_DGSUR: cfg.DryGasSurrogate = val; break;
                case P_LPGSUR: cfg.LPGSurrogate = val; break;
                case P_NAPSUR: cfg.NaphthaSurrogate = val; break;
                case P_LGOSUR: cfg.LGOSurrogate = val; break;
            }
        }

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Ignores changes made while loading, changes outside the value column (index 1), and
            // header-row events (row index -1).
            if (!this.Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            // A null cell value becomes "", which fails to parse, so numeric settings stay as they
            // were while a surrogate is set to "".
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            // Refreshes the flowsheet interface after every accepted edit.
            this.SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Commits combo selections at once so CellValueChanged fires when the user picks an item,
        /// not when the cell loses focus; text cells still commit on leaving the cell.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Handling this event keeps the grid from showing its default error dialog, and Cancel
        /// drops the failing operation, e.g. a cell value missing from the combo's items.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            e.Cancel = true;
        }

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (this.Loaded)
            {
                if (e.ColumnIndex == 2)
                {
                    // Column 0 holds the connector index written by UpdateInfo, not the visible
                    // row position.
                    int index = (int)this.gridFeeds.Rows[e.RowIndex].Cells[0].Value;
                    string value = this.gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                    ConnectionChanged(this.SimObject.GraphicObject.InputConnectors[index], "In", value);
                    // Rebuilds the form so the grids show the connections as they now stand,
                    // including when the change was refused.
                    this.UpdateInfo();
                }
            }
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (this.Loaded)
            {
                if (e.ColumnIndex == 2)
                {
                    int index = (int)this.gridProducts.Rows[e.RowIndex].Cells[0].Value;
                    string value = this.gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                    ConnectionChanged(this.SimObject.GraphicObject.OutputConnectors[index], "Out", value);
                    this.UpdateInfo();
                }
            }
        }

        /// <summary>
        /// Applies a port selection to the flowsheet. An empty value disconnects an attached port.
        /// Otherwise the selected object's facing port must be free, any existing link on this port
        /// is removed, and a new link is made. Every failure is reported through ShowMessage rather
        /// than thrown, and the interface is refreshed at the end.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            var myGO = this.SimObject.GraphicObject;
            var myFS = this.SimObject.GetFlowsheet();

            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In") myFS.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO);
                    else myFS.DisconnectObjects(myGO, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex)
                {
                    myFS.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, "");
                }
                myFS.UpdateInterface();
                return;
            }
            // An empty selection on a port that is already free needs no action.
            if (value == "") return;

            // The value is a tag taken from the combo, so this lookup expects an object with that
            // tag to exist.
            var selGO = myFS.GetFlowsheetSimulationObject(value).GraphicObject;
            if (direction == "In")
            {
                // For an energy port the check is on the selected object's first input port.
                if (connector.IsEnergyConnector)
                {
                    if (selGO.InputConnectors[0].IsAttached)
                    {
                        myFS.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, "");
                        return;
                    }
                    if (connector.IsAttached)
                    {
                        try { myFS.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO); }
                        catch (Exception ex) { myFS.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, ""); }
                    }
                    try { myFS.ConnectObjects(myGO, selGO, 0, 0); }
                    catch (Exception ex) { myFS.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, ""); }
                }
                else
                {
                    // A material inlet needs the selected stream's first output to be free. A
                    // stream linked through this editor uses port 0, so choosing the stream that
                    // is already attached reports "already connected" and changes nothing.
                    if (selGO.OutputConnectors[0].IsAttached)
                    {
                        myFS.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, "");
                        return;
                    }
                    if (connector.IsAttached)
                    {
                        // A failed disconnect is reported but does not stop the connect attempt
                        // that follows.
                        try { myFS.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO); }
                        catch (Exception ex) { myFS.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, ""); }
                    }
                    // Links the stream's port 0 to this object's inlet at the same position as the
                    // chosen connector.
                    try { myFS.ConnectObjects(selGO, myGO, 0, myGO.InputConnectors.IndexOf(connector)); }
                    catch (Exception ex) { myFS.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, ""); }
                }
            }
            else
            {
                // An outlet needs the selected stream's first input to be free before the link is
                // made.
                if (selGO.InputConnectors[0].IsAttached)
                {
                    myFS.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, "");
                    return;
                }
                // Disconnect and connect share one try here, so a failed disconnect skips the
                // connect, unlike the inlet branches.
                try
                {
                    if (connector.IsAttached) myFS.DisconnectObjects(myGO, connector.AttachedConnector.AttachedTo);
                    myFS.ConnectObjects(myGO, selGO, myGO.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex)
                {
                    myFS.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError, "");
                }
            }
            myFS.UpdateInterface();
        }

        /// <summary>
        /// Any text change after loading shows a 3000 ms hint under the box that the new tag is not
        /// yet saved.
        /// </summary>
        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            if (this.Loaded)
                this.ToolTipChangeTag.Show("Press ENTER to commit changes.", this.lblTag, new Point(0, this.lblTag.Height + 3), 3000);
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            // The tag is committed only when Enter is released; the other open editors and the
            // window title are then refreshed to show the new name.
            if (e.KeyCode == Keys.Return && this.Loaded)
            {
                this.SimObject.GraphicObject.Tag = this.lblTag.Text;
                this.SimObject.FlowSheet.UpdateOpenEditForms();
                this.Text = this.SimObject.GraphicObject.Tag + " (" + this.SimObject.GetDisplayName() + ")";
                ((IFlowsheetGUI)this.SimObject.FlowSheet).UpdateInterface();
            }
        }

        #region Designer Implementation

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
        /// <summary>
        /// Both port grids use column 0 as a hidden connector index, column 1 as the port name and
        /// column 2 as the stream combo; UpdateInfo and the handlers index these columns by number.
        /// </summary>
        internal System.Windows.Forms.DataGridView gridFeeds;
        internal System.Windows.Forms.DataGridView gridProducts;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colFId;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colFName;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colPId;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colPName;
        internal System.Windows.Forms.DataGridViewComboBoxColumn colFStream;
        internal System.Windows.Forms.DataGridViewComboBoxColumn colPStream;
        /// <summary>
        /// Column 1 of gridInput is the only editable column, and its row Tags carry the parameter
        /// keys.
        /// </summary>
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

        /// <summary>
        /// Releases the designer's component container, which owns the tooltip, before the base
        /// docking form disposes.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null) { this.components.Dispose(); }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and lays out the controls and attaches the handlers. Both grids get their columns
        /// from the Configure helpers below, so they rely on the column order set there.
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
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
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
            ConfigureConnectionGrid(gridFeeds, colFId, colFName, colFStream);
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
            ConfigureConnectionGrid(gridProducts, colPId, colPName, colPStream);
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
            ConfigurePVUGrid(gridInput, colIP, colIV, colIU);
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
            ConfigurePVUGrid(gridOutput, colOP, colOV, colOU);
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
            // FormEditorCoker
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(416, 680);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = ((WeifenLuo.WinFormsUI.Docking.DockAreas)(((((WeifenLuo.WinFormsUI.Docking.DockAreas.Float | WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockTop) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockBottom)));
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.Name = "FormEditorCoker";
            this.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockLeft;
            this.Text = "Shortcut Delayed Coker";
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
        /// Column order id, name, stream is fixed here; UpdateInfo casts Columns[2] to a combo
        /// column and the handlers read Cells[0] as an int.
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
        /// Sets up Parameter, Value and Units columns where only Value (index 1) is editable; the
        /// read-only columns are shaded with the control colour.
        /// </summary>
        private static void ConfigurePVUGrid(DataGridView g, DataGridViewTextBoxColumn p, DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            p.HeaderText = "Parameter"; p.FillWeight = 60F; p.ReadOnly = true;
            v.HeaderText = "Value"; v.FillWeight = 40F;
            u.HeaderText = "Units"; u.FillWeight = 25F; u.ReadOnly = true;
            p.DefaultCellStyle.BackColor = SystemColors.Control;
            u.DefaultCellStyle.BackColor = SystemColors.Control;
            g.Columns.AddRange(new DataGridViewColumn[] { p, v, u });
        }
        #endregion
    }
}
