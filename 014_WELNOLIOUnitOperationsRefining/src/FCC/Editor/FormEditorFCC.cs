/*
 * Edits one FCC unit operation in a dockable form. UpdateInfo reads the object's tag, status,
 * connections, configuration and results into the controls, and the event handlers write user
 * edits back to the object's Config, connections, tag and annotation. SimObject must be set before
 * the form loads, because Load calls UpdateInfo. The Loaded flag is cleared while UpdateInfo fills
 * the controls and set again at the end, so the change handlers act on user input only. The unit
 * system and number format captured in UpdateInfo are reused to convert typed values back to SI.
 */
using System;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;
using WeifenLuo.WinFormsUI.Docking;
using WELNOLIO.Interfaces;
using System.Collections.Generic;
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.FCC.Editor
{
    public class FormEditorFCC : DockContent
    {

        /// <summary>
        /// The unit operation being edited; UpdateInfo and the handlers dereference it without a
        /// null check, so it must be assigned before the form is shown.
        /// </summary>
        public FCCUnitOperation SimObject;
        /// <summary>
        /// False while UpdateInfo refills the controls. The grid value-changed handlers, the tag
        /// handlers and the annotation handler return early unless it is true, so filling a grid
        /// does not write back into the object or reconnect streams.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// Snapshot of the flowsheet's unit system taken in UpdateInfo; display and parsing both
        /// use it, so a typed value is converted back with the same units it was shown in.
        /// </summary>
        private SharedClasses.SystemsOfUnits.Units units;
        /// <summary>
        /// Number format string from the flowsheet options, passed to ToString for every displayed
        /// number.
        /// </summary>
        private string nf;

        // Property IDs (stored in row.Tag)
        private const string P_YMETHOD = "Config.YieldMethod";
        /// <summary>
        /// Each ID is matched by the switch in ApplyPropertyChange; a row whose tag matches no case
        /// changes nothing.
        /// </summary>
        private const string P_T = "Config.ReactorTemperature";
        private const string P_P = "Config.ReactorPressure";
        private const string P_COR = "Config.CatalystOilRatio";
        private const string P_RRT = "Config.RiserResidenceTime";
        private const string P_TCONV = "Config.TargetConversion";
        private const string P_BDG = "Config.BaseDryGas";
        private const string P_BLPG = "Config.BaseLPG";
        private const string P_BGAS = "Config.BaseGasoline";
        private const string P_BLCO = "Config.BaseLCO";
        private const string P_BSLU = "Config.BaseSlurry";
        private const string P_BCOKE = "Config.BaseCoke";
        private const string P_CCRF = "Config.CokeFromCCRFactor";
        private const string P_COMBH = "Config.CokeCombustionHeat";
        /// <summary>
        /// ApplyPropertyChange recognises the four surrogate IDs by their "Surrogate" suffix so
        /// that it accepts non-numeric text, so any new or renamed surrogate ID must keep that
        /// suffix.
        /// </summary>
        private const string P_DGSUR = "Config.DryGasSurrogate";
        private const string P_LPGSUR = "Config.LPGSurrogate";
        private const string P_GASSUR = "Config.GasolineSurrogate";
        private const string P_LCOSUR = "Config.LCOSurrogate";

        /// <summary>
        /// Container that owns ToolTipChangeTag and is disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;

        public GroupBox GroupBox5;
        /// <summary>
        /// Editable tag box; its text becomes the object's tag only when Enter is pressed.
        /// </summary>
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
        /// Inlet grid rows carry the connector position in a hidden first column, which maps a row
        /// back to InputConnectors.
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
        /// Parameter grid whose row Tag values hold the property IDs that ApplyPropertyChange
        /// switches on.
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

        public FormEditorFCC()
        {
            this.InitializeComponent();
            // Runs after InitializeComponent, so the global default edit-form location replaces
            // the DockLeft hint set there.
            this.ShowHint = (DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            // Fills all controls from SimObject, which must already be assigned at this point.
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Rebuilds every tab from the object's current state. It runs on load and again after each
        /// connection change, so the grids show the links the flowsheet actually holds, including
        /// after a refused connect.
        /// </summary>
        public void UpdateInfo()
        {
            // Refreshed first because PopulateParameters and PopulateResults format their values
            // with these settings.
            units = (SharedClasses.SystemsOfUnits.Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Cleared before any control text is set, so the TextChanged and CellValueChanged
            // events raised by the refill return immediately.
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;

            // Precedence is calculated, then inactive, then error, then not calculated, so a
            // calculated object reads as calculated even when it is inactive.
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
                // The ?.Length > 0 test treats a null or empty message as no error. A message
                // longer than 50 characters is cut to its first 50 plus "...", so an 80-character
                // message shows 50 characters and the ellipsis.
                var msgx = SimObject.ErrorMessage;
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (msgx.Length > 50 ? msgx.Substring(0, 50) + "..." : msgx) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = Color.Black;
            }

            // Cleared first so that an object with neither a spec nor an adjust shows nothing.
            // When both are attached, the adjust's tag is assigned second and is the one that
            // remains.
            lblConnectedTo.Text = "";
            if ((SimObject.IsSpecAttached))
            {
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            }
            if ((SimObject.IsAdjustAttached))
            {
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;
            }

            // material stream combo dropdowns for feeds/products
            var combo = new DataGridViewComboBoxCell();
            // One combo template is shared by both connection grids. The leading empty item lets
            // the user pick "no stream", which ConnectionChanged treats as a disconnect. The other
            // items are the material-stream tags at refresh time, so a stream added later appears
            // only after the next UpdateInfo.
            combo.Items.Add("");
            var tags = SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                .Select(x2 => x2.GraphicObject.Tag).ToArray();
            combo.Items.AddRange(tags);

            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = combo;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = combo;

            // Rows are added in connector order with that order's index in the hidden column; the
            // change handlers cast it back to int to index InputConnectors. An attached inlet
            // shows its source object's tag and a free one shows an empty string.
            gridFeeds.Rows.Clear();
            int idx = 0;
            foreach (var c in SimObject.GraphicObject.InputConnectors)
            {
                gridFeeds.Rows.Add(idx, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedFrom.Tag : "");
                idx++;
            }
            gridProducts.Rows.Clear();
            idx = 0;
            foreach (var c in SimObject.GraphicObject.OutputConnectors)
            {
                // An outlet shows the tag of the object it feeds, read through AttachedTo.
                gridProducts.Rows.Add(idx, c.ConnectorName, c.IsAttached ? c.AttachedConnector.AttachedTo.Tag : "");
                idx++;
            }

            // Both calls depend on units and nf, which are set at the top of this method.
            PopulateParameters();
            PopulateResults();

            // Re-enabled only after every grid and text box has been filled.
            Loaded = true;
        }

        /// <summary>
        /// Adds one gridInput row per configuration value, converted from its stored form to the
        /// shown one. Temperature and pressure go through the unit system, fractions are multiplied
        /// by 100 (0.78 shows as 78), and combustion heat is divided by 1000 to show kJ/kg.
        /// ApplyPropertyChange applies the inverse conversions, keyed by the property ID passed as
        /// each row's last argument.
        /// </summary>
        private void PopulateParameters()
        {
            gridInput.Rows.Clear();
            var cfg = SimObject.Config;
            // Compound names are sorted case-insensitively and offered in all four surrogate
            // combos; an unset (null) surrogate is shown as the empty entry.
            var compNames = SimObject.FlowSheet.SelectedCompounds.Keys.OrderBy(k => k, StringComparer.OrdinalIgnoreCase).ToArray();

            // ApplyPropertyChange reads the selection back with Enum.TryParse, so these choices
            // have to be spelled as FCCYieldMethod member names.
            EditorGridHelpers.AddComboRow(gridInput, "Yield Method",
                new[] { "Slate", "Kinetic" }, cfg.YieldMethod.ToString(), "", P_YMETHOD);
            EditorGridHelpers.AddTextRow(gridInput, "Reactor Temperature",
                cfg.ReactorTemperature.ConvertFromSI(units.temperature).ToString(nf),
                units.temperature, P_T);
            EditorGridHelpers.AddTextRow(gridInput, "Reactor Pressure",
                cfg.ReactorPressure.ConvertFromSI(units.pressure).ToString(nf),
                units.pressure, P_P);
            // The ratio and the residence time are shown as stored, with fixed unit labels and no
            // unit-system conversion.
            EditorGridHelpers.AddTextRow(gridInput, "Catalyst / Oil Ratio",
                cfg.CatalystOilRatio.ToString(nf), "kg/kg", P_COR);
            EditorGridHelpers.AddTextRow(gridInput, "Riser Residence Time",
                cfg.RiserResidenceTime.ToString(nf), "s", P_RRT);
            EditorGridHelpers.AddTextRow(gridInput, "Target Conversion",
                (cfg.TargetConversion * 100.0).ToString(nf), "%", P_TCONV);
            EditorGridHelpers.AddTextRow(gridInput, "Base Dry Gas",
                (cfg.BaseDryGas * 100.0).ToString(nf), "wt%", P_BDG);
            EditorGridHelpers.AddTextRow(gridInput, "Base LPG",
                (cfg.BaseLPG * 100.0).ToString(nf), "wt%", P_BLPG);
            EditorGridHelpers.AddTextRow(gridInput, "Base Gasoline",
                (cfg.BaseGasoline * 100.0).ToString(nf), "wt%", P_BGAS);
            EditorGridHelpers.AddTextRow(gridInput, "Base LCO",
                (cfg.BaseLCO * 100.0).ToString(nf), "wt%", P_BLCO);
            EditorGridHelpers.AddTextRow(gridInput, "Base Slurry",
                (cfg.BaseSlurry * 100.0).ToString(nf), "wt%", P_BSLU);
            EditorGridHelpers.AddTextRow(gridInput, "Base Coke",
                (cfg.BaseCoke * 100.0).ToString(nf), "wt%", P_BCOKE);
            EditorGridHelpers.AddTextRow(gridInput, "Coke from CCR Factor",
                cfg.CokeFromCCRFactor.ToString(nf), "", P_CCRF);
            // The stored value is divided by 1000 for display, so a stored 32,000,000 shows as
            // 32000 kJ/kg.
            EditorGridHelpers.AddTextRow(gridInput, "Coke Combustion Heat",
                (cfg.CokeCombustionHeat / 1000.0).ToString(nf), "kJ/kg", P_COMBH);
            EditorGridHelpers.AddComboRow(gridInput, "Dry Gas Surrogate",
                compNames, cfg.DryGasSurrogate ?? "", "", P_DGSUR);
            EditorGridHelpers.AddComboRow(gridInput, "LPG Surrogate",
                compNames, cfg.LPGSurrogate ?? "", "", P_LPGSUR);
            EditorGridHelpers.AddComboRow(gridInput, "Gasoline Surrogate",
                compNames, cfg.GasolineSurrogate ?? "", "", P_GASSUR);
            EditorGridHelpers.AddComboRow(gridInput, "LCO Surrogate",
                compNames, cfg.LCOSurrogate ?? "", "", P_LCOSUR);

            // Tooltips are keyed by the same labels passed to the row helpers above, so renaming a
            // row label needs the same change here.
            EditorGridHelpers.ApplyTooltips(gridInput, new Dictionary<string, string>
            {
                ["Yield Method"] = "Slate uses fixed base yields scaled to target conversion; Kinetic uses lumped cracking kinetics (T, C/O, residence time).",
                ["Reactor Temperature"] = "Riser outlet temperature. Higher T increases conversion and gasoline/LPG yield but also coke and dry gas.",
                ["Reactor Pressure"] = "Riser/reactor operating pressure; typically 1-3 barg in modern FCC units.",
                ["Catalyst / Oil Ratio"] = "Mass ratio of circulating catalyst to fresh feed. Higher C/O raises conversion and coke make.",
                ["Riser Residence Time"] = "Vapor residence time in the riser. Longer times drive deeper cracking (more LPG/dry gas, less gasoline at high severity).",
                ["Target Conversion"] = "Overall conversion of 343 C+ feed to 343 C- products plus coke; primary severity lever in Slate mode.",
                ["Base Dry Gas"] = "Reference dry-gas (C1-C2) mass yield at base conversion in the slate model.",
                ["Base LPG"] = "Reference LPG (C3-C4) mass yield at base conversion in the slate model.",
                ["Base Gasoline"] = "Reference gasoline (C5-221 C) mass yield at base conversion in the slate model.",
                ["Base LCO"] = "Reference Light Cycle Oil mass yield at base conversion in the slate model.",
                ["Base Slurry"] = "Reference slurry/decant-oil mass yield at base conversion in the slate model.",
                ["Base Coke"] = "Reference coke mass yield at base conversion, before CCR correction.",
                ["Coke from CCR Factor"] = "Multiplier applied to feed Conradson Carbon Residue to estimate additional coke make.",
                ["Coke Combustion Heat"] = "Heat released per kg of coke burned in the regenerator; drives the regenerator heat balance.",
                ["Dry Gas Surrogate"] = "Compound used to represent the dry-gas (C1-C2) product stream.",
                ["LPG Surrogate"] = "Compound used to represent the LPG (C3-C4) product stream.",
                ["Gasoline Surrogate"] = "Compound used to represent the FCC gasoline cut.",
                ["LCO Surrogate"] = "Compound used to represent the Light Cycle Oil cut.",
            });
        }

        /// <summary>
        /// Fills the read-only results grid from SimObject.Results in three parts: a feed section,
        /// one header-and-three-row block per product, and a coke section. When Results is null, a
        /// single placeholder row is shown and nothing else.
        /// </summary>
        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var r = SimObject.Results;
            if (r == null) { EditorGridHelpers.AddResultRow(gridOutput, "(No results - run Calculate)", "", ""); return; }

            // Local helper that adds one product block. A null product is skipped and leaves no
            // section. Sulfur and nitrogen are shown as stored with a wt% label, and only the mass
            // flow goes through the unit system.
            void AddProd(FCCProductResult p)
            {
                if (p == null) return;
                EditorGridHelpers.AddResultHeader(gridOutput, p.Name);
                EditorGridHelpers.AddResultRow(gridOutput, "Mass Flow",
                    p.MassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
                EditorGridHelpers.AddResultRow(gridOutput, "Sulfur",
                    p.SulfurWtPct.ToString(nf), "wt%");
                EditorGridHelpers.AddResultRow(gridOutput, "Nitrogen",
                    p.NitrogenWtPct.ToString(nf), "wt%");
            }

            EditorGridHelpers.AddResultHeader(gridOutput, "Feed");
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Mass Flow",
                r.FeedMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow",
                r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            // A stored fraction is shown as a percentage, so 0.72 appears as 72.
            EditorGridHelpers.AddResultRow(gridOutput, "Conversion",
                (r.Conversion * 100.0).ToString(nf), "%");

            // The order of these calls fixes the order of the product sections in the grid.
            AddProd(r.DryGas);
            AddProd(r.LPG);
            AddProd(r.Gasoline);
            AddProd(r.LCO);
            AddProd(r.Slurry);

            EditorGridHelpers.AddResultHeader(gridOutput, "Coke");
            EditorGridHelpers.AddResultRow(gridOutput, "Coke Mass Flow",
                r.CokeMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Regenerator Duty",
                (r.RegeneratorDuty / 1000.0).ConvertFromSI(units.heatflow).ToString(nf), units.heatflow);

            // "Sulfur" and "Nitrogen" match the row labels repeated in every product block.
            EditorGridHelpers.ApplyTooltips(gridOutput, new Dictionary<string, string>
            {
                ["Conversion"] = "Achieved fraction of 343 C+ feed converted to 343 C- products plus coke.",
                ["Sulfur"] = "Total sulfur content of this product cut.",
                ["Nitrogen"] = "Total nitrogen content of this product cut.",
                ["Coke Mass Flow"] = "Mass rate of coke deposited on catalyst and burned in the regenerator.",
                ["Regenerator Duty"] = "Net heat released by coke combustion in the regenerator; drives the unit heat balance.",
            });
        }

        /// <summary>
        /// Writes one typed value into SimObject.Config, selected by the row's property ID; it
        /// starts no recalculation. Numbers are parsed with NumberStyles.Any in the current
        /// culture. A failed parse drops the change for every numeric ID. The yield-method and
        /// surrogate IDs skip that check because their values are text. An empty or null tag
        /// returns at once.
        /// </summary>
        private void ApplyPropertyChange(string tag, string val)
        {
            if (string.IsNullOrEmpty(tag)) return;
            var cfg = SimObject.Config;
            double d;
            // Typed values are read with the current culture, the one the values are shown in.
            if (!double.TryParse(val, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out d)
                && tag != P_YMETHOD && !tag.EndsWith("Surrogate")) return;
            // Each case inverts the display conversion in PopulateParameters. Percentages are
            // divided by 100, so entering 25 stores 0.25. kJ/kg is multiplied by 1000, so entering
            // 32000 stores 32,000,000. Temperature and pressure are converted back to SI with the
            // captured unit system.
            switch (tag)
            {
                // A name that does not parse leaves the current yield method unchanged.
                case P_YMETHOD: if (Enum.TryParse<FCCYieldMethod>(val, out var ym)) cfg.YieldMethod = ym; break;
                case P_T: cfg.ReactorTemperature = d.ConvertToSI(units.temperature); break;
                case P_P: cfg.ReactorPressure = d.ConvertToSI(units.pressure); break;
                case P_COR: cfg.CatalystOilRatio = d; break;
                case P_RRT: cfg.RiserResidenceTime = d; break;
                case P_TCONV: cfg.TargetConversion = d / 100.0; break;
                case P_BDG: cfg.BaseDryGas = d / 100.0; break;
                case P_BLPG: cfg.BaseLPG = d / 100.0; break;
                case P_BGAS: cfg.BaseGasoline = d / 100.0; break;
                case P_BLCO: cfg.BaseLCO = d / 100.0; break;
                case P_BSLU: cfg.BaseSlurry = d / 100.0; break;
                case P_BCOKE: cfg.BaseCoke = d / 100.0; break;
                case P_CCRF: cfg.CokeFromCCRFactor = d; break;
                case P_COMBH: cfg.CokeCombustionHeat = d * 1000.0; break;
                // A surrogate is stored as the selected text, and the empty combo entry stores an
                // empty string.
                case P_DGSUR: cfg.DryGasSurrogate = val; break;
                case P_LPGSUR: cfg.LPGSurrogate = val; break;
                case P_GASSUR: cfg.GasolineSurrogate = val; break;
                case P_LCOSUR: cfg.LCOSurrogate = val; break;
            }
        }

        /// <summary>
        /// Applies edits from the Value column (index 1) of a real row only. Header events (row -1)
        /// and anything raised while Loaded is false are ignored. The flowsheet interface is
        /// refreshed afterwards, but the parameter grid itself is not rebuilt.
        /// </summary>
        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            if (e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            // A null cell value is passed as an empty string; for a numeric row that fails the
            // parse, so the change is dropped.
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Commits a combo selection as soon as it is made, so CellValueChanged fires when the user
        /// picks an item rather than when the cell loses focus. Text cells keep the normal commit
        /// on leaving the cell. All three editable grids share this handler.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Cancelling the event suppresses the DataGridView's default error dialog, for example
        /// when a cell value is not among its combo items.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) { e.Cancel = true; }

        /// <summary>
        /// The hidden index column maps the row to its input connector. ConnectionChanged applies
        /// the new link, and UpdateInfo then reloads every tab so the grid reflects the outcome.
        /// </summary>
        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            if (e.ColumnIndex == 2)
            {
                var idx = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
                var val = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                ConnectionChanged(SimObject.GraphicObject.InputConnectors[idx], "In", val);
                UpdateInfo();
            }
        }

        /// <summary>
        /// Same flow as the inlet grid, using OutputConnectors and the "Out" direction.
        /// </summary>
        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            if (e.ColumnIndex == 2)
            {
                var idx = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
                var val = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                ConnectionChanged(SimObject.GraphicObject.OutputConnectors[idx], "Out", val);
                UpdateInfo();
            }
        }

        /// <summary>
        /// Applies one combo choice to a connector. An empty value disconnects an attached
        /// connector and does nothing on a free one. A stream tag is looked up in the flowsheet,
        /// and that stream's port 0 on the facing side must be free. If it is not, a message is
        /// shown and the current link is kept, because the check runs before any disconnect.
        /// Flowsheet exceptions are shown as general error messages instead of being thrown.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            var myGO = SimObject.GraphicObject;
            var fs = SimObject.GetFlowsheet();

            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In") fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO);
                    else fs.DisconnectObjects(myGO, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                // The flowsheet view is refreshed even when the disconnect raised an error.
                fs.UpdateInterface();
                return;
            }

            if (value == "") return;

            // The value comes from the combo, whose items are material-stream tags collected in
            // UpdateInfo.
            var obj = fs.GetFlowsheetSimulationObject(value).GraphicObject;

            if (direction == "In")
            {
                if (connector.IsEnergyConnector)
                {
                    if (obj.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try
                    {
                        if (connector.IsAttached) fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO);
                        fs.ConnectObjects(myGO, obj, 0, 0);
                    }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                else
                {
                    // A material inlet needs the stream's outlet 0 to be free. The stream's outlet
                    // 0 is then linked to this unit's inlet at the position the connector has in
                    // InputConnectors.
                    if (obj.OutputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try
                    {
                        // The current source is disconnected first so that the inlet is free for
                        // the new link.
                        if (connector.IsAttached) fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO);
                        fs.ConnectObjects(obj, myGO, 0, myGO.InputConnectors.IndexOf(connector));
                    }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
            }
            else
            {
                // An outlet needs the stream's inlet 0 to be free. The unit's outlet at the
                // connector's position is then linked to it.
                if (obj.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                try
                {
                    if (connector.IsAttached) fs.DisconnectObjects(myGO, connector.AttachedConnector.AttachedTo);
                    fs.ConnectObjects(myGO, obj, myGO.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
            }

            // Not reached when the chosen stream was already connected, because those branches
            // return right after their message.
            fs.UpdateInterface();
        }

        /// <summary>
        /// While the user types, shows a three-second hint under the tag box; the text is stored as
        /// the tag only on Enter.
        /// </summary>
        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            if (Loaded)
                ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new Point(0, lblTag.Height + 3), 3000);
        }

        /// <summary>
        /// Enter stores the box text as the object's tag, refreshes the other open editors, updates
        /// this window's title and redraws the flowsheet. Other keys leave the typed text
        /// uncommitted.
        /// </summary>
        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                if (Loaded)
                {
                    SimObject.GraphicObject.Tag = lblTag.Text;
                    SimObject.FlowSheet.UpdateOpenEditForms();
                    this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
                    ((IFlowsheetGUI)SimObject.FlowSheet).UpdateInterface();
                }
            }
        }

        /// <summary>
        /// Disposes the component container, which owns ToolTipChangeTag, before the base form
        /// cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the control tree: a general-info box above a tab control with connection,
        /// parameter, result and annotation pages. Grid columns are set up by the two static
        /// helpers, which fix the column indices the handlers read. The annotation box writes to
        /// SimObject.Annotation only while Loaded is true, so setting its text in UpdateInfo does
        /// not write back.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.GroupBox5 = new GroupBox();
            this.lblTag = new TextBox();
            this.lblConnectedTo = new Label();
            this.lblStatus = new Label();
            this.Label13 = new Label();
            this.Label12 = new Label();
            this.Label11 = new Label();
            this.tabControl1 = new TabControl();
            this.tabPage1 = new TabPage();
            this.TabControl2 = new TabControl();
            this.TabPage4 = new TabPage();
            this.gridFeeds = new DataGridView();
            this.colFId = new DataGridViewTextBoxColumn();
            this.colFName = new DataGridViewTextBoxColumn();
            this.colFStream = new DataGridViewComboBoxColumn();
            this.TabPage5 = new TabPage();
            this.gridProducts = new DataGridView();
            this.colPId = new DataGridViewTextBoxColumn();
            this.colPName = new DataGridViewTextBoxColumn();
            this.colPStream = new DataGridViewComboBoxColumn();
            this.tabPageParams = new TabPage();
            this.gridInput = new DataGridView();
            this.colIP = new DataGridViewTextBoxColumn();
            this.colIV = new DataGridViewTextBoxColumn();
            this.colIU = new DataGridViewTextBoxColumn();
            this.tabPageResults = new TabPage();
            this.gridOutput = new DataGridView();
            this.colOP = new DataGridViewTextBoxColumn();
            this.colOV = new DataGridViewTextBoxColumn();
            this.colOU = new DataGridViewTextBoxColumn();
            this.tabPage3 = new TabPage();
            this.rtbAnnotations = new RichTextBox();
            this.ToolTipChangeTag = new ToolTip(this.components);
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
            this.GroupBox5.Controls.Add(this.lblTag);
            this.GroupBox5.Controls.Add(this.lblConnectedTo);
            this.GroupBox5.Controls.Add(this.lblStatus);
            this.GroupBox5.Controls.Add(this.Label13);
            this.GroupBox5.Controls.Add(this.Label12);
            this.GroupBox5.Controls.Add(this.Label11);
            this.GroupBox5.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
            this.GroupBox5.Location = new Point(10, 6);
            this.GroupBox5.Size = new System.Drawing.Size(398, 98);
            this.GroupBox5.TabStop = false;
            this.GroupBox5.Text = "General Info";
            // 
            // lblTag
            // 
            this.lblTag.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
            this.lblTag.Location = new Point(133, 19);
            this.lblTag.Size = new System.Drawing.Size(259, 20);
            this.lblTag.TextChanged += new EventHandler(this.lblTag_TextChanged);
            this.lblTag.KeyUp += new KeyEventHandler(this.lblTag_KeyUp);
            // 
            // Label11
            // 
            this.Label11.AutoSize = true;
            this.Label11.Location = new Point(9, 22);
            this.Label11.Text = "Object";
            // 
            // Label12
            // 
            this.Label12.AutoSize = true;
            this.Label12.Location = new Point(9, 47);
            this.Label12.Text = "Status";
            // 
            // Label13
            // 
            this.Label13.AutoSize = true;
            this.Label13.Location = new Point(9, 72);
            this.Label13.Text = "Linked to";
            // 
            // lblStatus
            // 
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new Point(132, 47);
            this.lblStatus.Text = "";
            // 
            // lblConnectedTo
            // 
            this.lblConnectedTo.AutoSize = true;
            this.lblConnectedTo.Location = new Point(132, 72);
            this.lblConnectedTo.Text = "";
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPageParams);
            this.tabControl1.Controls.Add(this.tabPageResults);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new Point(10, 109);
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(398, 555);
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.TabControl2);
            this.tabPage1.Padding = new Padding(3);
            this.tabPage1.Text = "Connections";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // TabControl2
            // 
            this.TabControl2.Controls.Add(this.TabPage4);
            this.TabControl2.Controls.Add(this.TabPage5);
            this.TabControl2.Dock = DockStyle.Fill;
            // 
            // TabPage4
            // 
            this.TabPage4.Controls.Add(this.gridFeeds);
            this.TabPage4.Padding = new Padding(3);
            this.TabPage4.Text = "Inlet Ports";
            this.TabPage4.UseVisualStyleBackColor = true;
            // 
            // gridFeeds
            // 
            ConfigureConnectionGrid(this.gridFeeds, this.colFId, this.colFName, this.colFStream);
            this.gridFeeds.CellValueChanged += new DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // TabPage5
            // 
            this.TabPage5.Controls.Add(this.gridProducts);
            this.TabPage5.Padding = new Padding(3);
            this.TabPage5.Text = "Outlet Ports";
            this.TabPage5.UseVisualStyleBackColor = true;
            // 
            // gridProducts
            // 
            ConfigureConnectionGrid(this.gridProducts, this.colPId, this.colPName, this.colPStream);
            this.gridProducts.CellValueChanged += new DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // tabPageParams
            // 
            this.tabPageParams.Controls.Add(this.gridInput);
            this.tabPageParams.Padding = new Padding(3);
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.UseVisualStyleBackColor = true;
            // 
            // gridInput
            // 
            ConfigurePVUGrid(this.gridInput, this.colIP, this.colIV, this.colIU);
            this.gridInput.CellValueChanged += new DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            // 
            // tabPageResults
            // 
            this.tabPageResults.Controls.Add(this.gridOutput);
            this.tabPageResults.Padding = new Padding(3);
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
            this.rtbAnnotations.Dock = DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };
            // 
            // ToolTipChangeTag
            // 
            this.ToolTipChangeTag.ToolTipIcon = ToolTipIcon.Info;
            this.ToolTipChangeTag.ToolTipTitle = "Info";
            // 
            // FormEditorFCC
            // 
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.ClientSize = new System.Drawing.Size(416, 680);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.Name = "FormEditorFCC";
            this.ShowHint = DockState.DockLeft;
            this.DockAreas = DockAreas.DockLeft | DockAreas.DockRight | DockAreas.DockTop | DockAreas.DockBottom | DockAreas.Float;
            this.Text = "Shortcut FCC Unit";
            this.Load += new EventHandler(this.Form_Load);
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
        /// Sets up an inlet or outlet grid. Columns are added as id, name and stream, which makes
        /// them indices 0, 1 and 2, the positions UpdateInfo and the change handlers rely on. The
        /// id column is hidden and only the stream combo is editable. Adding and deleting rows is
        /// disabled because rows must match the object's connectors one to one.
        /// </summary>
        private static void ConfigureConnectionGrid(DataGridView g, DataGridViewTextBoxColumn id,
            DataGridViewTextBoxColumn name, DataGridViewComboBoxColumn stream)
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
        /// Sets up a parameter/value/unit grid with columns at indices 0, 1 and 2. Only the Value
        /// column is editable, and gridInput_CellValueChanged acts on index 1 alone. Grey
        /// backgrounds mark the read-only columns. Fill weights of 60, 40 and 25 split the width
        /// into about 48%, 32% and 20%.
        /// </summary>
        private static void ConfigurePVUGrid(DataGridView g, DataGridViewTextBoxColumn p,
            DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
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
    }
}
