/*
 * Builds a docked editor window for an HDS reactor unit operation and keeps it in step with that
 * object in both directions. UpdateInfo reads the object's status, port connections, configuration
 * and results into four tabs of grids. Edits in those grids flow back through ApplyPropertyChange,
 * or through ConnectionChanged for ports. After each edit the flowsheet interface is refreshed.
 * The Loaded flag is cleared while grids are being refilled, so that refilling is not taken for
 * user edits. The units and nf fields are refreshed on every UpdateInfo, so values are converted
 * back with the same unit system and format they were shown in.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.Refining.Shared;
using WeifenLuo.WinFormsUI.Docking;
using WELNOLIO.Interfaces;

namespace WELNOLIO.UnitOperations.Refining.HDS.Editor
{
    public class FormEditorHDS : DockContent
    {
        /// <summary>
        /// Object being edited; it must be set before the form loads, because Form_Load calls
        /// UpdateInfo at once and that method reads it.
        /// </summary>
        public HDSUnitOperation SimObject;
        /// <summary>
        /// False while UpdateInfo rebuilds the form; the grid, tag and annotation handlers do
        /// nothing until it turns true again.
        /// </summary>
        public bool Loaded;
        /// <summary>
        /// Unit system captured in UpdateInfo; PopulateParameters, PopulateResults and
        /// ApplyPropertyChange all convert with it, so a value typed in is read in the unit it was
        /// shown in.
        /// </summary>
        private WELNOLIO.SharedClasses.SystemsOfUnits.Units units;
        private string nf;

        /// <summary>
        /// Row keys for the parameter grid; in this file they are only passed to the row helpers
        /// and compared in the ApplyPropertyChange switch, so each key must match in both places.
        /// </summary>
        private const string P_T = "Config.ReactorTemperature";
        private const string P_P = "Config.ReactorPressure";
        private const string P_H2PP = "Config.H2PartialPressure";
        private const string P_LHSV = "Config.LHSV";
        private const string P_H2OIL = "Config.H2ToOilRatio";
        private const string P_RORD = "Config.ReactionOrder";
        private const string P_K0 = "Config.PreExponentialK0";
        private const string P_EA = "Config.ActivationEnergy";
        private const string P_H2ORD = "Config.H2PressureOrder";
        private const string P_MCONV = "Config.MercaptanConversion";
        private const string P_HDN = "Config.EnableHDN";
        private const string P_NK0 = "Config.NitrogenPreExponentialK0";
        private const string P_NEA = "Config.NitrogenActivationEnergy";
        private const string P_NRORD = "Config.NitrogenReactionOrder";
        private const string P_H2S = "Config.H2ConsumptionPerSulfur";
        private const string P_H2N = "Config.H2ConsumptionPerNitrogen";

        public FormEditorHDS()
        {
            InitializeComponent();
            // Runs after InitializeComponent, so the global default edit-form location overrides
            // the DockLeft hint set there.
            ShowHint = (DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        #region Events and Actions

        private void Form_Load(System.Object sender, System.EventArgs e)
        {
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Public so it can be called from outside to refresh; inside this form it runs on load,
        /// after every port change and never during a parameter edit.
        /// </summary>
        public void UpdateInfo()
        {
            // The unit system and number format are read first, because every populate step below
            // formats values with them.
            units = (WELNOLIO.SharedClasses.SystemsOfUnits.Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;

            // Status precedence: a calculated object shows as calculated even when it is inactive
            // or carries an error, and the error text is shown only for an active, uncalculated
            // object.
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
                var msg = SimObject.ErrorMessage;
                // Long messages are cut for the label; an 80-character message shows its first 50
                // characters followed by "...".
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (msg.Length > 50 ? msg.Substring(0, 50) + "..." : msg) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            lblConnectedTo.Text = "";
            // When both a spec and an adjust are attached, the adjust's tag wins because it is
            // assigned second.
            if (SimObject.IsSpecAttached) lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached) lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // One combo template with an empty first item is shared by the stream column of both
            // grids; picking the empty item is how the user asks for a disconnect in
            // ConnectionChanged.
            var streams = new DataGridViewComboBoxCell();
            streams.Items.Add("");
            streams.Items.AddRange(SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                .Select(x2 => x2.GraphicObject.Tag).ToArray());
            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = streams;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = streams;

            gridFeeds.Rows.Clear();
            int idx = 0;
            foreach (var c in SimObject.GraphicObject.InputConnectors)
            {
                // Each row holds the connector's list position in the hidden id column, its name,
                // and the upstream object's tag, or "" when the connector is unattached.
                gridFeeds.Rows.Add(new object[] { idx, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedFrom.Tag : "" });
                idx++;
            }
            gridProducts.Rows.Clear();
            idx = 0;
            foreach (var c in SimObject.GraphicObject.OutputConnectors)
            {
                // Outlet rows show the downstream object's tag (AttachedTo) where inlet rows show
                // the upstream one (AttachedFrom).
                gridProducts.Rows.Add(new object[] { idx, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedTo.Tag : "" });
                idx++;
            }

            PopulateParameters();
            PopulateResults();

            // Set only after every grid is filled, so handlers fired during the refill do not
            // write values back into the object.
            Loaded = true;
        }

        private void PopulateParameters()
        {
            gridInput.Rows.Clear();
            var cfg = SimObject.Config;

            // Temperature and pressures are stored in SI and shown in the flowsheet's units; LHSV,
            // ratios, orders and k0 values are shown exactly as stored.
            EditorGridHelpers.AddTextRow(gridInput, "Reactor Temperature", cfg.ReactorTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_T);
            EditorGridHelpers.AddTextRow(gridInput, "Reactor Pressure", cfg.ReactorPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_P);
            EditorGridHelpers.AddTextRow(gridInput, "H2 Partial Pressure", cfg.H2PartialPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_H2PP);
            EditorGridHelpers.AddTextRow(gridInput, "LHSV", cfg.LHSV.ToString(nf), "1/h", P_LHSV);
            EditorGridHelpers.AddTextRow(gridInput, "H2 / Oil Ratio", cfg.H2ToOilRatio.ToString(nf), "Nm3/m3", P_H2OIL);
            EditorGridHelpers.AddTextRow(gridInput, "Reaction Order (S)", cfg.ReactionOrder.ToString(nf), "", P_RORD);
            EditorGridHelpers.AddTextRow(gridInput, "Pre-exponential k0 (S)", cfg.PreExponentialK0.ToString(nf), "", P_K0);
            // Activation energy is shown as stored/1000 with a kJ/mol label, so a stored 120000
            // appears as 120.
            EditorGridHelpers.AddTextRow(gridInput, "Activation Energy (S)", (cfg.ActivationEnergy / 1000.0).ToString(nf), "kJ/mol", P_EA);
            EditorGridHelpers.AddTextRow(gridInput, "H2 Pressure Order", cfg.H2PressureOrder.ToString(nf), "", P_H2ORD);
            // Stored as a fraction and shown as a percentage: 0.99 appears as 99.
            EditorGridHelpers.AddTextRow(gridInput, "Mercaptan Conversion", (cfg.MercaptanConversion * 100.0).ToString(nf), "%", P_MCONV);
            // HDN is a Yes/No combo; ApplyPropertyChange compares the raw text with "Yes" instead
            // of parsing a number.
            EditorGridHelpers.AddComboRow(gridInput, "Enable HDN", new[] { "Yes", "No" }, cfg.EnableHDN ? "Yes" : "No", "", P_HDN);
            EditorGridHelpers.AddTextRow(gridInput, "Pre-exponential k0 (N)", cfg.NitrogenPreExponentialK0.ToString(nf), "", P_NK0);
            EditorGridHelpers.AddTextRow(gridInput, "Activation Energy (N)", (cfg.NitrogenActivationEnergy / 1000.0).ToString(nf), "kJ/mol", P_NEA);
            EditorGridHelpers.AddTextRow(gridInput, "Reaction Order (N)", cfg.NitrogenReactionOrder.ToString(nf), "", P_NRORD);
            EditorGridHelpers.AddTextRow(gridInput, "H2 Consumption / S", cfg.H2ConsumptionPerSulfur.ToString(nf), "mol H2/mol S", P_H2S);
            EditorGridHelpers.AddTextRow(gridInput, "H2 Consumption / N", cfg.H2ConsumptionPerNitrogen.ToString(nf), "mol H2/mol N", P_H2N);

            // Tooltips are keyed by the row label text, so a label renamed above loses its tooltip
            // unless the key here is renamed too.
            EditorGridHelpers.ApplyTooltips(gridInput, new Dictionary<string, string>
            {
                { "Reactor Temperature", "Reactor inlet temperature. Higher T accelerates sulfur removal via the Arrhenius term in the rate constant." },
                { "Reactor Pressure", "Total reactor pressure; higher P increases H2 partial pressure and HDS/HDN rates." },
                { "H2 Partial Pressure", "Hydrogen partial pressure at reactor conditions; enters the rate expression to the H2 pressure order." },
                { "LHSV", "Liquid Hourly Space Velocity (feed volume flow / catalyst volume). Lower LHSV = higher conversion." },
                { "H2 / Oil Ratio", "Treat-gas to oil ratio at reactor inlet (Nm3 H2 per m3 liquid feed). Higher ratio improves catalyst life and conversion." },
                { "Reaction Order (S)", "Apparent order of the HDS rate expression in sulfur concentration (typically 1.5-2 for diesel HDS)." },
                { "Pre-exponential k0 (S)", "Arrhenius pre-exponential factor for the HDS rate constant." },
                { "Activation Energy (S)", "Apparent activation energy of the HDS reaction; drives temperature sensitivity." },
                { "H2 Pressure Order", "Exponent on H2 partial pressure in the HDS rate expression." },
                { "Mercaptan Conversion", "Fraction of feed mercaptan-S converted (fast reaction; typically near-complete)." },
                { "Enable HDN", "Whether hydrodenitrogenation kinetics are solved in parallel with HDS." },
                { "Pre-exponential k0 (N)", "Arrhenius pre-exponential factor for the HDN rate constant." },
                { "Activation Energy (N)", "Apparent activation energy of the HDN reaction." },
                { "Reaction Order (N)", "Apparent order of the HDN rate expression in nitrogen concentration." },
                { "H2 Consumption / S", "Stoichiometric H2 consumed per mole of sulfur removed (typical 2-4 depending on S species)." },
                { "H2 Consumption / N", "Stoichiometric H2 consumed per mole of nitrogen removed (typical 3-4)." }
            });
        }

        /// <summary>
        /// Results may be null before the first calculation; only the placeholder row is shown
        /// then.
        /// </summary>
        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var res = SimObject.Results;
            if (res == null)
            {
                EditorGridHelpers.AddResultRow(gridOutput, "(No results - run Calculate)", "", "");
                return;
            }
            EditorGridHelpers.AddResultHeader(gridOutput, "Feed");
            // Flows, temperature and pressure are converted from SI to the flowsheet units;
            // conversions are scaled by 100 for display, so 0.95 appears as 95 %.
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Mass Flow", res.FeedMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow", res.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Temperature", res.FeedTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Pressure", res.FeedPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure);

            EditorGridHelpers.AddResultHeader(gridOutput, "Conversions");
            EditorGridHelpers.AddResultRow(gridOutput, "Sulfur Conversion", (res.SulfurConversion * 100.0).ToString(nf), "%");
            EditorGridHelpers.AddResultRow(gridOutput, "Nitrogen Conversion", (res.NitrogenConversion * 100.0).ToString(nf), "%");
            EditorGridHelpers.AddResultRow(gridOutput, "Mercaptan Conversion", (res.MercaptanConversion * 100.0).ToString(nf), "%");

            EditorGridHelpers.AddResultHeader(gridOutput, "Removed / Consumption");
            EditorGridHelpers.AddResultRow(gridOutput, "Sulfur Removed", res.SulfurRemovedKgPerS.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Nitrogen Removed", res.NitrogenRemovedKgPerS.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "H2 Consumption", res.H2ConsumptionKgPerS.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "H2S Produced", res.H2SProducedMolPerS.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "NH3 Produced", res.NH3ProducedMolPerS.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            // Residence time is already in hours and is shown unconverted.
            EditorGridHelpers.AddResultRow(gridOutput, "Residence Time", res.ResidenceTimeHours.ToString(nf), "h");

            EditorGridHelpers.ApplyTooltips(gridOutput, new Dictionary<string, string>
            {
                { "Sulfur Conversion", "Achieved fraction of feed organic sulfur converted to H2S." },
                { "Nitrogen Conversion", "Achieved fraction of feed organic nitrogen converted to NH3." },
                { "Mercaptan Conversion", "Achieved fraction of feed mercaptan sulfur converted." },
                { "Sulfur Removed", "Mass rate of sulfur removed from the liquid feed into the gas phase as H2S." },
                { "Nitrogen Removed", "Mass rate of nitrogen removed from the liquid feed into the gas phase as NH3." },
                { "H2 Consumption", "Total hydrogen consumed by HDS + HDN + olefin/aromatic saturation in this model." },
                { "Residence Time", "Apparent liquid residence time (1/LHSV) used in the kinetic solve." }
            });
        }

        /// <summary>
        /// Reverses the scaling PopulateParameters applies: typed values are converted back to SI
        /// or rescaled, then written straight onto the object's Config.
        /// </summary>
        private void ApplyPropertyChange(string tag, string val)
        {
            // Rows added without a key have a null or empty tag and are ignored.
            if (string.IsNullOrEmpty(tag)) return;
            var cfg = SimObject.Config;
            // Text that does not parse leaves a numeric parameter unchanged. Parsing uses the
            // current culture, the one the values are shown in. NumberStyles.Any also accepts
            // thousands separators, signs and exponents.
            if (!double.TryParse(val, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out double v) && tag != P_HDN) return;
            // A key that matches no case is silently ignored. For P_HDN, v is 0 when "Yes"/"No"
            // fails to parse, but that case reads val, so v is never used there.
            switch (tag)
            {
                case P_T: cfg.ReactorTemperature = v.ConvertToSI(units.temperature); break;
                case P_P: cfg.ReactorPressure = v.ConvertToSI(units.pressure); break;
                case P_H2PP: cfg.H2PartialPressure = v.ConvertToSI(units.pressure); break;
                case P_LHSV: cfg.LHSV = v; break;
                case P_H2OIL: cfg.H2ToOilRatio = v; break;
                case P_RORD: cfg.ReactionOrder = v; break;
                case P_K0: cfg.PreExponentialK0 = v; break;
                // Typed kJ/mol back to the stored scale: entering 95 stores 95000.
                case P_EA: cfg.ActivationEnergy = v * 1000.0; break;
                case P_H2ORD: cfg.H2PressureOrder = v; break;
                // Typed percentage back to a fraction: entering 99.5 stores 0.995.
                case P_MCONV: cfg.MercaptanConversion = v / 100.0; break;
                case P_HDN: cfg.EnableHDN = (val == "Yes"); break;
                case P_NK0: cfg.NitrogenPreExponentialK0 = v; break;
                case P_NEA: cfg.NitrogenActivationEnergy = v * 1000.0; break;
                case P_NRORD: cfg.NitrogenReactionOrder = v; break;
                case P_H2S: cfg.H2ConsumptionPerSulfur = v; break;
                case P_H2N: cfg.H2ConsumptionPerNitrogen = v; break;
            }
        }

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only column 1, the Value column, is editable here; a negative row index means a
            // header cell.
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            string tag = row.Tag?.ToString();
            ApplyPropertyChange(tag, row.Cells[1].Value?.ToString() ?? "");
            // The unit is not recalculated here; only the flowsheet interface is refreshed after
            // the Config change.
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Combo edits are committed as soon as an item is picked, so CellValueChanged fires at
        /// once instead of when the cell loses focus.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, System.EventArgs e)
        {
            var grid = (DataGridView)sender;
            if (grid.IsCurrentCellDirty && grid.CurrentCell is DataGridViewComboBoxCell)
                grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Handling this event keeps the grid from showing its default error dialog, for example
        /// when a cell value is not among the combo items.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            e.Cancel = true;
        }

        private void gridFeeds_CellValueChanged(System.Object sender, DataGridViewCellEventArgs e)
        {
            if (Loaded == false || e.ColumnIndex != 2) return;
            // Column 0 holds the connector's position, as written by UpdateInfo, and is used to
            // pick the matching entry in InputConnectors.
            int index = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
            string value = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            ConnectionChanged(SimObject.GraphicObject.InputConnectors[index], "In", value);
            // Rebuilds every grid so the connection columns show the flowsheet's real state after
            // the change, or after a failure reported by ConnectionChanged.
            UpdateInfo();
        }

        private void gridProducts_CellValueChanged(System.Object sender, DataGridViewCellEventArgs e)
        {
            if (Loaded == false || e.ColumnIndex != 2) return;
            int index = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
            string value = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            ConnectionChanged(SimObject.GraphicObject.OutputConnectors[index], "Out", value);
            UpdateInfo();
        }

        /// <summary>
        /// Applies a combo choice to one port. An empty value detaches an attached port and does
        /// nothing for a free one. Otherwise the chosen object's own port 0 must be free; the old
        /// link is removed and the new one is made. Errors from the flowsheet are shown as messages
        /// instead of being thrown.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            var gO = SimObject.GraphicObject;
            var fs = SimObject.GetFlowsheet();
            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In") fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gO);
                    else fs.DisconnectObjects(gO, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
                fs.UpdateInterface();
                return;
            }
            if (value == "") return;
            // Looks up the chosen object by its tag, the text the combo list was built from.
            var end = fs.GetFlowsheetSimulationObject(value).GraphicObject;
            if (direction == "In")
            {
                // For an inlet, a material stream must have a free outlet (port 0) to feed this
                // unit; for an energy connector, its inlet port 0 is checked instead.
                if (connector.IsEnergyConnector ? end.InputConnectors[0].IsAttached : end.OutputConnectors[0].IsAttached)
                { fs.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                if (connector.IsAttached)
                {
                    // The old feed is detached before the new one is connected. A failure here is
                    // only reported, and the connect below is still tried.
                    try { fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gO); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                if (connector.IsEnergyConnector)
                {
                    if (end.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    // In the energy case this unit is passed as the source, from its port 0 to the
                    // chosen object's port 0.
                    try { fs.ConnectObjects(gO, end, 0, 0); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                else
                {
                    if (end.OutputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    // The connector's position in InputConnectors is the port number on this unit;
                    // for the second inlet that is 1.
                    try { fs.ConnectObjects(end, gO, 0, gO.InputConnectors.IndexOf(connector)); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
            }
            else
            {
                // For an outlet, the chosen stream's inlet port 0 must be free before this unit
                // can feed it.
                if (end.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                try
                {
                    // Detach and reconnect share one try, so a failed disconnect skips the
                    // connect.
                    if (connector.IsAttached) fs.DisconnectObjects(gO, connector.AttachedConnector.AttachedTo);
                    fs.ConnectObjects(gO, end, gO.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
            }
            fs.UpdateInterface();
        }

        /// <summary>
        /// Only hints that the new tag is applied on ENTER; the tooltip shows below the box for
        /// 3000 ms.
        /// </summary>
        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            if (Loaded == true) ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new Point(0, lblTag.Height + 3), 3000);
        }

        /// <summary>
        /// Commits the typed text as the object's tag on ENTER, then refreshes the open edit forms,
        /// this window's title and the flowsheet interface.
        /// </summary>
        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter && Loaded == true)
            {
                SimObject.GraphicObject.Tag = lblTag.Text;
                SimObject.FlowSheet.UpdateOpenEditForms();
                this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
                ((IFlowsheetGUI)SimObject.FlowSheet).UpdateInterface();
            }
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Disposing the components container also disposes the tooltip created with it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private IContainer components;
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
        internal DataGridView gridFeeds;
        internal DataGridView gridProducts;
        internal DataGridViewTextBoxColumn colFId;
        internal DataGridViewTextBoxColumn colFName;
        internal DataGridViewTextBoxColumn colPId;
        internal DataGridViewTextBoxColumn colPName;
        internal DataGridViewComboBoxColumn colFStream;
        internal DataGridViewComboBoxColumn colPStream;

        /// <summary>
        /// Parameter and result grids share the three-column layout from ConfigurePVUGrid; only
        /// gridInput accepts edits.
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

        /// <summary>
        /// Creates the controls and wires their events; the grids' columns come from the two
        /// Configure helpers, whose column order fixes the indices the handlers check.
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
            // lblTag
            this.lblTag.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTag.Location = new System.Drawing.Point(133, 19);
            this.lblTag.Size = new System.Drawing.Size(259, 20);
            this.lblTag.TextChanged += new System.EventHandler(lblTag_TextChanged);
            this.lblTag.KeyUp += new System.Windows.Forms.KeyEventHandler(lblTag_KeyUp);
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
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPageParams);
            this.tabControl1.Controls.Add(this.tabPageResults);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new System.Drawing.Point(10, 109);
            this.tabControl1.Size = new System.Drawing.Size(398, 555);
            this.tabControl1.SelectedIndex = 0;
            // tabPage1 (Connections)
            this.tabPage1.Controls.Add(this.TabControl2);
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Text = "Connections";
            this.tabPage1.UseVisualStyleBackColor = true;
            this.TabControl2.Controls.Add(this.TabPage4);
            this.TabControl2.Controls.Add(this.TabPage5);
            this.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill;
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
            ConfigureConnectionGrid(this.gridFeeds, this.colFId, this.colFName, this.colFStream);
            this.gridFeeds.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // gridProducts
            ConfigureConnectionGrid(this.gridProducts, this.colPId, this.colPName, this.colPStream);
            this.gridProducts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // tabPageParams
            this.tabPageParams.Controls.Add(this.gridInput);
            this.tabPageParams.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.UseVisualStyleBackColor = true;
            ConfigurePVUGrid(this.gridInput, this.colIP, this.colIV, this.colIU);
            this.gridInput.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // tabPageResults
            this.tabPageResults.Controls.Add(this.gridOutput);
            this.tabPageResults.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageResults.Text = "Results";
            this.tabPageResults.UseVisualStyleBackColor = true;
            ConfigurePVUGrid(this.gridOutput, this.colOP, this.colOV, this.colOU);
            this.gridOutput.ReadOnly = true;
            // tabPage3 (Annotations)
            this.tabPage3.Controls.Add(this.rtbAnnotations);
            this.tabPage3.Text = "Annotations";
            this.tabPage3.UseVisualStyleBackColor = true;
            this.rtbAnnotations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };
            // ToolTipChangeTag
            this.ToolTipChangeTag.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.ToolTipChangeTag.ToolTipTitle = "Info";
            // form
            this.AutoScaleDimensions = new System.Drawing.SizeF(96.0f, 96.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(416, 680);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = ((WeifenLuo.WinFormsUI.Docking.DockAreas)(((((WeifenLuo.WinFormsUI.Docking.DockAreas.Float | WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockTop) | WeifenLuo.WinFormsUI.Docking.DockAreas.DockBottom)));
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.Name = "FormEditorHDS";
            this.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockLeft;
            this.Text = "Shortcut HDS Reactor";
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
        /// Adds columns in the order id, name, stream, so the stream combo is column 2 and the
        /// hidden id is column 0, as UpdateInfo and the connection handlers expect.
        /// </summary>
        private static void ConfigureConnectionGrid(DataGridView g,
            DataGridViewTextBoxColumn id, DataGridViewTextBoxColumn name, DataGridViewComboBoxColumn stream)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = System.Windows.Forms.DockStyle.Fill;
            id.HeaderText = "id"; id.Visible = false;
            name.HeaderText = "Name"; name.ReadOnly = true;
            stream.HeaderText = "Material Stream";
            g.Columns.AddRange(new DataGridViewColumn[] { id, name, stream });
        }

        /// <summary>
        /// Adds Parameter, Value and Units as columns 0, 1 and 2; only Value is editable, matching
        /// the column 1 check in gridInput_CellValueChanged.
        /// </summary>
        private static void ConfigurePVUGrid(DataGridView g,
            DataGridViewTextBoxColumn p, DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = System.Windows.Forms.DockStyle.Fill;
            // Fill weights split the width in proportion: 60, 40 and 25 of 125 give about 48 %, 32
            // % and 20 %.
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
