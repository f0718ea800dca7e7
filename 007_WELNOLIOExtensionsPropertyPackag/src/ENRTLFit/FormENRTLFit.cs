/*
 * Windows Forms dialog that collects electrolyte measurements, the salt and ion setup and
 * parameter bounds, then fits eNRTL parameters and plots and saves the result. A baseline JSON
 * database is loaded at startup or on demand; it fills the salt list, and picking a salt pre-fills
 * the ions and α. On Run, BuildCore reads the controls into a FittingCoreENRTL on the UI thread. A
 * BackgroundWorker then runs that core, polling a volatile cancel flag and sending log lines back
 * through BeginInvoke. Completion stores the result with its core, logs the fitted values and
 * redraws both plots. OnSaveSidecar writes those values as a JSON sidecar file.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting.ENRTL;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.FittingData;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.ENRTLFit.Properties;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using OxyPlot.WindowsForms;
using ENRTLData;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.ENRTLFit
{
    /// <summary>
    /// Holds the controls and the fit state between runs: _baselineDb, _lastResult and _lastCore
    /// outlive a single fit, while each Run click replaces _worker.
    /// </summary>
    public class FormENRTLFit : Form
    {
        // --- UI fields ---
        private DataGridView _gridData;          // m, gamma, phi, ksp, weight
        private DataGridView _gridParams;        // name, initial, lo, hi, fit?
        private ComboBox _cboSalt;
        private TextBox _txtCation, _txtAnion;
        /// <summary>
        /// Ranges and decimal places come from the NUD calls in BuildUi; BuildCore casts the counts
        /// to int and the rest to double.
        /// </summary>
        private NumericUpDown _numNuPlus, _numNuMinus, _numZPlus, _numZMinus, _numT, _numAlpha, _numEps, _numRho;
        private TextBox _txtLog;
        private TextBox _txtDbPath, _txtSidecarPath;
        private Button _btnLoadBaseline, _btnRun, _btnCancel, _btnSave, _btnAutoParams;
        private ProgressBar _progress;
        private PlotView _plotGamma, _plotPhi;
        private Label _lblStatus;

        /// <summary>
        /// Stays null until a database loads; every reader checks for null, and GetPair failures
        /// are swallowed so an unknown salt falls back to the box values.
        /// </summary>
        private ENRTLDatabase _baselineDb;
        private BackgroundWorker _worker;
        /// <summary>
        /// Always set together with _lastCore in the completion handler, so the result's Parameters
        /// array lines up by index with _lastCore.Parameters.
        /// </summary>
        private FitResult _lastResult;
        private FittingCoreENRTL _lastCore;     // the core the last result was fitted with (its parameter list)
        /// <summary>
        /// Written on the UI thread by the Cancel button and read on the worker thread through the
        /// predicate passed to core.Run, hence volatile.
        /// </summary>
        private volatile bool _cancelRequested;

        public FormENRTLFit()
        {
            Text = "eNRTL Parameter Fitter";
            Width = 1250; Height = 820;
            StartPosition = FormStartPosition.CenterParent;
            Font = SystemFonts.MessageBoxFont;
            AutoScaleDimensions = new SizeF(96, 96);
            AutoScaleMode = AutoScaleMode.Dpi;
            Icon = Properties.Resources.Dumbbell;

            // BuildUi must come first, because TryAutoLoadDb writes into the path boxes and salt
            // combo and calls Log, which appends to _txtLog.
            BuildUi();
            TryAutoLoadDb();

            // Called last so every control created by BuildUi already exists.
            this.ChangeDefaultFont();
        }

        private void BuildUi()
        {
            // A 2×2 grid of equal halves: data top-left, system setup top-right, parameters
            // bottom-left, run controls and output bottom-right.
            var tl = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, RowCount = 2 };
            tl.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            tl.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            tl.RowStyles.Add(new RowStyle(SizeType.Percent, 50));
            tl.RowStyles.Add(new RowStyle(SizeType.Percent, 50));
            Controls.Add(tl);

            // --- left top: data points ---
            var gbData = new GroupBox { Text = "Experimental Data", Dock = DockStyle.Fill, Padding = new Padding(4) };
            var panData = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 1, RowCount = 2 };
            panData.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            panData.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            panData.RowStyles.Add(new RowStyle(SizeType.Percent, 100));

            var panTools = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoSize = true, FlowDirection = FlowDirection.LeftToRight, WrapContents = false };
            // Load sample menu — picks data + ions + T from the FittingSamples library
            var btnLoadSample = new Button { Text = "Load sample ▾", AutoSize = true, MinimumSize = new Size(0, 28) };
            var sampleMenu = new ContextMenuStrip();
            foreach (var s in FittingSamples.All)
            {
                // Each menu item's handler keeps its own sample, so clicking an item loads that
                // sample.
                var captured = s;
                sampleMenu.Items.Add(captured.Name, null, (ss, ee) => LoadSample(captured));
            }
            // Opens the sample menu directly under the button by offsetting it by the button's
            // height.
            btnLoadSample.Click += (s, e) => sampleMenu.Show(btnLoadSample, new Point(0, btnLoadSample.Height));

            var btnLoadCsv = new Button { Text = "Load CSV…", AutoSize = true, MinimumSize = new Size(0, 28) };
            btnLoadCsv.Click += (s, e) => OnLoadCsv();
            var btnClear = new Button { Text = "Clear", AutoSize = true, MinimumSize = new Size(0, 28) };
            // Clears the typed rows; the placeholder row for new entries stays because
            // AllowUserToAddRows is on.
            btnClear.Click += (s, e) => _gridData.Rows.Clear();
            panTools.Controls.Add(btnLoadSample);
            panTools.Controls.Add(btnLoadCsv);
            panTools.Controls.Add(btnClear);
            panData.Controls.Add(panTools, 0, 0);

            // With AllowUserToAddRows the last row is always an empty placeholder, which is why
            // the load messages log Rows.Count - 1 and BuildCore skips IsNewRow.
            _gridData = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = true, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
            // The column Names are the keys BuildCore uses in row.Cells[...], so renaming one
            // breaks the lookup.
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "m", HeaderText = "m (mol/kg)" });
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "gamma", HeaderText = "γ± exp" });
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "phi", HeaderText = "φ exp" });
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "ksp", HeaderText = "K_sp target" });
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "w", HeaderText = "weight" });
            panData.Controls.Add(_gridData, 0, 1);
            gbData.Controls.Add(panData);
            tl.Controls.Add(gbData, 0, 0);

            // --- right top: system setup ---
            var gbSys = new GroupBox { Text = "System Setup", Dock = DockStyle.Fill, Padding = new Padding(8) };
            var panSys = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 4, AutoSize = true };
            panSys.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            panSys.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            panSys.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            panSys.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            gbSys.Controls.Add(panSys);

            _txtDbPath = new TextBox { Dock = DockStyle.Fill, ReadOnly = true };
            _btnLoadBaseline = new Button { Text = "Load DB…", Dock = DockStyle.Fill, AutoSize = true };
            _btnLoadBaseline.Click += (s, e) => OnLoadBaseline();
            panSys.Controls.Add(L("Baseline DB:"), 0, 0); panSys.Controls.Add(_txtDbPath, 1, 0); panSys.SetColumnSpan(_txtDbPath, 2); panSys.Controls.Add(_btnLoadBaseline, 3, 0);

            // DropDown style lets the user type a name, but SelectedIndexChanged fires only on a
            // list pick, and BuildCore reads SelectedItem, so typed text seeds nothing from the
            // database.
            _cboSalt = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDown };
            _cboSalt.SelectedIndexChanged += (s, e) => PullSaltDefaults();
            _txtCation = new TextBox { Dock = DockStyle.Fill };
            _txtAnion = new TextBox { Dock = DockStyle.Fill };
            // Minimum and Maximum are set before Value; the ion counts and charges accept whole
            // numbers 1 to 10.
            _numNuPlus = NUD(1, 10, 1); _numNuMinus = NUD(1, 10, 1);
            _numZPlus = NUD(1, 10, 1); _numZMinus = NUD(1, 10, 1);
            // Temperature is limited to 200–500 and α to 0–1; a sample or database value outside a
            // range makes the Value setter throw.
            _numT = NUD(200, 500, 298.15m, 2); _numAlpha = NUD(0, 1, 0.2m, 3);
            _numEps = NUD(1, 200, 78.54m, 2);  _numRho = NUD(100, 2000, 997m, 1);

            // Starts at 1 because row 0 holds the database path.
            int r = 1;
            panSys.Controls.Add(L("Salt:"), 0, r); panSys.Controls.Add(_cboSalt, 1, r); panSys.SetColumnSpan(_cboSalt, 3); r++;
            panSys.Controls.Add(L("Cation:"), 0, r); panSys.Controls.Add(_txtCation, 1, r); panSys.Controls.Add(L("ν+:"), 2, r); panSys.Controls.Add(_numNuPlus, 3, r); r++;
            panSys.Controls.Add(L("Anion:"), 0, r); panSys.Controls.Add(_txtAnion, 1, r); panSys.Controls.Add(L("ν−:"), 2, r); panSys.Controls.Add(_numNuMinus, 3, r); r++;
            panSys.Controls.Add(L("z+:"), 0, r); panSys.Controls.Add(_numZPlus, 1, r); panSys.Controls.Add(L("z−:"), 2, r); panSys.Controls.Add(_numZMinus, 3, r); r++;
            panSys.Controls.Add(L(""), 0, r); panSys.Controls.Add(_numT, 1, r); panSys.Controls.Add(L("α:"), 2, r); panSys.Controls.Add(_numAlpha, 3, r); r++;
            panSys.Controls.Add(L("ε:"), 0, r); panSys.Controls.Add(_numEps, 1, r); panSys.Controls.Add(L("ρ (kg/m³):"), 2, r); panSys.Controls.Add(_numRho, 3, r); r++;

            _btnAutoParams = new Button { Text = "Populate parameter list (τwCa, τCaw)", Dock = DockStyle.Fill, AutoSize = true };
            _btnAutoParams.Click += (s, e) => PopulateParameterList();
            panSys.Controls.Add(_btnAutoParams, 0, r); panSys.SetColumnSpan(_btnAutoParams, 4);

            // One AutoSize style per used row, 0 through r inclusive, since the button sits in row
            // r.
            for (int i = 0; i <= r; i++) panSys.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            tl.Controls.Add(gbSys, 1, 0);

            // --- left bottom: parameters to fit ---
            var gbParams = new GroupBox { Text = "Parameters to Fit", Dock = DockStyle.Fill };
            _gridParams = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = true, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
            var colName = new DataGridViewComboBoxColumn { Name = "name", HeaderText = "parameter" };
            // These three names are the only choices; BuildCore falls back to "tau_wca" when a
            // checked row has no name.
            colName.Items.AddRange("tau_wca", "tau_caw", "alpha");
            _gridParams.Columns.Add(colName);
            _gridParams.Columns.Add(new DataGridViewTextBoxColumn { Name = "init", HeaderText = "initial" });
            _gridParams.Columns.Add(new DataGridViewTextBoxColumn { Name = "lo", HeaderText = "lower" });
            _gridParams.Columns.Add(new DataGridViewTextBoxColumn { Name = "hi", HeaderText = "upper" });
            _gridParams.Columns.Add(new DataGridViewCheckBoxColumn { Name = "fit", HeaderText = "fit?" });
            gbParams.Controls.Add(_gridParams);
            tl.Controls.Add(gbParams, 0, 1);

            // --- right bottom: controls, progress, plots, log ---
            var gbOut = new GroupBox { Text = "Fit / Output", Dock = DockStyle.Fill, Padding = new Padding(8) };
            var panOut = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 4, RowCount = 5 };
            // Four equal columns: the buttons and status label fill one each, and the plots span
            // two apiece.
            for (int i = 0; i < 4; i++) panOut.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 25));
            panOut.RowStyles.Add(new RowStyle(SizeType.AutoSize));     // buttons
            panOut.RowStyles.Add(new RowStyle(SizeType.AutoSize));     // progress
            panOut.RowStyles.Add(new RowStyle(SizeType.Percent, 50));  // plots
            panOut.RowStyles.Add(new RowStyle(SizeType.Percent, 50));  // log
            panOut.RowStyles.Add(new RowStyle(SizeType.AutoSize));     // sidecar path

            _btnRun = new Button { Text = "Run fit", Dock = DockStyle.Fill, AutoSize = true, MinimumSize = new Size(0, 32) };
            _btnRun.Click += (s, e) => OnRun();
            _btnCancel = new Button { Text = "Cancel", Dock = DockStyle.Fill, Enabled = false, AutoSize = true, MinimumSize = new Size(0, 32) };
            // Only raises the flag; the fit stops when core.Run next polls the predicate, and the
            // button state is reset in the completion handler.
            _btnCancel.Click += (s, e) => { _cancelRequested = true; };
            // Stays disabled until a fit finishes without error, so _lastResult and _lastCore are
            // set before it can be clicked.
            _btnSave = new Button { Text = "Save sidecar…", Dock = DockStyle.Fill, Enabled = false, AutoSize = true, MinimumSize = new Size(0, 32) };
            _btnSave.Click += (s, e) => OnSaveSidecar();
            _lblStatus = new Label { Text = "idle", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft, AutoEllipsis = true };
            panOut.Controls.Add(_btnRun, 0, 0);
            panOut.Controls.Add(_btnCancel, 1, 0);
            panOut.Controls.Add(_btnSave, 2, 0);
            panOut.Controls.Add(_lblStatus, 3, 0);

            _progress = new ProgressBar { Dock = DockStyle.Fill, Style = ProgressBarStyle.Continuous };
            panOut.Controls.Add(_progress, 0, 1);
            panOut.SetColumnSpan(_progress, 4);

            // Placeholder models with axes only; UpdatePlots replaces both after each fit.
            _plotGamma = new PlotView { Dock = DockStyle.Fill, Model = BuildPlot("γ± calc vs exp", "m (mol/kg)", "γ±") };
            _plotPhi = new PlotView { Dock = DockStyle.Fill, Model = BuildPlot("φ calc vs exp", "m (mol/kg)", "φ") };
            panOut.Controls.Add(_plotGamma, 0, 2); panOut.SetColumnSpan(_plotGamma, 2);
            panOut.Controls.Add(_plotPhi, 2, 2); panOut.SetColumnSpan(_plotPhi, 2);

            // Monospace so the padded names in ShowFinal line up in columns.
            _txtLog = new TextBox { Dock = DockStyle.Fill, Multiline = true, ScrollBars = ScrollBars.Vertical, Font = new Font(FontFamily.GenericMonospace, 8) };
            panOut.Controls.Add(_txtLog, 0, 3); panOut.SetColumnSpan(_txtLog, 4);

            _txtSidecarPath = new TextBox { Dock = DockStyle.Fill };
            panOut.Controls.Add(L("Sidecar:"), 0, 4); panOut.Controls.Add(_txtSidecarPath, 1, 4); panOut.SetColumnSpan(_txtSidecarPath, 3);

            gbOut.Controls.Add(panOut);
            tl.Controls.Add(gbOut, 1, 1);
        }

        /// <summary>
        /// Integer fields step by 1 and decimal fields by 0.1. The initializer sets Minimum and
        /// Maximum before Value, so NUD(200, 500, 298.15m, 2) works even though 298.15 exceeds the
        /// default maximum of 100.
        /// </summary>
        private NumericUpDown NUD(decimal min, decimal max, decimal val, int dec = 0) =>
            new NumericUpDown { Minimum = min, Maximum = max, Value = val, DecimalPlaces = dec, Increment = dec == 0 ? 1 : 0.1m, Dock = DockStyle.Fill };

        /// <summary>
        /// Left-anchored label with a deeper top margin, used for every caption in the setup and
        /// output panels.
        /// </summary>
        private static Label L(string text) => new Label { Text = text, AutoSize = true, TextAlign = ContentAlignment.MiddleLeft, Anchor = AnchorStyles.Left, Margin = new Padding(3, 7, 3, 3) };

        /// <summary>
        /// Returns a fresh model with a bottom and a left linear axis and no series.
        /// </summary>
        private static PlotModel BuildPlot(string title, string xl, string yl)
        {
            var pm = new PlotModel { Title = title };
            pm.Axes.Add(new LinearAxis { Position = AxisPosition.Bottom, Title = xl });
            pm.Axes.Add(new LinearAxis { Position = AxisPosition.Left, Title = yl });
            return pm;
        }

        // --- DB load ---
        private void TryAutoLoadDb()
        {
            // Checked in order next to the application's base directory; the first file that
            // exists is loaded.
            var candidates = new[] {
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "enrtl_parameters.json"),
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "extenders", "enrtl_parameters.json"),
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ppacks", "enrtl_parameters.json")
            };
            // If no candidate exists, nothing happens and _baselineDb stays null; the user can
            // still load one by hand.
            foreach (var p in candidates) if (File.Exists(p)) { LoadDbFrom(p); return; }
        }
        private void OnLoadBaseline()
        {
            using (var d = new OpenFileDialog { Filter = "JSON|*.json" })
            {
                // A cancelled dialog leaves the current database unchanged.
                if (d.ShowDialog() == DialogResult.OK) LoadDbFrom(d.FileName);
            }
        }
        /// <summary>
        /// Replaces the database, refills the salt list in sorted order and points the sidecar path
        /// at enrtl_parameters_user.json in the same folder. Any exception is shown in a message
        /// box instead of propagating.
        /// </summary>
        private void LoadDbFrom(string path)
        {
            try
            {
                _baselineDb = ENRTLDatabase.LoadFromFile(path);
                _txtDbPath.Text = path;
                _cboSalt.Items.Clear();
                foreach (var s in _baselineDb.AllSalts.OrderBy(s => s)) _cboSalt.Items.Add(s);
                // The count logged is the number of salts added to the combo.
                Log($"Loaded DB: {_cboSalt.Items.Count} water-electrolyte pairs");
                // Sidecar defaults next to baseline
                _txtSidecarPath.Text = Path.Combine(Path.GetDirectoryName(path) ?? "", "enrtl_parameters_user.json");
            }
            catch (Exception ex) { MessageBox.Show("Load failed: " + ex.Message); }
        }

        // --- Load a built-in sample (from FittingSamples library) ---
        /// <summary>One-click loader for built-in reference datasets — drops
        /// the data rows into the data grid and sets up the ion metadata
        /// and temperature so the user can hit "Run fit" immediately.</summary>
        private void LoadSample(FittingSample sample)
        {
            // Sets the ion names, counts, charges and temperature, then replaces the data grid. A
            // value outside a box's range throws before the grid is touched. The salt combo, α, ε,
            // ρ and parameter grid keep their current values.
            try
            {
                _txtCation.Text = sample.Cation;
                _txtAnion.Text = sample.Anion;
                // The sample's double values are cast to decimal; for example, a temperature of
                // 600 would throw because the box tops out at 500.
                _numNuPlus.Value = (decimal)sample.NuPlus;
                _numNuMinus.Value = (decimal)sample.NuMinus;
                _numZPlus.Value = (decimal)sample.ZPlus;
                _numZMinus.Value = (decimal)sample.ZMinus;
                _numT.Value = (decimal)sample.Temperature;
                PopulateDataGrid(FittingSamples.ParseCsv(sample.Csv));
                // Subtracts one for the placeholder row, so ten data rows log as 10 points.
                Log($"Loaded sample: {sample.Name} ({_gridData.Rows.Count - 1} points)");
            }
            catch (Exception ex) { MessageBox.Show("Sample load failed: " + ex.Message); }
        }

        // --- CSV load ---
        private void OnLoadCsv()
        {
            using (var d = new OpenFileDialog { Filter = "CSV|*.csv|All files|*.*" })
            {
                // Cancelling the dialog leaves the grid as it was.
                if (d.ShowDialog() != DialogResult.OK) return;
                try
                {
                    // A parse failure throws here, before PopulateDataGrid, so the existing rows
                    // survive a bad file.
                    var rows = FittingSamples.LoadFile(d.FileName);
                    PopulateDataGrid(rows);
                    Log($"Loaded CSV: {Path.GetFileName(d.FileName)} ({_gridData.Rows.Count - 1} points)");
                }
                catch (Exception ex) { MessageBox.Show("CSV load failed: " + ex.Message); }
            }
        }

        /// <summary>Common code path — replaces the data grid rows with the
        /// given rows. Missing values become empty cells so the fitter
        /// skips them via HasGamma/HasPhi/HasSolubility.</summary>
        private void PopulateDataGrid(List<FittingSampleRow> rows)
        {
            // Every row is written as invariant-culture text, so TryD parses it back the same way
            // on any locale; 0.5 becomes "0.5", never "0,5". Weight is always written, while
            // absent measurements become empty strings.
            _gridData.Rows.Clear();
            foreach (var row in rows)
            {
                _gridData.Rows.Add(
                    row.Molality.ToString(CultureInfo.InvariantCulture),
                    row.Gamma.HasValue ? row.Gamma.Value.ToString(CultureInfo.InvariantCulture) : "",
                    row.Phi.HasValue ? row.Phi.Value.ToString(CultureInfo.InvariantCulture) : "",
                    row.Ksp.HasValue ? row.Ksp.Value.ToString(CultureInfo.InvariantCulture) : "",
                    row.Weight.ToString(CultureInfo.InvariantCulture));
            }
        }

        /// <summary>When the user picks a salt from the dropdown, pre-fill the
        /// cation, anion and α from the baseline DB.</summary>
        private void PullSaltDefaults()
        {
            // Exits quietly when no database is loaded, nothing is selected, GetPair throws or
            // returns null; charges and stoichiometry are never changed here.
            if (_baselineDb == null || _cboSalt.SelectedItem == null) return;
            string key = _cboSalt.SelectedItem.ToString();
            WaterElectrolytePair p;
            try
            {
                p = _baselineDb.GetPair(key);
            }
            catch { return; }
            if (p == null) return;
            _txtCation.Text = p.Cation;
            _txtAnion.Text = p.Anion;
            // Setting α here makes it the value BuildCore and PopulateParameterList start from
            // unless the database overrides it again.
            _numAlpha.Value = (decimal)p.Alpha;
        }

        /// <summary>
        /// Rebuilds exactly three rows. Both τ rows are checked with bounds −50 to 50, and α is
        /// unchecked with bounds 0.01 to 0.5. τ values come from the selected salt's database
        /// entry, else 8.0 and −4.0. α starts from the box but the database value replaces it when
        /// found.
        /// </summary>
        private void PopulateParameterList()
        {
            _gridParams.Rows.Clear();
            // Null means "not found in the database", so the ?? fallbacks below apply.
            double? wca = null, caw = null;
            double alpha = (double)_numAlpha.Value;
            if (_baselineDb != null && _cboSalt.SelectedItem != null)
            {
                try
                {
                    var p = _baselineDb.GetPair(_cboSalt.SelectedItem.ToString());
                    if (p != null) { wca = p.TauWaterCa; caw = p.TauCaWater; alpha = p.Alpha; }
                }
                catch { }
            }
            // Values go in as doubles, so TryD reads them through its double branch without
            // parsing text.
            _gridParams.Rows.Add("tau_wca", (wca ?? 8.0), -50.0, 50.0, true);
            _gridParams.Rows.Add("tau_caw", (caw ?? -4.0), -50.0, 50.0, true);
            _gridParams.Rows.Add("alpha", alpha, 0.01, 0.5, false);
        }

        // --- Run ---
        private void OnRun()
        {
            try
            {
                // BuildCore reads every control here on the UI thread, so the worker never touches
                // a control.
                var core = BuildCore();
                if (core.Parameters.Count == 0) { MessageBox.Show("No parameters marked 'fit?'"); return; }
                if (core.Data.Count == 0) { MessageBox.Show("No data rows"); return; }

                // Cleared before each run; otherwise a Cancel from the previous run would stop
                // this one at once.
                _cancelRequested = false;
                _btnRun.Enabled = false; _btnCancel.Enabled = true; _btnSave.Enabled = false;
                _lblStatus.Text = "running…";
                // Marquee because the worker reports no progress.
                _progress.Style = ProgressBarStyle.Marquee;
                _txtLog.Clear();

                // A new worker per run; the handlers capture this run's core.
                _worker = new BackgroundWorker { WorkerReportsProgress = false };
                _worker.DoWork += (s, e) =>
                {
                    // Caps the optimizer at 3000 iterations for every run from this dialog.
                    var opts = new NelderMeadOptions { MaxIterations = 3000 };
                    // core.Run gets the options, a cancel check and a log callback; the callback
                    // is invoked on the worker thread, so each message is posted to the UI thread.
                    var res = core.Run(opts, () => _cancelRequested, msg =>
                    {
                        this.BeginInvoke(new Action(() => Log(msg)));
                    });
                    // Hands the result to RunWorkerCompleted, which the worker raises on the UI
                    // thread it was started from.
                    e.Result = res;
                };
                _worker.RunWorkerCompleted += (s, e) =>
                {
                    // Run and Cancel are reset first so an error still leaves the form usable;
                    // Save stays disabled after an error.
                    _btnRun.Enabled = true; _btnCancel.Enabled = false;
                    _progress.Style = ProgressBarStyle.Continuous;
                    if (e.Error != null) { Log("ERROR: " + e.Error.Message); _lblStatus.Text = "error"; return; }
                    // Storing the core alongside the result keeps the parameter names used at fit
                    // time, even if the grid is edited later.
                    _lastResult = (FitResult)e.Result; _lastCore = core;
                    _btnSave.Enabled = true;
                    // E4 shows χ² in scientific form with four decimals, for example 1.2345E-003.
                    _lblStatus.Text = $"done — χ² = {_lastResult.Chi2:E4} after {_lastResult.Iterations} iter";
                    Log(_lblStatus.Text);
                    ShowFinal(core, _lastResult);
                    UpdatePlots(core, _lastResult);
                };
                _worker.RunWorkerAsync();
            }
            catch (Exception ex) { MessageBox.Show("Run failed: " + ex.Message); }
        }

        /// <summary>
        /// Builds a new fitting core from the current controls. Database τ and α, when found,
        /// override the box values. Data rows need a parseable molality, and only checked parameter
        /// rows are added.
        /// </summary>
        private FittingCoreENRTL BuildCore()
        {
            var core = new FittingCoreENRTL
            {
                Temperature = (double)_numT.Value,
                Alpha = (double)_numAlpha.Value,
                DielectricConstant = (double)_numEps.Value,
                SolventDensity = (double)_numRho.Value,
                System = new SaltSystem
                {
                    SolventName = "H2O", SolventMolarMass = 0.018015,
                    CationName = _txtCation.Text, CationCharge = (double)_numZPlus.Value, NuPlus = (int)_numNuPlus.Value,
                    AnionName = _txtAnion.Text, AnionCharge = -(double)_numZMinus.Value, NuMinus = (int)_numNuMinus.Value
                }
            };
            // Seed baseline τ defaults from DB if available
            if (_baselineDb != null && _cboSalt.SelectedItem != null)
            {
                try
                {
                    var p = _baselineDb.GetPair(_cboSalt.SelectedItem.ToString());
                    if (p != null)
                    {
                        core.BaselineTauWCa = p.TauWaterCa;
                        core.BaselineTauCaW = p.TauCaWater;
                        // The database α replaces whatever the α box holds.
                        core.Alpha = p.Alpha;
                    }
                }
                catch { }
            }
            // Data
            foreach (DataGridViewRow row in _gridData.Rows)
            {
                // The placeholder row is skipped.
                if (row.IsNewRow) continue;
                // A row without a parseable molality is dropped entirely, even if it has other
                // values.
                if (!TryD(row.Cells["m"].Value, out var m)) continue;
                // Fully qualified because OxyPlot also defines DataPoint. A missing or unparseable
                // weight defaults to 1.0.
                var dp = new Fitting.ENRTL.DataPoint { Molality = m, Weight = TryD(row.Cells["w"].Value, out var w) ? w : 1.0 };
                // Each measurement is flagged only when its cell parses, so a row with only φ
                // contributes only to φ.
                if (TryD(row.Cells["gamma"].Value, out var g)) { dp.HasGamma = true; dp.GammaPm = g; }
                if (TryD(row.Cells["phi"].Value, out var f)) { dp.HasPhi = true; dp.Phi = f; }
                if (TryD(row.Cells["ksp"].Value, out var ksp)) { dp.HasSolubility = true; dp.Ksp = ksp; }
                core.Data.Add(dp);
            }
            // Parameters
            foreach (DataGridViewRow row in _gridParams.Rows)
            {
                if (row.IsNewRow) continue;
                // An untouched checkbox cell holds null, which the pattern treats as unchecked.
                bool fit = row.Cells["fit"].Value is bool b && b;
                if (!fit) continue;
                // Missing bounds become infinite and a missing initial value becomes 0.
                core.Parameters.Add(new FitParameter
                {
                    Name = row.Cells["name"].Value?.ToString() ?? "tau_wca",
                    Initial = TryD(row.Cells["init"].Value, out var ini) ? ini : 0,
                    Lower = TryD(row.Cells["lo"].Value, out var lo) ? lo : double.NegativeInfinity,
                    Upper = TryD(row.Cells["hi"].Value, out var hi) ? hi : double.PositiveInfinity
                });
            }
            // Parameters keep grid order, and result values are reported by the same index.
            return core;
        }

        /// <summary>
        /// Logs each name padded to ten characters beside its value to four decimals, for example "
        /// tau_wca    = 8.1234".
        /// </summary>
        private void ShowFinal(FittingCoreENRTL core, FitResult r)
        {
            Log("");
            Log("Final parameters:");
            for (int i = 0; i < core.Parameters.Count; i++)
                Log($"  {core.Parameters[i].Name,-10} = {r.Parameters[i]:F4}");
        }

        /// <summary>
        /// The result's Curve is read by the same index as core.Data, each entry being (m, γ± calc,
        /// φ calc). Every point feeds the calculated lines, but experimental markers appear only
        /// where HasGamma or HasPhi is set.
        /// </summary>
        private void UpdatePlots(FittingCoreENRTL core, FitResult r)
        {
            // γ± vs m
            var scatterG = new ScatterSeries { Title = "γ± exp", MarkerType = MarkerType.Circle };
            var lineG = new LineSeries { Title = "γ± calc" };
            var scatterP = new ScatterSeries { Title = "φ exp", MarkerType = MarkerType.Circle };
            var lineP = new LineSeries { Title = "φ calc" };
            for (int i = 0; i < core.Data.Count; i++)
            {
                var dp = core.Data[i];
                var (m, gCalc, pCalc) = r.Curve[i];
                if (dp.HasGamma) scatterG.Points.Add(new ScatterPoint(dp.Molality, dp.GammaPm));
                lineG.Points.Add(new OxyPlot.DataPoint(m, gCalc));
                if (dp.HasPhi) scatterP.Points.Add(new ScatterPoint(dp.Molality, dp.Phi));
                lineP.Points.Add(new OxyPlot.DataPoint(m, pCalc));
            }
            // A fresh model per fit, so series from earlier runs do not pile up.
            _plotGamma.Model = BuildPlot("γ± calc vs exp", "m (mol/kg)", "γ±");
            _plotGamma.Model.Series.Add(lineG); _plotGamma.Model.Series.Add(scatterG);
            // Passing true makes OxyPlot refresh its data before redrawing.
            _plotGamma.InvalidatePlot(true);

            _plotPhi.Model = BuildPlot("φ calc vs exp", "m (mol/kg)", "φ");
            _plotPhi.Model.Series.Add(lineP); _plotPhi.Model.Series.Add(scatterP);
            _plotPhi.InvalidatePlot(true);
        }

        /// <summary>
        /// Writes {"_metadata": {...}, "fitted_parameters": {name: value}} with only the fitted
        /// parameters. Temperature comes from the fitted core, while salt, cation and anion are
        /// read from the controls at save time.
        /// </summary>
        private void OnSaveSidecar()
        {
            // Guards against a save before any successful fit.
            if (_lastResult == null) return;
            var core = _lastCore;
            var meta = new JObject
            {
                ["generated_by"] = "ENRTLFit",
                ["temperature_K"] = core.Temperature,
                ["chi2"] = _lastResult.Chi2,
                ["iterations"] = _lastResult.Iterations,
                ["timestamp"] = DateTime.UtcNow.ToString("o"),
                ["salt"] = _cboSalt.Text,
                ["cation"] = _txtCation.Text,
                ["anion"] = _txtAnion.Text
            };
            // Collect the fitted values by parameter name
            var fit = new JObject();
            for (int i = 0; i < core.Parameters.Count; i++)
                fit[core.Parameters[i].Name] = _lastResult.Parameters[i];
            // The two top-level keys are the sidecar's whole structure.
            var top = new JObject { ["_metadata"] = meta, ["fitted_parameters"] = fit };
            string path = _txtSidecarPath.Text;
            // A blank path asks for a file name and stores it back in the box for later saves.
            if (string.IsNullOrWhiteSpace(path))
            {
                using (var d = new SaveFileDialog { Filter = "JSON|*.json", FileName = "enrtl_parameters_user.json" })
                {
                    // Cancelling the dialog aborts the save and writes nothing.
                    if (d.ShowDialog() != DialogResult.OK) return;
                    path = d.FileName;
                    _txtSidecarPath.Text = path;
                }
            }
            try
            {
                // Replaces any existing file at the path with the indented JSON.
                File.WriteAllText(path, top.ToString(Formatting.Indented));
                Log("Saved sidecar: " + path);
            }
            catch (Exception ex) { MessageBox.Show("Save failed: " + ex.Message); }
        }

        /// <summary>
        /// Returns false for null, empty or unparseable input, with d left at 0. A boxed double is
        /// taken as is, and other values are parsed as invariant floats, so "1e-3" parses but "1,5"
        /// does not.
        /// </summary>
        private static bool TryD(object v, out double d)
        {
            d = 0;
            if (v == null) return false;
            if (v is double dv) { d = dv; return true; }
            return double.TryParse(v.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out d);
        }

        /// <summary>
        /// Can be called from any thread: off the UI thread it reposts itself through BeginInvoke
        /// and returns at once.
        /// </summary>
        private void Log(string msg)
        {
            if (this.InvokeRequired) { this.BeginInvoke(new Action(() => Log(msg))); return; }
            _txtLog.AppendText(msg + Environment.NewLine);
        }
    }
}
