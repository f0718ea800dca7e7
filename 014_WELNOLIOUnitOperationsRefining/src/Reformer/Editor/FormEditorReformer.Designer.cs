using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using WeifenLuo.WinFormsUI.Docking;

namespace WELNOLIO.UnitOperations.Refining.Reformer.Editor
{
    public partial class FormEditorReformer : DockContent
    {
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
        public DataGridView gridInput;
        public DataGridView gridOutput;
        internal DataGridViewTextBoxColumn colIP, colIV, colIU, colOP, colOV, colOU;

        public RichTextBox rtbAnnotations;

        internal ToolTip ToolTipChangeTag;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new Container();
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

            GroupBox5.SuspendLayout();
            tabControl1.SuspendLayout();
            tabPage1.SuspendLayout();
            TabControl2.SuspendLayout();
            TabPage4.SuspendLayout();
            ((ISupportInitialize)gridFeeds).BeginInit();
            TabPage5.SuspendLayout();
            ((ISupportInitialize)gridProducts).BeginInit();
            tabPageParams.SuspendLayout();
            ((ISupportInitialize)gridInput).BeginInit();
            tabPageResults.SuspendLayout();
            ((ISupportInitialize)gridOutput).BeginInit();
            tabPage3.SuspendLayout();
            this.SuspendLayout();

            // GroupBox5
            this.GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.GroupBox5.Controls.Add(this.lblTag);
            this.GroupBox5.Controls.Add(this.lblConnectedTo);
            this.GroupBox5.Controls.Add(this.lblStatus);
            this.GroupBox5.Controls.Add(this.Label13);
            this.GroupBox5.Controls.Add(this.Label12);
            this.GroupBox5.Controls.Add(this.Label11);
            this.GroupBox5.Location = new Point(10, 6);
            this.GroupBox5.Size = new Size(398, 98);
            this.GroupBox5.TabStop = false;
            this.GroupBox5.Text = "General Info";
            // lblTag
            this.lblTag.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblTag.Location = new Point(133, 19);
            this.lblTag.Size = new Size(259, 20);
            this.lblTag.TextChanged += new EventHandler(this.lblTag_TextChanged);
            this.lblTag.KeyUp += new KeyEventHandler(this.lblTag_KeyUp);
            // lblConnectedTo
            this.lblConnectedTo.AutoSize = true;
            this.lblConnectedTo.Location = new Point(132, 72);
            this.lblConnectedTo.Text = "";
            // lblStatus
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new Point(132, 47);
            this.lblStatus.Text = "";
            // Label13
            this.Label13.AutoSize = true;
            this.Label13.Location = new Point(9, 72);
            this.Label13.Text = "Linked to";
            // Label12
            this.Label12.AutoSize = true;
            this.Label12.Location = new Point(9, 47);
            this.Label12.Text = "Status";
            // Label11
            this.Label11.AutoSize = true;
            this.Label11.Location = new Point(9, 22);
            this.Label11.Text = "Object";

            // tabControl1
            this.tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPageParams);
            this.tabControl1.Controls.Add(this.tabPageResults);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new Point(10, 109);
            this.tabControl1.Size = new Size(398, 555);
            this.tabControl1.SelectedIndex = 0;

            // Connections tab
            this.tabPage1.Controls.Add(this.TabControl2);
            this.tabPage1.Padding = new Padding(3);
            this.tabPage1.Text = "Connections";
            this.tabPage1.UseVisualStyleBackColor = true;
            this.TabControl2.Controls.Add(this.TabPage4);
            this.TabControl2.Controls.Add(this.TabPage5);
            this.TabControl2.Dock = DockStyle.Fill;
            this.TabPage4.Controls.Add(this.gridFeeds);
            this.TabPage4.Padding = new Padding(3);
            this.TabPage4.Text = "Inlet Ports";
            this.TabPage4.UseVisualStyleBackColor = true;
            this.TabPage5.Controls.Add(this.gridProducts);
            this.TabPage5.Padding = new Padding(3);
            this.TabPage5.Text = "Outlet Ports";
            this.TabPage5.UseVisualStyleBackColor = true;

            ConfigureConnectionGrid(this.gridFeeds, this.colFId, this.colFName, this.colFStream);
            this.gridFeeds.CellValueChanged += new DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            ConfigureConnectionGrid(this.gridProducts, this.colPId, this.colPName, this.colPStream);
            this.gridProducts.CellValueChanged += new DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // Parameters tab
            this.tabPageParams.Controls.Add(this.gridInput);
            this.tabPageParams.Padding = new Padding(3);
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.UseVisualStyleBackColor = true;
            ConfigurePVUGrid(this.gridInput, this.colIP, this.colIV, this.colIU);
            this.gridInput.CellValueChanged += new DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // Results tab
            this.tabPageResults.Controls.Add(this.gridOutput);
            this.tabPageResults.Padding = new Padding(3);
            this.tabPageResults.Text = "Results";
            this.tabPageResults.UseVisualStyleBackColor = true;
            ConfigurePVUGrid(this.gridOutput, this.colOP, this.colOV, this.colOU);
            this.gridOutput.ReadOnly = true;

            // Annotations
            this.tabPage3.Controls.Add(this.rtbAnnotations);
            this.tabPage3.Text = "Annotations";
            this.tabPage3.UseVisualStyleBackColor = true;
            this.rtbAnnotations.Dock = DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };
            this.ToolTipChangeTag.ToolTipIcon = ToolTipIcon.Info;
            this.ToolTipChangeTag.ToolTipTitle = "Info";

            // form
            this.AutoScaleDimensions = new SizeF(96.0F, 96.0F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(416, 680);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight | DockAreas.DockTop | DockAreas.DockBottom;
            this.Font = new Font("Microsoft Sans Serif", 8.25F);
            this.Name = "FormEditorReformer";
            this.ShowHint = DockState.DockLeft;
            this.Text = "Shortcut Catalytic Reformer";
            this.Load += new EventHandler(this.Form_Load);

            this.GroupBox5.ResumeLayout(false);
            this.GroupBox5.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.TabControl2.ResumeLayout(false);
            this.TabPage4.ResumeLayout(false);
            ((ISupportInitialize)gridFeeds).EndInit();
            this.TabPage5.ResumeLayout(false);
            ((ISupportInitialize)gridProducts).EndInit();
            this.tabPageParams.ResumeLayout(false);
            ((ISupportInitialize)gridInput).EndInit();
            this.tabPageResults.ResumeLayout(false);
            ((ISupportInitialize)gridOutput).EndInit();
            this.tabPage3.ResumeLayout(false);
            this.ResumeLayout(false);
        }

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
    }
}
