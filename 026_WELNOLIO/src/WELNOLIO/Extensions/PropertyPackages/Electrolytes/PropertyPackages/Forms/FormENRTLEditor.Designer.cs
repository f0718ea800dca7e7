using System.ComponentModel;
using System.Windows.Forms;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms
{
    partial class FormENRTLEditor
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
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormENRTLEditor));

            // ---- Tab pages ----
            this.tabControl          = new TabControl();
            this.tabWaterElectrolyte = new TabPage();
            this.tabTempDep          = new TabPage();
            this.tabElEl             = new TabPage();
            this.tabModelParams      = new TabPage();

            // ---- Grids ----
            this.dgvWaterElectrolyte = new DataGridView();
            this.dgvTempDep          = new DataGridView();
            this.dgvElEl             = new DataGridView();

            // ---- Panels ----
            this.pnlWETop      = new Panel();
            this.pnlTDTop      = new Panel();
            this.pnlEETop      = new Panel();
            this.pnlModelParams = new Panel();
            this.pnlBottom     = new Panel();

            // ---- Ribbon buttons ----
            this.btnAddWE    = new Button();
            this.btnRemoveWE = new Button();
            this.btnAddTD    = new Button();
            this.btnRemoveTD = new Button();
            this.btnAddEE    = new Button();
            this.btnRemoveEE = new Button();

            // ---- Temp-dep formula label ----
            this.lblTempFormula = new Label();

            // ---- Model-params controls ----
            this.grpGlobalParams = new GroupBox();
            this.lblAlpha         = new Label();
            this.numAlpha         = new NumericUpDown();
            this.lblAlphaDesc     = new Label();
            this.lblDielectric    = new Label();
            this.numDielectric    = new NumericUpDown();
            this.lblDielectricDesc = new Label();
            this.lblDensity       = new Label();
            this.numDensity       = new NumericUpDown();
            this.lblDensityDesc   = new Label();
            this.lblRho           = new Label();
            this.numRho           = new NumericUpDown();
            this.lblRhoDesc       = new Label();
            this.lblModelNote     = new Label();

            // ---- Bottom bar ----
            this.btnLoadJson = new Button();
            this.btnSaveJson = new Button();
            this.btnReset    = new Button();
            this.btnApply    = new Button();
            this.btnOK       = new Button();
            this.btnCancel   = new Button();

            // suspend
            this.tabControl.SuspendLayout();
            this.tabWaterElectrolyte.SuspendLayout();
            ((ISupportInitialize)this.dgvWaterElectrolyte).BeginInit();
            this.pnlWETop.SuspendLayout();
            this.tabTempDep.SuspendLayout();
            ((ISupportInitialize)this.dgvTempDep).BeginInit();
            this.pnlTDTop.SuspendLayout();
            this.tabElEl.SuspendLayout();
            ((ISupportInitialize)this.dgvElEl).BeginInit();
            this.pnlEETop.SuspendLayout();
            this.tabModelParams.SuspendLayout();
            this.pnlModelParams.SuspendLayout();
            this.grpGlobalParams.SuspendLayout();
            this.numAlpha.BeginInit();
            this.numRho.BeginInit();
            this.numDensity.BeginInit();
            this.numDielectric.BeginInit();
            this.pnlBottom.SuspendLayout();
            this.SuspendLayout();

            // ---------------------------------------------------------------- //
            // TabControl
            // ---------------------------------------------------------------- //
            this.tabControl.Controls.Add(this.tabWaterElectrolyte);
            this.tabControl.Controls.Add(this.tabTempDep);
            this.tabControl.Controls.Add(this.tabElEl);
            this.tabControl.Controls.Add(this.tabModelParams);
            this.tabControl.Dock      = DockStyle.Fill;
            this.tabControl.Location  = new System.Drawing.Point(0, 0);
            this.tabControl.Name      = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size      = new System.Drawing.Size(876, 556);
            this.tabControl.TabIndex  = 0;

            // ---------------------------------------------------------------- //
            // Tab 1 — Water–Electrolyte Pairs
            // ---------------------------------------------------------------- //
            this.tabWaterElectrolyte.Controls.Add(this.dgvWaterElectrolyte);
            this.tabWaterElectrolyte.Controls.Add(this.pnlWETop);
            this.tabWaterElectrolyte.Location  = new System.Drawing.Point(4, 22);
            this.tabWaterElectrolyte.Name      = "tabWaterElectrolyte";
            this.tabWaterElectrolyte.Padding   = new Padding(3);
            this.tabWaterElectrolyte.Size      = new System.Drawing.Size(868, 530);
            this.tabWaterElectrolyte.TabIndex  = 0;
            this.tabWaterElectrolyte.Text      = "Water–Electrolyte Pairs";
            this.tabWaterElectrolyte.UseVisualStyleBackColor = true;

            this.dgvWaterElectrolyte.AllowUserToAddRows          = false;
            this.dgvWaterElectrolyte.AllowUserToDeleteRows       = false;
            this.dgvWaterElectrolyte.AutoSizeColumnsMode         = DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvWaterElectrolyte.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvWaterElectrolyte.Dock                        = DockStyle.Fill;
            this.dgvWaterElectrolyte.Location                    = new System.Drawing.Point(3, 39);
            this.dgvWaterElectrolyte.MultiSelect                 = false;
            this.dgvWaterElectrolyte.Name                        = "dgvWaterElectrolyte";
            this.dgvWaterElectrolyte.RowHeadersWidth             = 25;
            this.dgvWaterElectrolyte.SelectionMode               = DataGridViewSelectionMode.FullRowSelect;
            this.dgvWaterElectrolyte.Size                        = new System.Drawing.Size(862, 488);
            this.dgvWaterElectrolyte.TabIndex                    = 0;
            this.dgvWaterElectrolyte.CellValueChanged            += new DataGridViewCellEventHandler(this.dgvWaterElectrolyte_CellValueChanged);
            this.dgvWaterElectrolyte.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvWaterElectrolyte_CurrentCellDirtyStateChanged);

            this.pnlWETop.Controls.Add(this.btnAddWE);
            this.pnlWETop.Controls.Add(this.btnRemoveWE);
            this.pnlWETop.Dock     = DockStyle.Top;
            this.pnlWETop.Location = new System.Drawing.Point(3, 3);
            this.pnlWETop.Name     = "pnlWETop";
            this.pnlWETop.Padding  = new Padding(3, 5, 3, 3);
            this.pnlWETop.Size     = new System.Drawing.Size(862, 36);
            this.pnlWETop.TabIndex = 1;

            this.btnAddWE.Location = new System.Drawing.Point(3, 5);
            this.btnAddWE.Name     = "btnAddWE";
            this.btnAddWE.Size     = new System.Drawing.Size(80, 26);
            this.btnAddWE.TabIndex = 0;
            this.btnAddWE.Text     = "Add Row";
            this.btnAddWE.Click    += new System.EventHandler(this.btnAddWE_Click);

            this.btnRemoveWE.Location = new System.Drawing.Point(87, 5);
            this.btnRemoveWE.Name     = "btnRemoveWE";
            this.btnRemoveWE.Size     = new System.Drawing.Size(115, 26);
            this.btnRemoveWE.TabIndex = 1;
            this.btnRemoveWE.Text     = "Remove Selected";
            this.btnRemoveWE.Click    += new System.EventHandler(this.btnRemoveWE_Click);

            // ---------------------------------------------------------------- //
            // Tab 2 — Temperature Dependence
            // ---------------------------------------------------------------- //
            this.tabTempDep.Controls.Add(this.dgvTempDep);
            this.tabTempDep.Controls.Add(this.pnlTDTop);
            this.tabTempDep.Location  = new System.Drawing.Point(4, 22);
            this.tabTempDep.Name      = "tabTempDep";
            this.tabTempDep.Padding   = new Padding(3);
            this.tabTempDep.Size      = new System.Drawing.Size(868, 530);
            this.tabTempDep.TabIndex  = 1;
            this.tabTempDep.Text      = "Temperature Dependence";
            this.tabTempDep.UseVisualStyleBackColor = true;

            this.dgvTempDep.AllowUserToAddRows          = false;
            this.dgvTempDep.AllowUserToDeleteRows       = false;
            this.dgvTempDep.AutoSizeColumnsMode         = DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvTempDep.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvTempDep.Dock                        = DockStyle.Fill;
            this.dgvTempDep.Location                    = new System.Drawing.Point(3, 61);
            this.dgvTempDep.MultiSelect                 = false;
            this.dgvTempDep.Name                        = "dgvTempDep";
            this.dgvTempDep.RowHeadersWidth             = 25;
            this.dgvTempDep.SelectionMode               = DataGridViewSelectionMode.FullRowSelect;
            this.dgvTempDep.Size                        = new System.Drawing.Size(862, 466);
            this.dgvTempDep.TabIndex                    = 0;

            this.pnlTDTop.Controls.Add(this.lblTempFormula);
            this.pnlTDTop.Controls.Add(this.btnAddTD);
            this.pnlTDTop.Controls.Add(this.btnRemoveTD);
            this.pnlTDTop.Dock     = DockStyle.Top;
            this.pnlTDTop.Location = new System.Drawing.Point(3, 3);
            this.pnlTDTop.Name     = "pnlTDTop";
            this.pnlTDTop.Padding  = new Padding(3, 4, 3, 3);
            this.pnlTDTop.Size     = new System.Drawing.Size(862, 58);
            this.pnlTDTop.TabIndex = 1;

            this.lblTempFormula.Font =
                new System.Drawing.Font("Microsoft Sans Serif", 8.25F,
                    System.Drawing.FontStyle.Regular,
                    System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTempFormula.Location = new System.Drawing.Point(3, 4);
            this.lblTempFormula.Name     = "lblTempFormula";
            this.lblTempFormula.Size     = new System.Drawing.Size(840, 18);
            this.lblTempFormula.TabIndex = 0;
            this.lblTempFormula.Text     =
                "τ(T) = Δg + Δh·(1/T − 1/Tref) + Δcp·((Tref−T)/T + ln(T/Tref))" +
                "   (T, Tref in K; Tref = 298.15 K)  —  HBC16 Eq. (16)";

            this.btnAddTD.Location = new System.Drawing.Point(3, 28);
            this.btnAddTD.Name     = "btnAddTD";
            this.btnAddTD.Size     = new System.Drawing.Size(80, 26);
            this.btnAddTD.TabIndex = 1;
            this.btnAddTD.Text     = "Add Row";
            this.btnAddTD.Click    += new System.EventHandler(this.btnAddTD_Click);

            this.btnRemoveTD.Location = new System.Drawing.Point(87, 28);
            this.btnRemoveTD.Name     = "btnRemoveTD";
            this.btnRemoveTD.Size     = new System.Drawing.Size(115, 26);
            this.btnRemoveTD.TabIndex = 2;
            this.btnRemoveTD.Text     = "Remove Selected";
            this.btnRemoveTD.Click    += new System.EventHandler(this.btnRemoveTD_Click);

            // ---------------------------------------------------------------- //
            // Tab 3 — Electrolyte–Electrolyte Pairs
            // ---------------------------------------------------------------- //
            this.tabElEl.Controls.Add(this.dgvElEl);
            this.tabElEl.Controls.Add(this.pnlEETop);
            this.tabElEl.Location  = new System.Drawing.Point(4, 22);
            this.tabElEl.Name      = "tabElEl";
            this.tabElEl.Padding   = new Padding(3);
            this.tabElEl.Size      = new System.Drawing.Size(868, 530);
            this.tabElEl.TabIndex  = 2;
            this.tabElEl.Text      = "Electrolyte–Electrolyte Pairs";
            this.tabElEl.UseVisualStyleBackColor = true;

            this.dgvElEl.AllowUserToAddRows          = false;
            this.dgvElEl.AllowUserToDeleteRows       = false;
            this.dgvElEl.AutoSizeColumnsMode         = DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvElEl.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvElEl.Dock                        = DockStyle.Fill;
            this.dgvElEl.Location                    = new System.Drawing.Point(3, 39);
            this.dgvElEl.MultiSelect                 = false;
            this.dgvElEl.Name                        = "dgvElEl";
            this.dgvElEl.RowHeadersWidth             = 25;
            this.dgvElEl.SelectionMode               = DataGridViewSelectionMode.FullRowSelect;
            this.dgvElEl.Size                        = new System.Drawing.Size(862, 488);
            this.dgvElEl.TabIndex                    = 0;

            this.pnlEETop.Controls.Add(this.btnAddEE);
            this.pnlEETop.Controls.Add(this.btnRemoveEE);
            this.pnlEETop.Dock     = DockStyle.Top;
            this.pnlEETop.Location = new System.Drawing.Point(3, 3);
            this.pnlEETop.Name     = "pnlEETop";
            this.pnlEETop.Padding  = new Padding(3, 5, 3, 3);
            this.pnlEETop.Size     = new System.Drawing.Size(862, 36);
            this.pnlEETop.TabIndex = 1;

            this.btnAddEE.Location = new System.Drawing.Point(3, 5);
            this.btnAddEE.Name     = "btnAddEE";
            this.btnAddEE.Size     = new System.Drawing.Size(80, 26);
            this.btnAddEE.TabIndex = 0;
            this.btnAddEE.Text     = "Add Row";
            this.btnAddEE.Click    += new System.EventHandler(this.btnAddEE_Click);

            this.btnRemoveEE.Location = new System.Drawing.Point(87, 5);
            this.btnRemoveEE.Name     = "btnRemoveEE";
            this.btnRemoveEE.Size     = new System.Drawing.Size(115, 26);
            this.btnRemoveEE.TabIndex = 1;
            this.btnRemoveEE.Text     = "Remove Selected";
            this.btnRemoveEE.Click    += new System.EventHandler(this.btnRemoveEE_Click);

            // ---------------------------------------------------------------- //
            // Tab 4 — Model Parameters
            // ---------------------------------------------------------------- //
            this.tabModelParams.Controls.Add(this.pnlModelParams);
            this.tabModelParams.Location  = new System.Drawing.Point(4, 22);
            this.tabModelParams.Name      = "tabModelParams";
            this.tabModelParams.Padding   = new Padding(3);
            this.tabModelParams.Size      = new System.Drawing.Size(868, 530);
            this.tabModelParams.TabIndex  = 3;
            this.tabModelParams.Text      = "Model Parameters";
            this.tabModelParams.UseVisualStyleBackColor = true;

            this.pnlModelParams.Controls.Add(this.grpGlobalParams);
            this.pnlModelParams.Controls.Add(this.lblModelNote);
            this.pnlModelParams.Dock     = DockStyle.Fill;
            this.pnlModelParams.Location = new System.Drawing.Point(3, 3);
            this.pnlModelParams.Name     = "pnlModelParams";
            this.pnlModelParams.Padding  = new Padding(8);
            this.pnlModelParams.Size     = new System.Drawing.Size(862, 524);
            this.pnlModelParams.TabIndex = 0;

            this.grpGlobalParams.Controls.Add(this.lblAlpha);
            this.grpGlobalParams.Controls.Add(this.numAlpha);
            this.grpGlobalParams.Controls.Add(this.lblAlphaDesc);
            this.grpGlobalParams.Controls.Add(this.lblDielectric);
            this.grpGlobalParams.Controls.Add(this.numDielectric);
            this.grpGlobalParams.Controls.Add(this.lblDielectricDesc);
            this.grpGlobalParams.Controls.Add(this.lblDensity);
            this.grpGlobalParams.Controls.Add(this.numDensity);
            this.grpGlobalParams.Controls.Add(this.lblDensityDesc);
            this.grpGlobalParams.Controls.Add(this.lblRho);
            this.grpGlobalParams.Controls.Add(this.numRho);
            this.grpGlobalParams.Controls.Add(this.lblRhoDesc);
            this.grpGlobalParams.Location = new System.Drawing.Point(8, 8);
            this.grpGlobalParams.Name     = "grpGlobalParams";
            this.grpGlobalParams.Size     = new System.Drawing.Size(843, 147);
            this.grpGlobalParams.TabIndex = 0;
            this.grpGlobalParams.TabStop  = false;
            this.grpGlobalParams.Text     = "Global eNRTL Model Parameters";
            this.grpGlobalParams.Anchor   = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;

            // Alpha row
            this.lblAlpha.AutoSize = true;
            this.lblAlpha.Location = new System.Drawing.Point(17, 30);
            this.lblAlpha.Name     = "lblAlpha";
            this.lblAlpha.Size     = new System.Drawing.Size(141, 13);
            this.lblAlpha.TabIndex = 0;
            this.lblAlpha.Text     = "Default non-randomness (α):";

            this.numAlpha.DecimalPlaces = 4;
            this.numAlpha.Location      = new System.Drawing.Point(175, 28);
            this.numAlpha.Maximum       = new decimal(new int[] { 100, 0, 0, 131072 });  // 1.00
            this.numAlpha.Minimum       = new decimal(new int[] { 1,   0, 0, 131072 });  // 0.01
            this.numAlpha.Name          = "numAlpha";
            this.numAlpha.Size          = new System.Drawing.Size(100, 20);
            this.numAlpha.TabIndex      = 1;
            this.numAlpha.Increment     = new decimal(new int[] { 1, 0, 0, 131072 });    // 0.01
            this.numAlpha.Value         = new decimal(new int[] { 2000, 0, 0, 262144 }); // 0.2000

            this.lblAlphaDesc.AutoSize   = true;
            this.lblAlphaDesc.Location   = new System.Drawing.Point(292, 30);
            this.lblAlphaDesc.Name       = "lblAlphaDesc";
            this.lblAlphaDesc.Size       = new System.Drawing.Size(198, 13);
            this.lblAlphaDesc.TabIndex   = 2;
            this.lblAlphaDesc.Text       = "ion–water pairs: 0.2 (Chen & Evans, 1986)";
            this.lblAlphaDesc.ForeColor  = System.Drawing.Color.DimGray;

            // Dielectric row
            this.lblDielectric.AutoSize = true;
            this.lblDielectric.Location = new System.Drawing.Point(17, 56);
            this.lblDielectric.Name     = "lblDielectric";
            this.lblDielectric.Size     = new System.Drawing.Size(113, 13);
            this.lblDielectric.TabIndex = 3;
            this.lblDielectric.Text     = "Dielectric constant (ε):";

            this.numDielectric.DecimalPlaces = 2;
            this.numDielectric.Increment     = new decimal(new int[] { 10, 0, 0, 131072 }); // 0.10
            this.numDielectric.Location      = new System.Drawing.Point(175, 54);
            this.numDielectric.Maximum       = new decimal(new int[] { 500, 0, 0, 0 });
            this.numDielectric.Minimum       = new decimal(new int[] { 1,   0, 0, 0 });
            this.numDielectric.Name          = "numDielectric";
            this.numDielectric.Size          = new System.Drawing.Size(100, 20);
            this.numDielectric.TabIndex      = 4;
            this.numDielectric.Value         = new decimal(new int[] { 7854, 0, 0, 131072 }); // 78.54

            this.lblDielectricDesc.AutoSize  = true;
            this.lblDielectricDesc.Location  = new System.Drawing.Point(292, 56);
            this.lblDielectricDesc.Name      = "lblDielectricDesc";
            this.lblDielectricDesc.Size      = new System.Drawing.Size(115, 13);
            this.lblDielectricDesc.TabIndex  = 5;
            this.lblDielectricDesc.Text      = "water at 298 K ≈ 78.54";
            this.lblDielectricDesc.ForeColor = System.Drawing.Color.DimGray;

            // Solvent density row
            this.lblDensity.AutoSize = true;
            this.lblDensity.Location = new System.Drawing.Point(17, 82);
            this.lblDensity.Name     = "lblDensity";
            this.lblDensity.Size     = new System.Drawing.Size(119, 13);
            this.lblDensity.TabIndex = 6;
            this.lblDensity.Text     = "Solvent density (kg/m³):";

            this.numDensity.DecimalPlaces = 1;
            this.numDensity.Location      = new System.Drawing.Point(175, 80);
            this.numDensity.Maximum       = new decimal(new int[] { 20000, 0, 0, 0 });
            this.numDensity.Minimum       = new decimal(new int[] { 1,     0, 0, 0 });
            this.numDensity.Name          = "numDensity";
            this.numDensity.Size          = new System.Drawing.Size(100, 20);
            this.numDensity.TabIndex      = 7;
            this.numDensity.Value         = new decimal(new int[] { 9970, 0, 0, 65536 }); // 997.0

            this.lblDensityDesc.AutoSize  = true;
            this.lblDensityDesc.Location  = new System.Drawing.Point(292, 82);
            this.lblDensityDesc.Name      = "lblDensityDesc";
            this.lblDensityDesc.Size      = new System.Drawing.Size(146, 13);
            this.lblDensityDesc.TabIndex  = 8;
            this.lblDensityDesc.Text      = "water at 298 K ≈ 997.0 kg/m³";
            this.lblDensityDesc.ForeColor = System.Drawing.Color.DimGray;

            // DH closest-approach row
            this.lblRho.AutoSize = true;
            this.lblRho.Location = new System.Drawing.Point(17, 108);
            this.lblRho.Name     = "lblRho";
            this.lblRho.Size     = new System.Drawing.Size(138, 13);
            this.lblRho.TabIndex = 9;
            this.lblRho.Text     = "DH closest approach (ρ, Å):";

            this.numRho.DecimalPlaces = 2;
            this.numRho.Increment     = new decimal(new int[] { 10, 0, 0, 131072 }); // 0.10
            this.numRho.Location      = new System.Drawing.Point(175, 106);
            this.numRho.Minimum       = new decimal(new int[] { 1, 0, 0, 0 });
            this.numRho.Name          = "numRho";
            this.numRho.Size          = new System.Drawing.Size(100, 20);
            this.numRho.TabIndex      = 10;
            this.numRho.Value         = new decimal(new int[] { 1490, 0, 0, 131072 }); // 14.90

            this.lblRhoDesc.AutoSize  = true;
            this.lblRhoDesc.Location  = new System.Drawing.Point(292, 108);
            this.lblRhoDesc.Name      = "lblRhoDesc";
            this.lblRhoDesc.Size      = new System.Drawing.Size(280, 13);
            this.lblRhoDesc.TabIndex  = 11;
            this.lblRhoDesc.Text      = "Pitzer–Debye–Hückel; default 14.9 Å (Chen & Evans, 1986)";
            this.lblRhoDesc.ForeColor = System.Drawing.Color.DimGray;

            this.lblModelNote.Location  = new System.Drawing.Point(8, 162);
            this.lblModelNote.Name      = "lblModelNote";
            this.lblModelNote.Size      = new System.Drawing.Size(700, 56);
            this.lblModelNote.TabIndex  = 1;
            this.lblModelNote.ForeColor = System.Drawing.Color.DimGray;
            this.lblModelNote.Text      = resources.GetString("lblModelNote.Text");

            // ---------------------------------------------------------------- //
            // Bottom action bar
            // ---------------------------------------------------------------- //
            this.pnlBottom.Controls.Add(this.btnLoadJson);
            this.pnlBottom.Controls.Add(this.btnSaveJson);
            this.pnlBottom.Controls.Add(this.btnReset);
            this.pnlBottom.Controls.Add(this.btnApply);
            this.pnlBottom.Controls.Add(this.btnOK);
            this.pnlBottom.Controls.Add(this.btnCancel);
            this.pnlBottom.Dock     = DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 556);
            this.pnlBottom.Name     = "pnlBottom";
            this.pnlBottom.Padding  = new Padding(6, 7, 6, 7);
            this.pnlBottom.Size     = new System.Drawing.Size(876, 44);
            this.pnlBottom.TabIndex = 1;

            this.btnLoadJson.Location = new System.Drawing.Point(6, 7);
            this.btnLoadJson.Name     = "btnLoadJson";
            this.btnLoadJson.Size     = new System.Drawing.Size(92, 26);
            this.btnLoadJson.TabIndex = 0;
            this.btnLoadJson.Text     = "Load JSON…";
            this.btnLoadJson.Click    += new System.EventHandler(this.btnLoadJson_Click);

            this.btnSaveJson.Location = new System.Drawing.Point(102, 7);
            this.btnSaveJson.Name     = "btnSaveJson";
            this.btnSaveJson.Size     = new System.Drawing.Size(92, 26);
            this.btnSaveJson.TabIndex = 1;
            this.btnSaveJson.Text     = "Save JSON…";
            this.btnSaveJson.Click    += new System.EventHandler(this.btnSaveJson_Click);

            this.btnReset.Location = new System.Drawing.Point(198, 7);
            this.btnReset.Name     = "btnReset";
            this.btnReset.Size     = new System.Drawing.Size(100, 26);
            this.btnReset.TabIndex = 2;
            this.btnReset.Text     = "Reset Defaults";
            this.btnReset.Click    += new System.EventHandler(this.btnReset_Click);

            this.btnApply.Anchor   = AnchorStyles.Top | AnchorStyles.Right;
            this.btnApply.Location = new System.Drawing.Point(784, 7);
            this.btnApply.Name     = "btnApply";
            this.btnApply.Size     = new System.Drawing.Size(80, 26);
            this.btnApply.TabIndex = 3;
            this.btnApply.Text     = "Apply";
            this.btnApply.Click    += new System.EventHandler(this.btnApply_Click);

            this.btnOK.Anchor   = AnchorStyles.Top | AnchorStyles.Right;
            this.btnOK.Location = new System.Drawing.Point(612, 7);
            this.btnOK.Name     = "btnOK";
            this.btnOK.Size     = new System.Drawing.Size(80, 26);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text     = "OK";
            this.btnOK.Click    += new System.EventHandler(this.btnOK_Click);

            this.btnCancel.Anchor      = AnchorStyles.Top | AnchorStyles.Right;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location    = new System.Drawing.Point(698, 7);
            this.btnCancel.Name        = "btnCancel";
            this.btnCancel.Size        = new System.Drawing.Size(80, 26);
            this.btnCancel.TabIndex    = 5;
            this.btnCancel.Text        = "Cancel";
            this.btnCancel.Click       += new System.EventHandler(this.btnCancel_Click);

            // ---------------------------------------------------------------- //
            // Form
            // ---------------------------------------------------------------- //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode       = AutoScaleMode.Dpi;
            this.ClientSize          = new System.Drawing.Size(876, 600);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.pnlBottom);
            this.Name                = "FormENRTLEditor";
            this.StartPosition       = FormStartPosition.CenterParent;
            this.Text                = "Electrolyte NRTL — Parameter Editor";
            this.Load               += new System.EventHandler(this.FormENRTLEditor_Load);

            // resume
            this.tabControl.ResumeLayout(false);
            this.tabWaterElectrolyte.ResumeLayout(false);
            ((ISupportInitialize)this.dgvWaterElectrolyte).EndInit();
            this.pnlWETop.ResumeLayout(false);
            this.tabTempDep.ResumeLayout(false);
            ((ISupportInitialize)this.dgvTempDep).EndInit();
            this.pnlTDTop.ResumeLayout(false);
            this.tabElEl.ResumeLayout(false);
            ((ISupportInitialize)this.dgvElEl).EndInit();
            this.pnlEETop.ResumeLayout(false);
            this.tabModelParams.ResumeLayout(false);
            this.pnlModelParams.ResumeLayout(false);
            this.grpGlobalParams.ResumeLayout(false);
            this.grpGlobalParams.PerformLayout();
            this.numAlpha.EndInit();
            this.numRho.EndInit();
            this.numDensity.EndInit();
            this.numDielectric.EndInit();
            this.pnlBottom.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private TabControl tabControl;
        private TabPage tabWaterElectrolyte;
        private TabPage tabTempDep;
        private TabPage tabElEl;
        private TabPage tabModelParams;
        private Panel pnlWETop;
        private Button btnAddWE;
        private Button btnRemoveWE;
        private DataGridView dgvWaterElectrolyte;
        private Panel pnlTDTop;
        private Button btnAddTD;
        private Button btnRemoveTD;
        private Label lblTempFormula;
        private DataGridView dgvTempDep;
        private Panel pnlEETop;
        private Button btnAddEE;
        private Button btnRemoveEE;
        private DataGridView dgvElEl;
        private Panel pnlModelParams;
        private GroupBox grpGlobalParams;
        private Label lblAlpha;
        private NumericUpDown numAlpha;
        private Label lblAlphaDesc;
        private Label lblDielectric;
        private NumericUpDown numDielectric;
        private Label lblDielectricDesc;
        private Label lblDensity;
        private NumericUpDown numDensity;
        private Label lblDensityDesc;
        private Label lblRho;
        private NumericUpDown numRho;
        private Label lblRhoDesc;
        private Label lblModelNote;
        private Panel pnlBottom;
        private Button btnLoadJson;
        private Button btnSaveJson;
        private Button btnReset;
        private Button btnApply;
        private Button btnOK;
        private Button btnCancel;
    }
}
