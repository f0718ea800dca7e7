/*
 * Displays a pump catalog read from JSON through PumpCatalogService in a window with a category
 * tree, a master grid and detail tabs for the selected pump's properties, frame sizes, materials
 * and centrifugal performance curves. LoadCatalog fills the tree and grid. Picking a tree node or
 * a grid row leads to ShowPumpDetail or to direct curve selection. Both set _selectedCurveSize and
 * _selectedImpeller, the shared state that OnPaintCurves reads to plot head and efficiency
 * polynomials. Save writes back to the last loaded path, and Import raises PumpImported with the
 * result of a confirmation dialog.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using Newtonsoft.Json;
using WELNOLIO.UnitOperations.Pumps;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.GlobalSettings;

namespace WELNOLIO.UnitOperations.Pumps
{
    /// <summary>
    /// Top-level window that owns one catalog service for its whole lifetime and reuses it for
    /// every catalog opened.
    /// </summary>
    public class PumpCatalogManager : Form
    {
        private PumpCatalogService _catalog;
        /// <summary>
        /// Set only after LoadFromJson succeeds; OnSave writes to this path.
        /// </summary>
        private string _currentFilePath;

        // UI Components
        private SplitContainer _mainSplit, _rightSplit;
        private TreeView _treeView;
        private TextBox _searchBox;
        private DataGridView _gridMaster;
        private Label _lblMasterTitle;
        private TabControl _tabDetail;
        private TabPage _tabGeneral, _tabSizes, _tabCurves, _tabMaterials;
        private PropertyGrid _propGeneral;
        private DataGridView _gridSizes, _gridMaterials;
        private Panel _curvePanel;
        private CentrifugalPumpSize _selectedCurveSize;
        /// <summary>
        /// Impeller diameter as text without the " mm" suffix, used directly as the key into the
        /// selected size's Curves dictionary.
        /// </summary>
        private string _selectedImpeller;

        // Toolbar
        private ToolStrip _toolStrip;
        /// <summary>
        /// Save starts disabled and is enabled only by a successful load, so OnSave never runs with
        /// an unset path.
        /// </summary>
        private ToolStripButton _btnOpen, _btnSave, _btnImportToWELNOLIO, _btnSizing;
        private ToolStripLabel _lblStatus;
        private StatusStrip _statusStrip;
        private ToolStripStatusLabel _statusLabel;

        public PumpCatalogManager()
        {
            _catalog = new PumpCatalogService();
            InitializeComponent();
        }

        /// <summary>
        /// Chains to the parameterless constructor so the catalog and controls exist before
        /// LoadCatalog touches them; a load failure shows a message box while the form is still
        /// being built.
        /// </summary>
        public PumpCatalogManager(string path): this()
        {
            LoadCatalog(path);
        }

        /// <summary>
        /// Builds the whole layout in code. Fill-docked controls are added before the top-docked
        /// title, search box and toolbar, because WinForms docks the last-added control first. That
        /// lets the Top items claim their strip before the Fill control takes the rest. The
        /// impeller combo is never stored in a field and is later found by its Name "cmbImpeller".
        /// Failures from ChangeDefaultFont are swallowed so the form still opens.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.Text = "Pump Catalog Manager";
            this.Size = new Size(1280, 800);
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Font = SystemFonts.MessageBoxFont;
            this.AutoScaleDimensions = new SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.Icon = WELNOLIO.Extensions.EquipmentDB.Properties.Resources.Pump1;

            // --- Toolbar ---
            _toolStrip = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Height = 26, RenderMode = ToolStripRenderMode.ManagerRenderMode };
            _btnOpen = new ToolStripButton("Open Catalog", WELNOLIO.Extensions.EquipmentDB.Properties.Resources.folder_page_white, OnOpen);
            _btnSave = new ToolStripButton("Save", WELNOLIO.Extensions.EquipmentDB.Properties.Resources.save_16, OnSave) { Enabled = false };
            _btnImportToWELNOLIO = new ToolStripButton("Import to WELNOLIO", WELNOLIO.Extensions.EquipmentDB.Properties.Resources.arrow_up, OnImportToWELNOLIO)
            { Font = new Font(SystemFonts.MessageBoxFont, FontStyle.Bold) };
            _btnSizing = new ToolStripButton("Sizing Calc", WELNOLIO.Extensions.EquipmentDB.Properties.Resources.Relief_Valve, OnSizingCalc);
            _lblStatus = new ToolStripLabel("No catalog loaded");
            _toolStrip.Items.AddRange(new ToolStripItem[] { _btnOpen, _btnSave, new ToolStripSeparator(), _btnImportToWELNOLIO, _btnSizing, new ToolStripSeparator(), _lblStatus });

            // --- StatusStrip ---
            _statusStrip = new StatusStrip();
            _statusLabel = new ToolStripStatusLabel("Ready");
            _statusStrip.Items.Add(_statusLabel);

            // --- Main Split Container (Left: Tree | Right: Content) ---
            _mainSplit = new SplitContainer { Dock = DockStyle.Fill, Size = this.Size, FixedPanel = FixedPanel.Panel1, Panel1MinSize = 300, SplitterDistance = 300 };

            // Left Panel: Search + Tree
            var leftPanel = new Panel { Dock = DockStyle.Fill };
            _searchBox = new TextBox { Dock = DockStyle.Top };

            _treeView = new TreeView { Dock = DockStyle.Fill, HideSelection = false, FullRowSelect = true };
            _treeView.AfterSelect += OnTreeSelect;
            leftPanel.Controls.Add(_treeView);
            leftPanel.Controls.Add(_searchBox);
            _mainSplit.Panel1.Controls.Add(leftPanel);

            // Right Panel: Master Grid (Top) | Detail Tabs (Bottom)
            _rightSplit = new SplitContainer { Dock = DockStyle.Fill, Size = this.Size, Orientation = Orientation.Horizontal, SplitterDistance = 250 };

            _lblMasterTitle = new Label
            {
                Text = "Pump Entries",
                Dock = DockStyle.Top,
                Height = 24,
                Font = new Font(SystemFonts.MessageBoxFont, FontStyle.Bold),
                 Padding = new Padding(4, 2, 0, 0)
            };
            _gridMaster = CreateGrid();
            _gridMaster.SelectionChanged += OnMasterSelect;
            _rightSplit.Panel1.Controls.Add(_gridMaster);
            _rightSplit.Panel1.Controls.Add(_lblMasterTitle);

            _tabDetail = new TabControl { Dock = DockStyle.Fill };
            _tabGeneral = new TabPage("General");
            _propGeneral = new PropertyGrid { Dock = DockStyle.Fill, PropertySort = PropertySort.Categorized };
            _tabGeneral.Controls.Add(_propGeneral);

            _tabSizes = new TabPage("Frame Sizes");
            _gridSizes = CreateGrid();
            _tabSizes.Controls.Add(_gridSizes);

            _tabCurves = new TabPage("Performance Curves");
            _curvePanel = new Panel { Dock = DockStyle.Fill, BackColor = Color.White };
            _curvePanel.Paint += OnPaintCurves;
            var cmbImpeller = new ComboBox { Name = "cmbImpeller", Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
            cmbImpeller.SelectedIndexChanged += OnImpellerChanged;
            _tabCurves.Controls.Add(_curvePanel);
            _tabCurves.Controls.Add(cmbImpeller);

            _tabMaterials = new TabPage("Materials & Seals");
            _gridMaterials = CreateGrid();
            _tabMaterials.Controls.Add(_gridMaterials);

            _tabDetail.TabPages.AddRange(new TabPage[] { _tabGeneral, _tabSizes, _tabCurves, _tabMaterials });
            _rightSplit.Panel2.Controls.Add(_tabDetail);
            _mainSplit.Panel2.Controls.Add(_rightSplit);

            // --- Assembly ---
            _toolStrip.AutoSize = false;
            _toolStrip.ImageScalingSize = new Size((int)(20 * WELNOLIO.GlobalSettings.Settings.DpiScale), (int)(20 * WELNOLIO.GlobalSettings.Settings.DpiScale));
            _toolStrip.Size = new Size(_toolStrip.Width, 28);
            foreach (var item in _toolStrip.Items)
            {
                if (item is ToolStripButton tsb)
                {
                    tsb.Size = new Size(_toolStrip.ImageScalingSize.Width, _toolStrip.ImageScalingSize.Height);
                }
            }
            _toolStrip.Invalidate();
         
            this.Controls.Add(_mainSplit);
            this.Controls.Add(_toolStrip);
            this.Controls.Add(_statusStrip);

            this.ResumeLayout(false);

            try { this.ChangeDefaultFont(); }
            catch { }

        }

        /// <summary>
        /// Each call returns a new read-only, single-row-select grid; the master, sizes and
        /// materials grids all come from here.
        /// </summary>
        private DataGridView CreateGrid() => new DataGridView
        {
            Dock = DockStyle.Fill,
            AllowUserToAddRows = false,
            ReadOnly = true,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            MultiSelect = false,
            RowHeadersVisible = false,
            BackgroundColor = SystemColors.Window,
            BorderStyle = BorderStyle.None,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
            AlternatingRowsDefaultCellStyle = new DataGridViewCellStyle { BackColor = Color.FromArgb(245, 248, 252) }
        };

        // --- Data Operations ---
        private void LoadCatalog(string path)
        {
            // On any load error the message box is shown and no UI state is updated, so the
            // previous catalog and save path remain.
            try
            {
                _catalog.LoadFromJson(path);
                _currentFilePath = path;
                _btnSave.Enabled = true;
                PopulateTree();
                PopulateMasterGrid();
                _lblStatus.Text = $"{_catalog.GetAllPumps().Count} pumps | {_catalog.GetAllMaterialGroups().Count} material groups";
                _statusLabel.Text = "Loaded: " + Path.GetFileName(path);
                this.Text = "Pump Catalog Manager - " + Path.GetFileName(path);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message, "Load Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Rebuilds the tree between BeginUpdate and EndUpdate to avoid redrawing per node; each
        /// node's Tag carries the object that OnTreeSelect dispatches on.
        /// </summary>
        private void PopulateTree()
        {
            _treeView.BeginUpdate();
            _treeView.Nodes.Clear();
            var root = _treeView.Nodes.Add("root", "Pump Catalog");
            // String tags on the root and materials folder match none of the types OnTreeSelect
            // tests, so selecting them does nothing.
            root.Tag = "ROOT";

            // Categories are ordered by the enum's name text, not its numeric value.
            var grouped = _catalog.GetAllPumps().GroupBy(p => p.Category).OrderBy(x => x.Key.ToString());

            foreach (var cat in grouped)
            {
                // Three categories get friendly titles; any other category falls back to its enum
                // name.
                string catDisplay = cat.Key switch
                {
                    PumpCategory.Centrifugal => "Centrifugal Pumps",
                    PumpCategory.PositiveDisplacement_Reciprocating => "PD - Reciprocating",
                    PumpCategory.PositiveDisplacement_Rotary => "PD - Rotary",
                    _ => cat.Key.ToString()
                };

                var catNode = root.Nodes.Add(cat.Key.ToString(), catDisplay);
                catNode.Tag = cat.Key;

                foreach (var pump in cat.OrderBy(x => x.Id))
                {
                    // With an API 610 type set the label reads "{Id} - {type}"; otherwise it is
                    // just the Id.
                    string label = pump.Api610Type.HasValue ? $"{pump.Id} - {pump.Api610Type}" : pump.Id;
                    var pumpNode = catNode.Nodes.Add(pump.Id, label);
                    pumpNode.Tag = pump;

                    // Child: Frame sizes
                    foreach (var sz in pump.CentrifugalSizes)
                        pumpNode.Nodes.Add(sz.Frame, $"Frame {sz.Frame}").Tag = sz;
                    // Reciprocating and rotary frame nodes are tagged too, but OnTreeSelect reacts
                    // only to CentrifugalPumpSize tags.
                    foreach (var sz in pump.ReciprocatingSizes)
                        pumpNode.Nodes.Add(sz.Frame, $"{sz.Frame}").Tag = sz;
                    foreach (var sz in pump.RotarySizes)
                        pumpNode.Nodes.Add(sz.Frame, $"Frame {sz.Frame}").Tag = sz;
                }
            }

            // Materials folder
            var matNode = root.Nodes.Add("mats", "Material Groups (API 610)");
            matNode.Tag = "MATERIALS";
            // Each material group node is tagged with its group object, which OnTreeSelect shows
            // in the property grid.
            foreach (var g in _catalog.GetAllMaterialGroups())
                matNode.Nodes.Add(g.Group, $"{g.Group} - {g.Body}").Tag = g;

            root.ExpandAll();
            _treeView.EndUpdate();
        }

        /// <summary>
        /// The "ID" column name is looked up by string in OnMasterSelect, SelectInGrid and
        /// OnImportToWELNOLIO, so renaming it breaks all three.
        /// </summary>
        private void PopulateMasterGrid()
        {
            var dt = new System.Data.DataTable();
            dt.Columns.Add("ID", typeof(string));
            dt.Columns.Add("Category", typeof(string));
            dt.Columns.Add("API 610", typeof(string));
            dt.Columns.Add("Description", typeof(string));
            dt.Columns.Add("Stages", typeof(string));
            // Pressure, temperature and frame columns are typed numerically so the grid sorts them
            // as numbers rather than text.
            dt.Columns.Add("Max P (barg)", typeof(double));
            dt.Columns.Add("Max T (C)", typeof(double));
            dt.Columns.Add("Frames", typeof(int));

            foreach (var p in _catalog.GetAllPumps())
            {
                // Frame count sums all three size lists, whichever pump type applies.
                int frameCount = p.CentrifugalSizes.Count + p.ReciprocatingSizes.Count + p.RotarySizes.Count;
                // Values must follow column order; a 100-character description is cut to its first
                // 80 characters plus "...".
                dt.Rows.Add(
                    p.Id,
                    p.Category.ToString(),
                    p.Api610Type?.ToString() ?? "-",
                    p.Description.Length > 80 ? p.Description.Substring(0, 80) + "..." : p.Description,
                    p.Stages?.ToString() ?? "-",
                    p.MaxPressureBarg,
                    p.MaxTemperatureC,
                    frameCount
                );
            }

            _gridMaster.DataSource = dt;
        }

        /// <summary>
        /// Rebuilds the property grid, sizes table and materials table for one pump, and prepares
        /// curve state when the pump is centrifugal.
        /// </summary>
        private void ShowPumpDetail(PumpEntry pump)
        {
            _propGeneral.SelectedObject = new PumpPropertyWrapper(pump);

            // Frame Sizes
            var dtSizes = new System.Data.DataTable();
            // Only the first non-empty size list is shown, checked in the order centrifugal,
            // reciprocating, rotary; a pump with none gets an empty table.
            if (pump.CentrifugalSizes.Any())
            {
                dtSizes.Columns.Add("Frame");
                dtSizes.Columns.Add("Suct NPS"); dtSizes.Columns.Add("Disch NPS");
                dtSizes.Columns.Add("Max Imp (mm)");
                dtSizes.Columns.Add("Q BEP (m3/h)"); dtSizes.Columns.Add("H BEP (m)"); dtSizes.Columns.Add("eta BEP"); dtSizes.Columns.Add("NPSHr BEP (m)");
                dtSizes.Columns.Add("Q range"); dtSizes.Columns.Add("Impellers");
                // P0 formats the efficiency fraction as a whole percent, for example 0.78 as 78 %,
                // with the exact form depending on the current culture.
                foreach (var s in pump.CentrifugalSizes)
                    dtSizes.Rows.Add(s.Frame, s.SuctionNPS, s.DischargeNPS, s.MaxImpellerMm, s.Q_BEP, s.H_BEP,
                        $"{s.Eta_BEP:P0}", s.NPSHr_BEP, $"{s.Q_Min}-{s.Q_Max}", string.Join(",", s.ImpellerDiameters));
            }
            else if (pump.ReciprocatingSizes.Any())
            {
                dtSizes.Columns.Add("Frame"); dtSizes.Columns.Add("Description");
                dtSizes.Columns.Add("Max RPM"); dtSizes.Columns.Add("Vol Eff"); dtSizes.Columns.Add("Pulsation");
                dtSizes.Columns.Add("Q range (m3/h)"); dtSizes.Columns.Add("P max (barg)");
                foreach (var s in pump.ReciprocatingSizes)
                    dtSizes.Rows.Add(s.Frame, s.Description, s.MaxSpeedRpm, $"{s.VolumetricEfficiency:P0}", s.PulsationFactor,
                        $"{s.Q_Min}-{s.Q_Max}", s.P_MaxBarg);
            }
            else if (pump.RotarySizes.Any())
            {
                dtSizes.Columns.Add("Frame"); dtSizes.Columns.Add("Description"); dtSizes.Columns.Add("Disp (cc/rev)"); dtSizes.Columns.Add("Max RPM");
                dtSizes.Columns.Add("Max dP (bar)"); dtSizes.Columns.Add("Vol Eff"); dtSizes.Columns.Add("Q range (m3/h)"); dtSizes.Columns.Add("Visc range (cP)");
                foreach (var s in pump.RotarySizes)
                    dtSizes.Rows.Add(s.Frame, s.Description, s.DisplacementCcPerRev, s.MaxSpeedRpm, s.MaxDpBar,
                        $"{s.VolumetricEfficiency:P0}", $"{s.Q_Min}-{s.Q_Max}", $"{s.ViscosityMinCp}-{s.ViscosityMaxCp}");
            }
            _gridSizes.DataSource = dtSizes;

            // Materials
            var dtMat = new System.Data.DataTable();
            dtMat.Columns.Add("Group"); dtMat.Columns.Add("Body"); dtMat.Columns.Add("Impeller"); dtMat.Columns.Add("Shaft"); dtMat.Columns.Add("NACE"); dtMat.Columns.Add("Services");
            // Each listed group id is searched linearly in the catalog; ids with no matching group
            // are skipped silently.
            foreach (var gid in pump.AvailableMaterialGroups)
            {
                var grp = _catalog.GetAllMaterialGroups().FirstOrDefault(x => x.Group == gid);
                if (grp != null)
                    dtMat.Rows.Add(grp.Group, grp.Body, grp.Impeller, grp.Shaft, grp.NACE, string.Join(", ", grp.Services));
            }
            _gridMaterials.DataSource = dtMat;

            // Curves
            var cmb = _tabCurves.Controls.Find("cmbImpeller", false).FirstOrDefault() as ComboBox;
            // For non-centrifugal pumps the combo and curve state are left unchanged, so the
            // curves tab keeps the last centrifugal selection.
            if (cmb != null && pump.CentrifugalSizes.Any())
            {
                cmb.Items.Clear();
                // Curves always start from the first frame size of the pump.
                var sz = pump.CentrifugalSizes[0];
                foreach (var d in sz.ImpellerDiameters) cmb.Items.Add($"{d} mm");
                // Setting the index fires OnImpellerChanged while _selectedCurveSize may still be
                // null or the previous size. The assignments that follow set the state directly so
                // it is correct either way.
                if (cmb.Items.Count > 0) cmb.SelectedIndex = 0;
                _selectedCurveSize = sz;
                _selectedImpeller = sz.ImpellerDiameters.Any() ? sz.ImpellerDiameters[0].ToString() : null;
            }
        }

        /// <summary>
        /// Recovers the dictionary key from the combo text, for example "250 mm" becomes "250",
        /// then repaints.
        /// </summary>
        private void OnImpellerChanged(object sender, EventArgs e)
        {
            var cmb = sender as ComboBox;
            if (cmb?.SelectedItem == null || _selectedCurveSize == null) return;
            _selectedImpeller = cmb.SelectedItem.ToString().Replace(" mm", "");
            _curvePanel.Invalidate();
        }

        /// <summary>
        /// Draws two plots stacked vertically, sharing a 60-pixel margin. For an 800×600 panel, w =
        /// 680 and h = (600 − 180) / 2 = 210. The head plot sits at y 60 and the efficiency plot at
        /// y 60 + 210 + 60 = 330.
        /// </summary>
        private void OnPaintCurves(object sender, PaintEventArgs e)
        {
            var g = e.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            // Shows a hint instead of plotting when there is no size, no impeller, or no curve
            // stored under that impeller key.
            if (_selectedCurveSize == null || _selectedImpeller == null || !_selectedCurveSize.Curves.ContainsKey(_selectedImpeller))
            {
                g.DrawString("Select a centrifugal pump to view curves", this.Font, Brushes.Gray, 20, 40);
                return;
            }

            var curve = _selectedCurveSize.Curves[_selectedImpeller];
            var r = _curvePanel.ClientRectangle;
            int margin = 60;
            int w = r.Width - 2 * margin;
            int h = (r.Height - 3 * margin) / 2;

            // Both plots use the frame's Q_Min..Q_Max as the flow axis.
            float xMin = (float)_selectedCurveSize.Q_Min;
            float xMax = (float)_selectedCurveSize.Q_Max;

            // Head Curve
            DrawCurve(g, curve.HeadCoeffs, "Head (m)", margin, margin, w, h, xMin, xMax, Color.Blue);
            // Eta Curve
            DrawCurve(g, curve.EtaCoeffs, "Efficiency", margin, margin + h + margin, w, h, xMin, xMax, Color.Green);

            // Mark BEP
            float qBEP = (float)_selectedCurveSize.Q_BEP;
            // Maps BEP flow linearly onto the axis; with Q_Min 10, Q_Max 110, Q_BEP 60 and w 680,
            // xPos = 60 + 0.5 × 680 = 400.
            float xPos = margin + (qBEP - xMin) / (xMax - xMin) * w;
            using (var pen = new Pen(Color.Red, 1.5f) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dash })
            {
                // The dashed line runs from the top margin to the bottom margin, crossing both
                // plots.
                g.DrawLine(pen, xPos, margin, xPos, r.Height - margin);
                g.DrawString("BEP", new Font(SystemFonts.MessageBoxFont, FontStyle.Bold), Brushes.Red, xPos + 2, margin);
            }

            // Legend
            g.DrawString($"Impeller: {_selectedImpeller} mm | Frame: {_selectedCurveSize.Frame}", new Font(SystemFonts.MessageBoxFont, FontStyle.Bold), Brushes.Black, margin, 8);
        }

        /// <summary>
        /// Samples the polynomial at 100 evenly spaced flows twice. The first pass finds the value
        /// range, and the second maps each point to pixels inside the box at (x0, y0) of size w by
        /// h.
        /// </summary>
        private void DrawCurve(Graphics g, double[] coeffs, string yLabel, int x0, int y0, int w, int h, float qMin, float qMax, Color color)
        {
            int pts = 100;
            var points = new PointF[pts];
            float yMin = float.MaxValue, yMax = float.MinValue;
            for (int i = 0; i < pts; i++)
            {
                float q = qMin + (qMax - qMin) * i / (pts - 1);
                float val = EvalPoly(coeffs, q);
                if (val < yMin) yMin = val;
                if (val > yMax) yMax = val;
            }
            // Pads the range by 10% on each side; values from 20 to 40 give an axis of 18 to 42.
            float range = (yMax - yMin) * 0.1f;
            yMin -= range; yMax += range;
            // A flat curve would give a zero range and a divide by zero in the mapping below, so
            // it is widened by ±1.
            if (yMax - yMin < 0.01f) { yMin -= 1; yMax += 1; }

            g.DrawRectangle(Pens.LightGray, x0, y0, w, h);
            g.DrawString(yLabel, new Font("Segoe UI", 8), Brushes.Black, x0, y0 - 14);

            // Grid lines
            using (var gridPen = new Pen(Color.FromArgb(230, 230, 230)))
            {
                // Four interior gridlines at fifths of the height, each labelled with its axis
                // value to two decimals.
                for (int i = 1; i < 5; i++) { float gy = y0 + h * i / 5f; g.DrawLine(gridPen, x0, gy, x0 + w, gy); float yval = yMax - (yMax - yMin) * i / 5f; g.DrawString(yval.ToString("F2"), new Font("Segoe UI", 7), Brushes.Gray, x0 - 50, gy - 6); }
                for (int i = 0; i < pts; i++)
                {
                    float q = qMin + (qMax - qMin) * i / (pts - 1);
                    float val = EvalPoly(coeffs, q);
                    float px = x0 + (q - qMin) / (qMax - qMin) * w;
                    // Screen y grows downward, so the value is subtracted from the box bottom to
                    // put higher values higher.
                    float py = y0 + h - (val - yMin) / (yMax - yMin) * h;
                    points[i] = new PointF(px, py);
                }
                using (var pen = new Pen(color, 2.5f))
                    g.DrawLines(pen, points);
            }
        }

        /// <summary>
        /// Coefficients are in ascending powers, c[0] + c[1]x + c[2]x²…; for {1, 2, 3} at x = 2 the
        /// result is 1 + 4 + 12 = 17. An empty array gives 0.
        /// </summary>
        private float EvalPoly(double[] c, float x)
        {
            float sum = 0;
            for (int i = 0; i < c.Length; i++) sum += (float)(c[i] * Math.Pow(x, i));
            return sum;
        }

        // --- Event Handlers ---
        private void OnOpen(object sender, EventArgs e)
        {
            using (var dlg = new OpenFileDialog { Filter = "JSON|*.json", Title = "Open Pump Catalog" })
                if (dlg.ShowDialog() == DialogResult.OK) LoadCatalog(dlg.FileName);
        }

        private void OnSave(object sender, EventArgs e)
        {
            // Overwrites the file the catalog was loaded from.
            _catalog.SaveToJson(_currentFilePath);
            _statusLabel.Text = "Saved: " + Path.GetFileName(_currentFilePath);
        }

        /// <summary>
        /// Dispatches on the selected node's Tag type; string-tagged folder nodes and
        /// non-centrifugal frame nodes fall through with no effect.
        /// </summary>
        private void OnTreeSelect(object sender, TreeViewEventArgs e)
        {
            // Choosing a pump also highlights its row in the master grid, which is the row Import
            // acts on.
            if (e.Node?.Tag is PumpEntry pump) { ShowPumpDetail(pump); SelectInGrid(pump.Id); }
            else if (e.Node?.Tag is CentrifugalPumpSize size) { _selectedCurveSize = size; _selectedImpeller = size.ImpellerDiameters.FirstOrDefault().ToString(); _tabDetail.SelectedTab = _tabCurves;
                _curvePanel.Invalidate();
                var cmb = _tabCurves.Controls.Find("cmbImpeller", false).FirstOrDefault() as ComboBox;
                if (cmb != null)
                {
                    cmb.Items.Clear();
                    foreach (var d in size.ImpellerDiameters) cmb.Items.Add($"{d} mm");
                    // Setting the index fires OnImpellerChanged, which sets the same first
                    // impeller again and repaints.
                    if (cmb.Items.Count > 0) { cmb.SelectedIndex = 0; }
                }
            }
            else if (e.Node?.Tag is PumpMaterialGroup grp) { _propGeneral.SelectedObject = grp; }
        }

        /// <summary>
        /// Any failure in the id lookup or detail build is swallowed, leaving the previous details
        /// on screen.
        /// </summary>
        private void OnMasterSelect(object sender, EventArgs e)
        {
            if (_gridMaster.CurrentRow == null) return;
            string id = _gridMaster.CurrentRow.Cells["ID"].Value?.ToString();
            try { ShowPumpDetail(_catalog.GetPumpById(id)); } catch { }
        }

        /// <summary>
        /// Linear scan for the first row whose ID matches; when none matches, the grid selection is
        /// unchanged.
        /// </summary>
        private void SelectInGrid(string id)
        {
            foreach (DataGridViewRow row in _gridMaster.Rows)
            {
                if (row.Cells["ID"].Value?.ToString() == id)
                {
                    row.Selected = true; _gridMaster.CurrentCell = row.Cells[0]; return;
                }
            }
        }

        /// <summary>
        /// Opens the sizing dialog modally over this form, passing the same catalog instance.
        /// </summary>
        private void OnSizingCalc(object sender, EventArgs e)
        {
            using (var dlg = new PumpSizingDialog(_catalog))
                dlg.ShowDialog(this);
        }

        /// <summary>
        /// Raised only when the import dialog closes with OK; the payload is the dialog's Result.
        /// </summary>
        public event EventHandler<PumpImportResult> PumpImported;

        private void OnImportToWELNOLIO(object sender, EventArgs e)
        {
            // Import works on the master grid's current row, not the tree selection; a tree pick
            // changes that row only for pump nodes.
            if (_gridMaster.CurrentRow == null) { MessageBox.Show("Select a pump first."); return; }
            string pumpId = _gridMaster.CurrentRow.Cells["ID"].Value?.ToString();
            try
            {
                var pump = _catalog.GetPumpById(pumpId);
                using (var dlg = new ImportToPumpDialog(pump, _catalog))
                {
                    if (dlg.ShowDialog(this) == DialogResult.OK)
                    {
                        PumpImported?.Invoke(this, dlg.Result);
                        _statusLabel.Text = "Imported " + pumpId + " to WELNOLIO";
                    }
                }
            }
            catch (Exception ex) { MessageBox.Show("Error: " + ex.Message); }
        }
    }
}
