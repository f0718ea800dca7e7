using System;
using System.Windows.Forms;
using WeifenLuo.WinFormsUI.Docking;
using WELNOLIO.GlobalSettings;

namespace WELNOLIO.UnitOperations.Refining.HCR.Editor
{
    public partial class FormEditorHCR : DockContent
    {
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }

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
            this.GroupBox5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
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
            this.lblTag.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblTag.Location = new System.Drawing.Point(133, 19);
            this.lblTag.Size = new System.Drawing.Size(259, 20);
            this.lblTag.TextChanged += new System.EventHandler(this.lblTag_TextChanged);
            this.lblTag.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lblTag_KeyUp);
            //
            // lblConnectedTo / lblStatus / labels
            //
            this.lblConnectedTo.AutoSize = true;
            this.lblConnectedTo.Location = new System.Drawing.Point(132, 72);
            this.lblConnectedTo.Text = "";
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(132, 47);
            this.lblStatus.Text = "";
            this.Label13.AutoSize = true; this.Label13.Location = new System.Drawing.Point(9, 72); this.Label13.Text = "Linked to";
            this.Label12.AutoSize = true; this.Label12.Location = new System.Drawing.Point(9, 47); this.Label12.Text = "Status";
            this.Label11.AutoSize = true; this.Label11.Location = new System.Drawing.Point(9, 22); this.Label11.Text = "Object";
            //
            // tabControl1
            //
            this.tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPageParams);
            this.tabControl1.Controls.Add(this.tabPageResults);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new System.Drawing.Point(10, 109);
            this.tabControl1.Size = new System.Drawing.Size(398, 555);
            this.tabControl1.SelectedIndex = 0;
            //
            // tabPage1 (Connections)
            //
            this.tabPage1.Controls.Add(this.TabControl2);
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Text = "Connections";
            this.tabPage1.UseVisualStyleBackColor = true;
            // TabControl2 (inner)
            this.TabControl2.Controls.Add(this.TabPage4);
            this.TabControl2.Controls.Add(this.TabPage5);
            this.TabControl2.Dock = DockStyle.Fill;
            // TabPage4 inlet
            this.TabPage4.Controls.Add(this.gridFeeds);
            this.TabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage4.Text = "Inlet Ports";
            this.TabPage4.UseVisualStyleBackColor = true;
            // TabPage5 outlet
            this.TabPage5.Controls.Add(this.gridProducts);
            this.TabPage5.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage5.Text = "Outlet Ports";
            this.TabPage5.UseVisualStyleBackColor = true;
            // grids config
            ConfigureConnectionGrid(this.gridFeeds, this.colFId, this.colFName, this.colFStream);
            this.gridFeeds.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            ConfigureConnectionGrid(this.gridProducts, this.colPId, this.colPName, this.colPStream);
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
            ConfigurePVUGrid(this.gridInput, this.colIP, this.colIV, this.colIU);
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
            ConfigurePVUGrid(this.gridOutput, this.colOP, this.colOV, this.colOU);
            this.gridOutput.ReadOnly = true;
            //
            // tabPage3 (Annotations)
            //
            this.tabPage3.Controls.Add(this.rtbAnnotations);
            this.tabPage3.Text = "Annotations";
            this.tabPage3.UseVisualStyleBackColor = true;
            this.rtbAnnotations.Dock = DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };
            //
            // ToolTipChangeTag
            //
            this.ToolTipChangeTag.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.ToolTipChangeTag.ToolTipTitle = "Info";
            //
            // FormEditorHCR
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96.0F, 96.0F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(416, 680);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight | DockAreas.DockTop | DockAreas.DockBottom;
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.Name = "FormEditorHCR";
            this.ShowHint = DockState.DockLeft;
            this.Text = "Shortcut Hydrocracker";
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

        private static void ConfigureConnectionGrid(DataGridView g, DataGridViewTextBoxColumn id, DataGridViewTextBoxColumn name, DataGridViewComboBoxColumn stream)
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

        private static void ConfigurePVUGrid(DataGridView g, DataGridViewTextBoxColumn p, DataGridViewTextBoxColumn v, DataGridViewTextBoxColumn u)
        {
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.RowHeadersVisible = false;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.Dock = DockStyle.Fill;
            p.HeaderText = "Parameter";
            p.FillWeight = 60F;
            p.ReadOnly = true;
            v.HeaderText = "Value";
            v.FillWeight = 40F;
            u.HeaderText = "Units";
            u.FillWeight = 25F;
            u.ReadOnly = true;
            p.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            u.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
            g.Columns.AddRange(new DataGridViewColumn[] { p, v, u });
        }

        // ===== fields =====
        private System.ComponentModel.IContainer components;
        public GroupBox GroupBox5;
        public TextBox lblTag;
        public Label lblConnectedTo;
        public Label lblStatus;
        public Label Label11;
        public Label Label12;
        public Label Label13;
        TabControl tabControl1;
        TabPage tabPage1;
        TabPage tabPageParams;
        TabPage tabPageResults;
        TabPage tabPage3;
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
        internal DataGridViewTextBoxColumn colIP;
        internal DataGridViewTextBoxColumn colIV;
        internal DataGridViewTextBoxColumn colIU;
        internal DataGridViewTextBoxColumn colOP;
        internal DataGridViewTextBoxColumn colOV;
        internal DataGridViewTextBoxColumn colOU;
        public RichTextBox rtbAnnotations;
        internal ToolTip ToolTipChangeTag;
    }
}
