namespace WELNOLIO.UnitOperations.Refining.Claus.Editor
{
    partial class FormEditorClaus
    {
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
        internal System.Windows.Forms.DataGridView gridFeeds;
        internal System.Windows.Forms.DataGridView gridProducts;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colFId;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colFName;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colPId;
        internal System.Windows.Forms.DataGridViewTextBoxColumn colPName;
        internal System.Windows.Forms.DataGridViewComboBoxColumn colFStream;
        internal System.Windows.Forms.DataGridViewComboBoxColumn colPStream;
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

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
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
            this.GroupBox5.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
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
            this.lblTag.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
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
            this.tabControl1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPageParams);
            this.tabControl1.Controls.Add(this.tabPageResults);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new System.Drawing.Point(10, 109);
            this.tabControl1.Size = new System.Drawing.Size(398, 555);
            this.tabControl1.SelectedIndex = 0;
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
            // TabPage5
            //
            this.TabPage5.Controls.Add(this.gridProducts);
            this.TabPage5.Padding = new System.Windows.Forms.Padding(3);
            this.TabPage5.Text = "Outlet Ports";
            this.TabPage5.UseVisualStyleBackColor = true;
            //
            // gridFeeds
            //
            ConfigureConnectionGrid(this.gridFeeds, this.colFId, this.colFName, this.colFStream);
            this.gridFeeds.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            //
            // gridProducts
            //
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
            //
            // gridInput
            //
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
            this.rtbAnnotations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };
            //
            // ToolTipChangeTag
            //
            this.ToolTipChangeTag.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.ToolTipChangeTag.ToolTipTitle = "Info";
            //
            // FormEditorClaus
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(416, 680);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = WeifenLuo.WinFormsUI.Docking.DockAreas.Float | WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft | WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight | WeifenLuo.WinFormsUI.Docking.DockAreas.DockTop | WeifenLuo.WinFormsUI.Docking.DockAreas.DockBottom;
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.Name = "FormEditorClaus";
            this.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockLeft;
            this.Text = "Shortcut Claus SRU";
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
    }
}
