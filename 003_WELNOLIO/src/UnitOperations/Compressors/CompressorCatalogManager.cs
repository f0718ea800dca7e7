/*
 * Builds a compressor catalog browser with quick centrifugal, reciprocating and screw
 * calculations, all read from or computed by the injected ICompressorCatalog. The constructor
 * builds five tabs, fills the filter dropdowns, loads the full compressor list and the gas
 * reference table, in that order. On the first tab the ID of the grid's current row drives the
 * property view and the import dialog, and a confirmed import is passed on through
 * CompressorImportRequested. The centrifugal and screw tabs chain a compressor dropdown to a frame
 * dropdown, and their buttons look the frame up again by its name before calling the catalog.
 * Calculation errors are shown in a message box instead of being thrown.
 */
using System;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
namespace WELNOLIO.UnitOperations.Compressors
{
    public class CompressorCatalogManager : Form
    {
        /// <summary>
        /// Assigned before BuildUI runs, because BuildUI already queries the catalog to fill the
        /// centrifugal and screw dropdowns.
        /// </summary>
        private readonly ICompressorCatalog _catalog;
        // Tabs
        private TabControl       _tabs;
        // Tab 1 – browse
        private DataGridView     _gridComp;
        /// <summary>
        /// Shows the compressor of the current grid row, wrapped in CompressorPropertyAdapter by
        /// ShowSelected.
        /// </summary>
        private PropertyGrid     _propGrid;
        /// <summary>
        /// Index 0 of each holds the text "(All)" and later items are enum values, which is why
        /// DoFilter only casts when the index is above 0.
        /// </summary>
        private ComboBox         _cboCategory, _cboSubtype;
        /// <summary>
        /// Optional filter bounds; empty or unparsable text leaves that criterion unset.
        /// </summary>
        private TextBox          _txtMinFlow, _txtMaxPd;
        /// <summary>
        /// Shows how many rows the last RefreshGrid call bound.
        /// </summary>
        private Label            _lblStatus;
        // Tab 2 – gas reference
        private DataGridView     _gridGas;
        // Tab 3 – centrifugal perf
        private ComboBox         _cboPC, _cboPF, _cboPGas;
        /// <summary>
        /// Flow, speed, suction pressure and suction temperature, parsed with the invariant
        /// culture, so a dot is the decimal separator.
        /// </summary>
        private TextBox          _txtPQ, _txtPN, _txtPPs, _txtPTs;
        /// <summary>
        /// Filled only when Show Map is pressed, with one row per map point of the chosen frame.
        /// </summary>
        private DataGridView     _gridPerf;
        private Label            _lblPerfResult;
        // Tab 4 – recip sizing
        private TextBox          _txtRQ, _txtRPs, _txtRPd, _txtRTs, _txtRMW, _txtRk, _txtRZ;
        private DataGridView     _gridRecip;
        private Label            _lblRecipResult;
        // Tab 5 – screw
        private ComboBox         _cboSC, _cboSF;
        private TextBox          _txtSQ, _txtSN, _txtSPs, _txtSPd, _txtSTs, _txtSk;
        /// <summary>
        /// Two-line label, since the screw result text contains a line break.
        /// </summary>
        private Label            _lblScrewResult;

        /// <summary>
        /// Raised only after the import dialog closes with OK; with no subscriber the
        /// null-conditional call does nothing.
        /// </summary>
        public event EventHandler<CompressorImportEventArgs> CompressorImportRequested;

        /// <summary>
        /// BuildUI must come first, because PopulateFilters, RefreshGrid and LoadGasRefs all write
        /// into controls it creates.
        /// </summary>
        public CompressorCatalogManager(ICompressorCatalog catalog)
        {
            _catalog = catalog;
            BuildUI();
            PopulateFilters();
            RefreshGrid(_catalog.GetAllCompressors());
            LoadGasRefs();
            // Any exception from the font change is swallowed, so the window still opens.
            try { WELNOLIO.ExtensionMethods.FormExtensions.ChangeDefaultFont(this); } catch { }
        }

        /// <summary>
        /// Layout is suspended while all five tabs are built and resumed at the end, so controls
        /// are not laid out one by one as they are added.
        /// </summary>
        private void BuildUI()
        {
            SuspendLayout();
            this.Text = "Compressor Catalog Manager";
            this.Size = new Size(1300, 820);
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Font = SystemFonts.MessageBoxFont;
            this.AutoScaleDimensions = new SizeF(96f, 96f);
            // Scales the fixed pixel sizes used below relative to a 96 DPI design.
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.Icon = WELNOLIO.Extensions.EquipmentDB.Properties.Resources.Compressor1;

            _tabs = new TabControl { Dock = DockStyle.Fill };
            this.Controls.Add(_tabs);

            // ---- Tab 1 ----
            TabPage p1 = new TabPage("Compressor Catalog");
            _tabs.TabPages.Add(p1);

            FlowLayoutPanel fp = new FlowLayoutPanel
            {
                Dock = DockStyle.Top, AutoSize = true, WrapContents = true,
                Padding = new Padding(4)
            };
            p1.Controls.Add(fp);

            fp.Controls.Add(new Label { Text = "Category:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _cboCategory = new ComboBox { Width = 120, DropDownStyle = ComboBoxStyle.DropDownList };
            fp.Controls.Add(_cboCategory);

            fp.Controls.Add(new Label { Text = "Subtype:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _cboSubtype = new ComboBox { Width = 155, DropDownStyle = ComboBoxStyle.DropDownList };
            fp.Controls.Add(_cboSubtype);

            fp.Controls.Add(new Label { Text = "Q min (Am³/h):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtMinFlow = new TextBox { Width = 60 };
            fp.Controls.Add(_txtMinFlow);

            fp.Controls.Add(new Label { Text = "Pd max (bara):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtMaxPd = new TextBox { Width = 55 };
            fp.Controls.Add(_txtMaxPd);

            Button btnFilter = new Button { Text = "Filter", Width = 55, FlatStyle = FlatStyle.Flat };
            btnFilter.Click += (s, e) => DoFilter();
            fp.Controls.Add(btnFilter);

            Button btnClear = new Button { Text = "Clear", Width = 50, FlatStyle = FlatStyle.Flat };
            btnClear.Click += (s, e) => DoClear();
            fp.Controls.Add(btnClear);

            Button btnImport = new Button
            {
                Text = "Import →", Width = 90, FlatStyle = FlatStyle.Flat,
                BackColor = Color.FromArgb(0, 120, 215), ForeColor = Color.White
            };
            btnImport.Click += (s, e) => DoImport();
            fp.Controls.Add(btnImport);

            // Added before the split container: docking runs from the back of the z-order, so the
            // bottom label and top filter panel claim their edges first and the split container,
            // brought to front, fills what remains.
            _lblStatus = new Label { Dock = DockStyle.Bottom, Height = 22, TextAlign = ContentAlignment.MiddleLeft };
            p1.Controls.Add(_lblStatus);

            // The left panel, 780 pixels wide, holds the compressor grid; the property grid gets
            // the rest.
            SplitContainer sp = new SplitContainer { Dock = DockStyle.Fill, SplitterDistance = 780 };
            p1.Controls.Add(sp);
            sp.BringToFront();

            _gridComp = MakeGrid();
            sp.Panel1.Controls.Add(_gridComp);
            // Fires on every selection change, including when RefreshGrid swaps the DataSource, so
            // the property view follows the current row.
            _gridComp.SelectionChanged += (s, e) => ShowSelected();
            // Header double-clicks report RowIndex -1 and are ignored, so only a data row starts
            // an import.
            _gridComp.CellDoubleClick += (s, e) => { if (e.RowIndex >= 0) DoImport(); };

            _propGrid = new PropertyGrid
            {
                Dock = DockStyle.Fill, ToolbarVisible = false,
                HelpVisible = true, PropertySort = PropertySort.Categorized
            };
            sp.Panel2.Controls.Add(_propGrid);

            // ---- Tab 2 ----
            TabPage p2 = new TabPage("Gas Properties");
            _tabs.TabPages.Add(p2);
            // Read-only table of gas references, filled once by LoadGasRefs.
            _gridGas = MakeGrid();
            p2.Controls.Add(_gridGas);

            // ---- Tab 3 ----
            TabPage p3 = new TabPage("Centrifugal Performance");
            _tabs.TabPages.Add(p3);

            FlowLayoutPanel fp3 = new FlowLayoutPanel
            {
                Dock = DockStyle.Top, AutoSize = true, WrapContents = true,
                Padding = new Padding(4)
            };
            p3.Controls.Add(fp3);

            fp3.Controls.Add(new Label { Text = "Compressor:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _cboPC = new ComboBox { Width = 120, DropDownStyle = ComboBoxStyle.DropDownList };
            fp3.Controls.Add(_cboPC);

            fp3.Controls.Add(new Label { Text = "Frame:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _cboPF = new ComboBox { Width = 130, DropDownStyle = ComboBoxStyle.DropDownList };
            fp3.Controls.Add(_cboPF);

            fp3.Controls.Add(new Label { Text = "Gas:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _cboPGas = new ComboBox { Width = 115, DropDownStyle = ComboBoxStyle.DropDownList };
            fp3.Controls.Add(_cboPGas);

            fp3.Controls.Add(new Label { Text = "Q (Am³/h):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtPQ = new TextBox { Width = 60 };
            fp3.Controls.Add(_txtPQ);

            fp3.Controls.Add(new Label { Text = "N (rpm):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtPN = new TextBox { Width = 55 };
            fp3.Controls.Add(_txtPN);

            fp3.Controls.Add(new Label { Text = "Ps (bara):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtPPs = new TextBox { Width = 50, Text = "1.013" };
            fp3.Controls.Add(_txtPPs);

            fp3.Controls.Add(new Label { Text = "Ts (K):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtPTs = new TextBox { Width = 50, Text = "303" };
            fp3.Controls.Add(_txtPTs);

            Button btnEval = new Button
            {
                Text = "Evaluate", Width = 75, FlatStyle = FlatStyle.Flat,
                BackColor = Color.FromArgb(0, 120, 215), ForeColor = Color.White
            };
            btnEval.Click += (s, e) => DoEvalCentrifugal();
            fp3.Controls.Add(btnEval);

            Button btnMap = new Button { Text = "Show Map", Width = 78, FlatStyle = FlatStyle.Flat };
            btnMap.Click += (s, e) => DoShowMap();
            fp3.Controls.Add(btnMap);

            // When compressor dropdown changes, refresh frame list
            _cboPC.SelectedIndexChanged += (s, e) => PopPFrames();

            // Fill compressor dropdown with entries that have centrifugal frames
            foreach (var cpr in _catalog.GetAllCompressors().Where(c => c.CentrifugalFrames.Any()))
                _cboPC.Items.Add(cpr.Id);
            // Gas names here are matched back by name in DoEvalCentrifugal to fetch MW, k and Z.
            foreach (var gr in _catalog.GetGasReferences())
                _cboPGas.Items.Add(gr.Name);
            // The SelectedIndexChanged handler is already attached and _txtPN exists, so selecting
            // index 0 runs PopPFrames and fills the frame list and default speed for the first
            // compressor.
            if (_cboPC.Items.Count > 0) _cboPC.SelectedIndex = 0;
            if (_cboPGas.Items.Count > 0) _cboPGas.SelectedIndex = 0;

            _lblPerfResult = new Label
            {
                Dock = DockStyle.Top, Height = 26,
                ForeColor = Color.DarkGreen,
                Font = new Font(SystemFonts.MessageBoxFont, FontStyle.Bold)
            };
            p3.Controls.Add(_lblPerfResult);
            // Brought in front of the flow panel so it is docked after it and sits directly
            // beneath the inputs.
            _lblPerfResult.BringToFront();

            _gridPerf = MakeGrid();
            p3.Controls.Add(_gridPerf);
            _gridPerf.BringToFront(); // fills remaining space below result label

            // ---- Tab 4 ----
            TabPage p4 = new TabPage("Reciprocating Sizing");
            _tabs.TabPages.Add(p4);

            FlowLayoutPanel fp4 = new FlowLayoutPanel
            {
                Dock = DockStyle.Top, AutoSize = true, WrapContents = true,
                Padding = new Padding(4)
            };
            p4.Controls.Add(fp4);

            // This tab takes flow in Nm³/h, while the centrifugal and screw tabs take Am³/h.
            fp4.Controls.Add(new Label { Text = "Q (Nm³/h):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtRQ = new TextBox { Width = 60 };
            fp4.Controls.Add(_txtRQ);

            fp4.Controls.Add(new Label { Text = "Ps (bara):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtRPs = new TextBox { Width = 50 };
            fp4.Controls.Add(_txtRPs);

            fp4.Controls.Add(new Label { Text = "Pd (bara):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtRPd = new TextBox { Width = 50 };
            fp4.Controls.Add(_txtRPd);

            fp4.Controls.Add(new Label { Text = "Ts (K):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            // Defaults: 303 K suction, k = 1.3, Z = 1.0; Q, Ps, Pd and MW start empty and must be
            // typed.
            _txtRTs = new TextBox { Width = 50, Text = "303" };
            fp4.Controls.Add(_txtRTs);

            fp4.Controls.Add(new Label { Text = "MW:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtRMW = new TextBox { Width = 45 };
            fp4.Controls.Add(_txtRMW);

            fp4.Controls.Add(new Label { Text = "k:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtRk = new TextBox { Width = 40, Text = "1.3" };
            fp4.Controls.Add(_txtRk);

            fp4.Controls.Add(new Label { Text = "Z:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtRZ = new TextBox { Width = 40, Text = "1.0" };
            fp4.Controls.Add(_txtRZ);

            Button btnSizeR = new Button
            {
                Text = "Size Compressor", Width = 120, FlatStyle = FlatStyle.Flat,
                BackColor = Color.FromArgb(0, 120, 215), ForeColor = Color.White
            };
            btnSizeR.Click += (s, e) => DoSizeRecip();
            fp4.Controls.Add(btnSizeR);

            _lblRecipResult = new Label
            {
                Dock = DockStyle.Top, Height = 26,
                ForeColor = Color.DarkGreen,
                Font = new Font(SystemFonts.MessageBoxFont, FontStyle.Bold)
            };
            p4.Controls.Add(_lblRecipResult);
            _lblRecipResult.BringToFront();

            // Receives one row per stage after sizing.
            _gridRecip = MakeGrid();
            p4.Controls.Add(_gridRecip);
            _gridRecip.BringToFront(); // fills remaining space below result label

            // ---- Tab 5 ----
            TabPage p5 = new TabPage("Screw Compressor");
            _tabs.TabPages.Add(p5);

            FlowLayoutPanel fp5 = new FlowLayoutPanel
            {
                Dock = DockStyle.Top, AutoSize = true, WrapContents = true,
                Padding = new Padding(4)
            };
            p5.Controls.Add(fp5);

            fp5.Controls.Add(new Label { Text = "Compressor:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _cboSC = new ComboBox { Width = 120, DropDownStyle = ComboBoxStyle.DropDownList };
            fp5.Controls.Add(_cboSC);

            fp5.Controls.Add(new Label { Text = "Frame:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _cboSF = new ComboBox { Width = 130, DropDownStyle = ComboBoxStyle.DropDownList };
            fp5.Controls.Add(_cboSF);

            // Attached before the dropdown is filled, so the SelectedIndex assignment below runs
            // PopSFrames for the first compressor.
            _cboSC.SelectedIndexChanged += (s, e) => PopSFrames();
            foreach (var cpr in _catalog.GetAllCompressors().Where(c => c.ScrewFrames.Any()))
                _cboSC.Items.Add(cpr.Id);
            // Unlike PopPFrames, PopSFrames sets no default speed, so N must be typed.
            if (_cboSC.Items.Count > 0) _cboSC.SelectedIndex = 0;

            fp5.Controls.Add(new Label { Text = "Q (Am³/h):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtSQ = new TextBox { Width = 55 };
            fp5.Controls.Add(_txtSQ);

            fp5.Controls.Add(new Label { Text = "N (rpm):", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtSN = new TextBox { Width = 50 };
            fp5.Controls.Add(_txtSN);

            fp5.Controls.Add(new Label { Text = "Ps:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtSPs = new TextBox { Width = 45, Text = "1.013" };
            fp5.Controls.Add(_txtSPs);

            fp5.Controls.Add(new Label { Text = "Pd:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtSPd = new TextBox { Width = 45 };
            fp5.Controls.Add(_txtSPd);

            fp5.Controls.Add(new Label { Text = "Ts:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            _txtSTs = new TextBox { Width = 45, Text = "303" };
            fp5.Controls.Add(_txtSTs);

            fp5.Controls.Add(new Label { Text = "k:", AutoSize = true, Margin = new Padding(3,6,0,0) });
            // Screw tab default k = 1.4; there is no gas dropdown here, so k is always typed.
            _txtSk = new TextBox { Width = 35, Text = "1.4" };
            fp5.Controls.Add(_txtSk);

            Button btnEvalS = new Button
            {
                Text = "Evaluate", Width = 75, FlatStyle = FlatStyle.Flat,
                BackColor = Color.FromArgb(0, 120, 215), ForeColor = Color.White
            };
            btnEvalS.Click += (s, e) => DoEvalScrew();
            fp5.Controls.Add(btnEvalS);

            _lblScrewResult = new Label
            {
                Dock = DockStyle.Top, Height = 50,
                ForeColor = Color.DarkGreen,
                Font = new Font(SystemFonts.MessageBoxFont, FontStyle.Bold)
            };
            // Height 50 fits the two text lines that DoEvalScrew writes.
            p5.Controls.Add(_lblScrewResult);
            _lblScrewResult.BringToFront();

            // Passing false skips an immediate layout pass; layout happens when the form is shown.
            ResumeLayout(false);
        }

        /// <summary>
        /// Puts "(All)" at index 0 and every enum value after it, so any index above 0 maps to a
        /// real category or subtype.
        /// </summary>
        private void PopulateFilters()
        {
            _cboCategory.Items.Add("(All)");
            foreach (CompressorCategory c in Enum.GetValues(typeof(CompressorCategory))) _cboCategory.Items.Add(c);
            _cboCategory.SelectedIndex = 0;
            _cboSubtype.Items.Add("(All)");
            foreach (CompressorSubtype s in Enum.GetValues(typeof(CompressorSubtype))) _cboSubtype.Items.Add(s);
            _cboSubtype.SelectedIndex = 0;
        }

        /// <summary>
        /// Builds a fresh DataTable on each call and rebinds the grid, which replaces the rows and
        /// resets the selection. Frames sums the three frame lists, e.g. 2 centrifugal, 0
        /// reciprocating and 1 screw give 3. Speed Range is a text such as "3000–9000" built from
        /// SpeedMin and SpeedMax.
        /// </summary>
        private void RefreshGrid(System.Collections.Generic.IReadOnlyList<CompressorEntry> comps)
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("ID"); dt.Columns.Add("Category"); dt.Columns.Add("Subtype");
            dt.Columns.Add("API"); dt.Columns.Add("Description");
            dt.Columns.Add("Max Stages", typeof(int));
            dt.Columns.Add("Max Pd (bara)", typeof(double));
            dt.Columns.Add("Max kW", typeof(double));
            dt.Columns.Add("Frames", typeof(int));
            dt.Columns.Add("Speed Range");

            foreach (CompressorEntry c in comps)
            {
                int fr = c.CentrifugalFrames.Count + c.ReciprocatingFrames.Count + c.ScrewFrames.Count;
                dt.Rows.Add(c.Id, c.Category, c.Subtype, c.ApiStandard, c.Description,
                            c.MaxStages, c.MaxDischargePressureBara, c.MaxPowerKW, fr,
                            $"{c.SpeedMin}–{c.SpeedMax}");
            }
            _gridComp.DataSource = dt;
            _lblStatus.Text = $"{comps.Count} compressor(s)";
            // The font is reapplied after every rebind, with errors ignored.
            try { WELNOLIO.ExtensionMethods.FormExtensions.ChangeDefaultFont(this); } catch { }
        }

        /// <summary>
        /// One row per gas reference, loaded once in the constructor.
        /// </summary>
        private void LoadGasRefs()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("Name"); dt.Columns.Add("MW", typeof(double));
            dt.Columns.Add("k (Cp/Cv)", typeof(double)); dt.Columns.Add("Z ref", typeof(double));
            foreach (GasReference gr in _catalog.GetGasReferences())
                dt.Rows.Add(gr.Name, gr.MW, gr.k, gr.Zref);
            _gridGas.DataSource = dt;
        }

        /// <summary>
        /// Builds criteria only from inputs the user set; the rest stay at the defaults of
        /// CompressorFilterCriteria. The numbers are parsed with the current culture, unlike the
        /// calculation tabs. Example: "250" sets MinFlowAm3h to 250, while "abc" is skipped without
        /// a message.
        /// </summary>
        private void DoFilter()
        {
            CompressorFilterCriteria c = new CompressorFilterCriteria();
            if (_cboCategory.SelectedIndex > 0)
                c.Category = (CompressorCategory)_cboCategory.SelectedItem;
            if (_cboSubtype.SelectedIndex > 0)
                c.Subtype = (CompressorSubtype)_cboSubtype.SelectedItem;
            if (double.TryParse(_txtMinFlow.Text, out double mf)) c.MinFlowAm3h = mf;
            if (double.TryParse(_txtMaxPd.Text, out double mpd)) c.MaxDischargePressureBara = mpd;
            // An empty result is still bound, giving an empty grid and "0 compressor(s)".
            RefreshGrid(_catalog.FindCompressors(c));
        }

        private void DoClear()
        {
            // The chained assignment resets both filters to "(All)" before the full list is
            // reloaded.
            _cboCategory.SelectedIndex = _cboSubtype.SelectedIndex = 0;
            _txtMinFlow.Clear(); _txtMaxPd.Clear();
            RefreshGrid(_catalog.GetAllCompressors());
        }

        /// <summary>
        /// Returns quietly when no row is current or the ID cell is empty, as can happen while the
        /// grid is being rebound. A failed lookup is swallowed, so the property grid keeps its
        /// previous object.
        /// </summary>
        private void ShowSelected()
        {
            string id = _gridComp.CurrentRow?.Cells["ID"].Value?.ToString();
            if (id == null) return;
            try { _propGrid.SelectedObject = new CompressorPropertyAdapter(_catalog.GetCompressorById(id)); } catch { }
        }

        /// <summary>
        /// Uses the same current-row ID as ShowSelected; the using block disposes the dialog
        /// whichever way it closes.
        /// </summary>
        private void DoImport()
        {
            string id = _gridComp.CurrentRow?.Cells["ID"].Value?.ToString();
            if (id == null) { MessageBox.Show("Select a compressor first."); return; }
            using (var dlg = new CompressorImportDialog(_catalog.GetCompressorById(id), _catalog))
            {
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    CompressorImportRequested?.Invoke(this, dlg.GetImportArgs());
            }
        }

        /// <summary>
        /// Clears first so frames of the previous compressor do not linger, and returns with an
        /// empty list when nothing is selected. The speed is taken from the first frame, which
        /// matches the frame selected at index 0.
        /// </summary>
        private void PopPFrames()
        {
            _cboPF.Items.Clear();
            string id = _cboPC.SelectedItem?.ToString(); if (id == null) return;
            foreach (CentrifugalFrame f in _catalog.GetCompressorById(id).CentrifugalFrames)
                _cboPF.Items.Add(f.Frame);
            if (_cboPF.Items.Count > 0)
            {
                _cboPF.SelectedIndex = 0;
                // pre-fill default speed
                _txtPN.Text = _catalog.GetCompressorById(id)
                    .CentrifugalFrames[0].DesignSpeedRpm.ToString();
            }
        }

        /// <summary>
        /// Looks the frame and gas up again by their displayed names. A missing selection throws a
        /// NullReferenceException, a name with no match makes First throw, and bad number text
        /// makes Parse throw; each ends in the message box. MW, k and Z come from the chosen gas,
        /// not from text boxes.
        /// </summary>
        private void DoEvalCentrifugal()
        {
            try
            {
                var frame = _catalog.GetCompressorById(_cboPC.SelectedItem.ToString())
                    .CentrifugalFrames.First(f => f.Frame == _cboPF.SelectedItem.ToString());
                var gas = _catalog.GetGasReferences().First(g => g.Name == _cboPGas.SelectedItem.ToString());
                CentrifugalOperatingPoint op = _catalog.EvaluateCentrifugal(frame,
                    double.Parse(_txtPQ.Text, CultureInfo.InvariantCulture), double.Parse(_txtPN.Text, CultureInfo.InvariantCulture),
                    double.Parse(_txtPPs.Text, CultureInfo.InvariantCulture), double.Parse(_txtPTs.Text, CultureInfo.InvariantCulture),
                    gas.MW, gas.k, gas.Zref);
                // Efficiency is scaled for display, e.g. 0.823 becomes "82.3%"; flow, temperature,
                // power and surge margin are shown without decimals.
                _lblPerfResult.Text =
                    $"Q={op.InletFlowAm3h:F0} Am³/h  |  Hp={op.PolytropicHeadKJkg:F1} kJ/kg  |  " +
                    $"ηp={op.PolytropicEfficiency*100:F1}%  |  PR={op.PressureRatio:F2}  |  " +
                    $"Td={op.DischargeTemperatureK:F0} K  |  P={op.ShaftPowerKW:F0} kW  |  " +
                    $"Surge margin={op.SurgeMarginPercent:F0}%";
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); }
        }

        /// <summary>
        /// Lists every point of every speed line of the chosen frame; a speed fraction of 0.9 shows
        /// as 90 in "Speed %". Failures behave as in DoEvalCentrifugal.
        /// </summary>
        private void DoShowMap()
        {
            try
            {
                CentrifugalFrame frame = _catalog.GetCompressorById(_cboPC.SelectedItem.ToString())
                    .CentrifugalFrames.First(f => f.Frame == _cboPF.SelectedItem.ToString());
                DataTable dt = new DataTable();
                dt.Columns.Add("Speed %", typeof(double));
                dt.Columns.Add("φ (flow coeff)", typeof(double));
                dt.Columns.Add("ψ (head coeff)", typeof(double));
                dt.Columns.Add("ηp", typeof(double));
                dt.Columns.Add("Surge", typeof(bool));
                dt.Columns.Add("Stonewall", typeof(bool));
                foreach (SpeedLine sl in frame.Map.SpeedLines)
                    foreach (MapPoint pt in sl.Points)
                        dt.Rows.Add(sl.SpeedFraction * 100, pt.Phi, pt.Psi, pt.EtaP,
                                    pt.IsSurge, pt.IsStonewall);
                _gridPerf.DataSource = dt;
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); }
        }

        /// <summary>
        /// The seven inputs are parsed in the same order as the parameters they are passed to; any
        /// parse or sizing exception is shown and stops the update.
        /// </summary>
        private void DoSizeRecip()
        {
            try
            {
                RecipSizingResult res = _catalog.SizeReciprocating(
                    double.Parse(_txtRQ.Text, CultureInfo.InvariantCulture), double.Parse(_txtRPs.Text, CultureInfo.InvariantCulture),
                    double.Parse(_txtRPd.Text, CultureInfo.InvariantCulture), double.Parse(_txtRTs.Text, CultureInfo.InvariantCulture),
                    double.Parse(_txtRMW.Text, CultureInfo.InvariantCulture), double.Parse(_txtRk.Text, CultureInfo.InvariantCulture), double.Parse(_txtRZ.Text, CultureInfo.InvariantCulture));
                // The summary is written before the stage table is built, so the stage grid is
                // only replaced once the label has been set.
                _lblRecipResult.Text =
                    $"{res.NumberOfStages} stages  |  Total power = {res.TotalShaftPowerKW:F0} kW  |  " +
                    $"{res.MatchingFrames.Count} matching frame(s)";
                DataTable dt = new DataTable();
                dt.Columns.Add("Stage", typeof(int));
                dt.Columns.Add("Ps (bara)", typeof(double));
                dt.Columns.Add("Pd (bara)", typeof(double));
                dt.Columns.Add("PR", typeof(double));
                dt.Columns.Add("Ts (K)", typeof(double));
                dt.Columns.Add("Td (K)", typeof(double));
                dt.Columns.Add("Vol. Eff.", typeof(double));
                dt.Columns.Add("Bore (mm)", typeof(double));
                dt.Columns.Add("Power (kW)", typeof(double));
                // Values are rounded for display only: pressures and ratio to 2 places,
                // temperatures to 0, volumetric efficiency to 3, power to 1; the recommended bore
                // is shown as returned.
                foreach (RecipStageResult s in res.Stages)
                    dt.Rows.Add(s.StageNumber, Math.Round(s.SuctionPressureBara, 2),
                                Math.Round(s.DischargePressureBara, 2), Math.Round(s.PressureRatio, 2),
                                Math.Round(s.SuctionTemperatureK, 0), Math.Round(s.DischargeTemperatureK, 0),
                                Math.Round(s.VolumetricEfficiency, 3), s.RecommendedBoreMm,
                                Math.Round(s.StagePowerKW, 1));
                _gridRecip.DataSource = dt;
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); }
        }

        /// <summary>
        /// Rebuilds the frame list for the chosen screw compressor; when nothing is selected the
        /// list stays empty.
        /// </summary>
        private void PopSFrames()
        {
            _cboSF.Items.Clear();
            string id = _cboSC.SelectedItem?.ToString();
            if (id == null) return;
            foreach (ScrewFrame f in _catalog.GetCompressorById(id).ScrewFrames)
                _cboSF.Items.Add(f.Frame);
            if (_cboSF.Items.Count > 0) _cboSF.SelectedIndex = 0;
        }

        /// <summary>
        /// Evaluates the selected screw frame from six typed values; a missing selection or bad
        /// number text ends in the message box, and the result label keeps its previous text.
        /// </summary>
        private void DoEvalScrew()
        {
            try
            {
                var frame = _catalog.GetCompressorById(_cboSC.SelectedItem.ToString())
                    .ScrewFrames.First(f => f.Frame == _cboSF.SelectedItem.ToString());
                ScrewOperatingPoint op = _catalog.EvaluateScrew(frame,
                    double.Parse(_txtSQ.Text, CultureInfo.InvariantCulture), double.Parse(_txtSN.Text, CultureInfo.InvariantCulture),
                    double.Parse(_txtSPs.Text, CultureInfo.InvariantCulture), double.Parse(_txtSPd.Text, CultureInfo.InvariantCulture),
                    double.Parse(_txtSTs.Text, CultureInfo.InvariantCulture), double.Parse(_txtSk.Text, CultureInfo.InvariantCulture));
                // Efficiency is shown as a percentage, e.g. 0.78 becomes "78.0%", and the loss
                // figure goes on a second line.
                _lblScrewResult.Text =
                    $"PR={op.PressureRatio:F2}  |  ηs={op.IsentropicEfficiency*100:F1}%  |  " +
                    $"P={op.ShaftPowerKW:F1} kW  |  Td={op.DischargeTemperatureK:F0} K\n" +
                    $"Over/under-compression loss = {op.OverUnderCompressionLossPercent:F1}%";
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); }
        }

        /// <summary>
        /// Shared read-only grid setup; full-row selection with MultiSelect off keeps CurrentRow
        /// pointing at a single whole row.
        /// </summary>
        private static DataGridView MakeGrid() => new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
            RowHeadersVisible = false, MultiSelect = false
        };
    }
}
