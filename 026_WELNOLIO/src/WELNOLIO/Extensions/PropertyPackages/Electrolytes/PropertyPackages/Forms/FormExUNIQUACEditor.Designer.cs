using System.ComponentModel;
using System.Windows.Forms;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms
{
    partial class FormExUNIQUACEditor
    {
        private IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.tabControl = new TabControl();
            this.tabSpecies = new TabPage();
            this.tabInteractions = new TabPage();
            this.tabModelParams = new TabPage();
            this.dgvSpecies = new DataGridView();
            this.dgvInteractions = new DataGridView();
            this.pnlSpTop = new Panel();
            this.pnlIaTop = new Panel();
            this.btnAddSp = new Button();
            this.btnRemoveSp = new Button();
            this.btnAddIa = new Button();
            this.btnRemoveIa = new Button();
            this.grpGlobalParams = new GroupBox();
            this.lblZ = new Label();
            this.txtZ = new TextBox();
            this.lblB = new Label();
            this.txtB = new TextBox();
            this.lblA0 = new Label();
            this.txtA0 = new TextBox();
            this.lblA1 = new Label();
            this.txtA1 = new TextBox();
            this.lblA2 = new Label();
            this.txtA2 = new TextBox();
            this.lblTRef = new Label();
            this.txtTRef = new TextBox();
            this.lblModelNote = new Label();
            this.pnlBottom = new Panel();
            this.btnLoadJson = new Button();
            this.btnSaveJson = new Button();
            this.btnReset = new Button();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.btnApply = new Button();

            this.tabControl.SuspendLayout();
            ((ISupportInitialize)this.dgvSpecies).BeginInit();
            ((ISupportInitialize)this.dgvInteractions).BeginInit();
            this.grpGlobalParams.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.SuspendLayout();

            // ---------------------------------------------------------------- //
            // TabControl
            // ---------------------------------------------------------------- //
            this.tabControl.Controls.Add(this.tabSpecies);
            this.tabControl.Controls.Add(this.tabInteractions);
            this.tabControl.Controls.Add(this.tabModelParams);
            this.tabControl.Dock = DockStyle.Fill;
            this.tabControl.Name = "tabControl";
            this.tabControl.TabIndex = 0;

            // Tab 1 — Species
            this.tabSpecies.Controls.Add(this.dgvSpecies);
            this.tabSpecies.Controls.Add(this.pnlSpTop);
            this.tabSpecies.Name = "tabSpecies";
            this.tabSpecies.Padding = new Padding(3);
            this.tabSpecies.Text = "Species (r, q)";
            this.tabSpecies.UseVisualStyleBackColor = true;
            SetupGrid(this.dgvSpecies, "dgvSpecies");
            SetupRibbon(this.pnlSpTop, "pnlSpTop", this.btnAddSp, this.btnRemoveSp);
            this.btnAddSp.Click += new System.EventHandler(this.btnAddSp_Click);
            this.btnRemoveSp.Click += new System.EventHandler(this.btnRemoveSp_Click);

            // Tab 2 — Interactions
            this.tabInteractions.Controls.Add(this.dgvInteractions);
            this.tabInteractions.Controls.Add(this.pnlIaTop);
            this.tabInteractions.Name = "tabInteractions";
            this.tabInteractions.Padding = new Padding(3);
            this.tabInteractions.Text = "Interactions (u⁰, uᵀ)";
            this.tabInteractions.UseVisualStyleBackColor = true;
            SetupGrid(this.dgvInteractions, "dgvInteractions");
            SetupRibbon(this.pnlIaTop, "pnlIaTop", this.btnAddIa, this.btnRemoveIa);
            this.btnAddIa.Click += new System.EventHandler(this.btnAddIa_Click);
            this.btnRemoveIa.Click += new System.EventHandler(this.btnRemoveIa_Click);

            // Tab 3 — Model constants
            this.tabModelParams.Controls.Add(this.lblModelNote);
            this.tabModelParams.Controls.Add(this.grpGlobalParams);
            this.tabModelParams.Name = "tabModelParams";
            this.tabModelParams.Padding = new Padding(3);
            this.tabModelParams.Text = "Model Constants";
            this.tabModelParams.UseVisualStyleBackColor = true;

            this.grpGlobalParams.Location = new System.Drawing.Point(8, 8);
            this.grpGlobalParams.Name = "grpGlobalParams";
            this.grpGlobalParams.Size = new System.Drawing.Size(843, 200);
            this.grpGlobalParams.Text = "Global Extended UNIQUAC Model Parameters";
            this.grpGlobalParams.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            AddParamRow(this.lblZ, this.txtZ, "Coordination number (z):", 0);
            AddParamRow(this.lblB, this.txtB, "Debye-Hückel b ((kg/mol)^½):", 1);
            AddParamRow(this.lblA0, this.txtA0, "A(T) coefficient A0:", 2);
            AddParamRow(this.lblA1, this.txtA1, "A(T) coefficient A1 (1/K):", 3);
            AddParamRow(this.lblA2, this.txtA2, "A(T) coefficient A2 (1/K²):", 4);
            AddParamRow(this.lblTRef, this.txtTRef, "A(T) reference temperature (K):", 5);

            this.lblModelNote.Location = new System.Drawing.Point(8, 216);
            this.lblModelNote.Name = "lblModelNote";
            this.lblModelNote.Size = new System.Drawing.Size(700, 56);
            this.lblModelNote.ForeColor = System.Drawing.Color.DimGray;
            this.lblModelNote.Text = "u_ij(T) = u⁰_ij + uᵀ_ij·(T − 298.15), symmetric, in K; A(T) = A0 + A1·(T − Tref) + A2·(T − Tref)² "
                + "(Thomsen & Rasmussen, 1997). Apply stores the tables as custom parameters of this property package.";

            // ---------------------------------------------------------------- //
            // Bottom action bar
            // ---------------------------------------------------------------- //
            this.pnlBottom.Controls.Add(this.btnLoadJson);
            this.pnlBottom.Controls.Add(this.btnSaveJson);
            this.pnlBottom.Controls.Add(this.btnReset);
            this.pnlBottom.Controls.Add(this.btnOK);
            this.pnlBottom.Controls.Add(this.btnCancel);
            this.pnlBottom.Controls.Add(this.btnApply);
            this.pnlBottom.Dock = DockStyle.Bottom;
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(876, 44);
            this.pnlBottom.TabIndex = 1;
            SetupButton(this.btnLoadJson, "btnLoadJson", "Load JSON…", 6, 92, 0, false);
            SetupButton(this.btnSaveJson, "btnSaveJson", "Save JSON…", 102, 92, 1, false);
            SetupButton(this.btnReset, "btnReset", "Reset Defaults", 198, 100, 2, false);
            SetupButton(this.btnOK, "btnOK", "OK", 612, 80, 3, true);
            SetupButton(this.btnCancel, "btnCancel", "Cancel", 698, 80, 4, true);
            SetupButton(this.btnApply, "btnApply", "Apply", 784, 80, 5, true);
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnLoadJson.Click += new System.EventHandler(this.btnLoadJson_Click);
            this.btnSaveJson.Click += new System.EventHandler(this.btnSaveJson_Click);
            this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);

            // ---------------------------------------------------------------- //
            // Form
            // ---------------------------------------------------------------- //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(876, 600);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.pnlBottom);
            this.Name = "FormExUNIQUACEditor";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Extended UNIQUAC — Parameter Editor";
            this.Load += new System.EventHandler(this.FormExUNIQUACEditor_Load);

            this.tabControl.ResumeLayout(false);
            ((ISupportInitialize)this.dgvSpecies).EndInit();
            ((ISupportInitialize)this.dgvInteractions).EndInit();
            this.grpGlobalParams.ResumeLayout(false);
            this.grpGlobalParams.PerformLayout();
            this.pnlBottom.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private static void SetupGrid(DataGridView dgv, string name)
        {
            dgv.AllowUserToAddRows = false;
            dgv.AllowUserToDeleteRows = false;
            dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dgv.Dock = DockStyle.Fill;
            dgv.MultiSelect = false;
            dgv.Name = name;
            dgv.RowHeadersWidth = 25;
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
        }

        private static void SetupRibbon(Panel pnl, string name, Button add, Button remove)
        {
            pnl.Controls.Add(add);
            pnl.Controls.Add(remove);
            pnl.Dock = DockStyle.Top;
            pnl.Name = name;
            pnl.Size = new System.Drawing.Size(862, 36);
            add.Location = new System.Drawing.Point(3, 5);
            add.Size = new System.Drawing.Size(80, 26);
            add.Text = "Add Row";
            remove.Location = new System.Drawing.Point(87, 5);
            remove.Size = new System.Drawing.Size(115, 26);
            remove.Text = "Remove Selected";
        }

        private void AddParamRow(Label lbl, TextBox txt, string text, int row)
        {
            this.grpGlobalParams.Controls.Add(lbl);
            this.grpGlobalParams.Controls.Add(txt);
            lbl.AutoSize = true;
            lbl.Location = new System.Drawing.Point(17, 30 + 26 * row);
            lbl.Text = text;
            txt.Location = new System.Drawing.Point(215, 28 + 26 * row);
            txt.Size = new System.Drawing.Size(100, 20);
            txt.TabIndex = row;
        }

        private static void SetupButton(Button btn, string name, string text, int x, int width, int tabIndex, bool right)
        {
            if (right) btn.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btn.Location = new System.Drawing.Point(x, 7);
            btn.Name = name;
            btn.Size = new System.Drawing.Size(width, 26);
            btn.TabIndex = tabIndex;
            btn.Text = text;
        }

        private TabControl tabControl;
        private TabPage tabSpecies;
        private TabPage tabInteractions;
        private TabPage tabModelParams;
        private DataGridView dgvSpecies;
        private DataGridView dgvInteractions;
        private Panel pnlSpTop;
        private Panel pnlIaTop;
        private Button btnAddSp;
        private Button btnRemoveSp;
        private Button btnAddIa;
        private Button btnRemoveIa;
        private GroupBox grpGlobalParams;
        private Label lblZ;
        private TextBox txtZ;
        private Label lblB;
        private TextBox txtB;
        private Label lblA0;
        private TextBox txtA0;
        private Label lblA1;
        private TextBox txtA1;
        private Label lblA2;
        private TextBox txtA2;
        private Label lblTRef;
        private TextBox txtTRef;
        private Label lblModelNote;
        private Panel pnlBottom;
        private Button btnLoadJson;
        private Button btnSaveJson;
        private Button btnReset;
        private Button btnOK;
        private Button btnCancel;
        private Button btnApply;
    }
}
