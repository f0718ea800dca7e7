/*
 * Fits extended UNIQUAC interaction parameters for one salt in water to experimental γ±, φ and
 * K_sp data, then writes the fitted values to a JSON sidecar file. A baseline database, loaded
 * automatically or through a dialog, fills the cation and anion lists, supplies species r, q and
 * charge defaults, and seeds the parameter grid. OnRun snapshots every grid and input into a
 * FittingCoreExUNIQUAC and runs it on a BackgroundWorker. A volatile cancel flag is polled through
 * a delegate, and log messages are posted back to the UI thread. On completion the result and the
 * core that produced it are stored together, and OnSaveSidecar needs both.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Globalization;
using Newtonsoft.Json.Linq;
using OxyPlot;
using OxyPlot.Series;
using OxyPlot.Axes;
using OxyPlot.WindowsForms;
using ExUNIQUACData;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting.ExUNIQUAC;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.FittingData;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.ExUNIQUACFit
{
    /// <summary>
    /// Window split into four quadrants: data grid, salt setup, parameter grid, and run controls
    /// with plots and log.
    /// </summary>
    public class FormExUNIQUACFit : Form
    {
        // UI members
        private DataGridView _gridData;
        private DataGridView _gridParams;
        private ComboBox _cboCation, _cboAnion;
        /// <summary>
        /// ν and z are entered as positive whole numbers from 1 to 10; BuildCore negates the anion
        /// charge itself.
        /// </summary>
        private NumericUpDown _numNuPlus, _numNuMinus, _numZPlus, _numZMinus, _numRc, _numQc, _numRa, _numQa, _numT, _numP;
        private TextBox _txtLog;
        private TextBox _txtDbPath, _txtSidecarPath;
        private Button _btnLoadBaseline;
        private Button _btnRun, _btnCancel, _btnSave;
        private Button _btnAutoParams;
        private ProgressBar _progress;
        private PlotView _plotGamma, _plotPhi;
        private Label _lblStatus;

        /// <summary>
        /// Stays null until a database loads. PullSpeciesDefaults and PopulateParameterList return
        /// early while it is null, and BuildCore then adds no baseline interactions.
        /// </summary>
        private ExUNIQUACDatabase _baselineDb;
        /// <summary>
        /// A new worker is created for every run.
        /// </summary>
        private BackgroundWorker _worker;
        /// <summary>
        /// Its Parameters array is indexed by position in _lastCore.Parameters, so the two fields
        /// are only meaningful as a pair.
        /// </summary>
        private FitResult _lastResult;
        private FittingCoreExUNIQUAC _lastCore;     // the core the last result was fitted with (its parameter list)
        /// <summary>
        /// Written by the Cancel button on the UI thread and read on the worker thread through the
        /// cancel delegate passed to core.Run.
        /// </summary>
        private volatile bool _cancelRequested;

        /// <summary>
        /// BuildUi must run before TryAutoLoadDb, because LoadDbFrom writes into the combos and
        /// text boxes that BuildUi creates; ChangeDefaultFont is called once those controls exist.
        /// </summary>
        public FormExUNIQUACFit()
        {
            this.Text = "Extended UNIQUAC — Parameter Fit";
            this.Width = 1250;
            this.Height = 820;
            this.Font = SystemFonts.MessageBoxFont;
            this.AutoScaleDimensions = new SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.Icon = Properties.Resources.Dumbbell2;
            BuildUi();
            TryAutoLoadDb();
            this.ChangeDefaultFont();
        }

        /// <summary>
        /// Lays out a 2×2 table with equal quadrants: data top-left, setup top-right, parameters
        /// bottom-left, fit output bottom-right.
        /// </summary>
        private void BuildUi()
        {
            var tl = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, RowCount = 2 };
            tl.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            tl.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            tl.RowStyles.Add(new RowStyle(SizeType.Percent, 50));
            tl.RowStyles.Add(new RowStyle(SizeType.Percent, 50));
            this.Controls.Add(tl);

            // --- quadrant 1: Experimental data ---
            var gbData = new GroupBox { Text = "Experimental Data", Dock = DockStyle.Fill, Padding = new Padding(4) };
            var dataLayout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 1, RowCount = 2 };
            dataLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            dataLayout.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            dataLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100));

            var dataRow = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoSize = true, FlowDirection = FlowDirection.LeftToRight, WrapContents = false };
            var btnLoadSample = new Button { Text = "Load sample ▾", AutoSize = true, MinimumSize = new Size(0, 28) };
            var sampleMenu = new ContextMenuStrip();
            foreach (var sample in FittingSamples.All)
            {
                // Each menu item's handler loads the sample it was created for.
                var captured = sample;
                sampleMenu.Items.Add(captured.Name, null, (ss, ee) => LoadSample(captured));
            }
            // Opens the sample menu directly below the button, offset by the button's height.
            btnLoadSample.Click += (s, e) => sampleMenu.Show(btnLoadSample, new Point(0, btnLoadSample.Height));
            var btnLoadCsv = new Button { Text = "Load CSV…", AutoSize = true, MinimumSize = new Size(0, 28) };
            btnLoadCsv.Click += (s, e) => OnLoadCsv();
            var btnClear = new Button { Text = "Clear", AutoSize = true, MinimumSize = new Size(0, 28) };
            // Removes every data row; the placeholder new-row stays because AllowUserToAddRows is
            // on.
            btnClear.Click += (s, e) => _gridData.Rows.Clear();
            dataRow.Controls.Add(btnLoadSample);
            dataRow.Controls.Add(btnLoadCsv);
            dataRow.Controls.Add(btnClear);
            dataLayout.Controls.Add(dataRow, 0, 0);

            // Cells hold text that BuildCore reads by column Name through TryD with the invariant
            // culture. For example "0,5" does not parse, so a row whose m is written with a
            // decimal comma is skipped.
            _gridData = new DataGridView
            {
                Dock = DockStyle.Fill,
                AllowUserToAddRows = true,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            };
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "m", HeaderText = "m (mol/kg)" });
            // Blank γ±, φ or K_sp cells mean that quantity is not used for the point; a blank
            // weight means 1.0.
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "gamma", HeaderText = "γ± exp" });
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "phi", HeaderText = "φ exp" });
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "ksp", HeaderText = "K_sp target" });
            _gridData.Columns.Add(new DataGridViewTextBoxColumn { Name = "w", HeaderText = "weight" });
            dataLayout.Controls.Add(_gridData, 0, 1);
            gbData.Controls.Add(dataLayout);
            tl.Controls.Add(gbData, 0, 0);

            // --- quadrant 2: System setup ---
            var gbSetup = new GroupBox { Text = "System Setup", Dock = DockStyle.Fill, Padding = new Padding(8) };
            var setup = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 4, AutoSize = true };
            setup.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            setup.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            setup.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            setup.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            gbSetup.Controls.Add(setup);

            _txtDbPath = new TextBox { Dock = DockStyle.Fill, ReadOnly = true };
            _btnLoadBaseline = new Button { Text = "Load DB…", Dock = DockStyle.Fill, AutoSize = true };
            _btnLoadBaseline.Click += (s, e) => OnLoadBaseline();
            setup.Controls.Add(L("Baseline DB:"), 0, 0);
            setup.Controls.Add(_txtDbPath, 1, 0);
            setup.SetColumnSpan(_txtDbPath, 2);
            setup.Controls.Add(_btnLoadBaseline, 3, 0);

            _cboCation = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDown };
            _cboAnion = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDown };
            // Fires when an item is picked from the list, copying that species' r, q and |charge|
            // from the database into the matching controls.
            _cboCation.SelectedIndexChanged += (s, e) => PullSpeciesDefaults(_cboCation, _numRc, _numQc, _numZPlus);
            _cboAnion.SelectedIndexChanged += (s, e) => PullSpeciesDefaults(_cboAnion, _numRa, _numQa, _numZMinus);
            // NUD(min, max, initial, decimals); ν and z are integer counts from 1 to 10.
            _numNuPlus = NUD(1, 10, 1); _numNuMinus = NUD(1, 10, 1);
            _numZPlus = NUD(1, 10, 1); _numZMinus = NUD(1, 10, 1);
            _numRc = NUD(0, 50, 1, 4); _numQc = NUD(0, 50, 1, 4);
            _numRa = NUD(0, 50, 1, 4); _numQa = NUD(0, 50, 1, 4);
            // Temperature in K, from 200 to 500, defaulting to 298.15 with two decimals.
            _numT = NUD(200, 500, 298.15m, 2);
            _numP = NUD(0, 1e9m, 101325);

            // Running row index for the setup table; row 0 already holds the database path.
            int sr = 1;
            setup.Controls.Add(L("Cation:"), 0, sr); setup.Controls.Add(_cboCation, 1, sr);
            setup.Controls.Add(L("ν+:"), 2, sr); setup.Controls.Add(_numNuPlus, 3, sr); sr++;
            setup.Controls.Add(L("r+:"), 0, sr); setup.Controls.Add(_numRc, 1, sr);
            setup.Controls.Add(L("q+:"), 2, sr); setup.Controls.Add(_numQc, 3, sr); sr++;
            setup.Controls.Add(L("z+:"), 0, sr); setup.Controls.Add(_numZPlus, 1, sr); sr++;

            setup.Controls.Add(L("Anion:"), 0, sr); setup.Controls.Add(_cboAnion, 1, sr);
            setup.Controls.Add(L("ν−:"), 2, sr); setup.Controls.Add(_numNuMinus, 3, sr); sr++;
            setup.Controls.Add(L("r−:"), 0, sr); setup.Controls.Add(_numRa, 1, sr);
            setup.Controls.Add(L("q−:"), 2, sr); setup.Controls.Add(_numQa, 3, sr); sr++;
            setup.Controls.Add(L("z−:"), 0, sr); setup.Controls.Add(_numZMinus, 1, sr); sr++;

            setup.Controls.Add(L(""), 0, sr);
            setup.Controls.Add(_numT, 1, sr);
            setup.Controls.Add(L("P (Pa):"), 2, sr);
            setup.Controls.Add(_numP, 3, sr); sr++;

            _btnAutoParams = new Button { Text = "Populate parameter list from selected salt", Dock = DockStyle.Fill, AutoSize = true };
            _btnAutoParams.Click += (s, e) => PopulateParameterList();
            setup.Controls.Add(_btnAutoParams, 0, sr);
            setup.SetColumnSpan(_btnAutoParams, 4);
            // Adds one AutoSize row style per used row, 0 through sr inclusive, so the final
            // button row is covered too.
            for (int i = 0; i <= sr; i++) setup.RowStyles.Add(new RowStyle(SizeType.AutoSize));

            tl.Controls.Add(gbSetup, 1, 0);

            // --- quadrant 3: Parameters ---
            var gbParams = new GroupBox { Text = "Parameters to Fit", Dock = DockStyle.Fill };
            _gridParams = new DataGridView
            {
                Dock = DockStyle.Fill,
                AllowUserToAddRows = true,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            };
            _gridParams.Columns.Add(new DataGridViewTextBoxColumn { Name = "i", HeaderText = "Species i" });
            _gridParams.Columns.Add(new DataGridViewTextBoxColumn { Name = "j", HeaderText = "Species j" });
            // Kind is limited to "u0" and "uT"; BuildCore treats a missing value as u0 and any
            // other text as uT.
            var kindCol = new DataGridViewComboBoxColumn { Name = "kind", HeaderText = "kind" };
            kindCol.Items.AddRange(new object[] { "u0", "uT" });
            _gridParams.Columns.Add(kindCol);
            _gridParams.Columns.Add(new DataGridViewTextBoxColumn { Name = "init", HeaderText = "initial" });
            _gridParams.Columns.Add(new DataGridViewTextBoxColumn { Name = "lo", HeaderText = "lower" });
            _gridParams.Columns.Add(new DataGridViewTextBoxColumn { Name = "hi", HeaderText = "upper" });
            _gridParams.Columns.Add(new DataGridViewCheckBoxColumn { Name = "fit", HeaderText = "fit?" });
            gbParams.Controls.Add(_gridParams);
            tl.Controls.Add(gbParams, 0, 1);

            // --- quadrant 4: Fit & Results (includes plots and log) ---
            var gbFit = new GroupBox { Text = "Fit / Output", Dock = DockStyle.Fill, Padding = new Padding(8) };
            // Rows hold, in order: buttons, progress bar, the two plots, the log, and the sidecar
            // path.
            var fit = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 4, RowCount = 5 };
            for (int col = 0; col < 4; col++) fit.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 25));
            fit.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            fit.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            fit.RowStyles.Add(new RowStyle(SizeType.Percent, 50));
            fit.RowStyles.Add(new RowStyle(SizeType.Percent, 50));
            fit.RowStyles.Add(new RowStyle(SizeType.AutoSize));

            _btnRun = new Button { Text = "Run fit", Dock = DockStyle.Fill, AutoSize = true, MinimumSize = new Size(0, 32) };
            _btnRun.Click += (s, e) => OnRun();
            _btnCancel = new Button { Text = "Cancel", Dock = DockStyle.Fill, Enabled = false, AutoSize = true, MinimumSize = new Size(0, 32) };
            // Cancel only raises the flag; the fit stops when core.Run next polls the cancel
            // delegate.
            _btnCancel.Click += (s, e) => _cancelRequested = true;
            _btnSave = new Button { Text = "Save sidecar…", Dock = DockStyle.Fill, Enabled = false, AutoSize = true, MinimumSize = new Size(0, 32) };
            _btnSave.Click += (s, e) => OnSaveSidecar();
            _lblStatus = new Label { Text = "idle", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft, AutoEllipsis = true };
            fit.Controls.Add(_btnRun, 0, 0);
            fit.Controls.Add(_btnCancel, 1, 0);
            fit.Controls.Add(_btnSave, 2, 0);
            fit.Controls.Add(_lblStatus, 3, 0);

            _progress = new ProgressBar { Dock = DockStyle.Fill, Style = ProgressBarStyle.Continuous, Minimum = 0, Maximum = 100 };
            fit.Controls.Add(_progress, 0, 1);
            fit.SetColumnSpan(_progress, 4);

            _plotGamma = new PlotView { Dock = DockStyle.Fill, Model = BuildPlot("γ± calc vs exp", "m (mol/kg)", "γ±") };
            _plotPhi = new PlotView { Dock = DockStyle.Fill, Model = BuildPlot("φ calc vs exp", "m (mol/kg)", "φ") };
            fit.Controls.Add(_plotGamma, 0, 2);
            fit.SetColumnSpan(_plotGamma, 2);
            fit.Controls.Add(_plotPhi, 2, 2);
            fit.SetColumnSpan(_plotPhi, 2);

            _txtLog = new TextBox { Dock = DockStyle.Fill, Multiline = true, ScrollBars = ScrollBars.Vertical, Font = new Font(FontFamily.GenericMonospace, 8) };
            fit.Controls.Add(_txtLog, 0, 3);
            fit.SetColumnSpan(_txtLog, 4);

            // Filled in by LoadDbFrom; left blank, it makes OnSaveSidecar ask for a file.
            _txtSidecarPath = new TextBox { Dock = DockStyle.Fill, Text = "" };
            fit.Controls.Add(L("Sidecar:"), 0, 4);
            fit.Controls.Add(_txtSidecarPath, 1, 4);
            fit.SetColumnSpan(_txtSidecarPath, 3);

            gbFit.Controls.Add(fit);
            tl.Controls.Add(gbFit, 1, 1);
        }

        /// <summary>
        /// Minimum and Maximum are set before Value in the initializer. Otherwise the default
        /// maximum of 100 would reject initial values such as 298.15 or 101325 with an
        /// ArgumentOutOfRangeException. The step is 1 for integer fields and 0.1 when decimals are
        /// shown.
        /// </summary>
        private NumericUpDown NUD(decimal min, decimal max, decimal val, int dec = 0)
            => new NumericUpDown
            {
                Minimum = min,
                Maximum = max,
                Value = val,
                DecimalPlaces = dec,
                Increment = dec == 0 ? 1 : 0.1m,
                Dock = DockStyle.Fill
            };

        /// <summary>
        /// The top margin of 7 lowers the label text so it sits level with the input control beside
        /// it.
        /// </summary>
        private static Label L(string text)
            => new Label
            {
                Text = text,
                AutoSize = true,
                TextAlign = ContentAlignment.MiddleLeft,
                Anchor = AnchorStyles.Left,
                Margin = new Padding(3, 7, 3, 3)
            };

        /// <summary>
        /// Creates an empty model with linear bottom and left axes; UpdatePlots calls it again to
        /// discard earlier series.
        /// </summary>
        private static PlotModel BuildPlot(string title, string xlabel, string ylabel)
        {
            var pm = new PlotModel { Title = title };
            pm.Axes.Add(new LinearAxis { Position = AxisPosition.Bottom, Title = xlabel });
            pm.Axes.Add(new LinearAxis { Position = AxisPosition.Left, Title = ylabel });
            return pm;
        }

        // =========================================================
        // baseline DB load
        // =========================================================
        private void TryAutoLoadDb()
        {
            // Tried in order, and the first file that exists is loaded. If none exists, nothing
            // happens and no message is shown.
            string[] candidates = new[]
            {
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ExtendedUNIQUAC_Parameters.json"),
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "extenders", "ExtendedUNIQUAC_Parameters.json"),
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ppacks", "ExtendedUNIQUAC_Parameters.json")
            };
            foreach (var c in candidates)
                if (File.Exists(c)) { LoadDbFrom(c); break; }
        }

        private void OnLoadBaseline()
        {
            // Cancelling the dialog leaves the current database and inputs untouched.
            using (var dlg = new OpenFileDialog { Filter = "JSON|*.json" })
                if (dlg.ShowDialog() == DialogResult.OK) LoadDbFrom(dlg.FileName);
        }

        /// <summary>
        /// If LoadFromFile throws, the previous database, lists and paths are kept and only a
        /// message box reports the error.
        /// </summary>
        private void LoadDbFrom(string path)
        {
            try
            {
                _baselineDb = ExUNIQUACJsonHelper.LoadFromFile(path);
                _txtDbPath.Text = path;

                _cboCation.Items.Clear();
                _cboAnion.Items.Clear();
                // Only species of type "ion" go into the lists, sorted by formula: positive charge
                // as cations, negative as anions. Neutral species and zero-charge entries are left
                // out.
                foreach (var s in _baselineDb.Species.OrderBy(x => x.Formula))
                {
                    if (s.Type == "ion" && s.Charge > 0) _cboCation.Items.Add(s.Formula);
                    else if (s.Type == "ion" && s.Charge < 0) _cboAnion.Items.Add(s.Formula);
                }

                Log($"Loaded DB: {_baselineDb.Species.Count} species, {_baselineDb.Interactions.Count} pairs");

                // default sidecar = same dir + "_user.json"
                var dir = Path.GetDirectoryName(path);
                // Replaces any sidecar path typed earlier. For example,
                // …\data\ExtendedUNIQUAC_Parameters.json gives
                // …\data\ExtendedUNIQUAC_Parameters_user.json. GetDirectoryName returns null for a
                // root path, and the ?? then yields a bare file name.
                _txtSidecarPath.Text = Path.Combine(dir ?? "", "ExtendedUNIQUAC_Parameters_user.json");
            }
            catch (Exception ex) { MessageBox.Show("Load failed: " + ex.Message); }
        }

        /// <summary>
        /// R and Q are clamped into the control's range before assignment, because NumericUpDown
        /// throws on out-of-range values; for example an R of 60 becomes 50. A missing R or Q keeps
        /// the previous value.
        /// </summary>
        private void PullSpeciesDefaults(ComboBox cbo, NumericUpDown r, NumericUpDown q, NumericUpDown z)
        {
            if (_baselineDb == null || cbo.SelectedItem == null) return;
            string formula = cbo.SelectedItem.ToString();
            var ent = _baselineDb.Species.FirstOrDefault(s => s.Formula == formula);
            if (ent == null) return;
            if (ent.R.HasValue) r.Value = (decimal)Math.Max((double)r.Minimum, Math.Min((double)r.Maximum, ent.R.Value));
            if (ent.Q.HasValue) q.Value = (decimal)Math.Max((double)q.Minimum, Math.Min((double)q.Maximum, ent.Q.Value));
            z.Value = (decimal)Math.Abs(ent.Charge);
        }

        /// <summary>
        /// Uses the combo Text, so typed names that are not in the list also work. Existing rows
        /// are replaced by two rows for each of three pairs.
        /// </summary>
        private void PopulateParameterList()
        {
            if (_baselineDb == null) { MessageBox.Show("Load baseline DB first."); return; }
            string cat = _cboCation.Text;
            string an = _cboAnion.Text;
            if (string.IsNullOrWhiteSpace(cat) || string.IsNullOrWhiteSpace(an)) return;

            _gridParams.Rows.Clear();
            // Water–cation, water–anion and cation–anion, giving six grid rows in all.
            var pairs = new[] { ("H2O", cat), ("H2O", an), (cat, an) };
            foreach (var (i, j) in pairs)
            {
                // Database pairs are matched in either order, so an entry stored as (anion, H2O)
                // still seeds the (H2O, anion) rows.
                var existing = _baselineDb.Interactions.FirstOrDefault(x =>
                    (x.Species1 == i && x.Species2 == j) ||
                    (x.Species1 == j && x.Species2 == i));
                // A pair absent from the database, or a missing value, starts at 0.
                double u0 = existing?.U0 ?? 0;
                double ut = existing?.UT ?? 0;
                // u0 is marked for fitting within ±5000; uT is listed within ±50 but left
                // unchecked, so only u0 is fitted unless the user ticks uT.
                _gridParams.Rows.Add(i, j, "u0", u0, -5000d, 5000d, true);
                _gridParams.Rows.Add(i, j, "uT", ut, -50d, 50d, false);
            }
        }

        // =========================================================
        // fit
        // =========================================================
        private void OnRun()
        {
            try
            {
                // Every control is read here on the UI thread, so the worker only touches this
                // snapshot and never the controls.
                var core = BuildCore();
                // Only rows with fit? ticked become parameters, so this is zero when none are
                // ticked.
                if (core.Parameters.Count == 0) { MessageBox.Show("No parameters marked 'fit?'"); return; }
                if (core.Data.Count == 0) { MessageBox.Show("No experimental data rows"); return; }

                _cancelRequested = false;
                // Save stays disabled until a run completes without error.
                _btnRun.Enabled = false; _btnCancel.Enabled = true; _btnSave.Enabled = false;
                _lblStatus.Text = "running…";
                // Marquee style, since the run reports only log messages and no percentage.
                _progress.Style = ProgressBarStyle.Marquee;
                _txtLog.Clear();

                _worker = new BackgroundWorker();
                _worker.DoWork += (s, e) =>
                {
                    // Iteration cap and tolerances passed to core.Run for this fit.
                    var opts = new NelderMeadOptions
                    {
                        MaxIterations = 3000,
                        XTol = 1e-6,
                        FTol = 1e-9
                    };
                    e.Result = core.Run(opts, () => _cancelRequested, msg =>
                    {
                        // The callback runs on the worker thread, so each message is posted to the
                        // UI thread before it touches the log box.
                        this.BeginInvoke(new Action(() => Log(msg)));
                    });
                };
                // Raised on the UI thread. On error the earlier _lastResult is kept and Save stays
                // disabled.
                _worker.RunWorkerCompleted += (s, e) =>
                {
                    _btnRun.Enabled = true; _btnCancel.Enabled = false;
                    _progress.Style = ProgressBarStyle.Continuous;
                    if (e.Error != null) { Log("ERROR: " + e.Error.Message); _lblStatus.Text = "error"; return; }
                    // The core is kept with its result so a later save uses the parameter order
                    // that was fitted, even if the grids have since been edited.
                    _lastResult = (FitResult)e.Result; _lastCore = core;
                    _btnSave.Enabled = true;
                    _lblStatus.Text = $"done — χ² = {_lastResult.Chi2:E4} after {_lastResult.Iterations} iter";
                    Log(_lblStatus.Text);
                    ShowFinalParams(core, _lastResult);
                    UpdatePlots(core, _lastResult);
                };
                _worker.RunWorkerAsync();
            }
            catch (Exception ex) { MessageBox.Show("Run failed: " + ex.Message); }
        }

        private FittingCoreExUNIQUAC BuildCore()
        {
            // The solvent is fixed as water, with constant molar mass, r and q. Cation and anion
            // names come from the combo text, and the anion charge is negated, so z− = 2 becomes
            // −2.
            var core = new FittingCoreExUNIQUAC
            {
                Temperature = (double)_numT.Value,
                System = new SaltSystem
                {
                    SolventName = "H2O",
                    SolventMolarMass = 0.018015,
                    SolventR = 0.9200,
                    SolventQ = 1.4000,
                    CationName = _cboCation.Text,
                    CationCharge = (double)_numZPlus.Value,
                    CationR = (double)_numRc.Value,
                    CationQ = (double)_numQc.Value,
                    NuPlus = (int)_numNuPlus.Value,
                    AnionName = _cboAnion.Text,
                    AnionCharge = -(double)_numZMinus.Value,
                    AnionR = (double)_numRa.Value,
                    AnionQ = (double)_numQa.Value,
                    NuMinus = (int)_numNuMinus.Value
                }
            };

            // baseline interactions (from DB)
            if (_baselineDb != null)
            {
                // Only entries with both U0 and UT are copied, keyed by (Species1, Species2) as
                // stored; a later entry with the same key overwrites an earlier one.
                foreach (var ent in _baselineDb.Interactions)
                {
                    if (ent.U0.HasValue && ent.UT.HasValue)
                        core.BaselineInteractions[(ent.Species1, ent.Species2)] = (ent.U0.Value, ent.UT.Value);
                }
            }

            // data
            foreach (DataGridViewRow row in _gridData.Rows)
            {
                if (row.IsNewRow) continue;
                // Rows whose molality is blank or unparseable are dropped entirely, whatever else
                // they contain.
                if (!TryD(row.Cells["m"].Value, out double m)) continue;
                // Fully qualified because OxyPlot also defines a DataPoint, which UpdatePlots
                // uses.
                var dp = new Fitting.ExUNIQUAC.DataPoint
                {
                    Molality = m,
                    Weight = TryD(row.Cells["w"].Value, out double w) ? w : 1.0
                };
                // Each quantity is flagged separately. For example, a row "0.5", "", "0.92", "",
                // "" yields a φ-only point with weight 1.0.
                if (TryD(row.Cells["gamma"].Value, out double g)) { dp.HasGamma = true; dp.GammaPm = g; }
                if (TryD(row.Cells["phi"].Value, out double f)) { dp.HasPhi = true; dp.Phi = f; }
                if (TryD(row.Cells["ksp"].Value, out double ksp)) { dp.HasSolubility = true; dp.Ksp = ksp; }
                core.Data.Add(dp);
            }

            // params
            foreach (DataGridViewRow row in _gridParams.Rows)
            {
                if (row.IsNewRow) continue;
                // An unchecked or untouched checkbox cell may hold null or false; only a boxed
                // true counts.
                bool fit = row.Cells["fit"].Value is bool b && b;
                if (!fit) continue;
                var fp = new FitParameter
                {
                    SpeciesI = row.Cells["i"].Value?.ToString(),
                    SpeciesJ = row.Cells["j"].Value?.ToString(),
                    IsU0 = (row.Cells["kind"].Value?.ToString() ?? "u0") == "u0",
                    Initial = TryD(row.Cells["init"].Value, out var ini) ? ini : 0,
                    Lower = TryD(row.Cells["lo"].Value, out var lo) ? lo : double.NegativeInfinity,
                    Upper = TryD(row.Cells["hi"].Value, out var hi) ? hi : double.PositiveInfinity
                };
                core.Parameters.Add(fp);
            }
            return core;
        }

        /// <summary>
        /// r.Parameters[k] is the fitted value for core.Parameters[k]; species names are padded to
        /// 6 characters and values printed with 4 decimals.
        /// </summary>
        private void ShowFinalParams(FittingCoreExUNIQUAC core, FitResult r)
        {
            Log("");
            Log("Final parameters:");
            for (int k = 0; k < core.Parameters.Count; k++)
            {
                var p = core.Parameters[k];
                Log($"  {p.SpeciesI,6} | {p.SpeciesJ,6}  {(p.IsU0 ? "u0" : "uT")}  =  {r.Parameters[k]:F4}");
            }
        }

        /// <summary>
        /// r.Curve[k] pairs with core.Data[k] as (molality, γ±, φ). Calculated points are added for
        /// every data point, and measured markers only where that quantity was given. The line
        /// joins points in grid order, not sorted by molality.
        /// </summary>
        private void UpdatePlots(FittingCoreExUNIQUAC core, FitResult r)
        {
            var seriesGammaMeas = new ScatterSeries { Title = "γ± exp", MarkerType = MarkerType.Circle };
            var seriesGammaCalc = new LineSeries { Title = "γ± calc" };
            var seriesPhiMeas = new ScatterSeries { Title = "φ exp", MarkerType = MarkerType.Circle };
            var seriesPhiCalc = new LineSeries { Title = "φ calc" };

            for (int k = 0; k < core.Data.Count; k++)
            {
                var dp = core.Data[k];
                var (mm, gam, ph) = r.Curve[k];
                if (dp.HasGamma) seriesGammaMeas.Points.Add(new ScatterPoint(dp.Molality, dp.GammaPm));
                seriesGammaCalc.Points.Add(new OxyPlot.DataPoint(mm, gam));
                if (dp.HasPhi) seriesPhiMeas.Points.Add(new ScatterPoint(dp.Molality, dp.Phi));
                seriesPhiCalc.Points.Add(new OxyPlot.DataPoint(mm, ph));
            }

            // Fresh models drop the previous run's series; InvalidatePlot(true) makes the view
            // re-read the new data.
            _plotGamma.Model = BuildPlot("γ± calc vs exp", "m (mol/kg)", "γ±");
            _plotGamma.Model.Series.Add(seriesGammaCalc);
            _plotGamma.Model.Series.Add(seriesGammaMeas);
            _plotGamma.InvalidatePlot(true);

            _plotPhi.Model = BuildPlot("φ calc vs exp", "m (mol/kg)", "φ");
            _plotPhi.Model.Series.Add(seriesPhiCalc);
            _plotPhi.Model.Series.Add(seriesPhiMeas);
            _plotPhi.InvalidatePlot(true);
        }

        /// <summary>
        /// Writes only the fitted parameters from _lastCore and _lastResult, not the current grid
        /// contents.
        /// </summary>
        private void OnSaveSidecar()
        {
            if (_lastResult == null) return;
            var core = _lastCore;

            var root = new JObject();
            // The timestamp is UTC in round-trip ("o") format.
            root["_metadata"] = new JObject
            {
                ["generated_by"] = "ExUNIQUACFit",
                ["temperature_K"] = core.Temperature,
                ["chi2"] = _lastResult.Chi2,
                ["iterations"] = _lastResult.Iterations,
                ["timestamp"] = DateTime.UtcNow.ToString("o")
            };
            var interactions = new JObject();
            for (int k = 0; k < core.Parameters.Count; k++)
            {
                var p = core.Parameters[k];
                // Parameters sharing an "i|j" key merge into one object. For example, fitted
                // H2O|Na+ u0 and uT give {"u0": …, "uT": …} under "H2O|Na+". The key keeps the
                // order entered, so j|i would be a separate entry.
                string key = p.SpeciesI + "|" + p.SpeciesJ;
                JObject pairObj = interactions[key] as JObject ?? new JObject();
                pairObj[p.IsU0 ? "u0" : "uT"] = _lastResult.Parameters[k];
                interactions[key] = pairObj;
            }
            root["interaction_parameters"] = interactions;

            string path = _txtSidecarPath.Text;
            // A blank path asks for a file; cancelling that dialog writes nothing.
            if (string.IsNullOrWhiteSpace(path))
            {
                using (var dlg = new SaveFileDialog { Filter = "JSON|*.json", FileName = "ExtendedUNIQUAC_Parameters_user.json" })
                {
                    if (dlg.ShowDialog() != DialogResult.OK) return;
                    path = dlg.FileName;
                    _txtSidecarPath.Text = path;
                }
            }
            try
            {
                // Overwrites any existing file at the path.
                File.WriteAllText(path, root.ToString(Newtonsoft.Json.Formatting.Indented));
                Log("Saved sidecar: " + path);
            }
            catch (Exception ex) { MessageBox.Show("Save failed: " + ex.Message); }
        }

        // =========================================================
        // helpers
        // =========================================================
        private static bool TryD(object v, out double d)
        {
            // d is 0 whenever false is returned. Boxed doubles, such as those
            // PopulateParameterList adds, are used directly. Anything else is parsed as
            // invariant-culture float text, so "1e-3" succeeds and "abc" fails.
            d = 0;
            if (v == null) return false;
            if (v is double dv) { d = dv; return true; }
            return double.TryParse(v.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out d);
        }

        private void Log(string msg)
        {
            // Can be called from any thread; off the UI thread it re-posts itself through
            // BeginInvoke and returns.
            if (this.InvokeRequired) { this.BeginInvoke(new Action(() => Log(msg))); return; }
            _txtLog.AppendText(msg + Environment.NewLine);
        }

        // ---------- sample-data actions ----------

        private void LoadSample(FittingSample sample)
        {
            try
            {
                // Sets only salt identity, ν, z and T; r and q keep their current values unless
                // list selection fires PullSpeciesDefaults.
                _cboCation.Text = sample.Cation;
                _cboAnion.Text = sample.Anion;
                // Values outside a control's range throw and land in the message box, leaving the
                // fields set before that point changed.
                _numNuPlus.Value = (decimal)sample.NuPlus;
                _numNuMinus.Value = (decimal)sample.NuMinus;
                _numZPlus.Value = (decimal)sample.ZPlus;
                _numZMinus.Value = (decimal)sample.ZMinus;
                _numT.Value = (decimal)sample.Temperature;

                var rows = FittingSamples.ParseCsv(sample.Csv);
                PopulateDataGrid(rows);
                // Subtracting 1 excludes the placeholder new-row from the count.
                Log($"Loaded sample: {sample.Name} ({_gridData.Rows.Count - 1} points)");
            }
            catch (Exception ex) { MessageBox.Show("Sample load failed: " + ex.Message); }
        }

        private void OnLoadCsv()
        {
            using (var dlg = new OpenFileDialog { Filter = "CSV|*.csv|All files|*.*" })
            {
                if (dlg.ShowDialog() != DialogResult.OK) return;
                try
                {
                    // The grid is cleared only after LoadFile returns, so a file that fails to
                    // parse leaves existing data in place.
                    var rows = FittingSamples.LoadFile(dlg.FileName);
                    PopulateDataGrid(rows);
                    Log($"Loaded CSV: {Path.GetFileName(dlg.FileName)} ({_gridData.Rows.Count - 1} points)");
                }
                catch (Exception ex) { MessageBox.Show("CSV load failed: " + ex.Message); }
            }
        }

        /// <summary>
        /// Numbers are written in the invariant culture so TryD reads them back unchanged. Missing
        /// optional values become blank cells, which leaves their flags off in BuildCore.
        /// </summary>
        private void PopulateDataGrid(List<FittingSampleRow> rows)
        {
            _gridData.Rows.Clear();
            foreach (var r in rows)
                _gridData.Rows.Add(
                    r.Molality.ToString(CultureInfo.InvariantCulture),
                    r.Gamma.HasValue ? r.Gamma.Value.ToString(CultureInfo.InvariantCulture) : "",
                    r.Phi.HasValue ? r.Phi.Value.ToString(CultureInfo.InvariantCulture) : "",
                    r.Ksp.HasValue ? r.Ksp.Value.ToString(CultureInfo.InvariantCulture) : "",
                    r.Weight.ToString(CultureInfo.InvariantCulture));
        }
    }
}
