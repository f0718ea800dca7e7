/*
 * Shows one hydrocracker unit operation (SimObject) in a dockable editor and writes the user's
 * edits back to it. UpdateInfo fills every control from SimObject while Loaded is false, so the
 * change handlers ignore those writes, then sets Loaded to true. Edits to parameter rows go
 * through ApplyPropertyChange into SimObject.Config. Stream picks in the port grids go through
 * ConnectionChanged and are followed by a full UpdateInfo. SimObject must be assigned before the
 * form loads, because Form_Load calls UpdateInfo, which reads it without a null check.
 */
using System;
using System.Linq;
using System.Globalization;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.GlobalSettings;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.HCR.Editor
{
    public partial class FormEditorHCR : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// The unit operation being edited. Every method here reads it without a null check.
        /// </summary>
        public HCRUnitOperation SimObject;
        /// <summary>
        /// Gate for all edit handlers, including the annotation lambda and the tag box. It is false
        /// while UpdateInfo rewrites controls, so that filling a cell is not taken as a user edit.
        /// </summary>
        public bool Loaded = false;
        /// <summary>
        /// Unit system captured on each UpdateInfo. It is used both to display values and to
        /// convert typed values back to SI, so a number is read in the same unit it was shown in.
        /// </summary>
        Units units;
        /// <summary>
        /// Number format string from the flowsheet options, applied to every displayed value.
        /// </summary>
        string nf;

        /// <summary>
        /// Row keys for the parameter grid. ApplyPropertyChange switches on them after
        /// gridInput_CellValueChanged reads them back from the edited row's Tag.
        /// </summary>
        const string P_T = "Config.ReactorTemperature";
        const string P_P = "Config.ReactorPressure";
        const string P_LHSV = "Config.LHSV";
        const string P_TCONV = "Config.TargetConversion";
        const string P_BLE = "Config.BaseLightEnds";
        const string P_BNAP = "Config.BaseNaphtha";
        const string P_BKER = "Config.BaseKerosene";
        const string P_BDSL = "Config.BaseDiesel";
        const string P_BUCO = "Config.BaseUCO";
        const string P_H2CONS = "Config.H2ConsumptionPerKgFeed";
        const string P_HOR = "Config.HeatOfReactionPerKgConv";
        const string P_SREM = "Config.SulfurRemovalFraction";
        const string P_NREM = "Config.NitrogenRemovalFraction";
        const string P_LESUR = "Config.LightEndsSurrogate";
        const string P_NAPSUR = "Config.NaphthaSurrogate";
        const string P_KERSUR = "Config.KeroseneSurrogate";
        const string P_DSLSUR = "Config.DieselSurrogate";

        public FormEditorHCR()
        {
            InitializeComponent();
            // Overrides the DockLeft hint set in InitializeComponent with the global default
            // edit-form location.
            this.ShowHint = (WeifenLuo.WinFormsUI.Docking.DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Rebuilds the whole editor from SimObject. It runs on load and again after every
        /// connection change, so the port grids always reflect the flowsheet's actual links.
        /// </summary>
        public void UpdateInfo()
        {
            units = (Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Must come before any control write; otherwise the TextChanged and CellValueChanged
            // handlers would push the displayed values back into SimObject.
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;

            // Status precedence is calculated, then inactive, then error, then not calculated, so
            // a calculated object shows blue even if it also has an error message.
            if (SimObject.Calculated)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated.ToString() + ")";
                lblStatus.ForeColor = System.Drawing.Color.Blue;
            }
            else if (SimObject.GraphicObject.Active == false)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = System.Drawing.Color.Gray;
            }
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                var emsg = SimObject.ErrorMessage;
                // Long errors are cut to 50 characters: a 70-character message shows its first 50
                // characters followed by "...".
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (emsg.Length > 50 ? emsg.Substring(0, 50) + "..." : emsg) + ")";
                lblStatus.ForeColor = System.Drawing.Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = System.Drawing.Color.Black;
            }

            // Cleared first so a removed spec or adjust leaves no stale tag. If both are attached,
            // the adjust's tag wins because it is written last.
            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // The leading empty entry is the choice that disconnects a port in ConnectionChanged.
            // One template listing every material stream tag is shared by both port grids and is
            // set before rows are added, so each new row offers the same items.
            var sel = new DataGridViewComboBoxCell();
            sel.Items.Add("");
            sel.Items.AddRange(SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                .Select(x2 => x2.GraphicObject.Tag).ToArray());
            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = sel;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = sel;

            gridFeeds.Rows.Clear();
            // The hidden id column stores each connector's position, which the CellValueChanged
            // handlers use to index back into InputConnectors or OutputConnectors.
            int n = 0;
            foreach (IConnectionPoint cp in SimObject.GraphicObject.InputConnectors)
            {
                // Inlet rows show the upstream object (AttachedFrom), while outlet rows below show
                // the downstream object (AttachedTo).
                gridFeeds.Rows.Add(new object[] { n, cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedFrom.Tag : "" });
                n++;
            }
            gridProducts.Rows.Clear();
            n = 0;
            foreach (IConnectionPoint cp in SimObject.GraphicObject.OutputConnectors)
            {
                gridProducts.Rows.Add(new object[] { n, cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedTo.Tag : "" });
                n++;
            }

            PopulateParameters();
            PopulateResults();
            Loaded = true;
        }

        /// <summary>
        /// Config values are shown in display form: temperature and pressure are converted to the
        /// selected units, and fractions are multiplied by 100. For example, a TargetConversion of
        /// 0.7 shows as 70 %. ApplyPropertyChange applies the inverse of each conversion.
        /// </summary>
        void PopulateParameters()
        {
            gridInput.Rows.Clear();
            var c = SimObject.Config;
            // Compound names sorted case-insensitively, so the surrogate lists order "benzene" and
            // "Benzene" together regardless of case.
            var compKeys = SimObject.FlowSheet.SelectedCompounds.Keys.OrderBy(k => k, StringComparer.OrdinalIgnoreCase).ToArray();
            EditorGridHelpers.AddTextRow(gridInput, "Reactor Temperature", c.ReactorTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_T);
            EditorGridHelpers.AddTextRow(gridInput, "Reactor Pressure", c.ReactorPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_P);
            EditorGridHelpers.AddTextRow(gridInput, "LHSV", c.LHSV.ToString(nf), "1/h", P_LHSV);
            EditorGridHelpers.AddTextRow(gridInput, "Target Conversion", (c.TargetConversion * 100).ToString(nf), "%", P_TCONV);
            EditorGridHelpers.AddTextRow(gridInput, "Base Light Ends", (c.BaseLightEnds * 100).ToString(nf), "wt%", P_BLE);
            EditorGridHelpers.AddTextRow(gridInput, "Base Naphtha", (c.BaseNaphtha * 100).ToString(nf), "wt%", P_BNAP);
            EditorGridHelpers.AddTextRow(gridInput, "Base Kerosene", (c.BaseKerosene * 100).ToString(nf), "wt%", P_BKER);
            EditorGridHelpers.AddTextRow(gridInput, "Base Diesel", (c.BaseDiesel * 100).ToString(nf), "wt%", P_BDSL);
            EditorGridHelpers.AddTextRow(gridInput, "Base UCO", (c.BaseUCO * 100).ToString(nf), "wt%", P_BUCO);
            EditorGridHelpers.AddTextRow(gridInput, "H2 Consumption / kg Feed", c.H2ConsumptionPerKgFeed.ToString(nf), "kg/kg", P_H2CONS);
            // Stored value divided by 1000 for display in kJ/kg; a stored 1,500,000 shows as 1500.
            // ApplyPropertyChange multiplies by 1000 again.
            EditorGridHelpers.AddTextRow(gridInput, "Heat of Reaction / kg Conv", (c.HeatOfReactionPerKgConv/1000.0).ToString(nf), "kJ/kg", P_HOR);
            EditorGridHelpers.AddTextRow(gridInput, "Sulfur Removal", (c.SulfurRemovalFraction * 100).ToString(nf), "%", P_SREM);
            EditorGridHelpers.AddTextRow(gridInput, "Nitrogen Removal", (c.NitrogenRemovalFraction * 100).ToString(nf), "%", P_NREM);
            // A null surrogate is shown as an empty selection rather than leaving the cell value
            // null.
            EditorGridHelpers.AddComboRow(gridInput, "Light Ends Surrogate", compKeys, c.LightEndsSurrogate ?? "", "", P_LESUR);
            EditorGridHelpers.AddComboRow(gridInput, "Naphtha Surrogate", compKeys, c.NaphthaSurrogate ?? "", "", P_NAPSUR);
            EditorGridHelpers.AddComboRow(gridInput, "Kerosene Surrogate", compKeys, c.KeroseneSurrogate ?? "", "", P_KERSUR);
            EditorGridHelpers.AddComboRow(gridInput, "Diesel Surrogate", compKeys, c.DieselSurrogate ?? "", "", P_DSLSUR);
            EditorGridHelpers.ApplyTooltips(gridInput, new System.Collections.Generic.Dictionary<string, string>
            {
                {"Reactor Temperature", "Hydrocracker reactor temperature. Higher T boosts conversion but accelerates catalyst deactivation."},
                {"Reactor Pressure", "High-pressure hydrocracker operating pressure (typ. 100-200 bar); sets H2 partial pressure and conversion."},
                {"LHSV", "Liquid Hourly Space Velocity. Lower LHSV increases single-pass conversion."},
                {"Target Conversion", "Target fraction of feed converted to products lighter than the feed (343 C- for VGO HCR)."},
                {"Base Light Ends", "Reference mass yield of C1-C4 light ends at the base conversion."},
                {"Base Naphtha", "Reference mass yield of naphtha at the base conversion."},
                {"Base Kerosene", "Reference mass yield of kerosene/jet at the base conversion."},
                {"Base Diesel", "Reference mass yield of diesel at the base conversion."},
                {"Base UCO", "Reference mass yield of Unconverted Oil at the base conversion."},
                {"H2 Consumption / kg Feed", "Chemical hydrogen consumption per kg of fresh feed (typ. 0.02-0.04 kg/kg)."},
                {"Heat of Reaction / kg Conv", "Exothermic heat released per kg of feed converted; sets reactor duty and quench requirements."},
                {"Sulfur Removal", "Fraction of feed sulfur converted to H2S across the hydrocracker."},
                {"Nitrogen Removal", "Fraction of feed nitrogen converted to NH3 across the hydrocracker."},
                {"Light Ends Surrogate", "Compound used to represent the C1-C4 light-end product stream."},
                {"Naphtha Surrogate", "Compound used to represent the naphtha product cut."},
                {"Kerosene Surrogate", "Compound used to represent the kerosene/jet product cut."},
                {"Diesel Surrogate", "Compound used to represent the diesel product cut."},
            });
        }

        /// <summary>
        /// Shows the last calculation. With no Results object the grid holds a single placeholder
        /// row and nothing else.
        /// </summary>
        void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var r = SimObject.Results;
            if (r == null) { EditorGridHelpers.AddResultRow(gridOutput, "(No results - run Calculate)", "", ""); return; }
            EditorGridHelpers.AddResultHeader(gridOutput, "Feed");
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Mass Flow", r.FeedMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow", r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Conversion", (r.Conversion * 100).ToString(nf), "%");
            // Local helper that adds a header and mass-flow row per product cut, silently skipping
            // cuts whose result is null.
            void AddProd(HCRProductResult p)
            {
                if (p == null) return;
                EditorGridHelpers.AddResultHeader(gridOutput, p.Name);
                EditorGridHelpers.AddResultRow(gridOutput, "Mass Flow", p.MassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            }
            AddProd(r.LightEnds); AddProd(r.Naphtha); AddProd(r.Kerosene); AddProd(r.Diesel); AddProd(r.UCO);
            EditorGridHelpers.AddResultHeader(gridOutput, "H2 / Heteroatoms / Duty");
            EditorGridHelpers.AddResultRow(gridOutput, "H2 Consumption", r.H2ConsumptionKgPerS.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "H2S Produced", r.H2SProducedKgPerS.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "NH3 Produced", r.NH3ProducedKgPerS.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            // Duty is divided by 1000 before conversion to the selected heat-flow unit, matching
            // the scaling the other /1000 conversions use.
            EditorGridHelpers.AddResultRow(gridOutput, "Reactor Duty", (r.ReactorDuty / 1000.0).ConvertFromSI(units.heatflow).ToString(nf), units.heatflow);
            EditorGridHelpers.ApplyTooltips(gridOutput, new System.Collections.Generic.Dictionary<string, string>
            {
                {"Conversion", "Achieved fraction of feed converted to products lighter than the feed cut."},
                {"H2 Consumption", "Total mass rate of hydrogen consumed by cracking + HDS + HDN + saturation."},
                {"Reactor Duty", "Net reactor heat duty (exothermic, negative when heat is released)."},
            });
        }

        /// <summary>
        /// Maps one edited parameter row back onto SimObject.Config, undoing the display scaling
        /// from PopulateParameters. Typing 85 into Target Conversion stores 0.85, and typing 1200
        /// into Heat of Reaction stores 1,200,000.
        /// </summary>
        void ApplyPropertyChange(string tag, string val)
        {
            if (string.IsNullOrEmpty(tag)) return;
            var c = SimObject.Config;
            // Text that does not parse leaves a numeric parameter unchanged.
            // Parsing uses the current culture, the same culture the values are shown in.
            double d; if (!double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out d) && !tag.EndsWith("Surrogate")) return;
            // A key that matches no case changes nothing.
            switch (tag)
            {
                case P_T: c.ReactorTemperature = d.ConvertToSI(units.temperature); break;
                case P_P: c.ReactorPressure = d.ConvertToSI(units.pressure); break;
                case P_LHSV: c.LHSV = d; break;
                case P_TCONV: c.TargetConversion = d / 100.0; break;
                case P_BLE: c.BaseLightEnds = d / 100.0; break;
                case P_BNAP: c.BaseNaphtha = d / 100.0; break;
                case P_BKER: c.BaseKerosene = d / 100.0; break;
                case P_BDSL: c.BaseDiesel = d / 100.0; break;
                case P_BUCO: c.BaseUCO = d / 100.0; break;
                case P_H2CONS: c.H2ConsumptionPerKgFeed = d; break;
                case P_HOR: c.HeatOfReactionPerKgConv = d * 1000.0; break;
                case P_SREM: c.SulfurRemovalFraction = d / 100.0; break;
                case P_NREM: c.NitrogenRemovalFraction = d / 100.0; break;
                case P_LESUR: c.LightEndsSurrogate = val; break;
                case P_NAPSUR: c.NaphthaSurrogate = val; break;
                case P_KERSUR: c.KeroseneSurrogate = val; break;
                case P_DSLSUR: c.DieselSurrogate = val; break;
            }
        }

        /// <summary>
        /// Only the value column (index 1) of real rows is handled. The header row has index -1.
        /// </summary>
        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            // A cleared cell arrives as an empty string. That fails the parse, so a numeric
            // parameter keeps its value, while a surrogate becomes empty.
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            // Only the flowsheet interface is refreshed; the parameter grid is not repopulated, so
            // the typed text stays as entered.
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// A combo box cell normally commits only when focus leaves the cell. Committing as soon as
        /// it turns dirty makes CellValueChanged fire the moment an item is picked. Text cells
        /// still commit when their edit ends.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Cancelling here suppresses the DataGridView default error dialog, for example when a
        /// cell value is not among a combo's items.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) { e.Cancel = true; }

        /// <summary>
        /// Only the stream column (index 2) matters. The hidden id cell gives the connector index,
        /// and the grid is rebuilt afterwards, with Loaded false, to show the resulting links.
        /// </summary>
        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 2) return;
            int i = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
            string val = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            ConnectionChanged(SimObject.GraphicObject.InputConnectors[i], "In", val);
            UpdateInfo();
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 2) return;
            int i = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
            string val = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            ConnectionChanged(SimObject.GraphicObject.OutputConnectors[i], "Out", val);
            UpdateInfo();
        }

        /// <summary>
        /// An empty selection on an attached port disconnects it, and an empty selection on a free
        /// port does nothing. Any other value is looked up by tag and linked in, replacing an
        /// existing link. Every failure is reported through ShowMessage instead of being thrown,
        /// and execution then continues.
        /// </summary>
        void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            var graphicobject = SimObject.GraphicObject;
            var fObj = SimObject.GetFlowsheet();
            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In")
                        fObj.DisconnectObjects(connector.AttachedConnector.AttachedFrom, graphicobject);
                    else
                        fObj.DisconnectObjects(graphicobject, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex) { fObj.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                fObj.UpdateInterface();
            }
            else
            {
                if (value == "") return;
                // Looks up the selected stream by its tag, the same text the combo list was built
                // from.
                var selobj = fObj.GetFlowsheetSimulationObject(value);
                var gobj = selobj.GraphicObject;
                if (direction == "In")
                {
                    // For an energy port the stream's first inlet must be free; for a material
                    // port its first outlet must be. Returning here happens before the current
                    // link is removed, so a rejected pick leaves the old connection in place.
                    if (connector.IsEnergyConnector ? gobj.InputConnectors[0].IsAttached : gobj.OutputConnectors[0].IsAttached)
                    { fObj.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError); return; }
                    // The existing link is removed first so the port is free for the new one. A
                    // failed disconnect is reported, and the connect below is still attempted.
                    if (connector.IsAttached)
                    {
                        try { fObj.DisconnectObjects(connector.AttachedConnector.AttachedFrom, graphicobject); }
                        catch (Exception ex) { fObj.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                    }
                    if (connector.IsEnergyConnector)
                    {
                        if (gobj.InputConnectors[0].IsAttached)
                        { fObj.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError); return; }
                        // An energy inlet is linked from this unit into the stream's inlet 0, the
                        // reverse of the material case below.
                        try { fObj.ConnectObjects(graphicobject, gobj, 0, 0); }
                        catch (Exception ex) { fObj.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                    }
                    else
                    {
                        if (gobj.OutputConnectors[0].IsAttached)
                        { fObj.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError); return; }
                        // Material feed: the stream's outlet 0 goes into this unit at the
                        // connector's position in InputConnectors.
                        try { fObj.ConnectObjects(gobj, graphicobject, 0, graphicobject.InputConnectors.IndexOf(connector)); }
                        catch (Exception ex) { fObj.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                    }
                }
                else
                {
                    // The target stream's inlet must be free before anything is changed.
                    if (gobj.InputConnectors[0].IsAttached)
                    { fObj.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError); return; }
                    // Disconnect and connect share one try block, so if the disconnect throws, the
                    // new link is not attempted.
                    try
                    {
                        if (connector.IsAttached) fObj.DisconnectObjects(graphicobject, connector.AttachedConnector.AttachedTo);
                        fObj.ConnectObjects(graphicobject, gobj, graphicobject.OutputConnectors.IndexOf(connector), 0);
                    }
                    catch (Exception ex) { fObj.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
                }
                fObj.UpdateInterface();
            }
        }

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // Shown for 3000 ms just below the tag box, because the new tag is not applied until
            // Enter is pressed.
            if (Loaded) ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new System.Drawing.Point(0, lblTag.Height + 3), 3000);
        }

        /// <summary>
        /// Enter applies the tag, refreshes other open editors so they show the new name, and
        /// updates this window's title. Leaving the box without Enter applies nothing, and the next
        /// UpdateInfo overwrites the typed text.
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
    }
}
