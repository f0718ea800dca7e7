/*
 * Docked editor for a Claus unit operation that mirrors one `SimObject` into its controls and
 * writes user edits back. `UpdateInfo` first sets `Loaded` to false, then fills the tag, status,
 * link, connection, parameter and result views, and sets `Loaded` to true at the end, so handlers
 * ignore its own edits. Parameter edits go through `ApplyPropertyChange` into `SimObject.Config`.
 * Connection edits go through `ConnectionChanged` into flowsheet connect and disconnect calls,
 * after which `UpdateInfo` rebuilds everything from the real state. `SimObject` must be set before
 * the form loads, and `units` and `nf` hold whatever `UpdateInfo` last read.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.Extensions;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.UnitOperations.Refining.Claus.Editor
{
    public partial class FormEditorClaus : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// Must be assigned before the form is shown, because `Form_Load` and every handler
        /// dereference it without a null check.
        /// </summary>
        public ClausUnitOperation SimObject;

        /// <summary>
        /// Gate for the change handlers: false while `UpdateInfo` repopulates controls, so
        /// programmatic text and cell changes are not written back to the object.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// Unit system captured by `UpdateInfo`. Values are converted from SI with it for display
        /// and back to SI with it on edit, so both directions use the same system.
        /// </summary>
        private SharedClasses.SystemsOfUnits.Units units;

        /// <summary>
        /// Number format string from the flowsheet options, used for every displayed numeric value.
        /// </summary>
        private string nf;

        /// <summary>
        /// Row keys for the parameter grid. `ApplyPropertyChange` switches on the row's `Tag`, so
        /// each parameter row must carry one of these; a row whose tag matches none is ignored.
        /// </summary>
        private const string P_T = "Config.OperatingTemperature", P_P = "Config.OperatingPressure",
            P_REC = "Config.SulfurRecoveryFraction", P_HEAT = "Config.HeatReleasePerMolH2S",
            P_H2S = "Config.H2SCompound", P_SUR = "Config.SulfurSurrogate", P_H2O = "Config.WaterCompound";

        public FormEditorClaus()
        {
            this.InitializeComponent();
            // Replaces the `ShowHint` set in `InitializeComponent` with the global default
            // edit-form location, cast directly to the docking enum.
            ShowHint = (WeifenLuo.WinFormsUI.Docking.DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e)
        {
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Full refresh from the simulation object. It is called on load and again after every
        /// connection edit, so it must leave the grids consistent with the flowsheet.
        /// </summary>
        public void UpdateInfo()
        {
            units = (SharedClasses.SystemsOfUnits.Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Cleared before any control is touched; it only becomes true again on the last line,
            // after results are filled.
            Loaded = false;
            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;
            // Status precedence is calculated, then inactive, then error, then not calculated. An
            // object that is calculated but still has an error message shows as calculated.
            if (SimObject.Calculated)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated + ")";
                lblStatus.ForeColor = System.Drawing.Color.Blue;
            }
            else if (!SimObject.GraphicObject.Active)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = System.Drawing.Color.Gray;
            }
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                string em = SimObject.ErrorMessage;
                // Long messages are cut to 50 characters: an 80-character message shows its first
                // 50 characters followed by "...".
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (em.Length > 50 ? em.Substring(0, 50) + "..." : em) + ")";
                lblStatus.ForeColor = System.Drawing.Color.Red;
            }
            else
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                lblStatus.ForeColor = System.Drawing.Color.Black;
            }
            // If both a spec and an adjust are attached, the adjust's tag overwrites the spec's
            // because it is assigned second.
            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
            {
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            }
            if (SimObject.IsAdjustAttached)
            {
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;
            }

            // One combo template is shared by both connection grids. Its leading empty item lets
            // the user pick "no stream", which `ConnectionChanged` treats as a disconnect request;
            // the remaining items are the tags of every material stream.
            var cbc = new DataGridViewComboBoxCell();
            cbc.Items.Add("");
            var objstrings = SimObject.FlowSheet.SimulationObjects.Values.Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream).Select(x2 => x2.GraphicObject.Tag).ToArray();
            cbc.Items.AddRange(objstrings);
            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = cbc;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = cbc;
            // Column 0 receives the connector's position `i`, which the `CellValueChanged`
            // handlers cast back to `int` to index `InputConnectors` or `OutputConnectors`, so the
            // row order must follow the connector order.
            gridFeeds.Rows.Clear();
            int i = 0;
            foreach (var connector in SimObject.GraphicObject.InputConnectors)
            {
                // Inlet rows show the upstream object's tag (`AttachedFrom`); outlet rows below
                // show the downstream one (`AttachedTo`).
                gridFeeds.Rows.Add(new object[] { i, connector.ConnectorName, connector.IsAttached ? connector.AttachedConnector.AttachedFrom.Tag : "" });
                i += 1;
            }
            gridProducts.Rows.Clear();
            i = 0;
            foreach (var connector in SimObject.GraphicObject.OutputConnectors)
            {
                gridProducts.Rows.Add(new object[] { i, connector.ConnectorName, connector.IsAttached ? connector.AttachedConnector.AttachedTo.Tag : "" });
                i += 1;
            }
            PopulateParameters();
            PopulateResults();
            Loaded = true;
        }

        // ------------------------------------------------------------------ params / results

        private void PopulateParameters()
        {
            // Rebuilds the parameter rows from `Config`. Temperature and pressure are converted
            // from SI to display units, recovery is shown as a percent (0.95 shows as 95), and
            // heat release is shown in J/mol without conversion. Compound choices are the selected
            // compounds sorted case-insensitively, and a null compound name shows as an empty
            // string.
            gridInput.Rows.Clear();
            var cfg = SimObject.Config;
            var comps = SimObject.FlowSheet.SelectedCompounds.Keys.OrderBy(k => k, StringComparer.OrdinalIgnoreCase).ToArray();
            EditorGridHelpers.AddTextRow(gridInput, "Operating Temperature", cfg.OperatingTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_T);
            EditorGridHelpers.AddTextRow(gridInput, "Operating Pressure", cfg.OperatingPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_P);
            EditorGridHelpers.AddTextRow(gridInput, "Sulfur Recovery", (cfg.SulfurRecoveryFraction * 100.0).ToString(nf), "%", P_REC);
            EditorGridHelpers.AddTextRow(gridInput, "Heat Release per mol H2S", cfg.HeatReleasePerMolH2S.ToString(nf), "J/mol", P_HEAT);
            EditorGridHelpers.AddComboRow(gridInput, "H2S Compound", comps, cfg.H2SCompound ?? "", "", P_H2S);
            EditorGridHelpers.AddComboRow(gridInput, "Sulfur Surrogate", comps, cfg.SulfurSurrogate ?? "", "", P_SUR);
            EditorGridHelpers.AddComboRow(gridInput, "Water Compound", comps, cfg.WaterCompound ?? "", "", P_H2O);
            EditorGridHelpers.ApplyTooltips(gridInput, new System.Collections.Generic.Dictionary<string, string>
            {
                { "Operating Temperature", "Reactor/converter operating temperature. Lower T favours Claus equilibrium conversion to elemental sulfur." },
                { "Operating Pressure", "Operating pressure of the Claus reactor; slightly above atmospheric for typical units." },
                { "Sulfur Recovery", "Overall fraction of feed H2S converted to elemental sulfur across the Claus train." },
                { "Heat Release per mol H2S", "Exothermic heat released per mole of H2S reacted via the overall Claus reaction; sets waste-heat duty." },
                { "H2S Compound", "Compound used to identify H2S in the acid-gas feed to the Claus unit." },
                { "Sulfur Surrogate", "Compound used as a stand-in for produced elemental sulfur (e.g. S, S8) in the product stream." },
                { "Water Compound", "Compound used to represent the water produced by the Claus reaction in the tail-gas stream." }
            });
        }

        /// <summary>
        /// Rebuilds the read-only results grid. When `Results` is null, it shows only a placeholder
        /// row and returns.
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
            EditorGridHelpers.AddResultRow(gridOutput, "H2S Fed", r.H2SFedMolPerS.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultHeader(gridOutput, "Products");
            EditorGridHelpers.AddResultRow(gridOutput, "H2S Reacted", r.H2SReactedMolPerS.ConvertFromSI(units.molarflow).ToString(nf), units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Sulfur Mass Flow", r.SulfurMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Tail Gas Mass Flow", r.TailGasMassFlow.ConvertFromSI(units.massflow).ToString(nf), units.massflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Recovery Fraction", (r.RecoveryFraction * 100.0).ToString(nf), "%");
            // The duty is divided by 1000 before the SI conversion, so a stored value of 2,500,000
            // is passed to `ConvertFromSI` as 2,500.
            EditorGridHelpers.AddResultRow(gridOutput, "Waste Heat Duty", (r.WasteHeatDuty / 1000.0).ConvertFromSI(units.heatflow).ToString(nf), units.heatflow);
            EditorGridHelpers.ApplyTooltips(gridOutput, new System.Collections.Generic.Dictionary<string, string>
            {
                { "H2S Fed", "Molar flow of H2S entering the Claus unit from the acid-gas feed." },
                { "H2S Reacted", "Molar flow of H2S consumed by the overall Claus reaction to form elemental sulfur and water." },
                { "Recovery Fraction", "Achieved fraction of feed H2S converted to elemental sulfur (actual unit sulfur recovery)." },
                { "Waste Heat Duty", "Exothermic heat available from the reaction furnace / converters, recoverable as steam." }
            });
        }

        /// <summary>
        /// Writes one edited value into `Config` by its row key. An empty key returns at once. For
        /// numeric keys the value is stored only when parsing succeeds, so bad text leaves the
        /// config unchanged until the next refresh redisplays it. Recovery is entered as a percent
        /// (95 becomes 0.95), heat release is stored as entered, and the compound keys store the
        /// selected text even when it is empty.
        /// </summary>
        private void ApplyPropertyChange(string tag, string val)
        {
            if (string.IsNullOrEmpty(tag)) return;
            var c = SimObject.Config;
            double v;
            // Parsed with the current culture, matching the displayed format. The compound cases
            // below ignore v and store the raw text.
            bool ok = double.TryParse(val, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out v);
            switch (tag)
            {
                case P_T: if (ok) c.OperatingTemperature = v.ConvertToSI(units.temperature); break;
                case P_P: if (ok) c.OperatingPressure = v.ConvertToSI(units.pressure); break;
                case P_REC: if (ok) c.SulfurRecoveryFraction = v / 100.0; break;
                case P_HEAT: if (ok) c.HeatReleasePerMolH2S = v; break;
                case P_H2S: c.H2SCompound = val; break;
                case P_SUR: c.SulfurSurrogate = val; break;
                case P_H2O: c.WaterCompound = val; break;
            }
        }

        // ------------------------------------------------------------------ grid events

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Reacts only to edits in the Value column (index 1) of a real row, and only after
            // loading, then asks the flowsheet to refresh its interface.
            if (!Loaded) return;
            if (e.ColumnIndex != 1) return;
            if (e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            ApplyPropertyChange(row.Tag?.ToString(), row.Cells[1].Value?.ToString() ?? "");
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Commits a combo selection as soon as it is made, so `CellValueChanged` fires on pick
        /// instead of when the cell loses focus. Text cells are left to commit normally.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Cancels every grid data error, for example a cell value not found among the combo items,
        /// so no error dialog is raised.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) { e.Cancel = true; }

        /// <summary>
        /// Handles only the stream column (index 2). It reads the connector position from hidden
        /// column 0 and then rebuilds the whole form, so a refused or failed connection is shown as
        /// the real state afterwards.
        /// </summary>
        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            if (e.ColumnIndex != 2) return;
            int i = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
            string val = gridFeeds.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            ConnectionChanged(SimObject.GraphicObject.InputConnectors[i], "In", val);
            UpdateInfo();
        }

        /// <summary>
        /// Outlet counterpart of `gridFeeds_CellValueChanged`, indexing `OutputConnectors` instead
        /// of `InputConnectors`.
        /// </summary>
        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded) return;
            if (e.ColumnIndex != 2) return;
            int i = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
            string val = gridProducts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
            ConnectionChanged(SimObject.GraphicObject.OutputConnectors[i], "Out", val);
            UpdateInfo();
        }

        /// <summary>
        /// Turns a combo choice into flowsheet connections. An empty value disconnects an attached
        /// port and does nothing for a free one. Otherwise the stream is found by tag, its matching
        /// port is checked to be free, any existing link on this port is removed, and the new link
        /// is made. Exceptions from the flowsheet are shown as messages rather than thrown.
        /// </summary>
        private void ConnectionChanged(WELNOLIO.Interfaces.IConnectionPoint connector, string direction, string value)
        {
            var gobj = SimObject.GraphicObject;
            var fs = SimObject.GetFlowsheet();
            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In") { fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gobj); }
                    else { fs.DisconnectObjects(gobj, connector.AttachedConnector.AttachedTo); }
                }
                catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                fs.UpdateInterface();
                return;
            }
            if (value == "") return;
            var go = fs.GetFlowsheetSimulationObject(value).GraphicObject;
            if (direction == "In")
            {
                // Checked before the current link is removed, so choosing an already connected
                // stream leaves the existing connection in place.
                if (connector.IsEnergyConnector ? go.InputConnectors[0].IsAttached : go.OutputConnectors[0].IsAttached)
                { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                if (connector.IsAttached)
                {
                    try { fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, gobj); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                // For an energy inlet the link runs from this unit to the chosen object's input 0.
                // For a material inlet it runs from the stream's output 0 into this unit at the
                // connector's own position.
                if (connector.IsEnergyConnector)
                {
                    if (go.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try { fs.ConnectObjects(gobj, go, 0, 0); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                else
                {
                    if (go.OutputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try { fs.ConnectObjects(go, gobj, 0, gobj.InputConnectors.IndexOf(connector)); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
            }
            else
            {
                // For outlets the chosen stream's input 0 must be free. Disconnect and connect
                // share one try block, so if removing the old link throws, the new link is not
                // attempted.
                if (go.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                try
                {
                    if (connector.IsAttached) fs.DisconnectObjects(gobj, connector.AttachedConnector.AttachedTo);
                    fs.ConnectObjects(gobj, go, gobj.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex) { fs.ShowMessage(ex.Message, Interfaces.IFlowsheet.MessageType.GeneralError); }
            }
            fs.UpdateInterface();
        }

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            if (Loaded)
            {
                // Hint shown just below the tag box for 3000 ms; typing alone does not change the
                // tag.
                ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new System.Drawing.Point(0, lblTag.Height + 3), 3000);
            }
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            // The tag is committed only on Enter, and only after loading. The other open editors
            // are refreshed so they show the new tag, and this window's title is rebuilt to match.
            if (e.KeyCode == Keys.Return)
            {
                if (Loaded)
                {
                    SimObject.GraphicObject.Tag = lblTag.Text;
                    SimObject.FlowSheet.UpdateOpenEditForms();
                    this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
                    SimObject.FlowSheet.UpdateInterface();
                }
            }
        }

        /// <summary>
        /// Column order is fixed here as id, name, stream, which gives the indexes 0 and 2 that
        /// `UpdateInfo` and the `CellValueChanged` handlers rely on. The id column is hidden and
        /// the name column is read-only, so only the stream column can be edited.
        /// </summary>
        static void ConfigureConnectionGrid(DataGridView g, DataGridViewTextBoxColumn id, DataGridViewTextBoxColumn name, DataGridViewComboBoxColumn stream)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            id.HeaderText = "id";
            id.Visible = false;
            name.HeaderText = "Name";
            name.ReadOnly = true;
            stream.HeaderText = "Material Stream";
            g.Columns.AddRange(new DataGridViewColumn[] { id, name, stream });
        }

        /// <summary>
        /// Column order is fixed as parameter, value, units, which makes index 1 the only editable
        /// column, as `gridInput_CellValueChanged` expects. Widths follow fill weights 60, 40 and
        /// 25, so the parameter column gets 60/125, or 48%, of the grid width.
        /// </summary>
        static void ConfigurePVUGrid(DataGridView g, DataGridViewTextBoxColumn p, DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            p.HeaderText = "Parameter";
            p.FillWeight = 60;
            p.ReadOnly = true;
            v.HeaderText = "Value";
            v.FillWeight = 40;
            u.HeaderText = "Units";
            u.FillWeight = 25;
            u.ReadOnly = true;
            // A control-coloured background marks the two read-only columns apart from the
            // editable value column.
            p.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            u.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            g.Columns.AddRange(new DataGridViewColumn[] { p, v, u });
        }
    }
}
