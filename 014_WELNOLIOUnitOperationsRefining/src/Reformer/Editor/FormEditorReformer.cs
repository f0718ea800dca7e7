/*
 * Docked editor for one reformer unit operation: it shows the object's tag, calculation status and
 * linked spec/adjust, its inlet and outlet stream links, an editable parameter grid and a
 * read-only results grid. UpdateInfo fills every control from SimObject while Loaded is false, and
 * every change handler that checks Loaded then ignores those programmatic writes. User edits
 * travel back by three routes: parameter cells through ApplyPropertyChange into SimObject.Config,
 * stream combo choices through ConnectionChanged into flowsheet connect and disconnect calls
 * followed by a full UpdateInfo, and Enter in the tag box renaming the graphic object. SimObject
 * has to be assigned before the form loads, because Form_Load calls UpdateInfo, which dereferences
 * it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.UnitOperations.Refining.Shared;
using WeifenLuo.WinFormsUI.Docking;
using General = WELNOLIO.ExtensionMethods.General;
using Settings = WELNOLIO.GlobalSettings.Settings;

namespace WELNOLIO.UnitOperations.Refining.Reformer.Editor
{

    public partial class FormEditorReformer

        : DockContent
    {

        public ReformerUnitOperation SimObject;
        /// <summary>
        /// False while UpdateInfo rebuilds the controls. The tag, annotation and grid handlers test
        /// it, so filling the grids does not write values back into the model or start connection
        /// changes.
        /// </summary>
        public bool Loaded;
        /// <summary>
        /// Cached by UpdateInfo, so ApplyPropertyChange converts typed values using the unit system
        /// and number format from the last refresh.
        /// </summary>
        Units units;
        string nf;

        // parameter keys
        const string P_T = "Config.ReactorTemperature", P_P = "Config.ReactorPressure", P_LHSV = "Config.LHSV";
        /// <summary>
        /// ApplyPropertyChange compares each row's Tag text against these keys. Only the three
        /// surrogate keys are accepted when the typed value does not parse as a number.
        /// </summary>
        const string P_HDUTY = "Config.HeaterDutyPerKgFeed", P_BRON = "Config.BaseSeverityRON", P_TRON = "Config.TargetSeverityRON";
        const string P_BH2 = "Config.BaseH2", P_BLE = "Config.BaseLightEnds", P_BREF = "Config.BaseReformate";
        const string P_H2S = "Config.H2SensitivityPerRON", P_LES = "Config.LightEndsSensitivityPerRON";
        const string P_H2SUR = "Config.H2Surrogate", P_LESUR = "Config.LightEndsSurrogate", P_REFSUR = "Config.ReformateSurrogate";

        public FormEditorReformer()
        {
            InitializeComponent();
            // Replaces the designer's DockLeft hint with the global default edit location, cast to
            // DockState.
            this.ShowHint = (DockState)Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            // Fills the controls first, then applies the default font to the finished layout.
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        public void UpdateInfo()
        {
            units = (Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Reset on every call, including calls from the connection handlers. Without it,
            // rebuilding the grids below would fire gridFeeds_CellValueChanged again and recurse
            // into ConnectionChanged.
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;
            // Status is chosen in this order: calculated, then inactive, then an error message,
            // then not calculated. A calculated object is shown as calculated even if it also
            // carries an error message.
            if (SimObject.Calculated) { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated + ")"; lblStatus.ForeColor = Color.Blue; }
            else if (!SimObject.GraphicObject.Active) { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo"); lblStatus.ForeColor = Color.Gray; }
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                var err = SimObject.ErrorMessage;
                // Errors longer than 50 characters are cut. An 80-character message shows its
                // first 50 characters followed by "...".
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (err.Length > 50 ? err.Substring(0, 50) + "..." : err) + ")";
                lblStatus.ForeColor = Color.Red;
            }
            else { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado"); lblStatus.ForeColor = Color.Black; }

            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached) lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            // This assignment runs after the spec one, so when both are attached the adjust's tag
            // is shown.
            if (SimObject.IsAdjustAttached) lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // connections grids + stream combo cells
            var combocell = new DataGridViewComboBoxCell();
            // The blank first item lets the user clear a port. ConnectionChanged treats "" as a
            // request to disconnect.
            combocell.Items.Add("");
            // Only material-stream tags are offered. The same template cell is then used by both
            // connection grids.
            combocell.Items.AddRange((from x in SimObject.FlowSheet.SimulationObjects.Values where x.GraphicObject.ObjectType == ObjectType.MaterialStream select x.GraphicObject.Tag).ToArray());
            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = combocell;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = combocell;
            gridFeeds.Rows.Clear();
            int i = 0;
            // Column 0 stores the connector's position in InputConnectors, which
            // gridFeeds_CellValueChanged reads back. The combo column starts on the tag of the
            // upstream object, or blank if nothing is attached.
            foreach (var cp in SimObject.GraphicObject.InputConnectors) { gridFeeds.Rows.Add(i, cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedFrom.Tag : ""); i++; }
            gridProducts.Rows.Clear();
            i = 0;
            // Outlet rows show the downstream object's tag, taken from AttachedTo rather than
            // AttachedFrom.
            foreach (var cp in SimObject.GraphicObject.OutputConnectors) { gridProducts.Rows.Add(i, cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedTo.Tag : ""); i++; }

            PopulateParameters();
            PopulateResults();
            // Set only after every grid is filled, so user edits from this point on reach the
            // model.
            Loaded = true;
        }

        private void PopulateParameters()
        {
            gridInput.Rows.Clear();
            var c = SimObject.Config;
            // Surrogate choices are the flowsheet's selected compound keys, sorted without regard
            // to case.
            var surs = SimObject.FlowSheet.SelectedCompounds.Keys.OrderBy(k => k, StringComparer.OrdinalIgnoreCase).ToArray();

            // Values are shown in display units, and ApplyPropertyChange reverses each scaling.
            // Heater duty is divided by 1000, and the base yields are multiplied by 100, so a
            // stored 0.05 appears as 5 wt%.
            gridInput.AddTextRow("Reactor Temperature", c.ReactorTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_T);
            gridInput.AddTextRow("Reactor Pressure", c.ReactorPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_P);
            gridInput.AddTextRow("LHSV", c.LHSV.ToString(nf), "1/h", P_LHSV);
            gridInput.AddTextRow("Heater Duty per kg Feed", (c.HeaterDutyPerKgFeed / 1000).ToString(nf), "kJ/kg", P_HDUTY);
            gridInput.AddTextRow("Base Severity RON", c.BaseSeverityRON.ToString(nf), "", P_BRON);
            gridInput.AddTextRow("Target Severity RON", c.TargetSeverityRON.ToString(nf), "", P_TRON);
            gridInput.AddTextRow("Base H2", (c.BaseH2 * 100).ToString(nf), "wt%", P_BH2);
            gridInput.AddTextRow("Base Light Ends", (c.BaseLightEnds * 100).ToString(nf), "wt%", P_BLE);
            gridInput.AddTextRow("Base Reformate", (c.BaseReformate * 100).ToString(nf), "wt%", P_BREF);
            gridInput.AddTextRow("H2 Sensitivity per RON", c.H2SensitivityPerRON.ToString(nf), "", P_H2S);
            gridInput.AddTextRow("Light Ends Sensitivity per RON", c.LightEndsSensitivityPerRON.ToString(nf), "", P_LES);
            // A null surrogate is shown as an empty selection.
            gridInput.AddComboRow("H2 Surrogate", surs, c.H2Surrogate ?? "", "", P_H2SUR);
            gridInput.AddComboRow("Light Ends Surrogate", surs, c.LightEndsSurrogate ?? "", "", P_LESUR);
            gridInput.AddComboRow("Reformate Surrogate", surs, c.ReformateSurrogate ?? "", "", P_REFSUR);

            // The dictionary keys equal the row labels passed above, so renaming a row means
            // renaming its tooltip key too.
            gridInput.ApplyTooltips(new Dictionary<string, string>
            {
                { "Reactor Temperature", "Reforming reactor WABT. Higher T pushes naphthenes/paraffins towards aromatics (higher RON) but shortens cycle life." },
                { "Reactor Pressure", "Reformer operating pressure; lower P favours dehydrogenation and H2/aromatics yield (CCR units run lowest)." },
                { "LHSV", "Liquid Hourly Space Velocity over the reforming catalyst; lower LHSV = higher severity/conversion." },
                { "Heater Duty per kg Feed", "Specific inter-bed heater duty needed to offset the endothermic dehydrogenation reactions." },
                { "Base Severity RON", "Reference Research Octane Number at which the base yields below are defined." },
                { "Target Severity RON", "Desired reformate RON; sets severity and yield shift via the sensitivity slopes." },
                { "Base H2", "Reference H2 by-product mass yield at base severity RON." },
                { "Base Light Ends", "Reference light-ends (C1-C4) mass yield at base severity RON." },
                { "Base Reformate", "Reference reformate mass yield at base severity RON." },
                { "H2 Sensitivity per RON", "Change in H2 yield per unit increase in severity RON." },
                { "Light Ends Sensitivity per RON", "Change in light-ends yield per unit increase in severity RON (higher RON = more cracking)." },
                { "H2 Surrogate", "Compound used to represent produced hydrogen in the outlet stream." },
                { "Light Ends Surrogate", "Compound used to represent the C1-C4 cracking by-products." },
                { "Reformate Surrogate", "Compound used to represent the aromatic-rich reformate product." }
            });
        }

        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var r = SimObject.Results;
            if (r == null)
            {
                // Without results the grid holds a single placeholder row, and no headers are
                // added.
                gridOutput.AddResultRow("(No results - run Calculate)", "", "");
                return;
            }
            gridOutput.AddResultHeader("Feed");
            gridOutput.AddResultRow("Feed Mass Flow", r.FeedMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            gridOutput.AddResultRow("Feed Molar Flow", r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            // Local helper that adds a header and a mass-flow row per product. A null product is
            // skipped with no header.
            void AddProd(ReformerProductResult p)
            {
                if (p == null) return;
                gridOutput.AddResultHeader(p.Name);
                gridOutput.AddResultRow("Mass Flow", p.MassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            }
            AddProd(r.H2);
            AddProd(r.LightEnds);
            AddProd(r.Reformate);
            gridOutput.AddResultHeader("Operation");
            // The duty is divided by 1000 before ConvertFromSI. For example, an r.HeaterDuty of
            // 2,000,000 enters the conversion as 2000.
            gridOutput.AddResultRow("Heater Duty", (r.HeaterDuty / 1000.0).ConvertFromSI(units.heatflow).ToString(nf), units.heatflow);
            gridOutput.AddResultRow("Severity RON", r.SeverityRON.ToString(nf), "");

            gridOutput.ApplyTooltips(new Dictionary<string, string>
            {
                { "Heater Duty", "Net inter-bed heater duty required to sustain the endothermic reforming reactions." },
                { "Severity RON", "Achieved reformate Research Octane Number at the solved operating point." }
            });
        }

        private void ApplyPropertyChange(string tag, string val)
        {
            // A row without a tag is ignored.
            if (string.IsNullOrEmpty(tag)) return;
            var c = SimObject.Config;
            // Text is read with the current culture, the one the values are shown in. Each case
            // below undoes the display scaling in PopulateParameters.
            bool parsed = double.TryParse(val, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out double d);
            // For the numeric keys, text that does not parse leaves Config unchanged. The
            // surrogate keys take the raw string instead.
            if (!parsed && tag != P_H2SUR && tag != P_LESUR && tag != P_REFSUR) return;
            switch (tag)
            {
                case P_T: c.ReactorTemperature = General.ConvertToSI(d, units.temperature); break;
                case P_P: c.ReactorPressure = General.ConvertToSI(d, units.pressure); break;
                case P_LHSV: c.LHSV = d; break;
                // Reverses the display scaling. Typing 12.5 kJ/kg stores 12500, and typing 5 for a
                // base yield stores 0.05.
                case P_HDUTY: c.HeaterDutyPerKgFeed = d * 1000; break;
                case P_BRON: c.BaseSeverityRON = d; break;
                case P_TRON: c.TargetSeverityRON = d; break;
                case P_BH2: c.BaseH2 = d / 100; break;
                case P_BLE: c.BaseLightEnds = d / 100; break;
                case P_BREF: c.BaseReformate = d / 100; break;
                case P_H2S: c.H2SensitivityPerRON = d; break;
                case P_LES: c.LightEndsSensitivityPerRON = d; break;
                case P_H2SUR: c.H2Surrogate = val; break;
                case P_LESUR: c.LightEndsSurrogate = val; break;
                case P_REFSUR: c.ReformateSurrogate = val; break;
            }
        }

        // ---- parameter grid ----
        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only Value-column edits on real rows count. The header row reports RowIndex -1.
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            // A null cell value is passed as "", which does not parse, so a numeric parameter
            // stays as it was.
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            SimObject.FlowSheet.UpdateInterface();
        }

        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // Combo edits are committed at once, so CellValueChanged fires on selection rather
            // than when the cell loses focus. Text cells still commit in the normal way.
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Handling the event keeps DataGridView from showing its own error dialog, for example
        /// when a cell value is not among the combo items.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) { e.Cancel = true; }

        // ---- connections grids ----
        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (Loaded && e.ColumnIndex == 2)
            {
                // Unboxes the int index that UpdateInfo stored in column 0.
                int num = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
                // The value is a stream tag, which ConnectionChanged uses to look up the object.
                string objID = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                ConnectionChanged(SimObject.GraphicObject.InputConnectors[num], "In", objID);
                // Rebuilds the whole form from the new connection state. UpdateInfo clears Loaded
                // first, so the rebuild does not call this handler again.
                UpdateInfo();
            }
        }
        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (Loaded && e.ColumnIndex == 2)
            {
                int num = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
                string objID = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                ConnectionChanged(SimObject.GraphicObject.OutputConnectors[num], "Out", objID);
                UpdateInfo();
            }
        }

        /// <summary>
        /// Turns a port's combo choice into flowsheet calls. A blank choice disconnects the port.
        /// Otherwise the connection is refused when the selected object's matching port 0 is
        /// already in use. If not, any old link is removed and the new one is made. Each failure is
        /// reported through ShowMessage rather than thrown.
        /// </summary>
        private void ConnectionChanged(WELNOLIO.Interfaces.IConnectionPoint connector, string direction, string value)
        {
            var gobj = SimObject.GraphicObject;
            var sheet = SimObject.GetFlowsheet();
            // A blank selection on an attached port only disconnects it and then refreshes.
            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In") sheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gobj);
                    else sheet.DisconnectObjects(gobj, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex) { sheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                sheet.UpdateInterface();
                return;
            }
            // A blank selection on a free port needs no change.
            if (value == "") return;
            // Looks the object up by the tag chosen in the combo.
            var other = sheet.GetFlowsheetSimulationObject(value).GraphicObject;
            if (direction == "In")
            {
                // The new stream is checked before the old feed is unlinked.
                if (connector.IsEnergyConnector ? other.InputConnectors[0].IsAttached : other.OutputConnectors[0].IsAttached)
                { sheet.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                if (connector.IsAttached)
                {
                    try { sheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gobj); }
                    catch (Exception ex) { sheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                // For an energy connector the link runs from the reformer into the selected
                // object's input 0, the reverse direction of a material feed.
                if (connector.IsEnergyConnector)
                {
                    if (other.InputConnectors[0].IsAttached) { sheet.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try { sheet.ConnectObjects(gobj, other, 0, 0); } catch (Exception ex) { sheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                else
                {
                    if (other.OutputConnectors[0].IsAttached) { sheet.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    // The material feed connects the selected object's output 0 to this
                    // connector's position among the reformer's inputs.
                    try { sheet.ConnectObjects(other, gobj, 0, gobj.InputConnectors.IndexOf(connector)); } catch (Exception ex) { sheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
            }
            else
            {
                // An outlet can only go to an object whose input 0 is free.
                if (other.InputConnectors[0].IsAttached) { sheet.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                try
                {
                    // The disconnect and the connect share one try, so if the disconnect throws,
                    // no new link is attempted.
                    if (connector.IsAttached) sheet.DisconnectObjects(gobj, connector.AttachedConnector.AttachedTo);
                    sheet.ConnectObjects(gobj, other, gobj.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex) { sheet.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
            }
            sheet.UpdateInterface();
        }

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // Only shows a hint for 3 seconds just below the box. The tag itself changes in
            // lblTag_KeyUp.
            if (Loaded) this.ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new Point(0, lblTag.Height + 3), 3000);
        }
        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter && Loaded)
            {
                // Committed only on Enter, after which other open editors and this form's title
                // are refreshed.
                SimObject.GraphicObject.Tag = lblTag.Text;
                SimObject.FlowSheet.UpdateOpenEditForms();
                this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
                ((WELNOLIO.Interfaces.IFlowsheetGUI)SimObject.FlowSheet).UpdateInterface();
            }
        }
    }

}
