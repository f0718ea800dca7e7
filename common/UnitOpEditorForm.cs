// UnitOpEditorForm: the dockable Windows Forms editor of the C# unit operations 021 and 022 (the C# twin
// of UnitOpEditorForm.vb): General Info, then Parameters, Results and Connections tabs of
// Parameter | Value | Unit grids. One definition, compiled into each of those projects (linked source);
// each editor fills the rows (FillRows), tagging each input row with its property name, which the edits
// write back with SetPropertyValue in the flowsheet's unit system.
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.UnitOperations.UnitOperations;
using WeifenLuo.WinFormsUI.Docking;

namespace WELNOLIO.UnitOperations
{
    /// <summary>
    /// A subclass supplies FillRows and the choice list. This base builds the tabs, rebuilds them
    /// from SimObject in UpdateInfo, and writes input edits back through SetPropertyValue.
    /// </summary>
    public abstract class UnitOpEditorForm<T> : DockContent where T : UnitOpBaseClass
    {
        /// <summary>
        /// This must be set before the form loads, because Form_Load reads from it.
        /// </summary>
        public T SimObject;
        /// <summary>
        /// This stays false while UpdateInfo rebuilds the grids, so the CellValueChanged events
        /// raised by adding rows are ignored.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// units and nf are refreshed on each UpdateInfo. Format uses nf, and SetPropertyValue
        /// receives units.
        /// </summary>
        protected Units units = null;
        protected string nf = null;

        /// <summary>
        /// The properties edited through a list; the texts are the ones SetPropertyValue accepts.
        /// </summary>
        private readonly Dictionary<string, string[]> _choices;

        /// <summary>
        /// Properties named in choices are sent as typed text and are never re-parsed as numbers.
        /// </summary>
        protected UnitOpEditorForm(Dictionary<string, string[]> choices)
        {
            _choices = choices;
            InitializeComponent();
            ShowHint = (DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        /// <summary>Adds the rows of gridInput (each tagged with its property name) and gridOutput.</summary>
        protected abstract void FillRows();

        private void Form_Load(object sender, EventArgs e) => UpdateInfo();

        /// <summary>
        /// This rebuilds the whole editor from the unit operation.
        /// </summary>
        public void UpdateInfo()
        {
            // Reading the options on each rebuild lets a change of unit system or number format
            // show the next time UpdateInfo runs.
            units = (Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            Loaded = false;

            Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            // Calculated takes precedence over an error message. A null or empty ErrorMessage
            // makes the comparison false, which gives "Not calculated".
            if (SimObject.Calculated)
            { lblStatus.Text = "Calculated (" + SimObject.LastUpdated + ")"; lblStatus.ForeColor = System.Drawing.Color.Blue; }
            else if (SimObject.ErrorMessage?.Length > 0)
            { lblStatus.Text = "Error (" + SimObject.ErrorMessage + ")"; lblStatus.ForeColor = System.Drawing.Color.Red; }
            else { lblStatus.Text = "Not calculated"; lblStatus.ForeColor = System.Drawing.Color.Black; }

            gridConnections.Rows.Clear();
            // An input port shows the object it comes from and an output port the object it feeds;
            // an unattached port shows blank.
            foreach (var cp in SimObject.GraphicObject.InputConnectors)
                gridConnections.Rows.Add(cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedFrom.Tag : "");
            foreach (var cp in SimObject.GraphicObject.OutputConnectors)
                gridConnections.Rows.Add(cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedTo.Tag : "");

            // The grids are cleared first so that repeated UpdateInfo calls do not duplicate rows.
            gridInput.Rows.Clear();
            gridOutput.Rows.Clear();
            FillRows();

            Loaded = true;
        }

        /// <summary>
        /// Doubles use the flowsheet's number format, and null becomes an empty string.
        /// </summary>
        protected virtual string Format(object v) => v is double d ? d.ToString(nf) : v?.ToString() ?? "";

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Edits outside the Value column, header-row events and events raised during a rebuild
            // are skipped.
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            var prop = row.Tag as string;
            // Untagged rows, such as section headers, are never written back.
            if (prop == null) return;
            string val = row.Cells[1].Value?.ToString() ?? "";
            // Numbers are typed in the current culture; SetPropertyValue reads the invariant one.
            double d;
            // For example, under a culture with a decimal comma, "1,5" parses to 1.5 and is sent
            // as "1.5".
            if (!_choices.ContainsKey(prop) && double.TryParse(val, out d))
                val = d.ToString(System.Globalization.CultureInfo.InvariantCulture);
            SimObject.SetPropertyValue(prop, val, units);
            // The solver runs after this event has finished, since it refreshes this grid.
            if (GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
                BeginInvoke(new Action(() => SimObject.FlowSheet.RequestCalculation(null, false)));
        }

        private void gridInput_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // A combo choice is committed at once, so CellValueChanged fires on selection instead
            // of when the cell loses focus.
            if (gridInput.IsCurrentCellDirty && gridInput.CurrentCell is DataGridViewComboBoxCell) gridInput.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Handling DataError suppresses the grid's default error dialog for values a cell cannot
        /// take.
        /// </summary>
        private void gridInput_DataError(object sender, DataGridViewDataErrorEventArgs e) => e.Cancel = true;

        #region Designer-generated code (IComponent / UI)

        private GroupBox GroupBox5;
        private Label lblTag;
        private Label lblStatus;
        private Label Label11;
        private Label Label12;
        protected TabControl tabControl1;
        private TabPage tabPageConnections;
        private TabPage tabPageParams;
        private TabPage tabPageResults;
        private DataGridView gridConnections;
        protected DataGridView gridInput;
        protected DataGridView gridOutput;

        /// <summary>
        /// The General Info box sits above the tab control. The input grid's name and unit columns
        /// are read-only, and the output and connection grids are fully read-only.
        /// </summary>
        private void InitializeComponent()
        {
            GroupBox5 = new GroupBox { Text = "General Info", Location = new System.Drawing.Point(10, 6), Size = new System.Drawing.Size(460, 72) };
            GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblTag = new Label { AutoSize = true, Location = new System.Drawing.Point(133, 22) };
            lblStatus = new Label { AutoSize = true, Location = new System.Drawing.Point(133, 47) };
            Label11 = new Label { AutoSize = true, Location = new System.Drawing.Point(9, 22), Text = "Object" };
            Label12 = new Label { AutoSize = true, Location = new System.Drawing.Point(9, 47), Text = "Status" };
            GroupBox5.Controls.AddRange(new Control[] { lblTag, lblStatus, Label12, Label11 });

            tabControl1 = new TabControl { Name = "tabControl1", Location = new System.Drawing.Point(10, 84), Size = new System.Drawing.Size(460, 476) };
            tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gridInput = NewGrid("gridInput", "Parameter");
            gridInput.Columns[0].ReadOnly = true;
            gridInput.Columns[2].ReadOnly = true;
            gridInput.CellValueChanged += gridInput_CellValueChanged;
            gridInput.CurrentCellDirtyStateChanged += gridInput_CurrentCellDirtyStateChanged;
            gridInput.DataError += gridInput_DataError;
            gridOutput = NewGrid("gridOutput", "Property");
            gridOutput.ReadOnly = true;
            gridConnections = NewGrid("gridConnections", "Port");
            gridConnections.Columns.RemoveAt(2);
            gridConnections.Columns[1].HeaderText = "Connected Object";
            gridConnections.ReadOnly = true;
            tabPageParams = new TabPage("Parameters");
            tabPageParams.Controls.Add(gridInput);
            tabPageResults = new TabPage("Results");
            tabPageResults.Controls.Add(gridOutput);
            tabPageConnections = new TabPage("Connections");
            tabPageConnections.Controls.Add(gridConnections);
            tabControl1.Controls.AddRange(new Control[] { tabPageParams, tabPageResults, tabPageConnections });

            ClientSize = new System.Drawing.Size(480, 570);
            Controls.Add(tabControl1);
            Controls.Add(GroupBox5);
            DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight;
            Load += Form_Load;
        }

        /// <summary>
        /// Every grid gets Name, Value and Unit columns filled 55:25:20. The connections grid
        /// removes the unit column after creation.
        /// </summary>
        private static DataGridView NewGrid(string name, string firstHeader)
        {
            var g = new DataGridView { Name = name, Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, AllowUserToResizeRows = false };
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
            return g;
        }

        #endregion
    }
}
