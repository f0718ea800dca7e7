using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WeifenLuo.WinFormsUI.Docking;

namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger.Editor
{
    /// <summary>
    /// The dockable editor for one exchanger. Its rows are the unit's own property names
    /// (GetProperties), read with GetPropertyValue and written back with SetPropertyValue in the
    /// flowsheet's unit system.
    /// </summary>
    public class FormEditorAdvancedHeatExchanger : DockContent
    {
        /// <summary>
        /// This must be set before the form loads, because Form_Load reads from it.
        /// </summary>
        public AdvancedHeatExchanger HeatExchanger;
        public bool Loaded = false;

        private Units units = null;
        private string nf = null;

        /// <summary>
        /// The properties edited through a list; the texts are the ones SetPropertyValue accepts.
        /// </summary>
        static readonly Dictionary<string, string[]> _choices = new Dictionary<string, string[]>
        {
            ["Calculation Mode"]   = Enum.GetNames(typeof(AdvHXCalcMode)),
            ["Flow Direction"]     = Enum.GetNames(typeof(FlowDirection)),
            ["Tube Layout"]        = Enum.GetNames(typeof(TubeLayoutEnum)),
            ["Baffle Type"]        = new[] { "Single-Segmental", "Double-Segmental", "No-Tubes-in-Window" },
            ["Baffle Orientation"] = new[] { "Horizontal", "Vertical" },
            ["Shell-Side Fluid"]   = new[] { "Hot", "Cold" },
            ["Tube-Side Fluid"]    = new[] { "Hot", "Cold" },
        };

        public FormEditorAdvancedHeatExchanger()
        {
            InitializeComponent();
            ShowHint = (DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        private void Form_Load(object sender, EventArgs e) => UpdateInfo();

        /// <summary>
        /// This rebuilds the whole editor from the unit operation.
        /// </summary>
        public void UpdateInfo()
        {
            units = (Units)HeatExchanger.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = HeatExchanger.FlowSheet.FlowsheetOptions.NumberFormat;
            Loaded = false;

            Text = HeatExchanger.GraphicObject.Tag + " (" + HeatExchanger.GetDisplayName() + ")";
            lblTag.Text = HeatExchanger.GraphicObject.Tag;
            if (HeatExchanger.Calculated)
            { lblStatus.Text = "Calculated (" + HeatExchanger.LastUpdated + ")"; lblStatus.ForeColor = System.Drawing.Color.Blue; }
            else if (HeatExchanger.ErrorMessage?.Length > 0)
            { lblStatus.Text = "Error (" + HeatExchanger.ErrorMessage + ")"; lblStatus.ForeColor = System.Drawing.Color.Red; }
            else { lblStatus.Text = "Not calculated"; lblStatus.ForeColor = System.Drawing.Color.Black; }

            gridConnections.Rows.Clear();
            foreach (var cp in HeatExchanger.GraphicObject.InputConnectors)
                gridConnections.Rows.Add(cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedFrom.Tag : "");
            foreach (var cp in HeatExchanger.GraphicObject.OutputConnectors)
                gridConnections.Rows.Add(cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedTo.Tag : "");

            gridInput.Rows.Clear();
            foreach (var p in HeatExchanger.GetProperties(PropertyType.RW))
            {
                var row = new DataGridViewRow();
                row.Cells.Add(new DataGridViewTextBoxCell { Value = p });
                string val = Format(HeatExchanger.GetPropertyValue(p, units));
                if (_choices.ContainsKey(p))
                {
                    var cb = new DataGridViewComboBoxCell();
                    cb.Items.AddRange(_choices[p]);
                    cb.Value = _choices[p].FirstOrDefault(x => x.Equals(val, StringComparison.OrdinalIgnoreCase)) ?? val;
                    row.Cells.Add(cb);
                }
                else row.Cells.Add(new DataGridViewTextBoxCell { Value = val });
                row.Cells.Add(new DataGridViewTextBoxCell { Value = HeatExchanger.GetPropertyUnit(p, units) });
                gridInput.Rows.Add(row);
            }

            gridOutput.Rows.Clear();
            foreach (var p in HeatExchanger.GetProperties(PropertyType.RO))
                gridOutput.Rows.Add(p, Format(HeatExchanger.GetPropertyValue(p, units)), HeatExchanger.GetPropertyUnit(p, units));
            foreach (var w in HeatExchanger.VibrationWarnings ?? new List<string>())
                gridOutput.Rows.Add("Vibration Warning", w, "");

            Loaded = true;
        }

        /// <summary>
        /// Small values use exponent format, so that a tolerance of 1E-06 stays readable.
        /// </summary>
        private string Format(object v) => v is double d ? (d != 0 && Math.Abs(d) < 1e-3 ? d.ToString("E3") : d.ToString(nf)) : v?.ToString() ?? "";

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            string val = row.Cells[1].Value?.ToString() ?? "";
            // Numbers are typed in the current culture; SetPropertyValue reads the invariant one.
            double d;
            if (!_choices.ContainsKey(row.Cells[0].Value.ToString()) && double.TryParse(val, out d))
                val = d.ToString(System.Globalization.CultureInfo.InvariantCulture);
            HeatExchanger.SetPropertyValue(row.Cells[0].Value.ToString(), val, units);
            // The solver runs after this event has finished, since it refreshes this grid.
            if (GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
                BeginInvoke(new Action(() => HeatExchanger.FlowSheet.RequestCalculation(null, false)));
        }

        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell) g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) => e.Cancel = true;

        #region Designer-generated code (IComponent / UI)

        private System.Windows.Forms.GroupBox GroupBox5;
        private System.Windows.Forms.Label lblTag;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Label Label11;
        private System.Windows.Forms.Label Label12;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPageParams;
        private System.Windows.Forms.TabPage tabPageResults;
        private System.Windows.Forms.DataGridView gridConnections;
        private System.Windows.Forms.DataGridView gridInput;
        private System.Windows.Forms.DataGridView gridOutput;

        private void InitializeComponent()
        {
            this.GroupBox5 = new System.Windows.Forms.GroupBox();
            this.lblTag = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.Label11 = new System.Windows.Forms.Label();
            this.Label12 = new System.Windows.Forms.Label();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabControl1.Name = "tabControl1";
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.tabPageParams = new System.Windows.Forms.TabPage();
            this.tabPageResults = new System.Windows.Forms.TabPage();
            this.gridConnections = new System.Windows.Forms.DataGridView();
            this.gridInput = new System.Windows.Forms.DataGridView();
            this.gridOutput = new System.Windows.Forms.DataGridView();
            this.gridConnections.Name = "gridConnections";
            this.gridInput.Name = "gridInput";
            this.gridOutput.Name = "gridOutput";
            this.SuspendLayout();

            // ---- GroupBox5 (General Info) ----
            this.GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.GroupBox5.Controls.AddRange(new Control[] { lblTag, lblStatus, Label12, Label11 });
            this.GroupBox5.Location = new System.Drawing.Point(10, 6);
            this.GroupBox5.Size = new System.Drawing.Size(460, 72);
            this.GroupBox5.Text = "General Info";
            this.lblTag.AutoSize = true;
            this.lblTag.Location = new System.Drawing.Point(133, 22);
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(133, 47);
            this.Label11.AutoSize = true;
            this.Label11.Location = new System.Drawing.Point(9, 22);
            this.Label11.Text = "Object";
            this.Label12.AutoSize = true;
            this.Label12.Location = new System.Drawing.Point(9, 47);
            this.Label12.Text = "Status";

            // ---- tabControl1 ----
            this.tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.tabControl1.Location = new System.Drawing.Point(10, 84);
            this.tabControl1.Size = new System.Drawing.Size(460, 476);
            this.tabControl1.Controls.AddRange(new Control[] { this.tabPageParams, this.tabPageResults, this.tabPage1 });

            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.Controls.Add(this.gridInput);
            ConfigureGrid(this.gridInput, "Parameter");
            this.gridInput.Columns[0].ReadOnly = true;
            this.gridInput.Columns[2].ReadOnly = true;
            this.gridInput.CellValueChanged += new DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            this.tabPageResults.Text = "Results";
            this.tabPageResults.Controls.Add(this.gridOutput);
            ConfigureGrid(this.gridOutput, "Property");
            this.gridOutput.ReadOnly = true;

            this.tabPage1.Text = "Connections";
            this.tabPage1.Controls.Add(this.gridConnections);
            ConfigureGrid(this.gridConnections, "Port");
            this.gridConnections.Columns.RemoveAt(2);
            this.gridConnections.Columns[1].HeaderText = "Connected Object";
            this.gridConnections.ReadOnly = true;

            // ---- Form ----
            this.ClientSize = new System.Drawing.Size(480, 570);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight;
            this.Text = "Advanced Heat Exchanger";
            this.Load += new System.EventHandler(this.Form_Load);
            this.ResumeLayout(false);
        }

        private static void ConfigureGrid(DataGridView g, string firstHeader)
        {
            g.Dock = DockStyle.Fill;
            g.AllowUserToAddRows = false; g.AllowUserToDeleteRows = false; g.AllowUserToResizeRows = false;
            g.RowHeadersVisible = false;
            g.SelectionMode = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor = System.Drawing.SystemColors.Window;
            g.BorderStyle = BorderStyle.None;
            g.RowTemplate.Height = 22;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.Columns.Add("colName", firstHeader);
            g.Columns.Add("colValue", "Value");
            g.Columns.Add("colUnit", "Unit");
            g.Columns[0].FillWeight = 55f; g.Columns[1].FillWeight = 25f; g.Columns[2].FillWeight = 20f;
        }

        #endregion
    }
}
