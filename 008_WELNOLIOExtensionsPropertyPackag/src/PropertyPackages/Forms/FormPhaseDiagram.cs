/*
 * A dialog that computes and shows electrolyte phase behaviour for one electrolyte property
 * package and one material stream taken from the flowsheet. Choosing a package or stream hands the
 * stream to the package, reloads its species, and clears every earlier result. Each of the four
 * Calculate buttons runs on its own BackgroundWorker and calls PhaseDiagramCalculator: solubility
 * against temperature, activity coefficients against molality, a T–w diagram, or a two-salt
 * ternary grid. On completion the result is cached, drawn through PhaseDiagramPlotModels and
 * listed in a grid. Export buttons write the cached result to CSV or the chart to PNG.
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
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms
{
    /// <summary>
    /// All controls are created in code by InitializeComponent below. The package and stream chosen
    /// in the top panel drive every tab.
    /// </summary>
    public class FormPhaseDiagram : Form
    {
        #region Flowsheet / PP reference

        /// <summary>
        /// Set by the constructor. Load reads the property packages and simulation objects from it.
        /// </summary>
        public IFlowsheet Flowsheet { get; set; }
        /// <summary>
        /// The package selected in the top combo. AssignStreamAndRefresh overwrites its
        /// CurrentMaterialStream, so this form changes the package's state, and each Calculate
        /// handler reads the pressure back from that stream.
        /// </summary>
        public BaseElectrolytePropertyPackage PropertyPackage { get; set; }

        #endregion

        #region Cached state

        /// <summary>
        /// Species of the current package and stream. The salt, cation and anion combos are filled
        /// from it by IsSalt and by the sign of Charge.
        /// </summary>
        private List<EquilibriumSpeciesInfo> _speciesInfo;
        /// <summary>
        /// Replaced on every Calculate. The DoWork lambdas hand it to the calculator, whose
        /// progress reports reach the progress bar through ProgressChanged.
        /// </summary>
        private BackgroundWorker _worker;

        // Last computed results
        private SolubilityCurve _lastSolubility;
        /// <summary>
        /// Like _lastSolubility, each of these stays null until its tab has computed, and
        /// AssignStreamAndRefresh resets it to null. The CSV exports read these fields, not the
        /// grids.
        /// </summary>
        private ActivityCurve _lastActivity;
        private BinaryPhaseDiagram _lastBinary;
        private TernaryPhaseDiagram _lastTernary;

        #endregion

        #region Constructor

        /// <summary>
        /// InitializeComponent runs before the flowsheet is stored. Load, which needs Flowsheet, is
        /// wired there but fires only when the form is shown.
        /// </summary>
        public FormPhaseDiagram(IFlowsheet flowsheet)
        {
            InitializeComponent();
            Flowsheet = flowsheet;
            this.ChangeDefaultFont();
        }

        #endregion

        #region Form Load

        /// <summary>
        /// The order matters here. Both combos are filled and their handlers attached before any
        /// index is set, and the stream is selected before the package. By the time the package
        /// handler fires, AssignStreamAndRefresh therefore finds a stream.
        /// </summary>
        private void FormPhaseDiagram_Load(object sender, EventArgs e)
        {
            // Find electrolyte property packages
            var eppPackages = Flowsheet.PropertyPackages.Values
                .OfType<BaseElectrolytePropertyPackage>().ToList();

            // Closes on an empty list. The return keeps the code from setting index 0 on an empty
            // package combo further down.
            if (eppPackages.Count == 0)
            {
                MessageBox.Show("No electrolyte property packages found in the flowsheet.\n" +
                                "Please add an electrolyte property package first.",
                                "Phase Diagram", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                Close();
                return;
            }

            // Populate PP selector
            cmbPropertyPackage.Items.Clear();
            foreach (var pp in eppPackages)
                cmbPropertyPackage.Items.Add(pp);
            // The package combo shows each package's Tag property.
            cmbPropertyPackage.DisplayMember = "Tag";
            cmbPropertyPackage.SelectedIndexChanged += cmbPropertyPackage_SelectedIndexChanged;

            // Populate material stream selector
            var matStreams = Flowsheet.SimulationObjects.Values
                .Where(o => o.GraphicObject.ObjectType == ObjectType.MaterialStream).ToList();
            cmbMaterialStream.Items.Clear();
            foreach (var ms in matStreams)
                cmbMaterialStream.Items.Add(ms);
            cmbMaterialStream.FormattingEnabled = true;
            // The combo holds the simulation objects themselves. This Format handler, which only
            // fires with FormattingEnabled set, shows each object's graphic Tag instead of its
            // ToString text.
            cmbMaterialStream.Format += (s, ev) =>
            {
                var ms = ev.ListItem as ISimulationObject;
                if (ms != null) ev.Value = ms.GraphicObject.Tag;
            };
            cmbMaterialStream.SelectedIndexChanged += cmbMaterialStream_SelectedIndexChanged;
            // This selection fires the stream handler, but PropertyPackage is still null at that
            // point, so it returns at once. The real refresh comes when the package index is set
            // just below.
            if (cmbMaterialStream.Items.Count > 0) cmbMaterialStream.SelectedIndex = 0;

            // Default: first PP
            cmbPropertyPackage.SelectedIndex = 0;
        }

        /// <summary>
        /// A failed cast or a missing selection leaves PropertyPackage null, and the refresh is
        /// skipped.
        /// </summary>
        private void cmbPropertyPackage_SelectedIndexChanged(object sender, EventArgs e)
        {
            PropertyPackage = cmbPropertyPackage.SelectedItem as BaseElectrolytePropertyPackage;
            if (PropertyPackage == null) return;
            AssignStreamAndRefresh();
        }

        /// <summary>
        /// Stream changes are ignored until a package has been chosen.
        /// </summary>
        private void cmbMaterialStream_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (PropertyPackage == null) return;
            AssignStreamAndRefresh();
        }

        /// <summary>
        /// Called by both selection handlers. It needs the selected item to be an IMaterialStream
        /// and warns otherwise, leaving the package untouched.
        /// </summary>
        private void AssignStreamAndRefresh()
        {
            var matObj = cmbMaterialStream.SelectedItem as ISimulationObject;
            if (matObj == null || !(matObj is IMaterialStream ms))
            {
                MessageBox.Show("Please select a material stream.", "Phase Diagram",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // This must come before GetSpeciesInfo, which receives only the package.
            PropertyPackage.CurrentMaterialStream = ms;
            _speciesInfo = PhaseDiagramCalculator.GetSpeciesInfo(PropertyPackage);

            // Populate combo boxes
            var salts = _speciesInfo.Where(s => s.IsSalt).Select(s => s.Name).ToArray();
            // Species with zero charge go into neither ion list. They appear only in the salt
            // lists, and only if IsSalt is set.
            var cations = _speciesInfo.Where(s => s.Charge > 0).Select(s => s.Name).ToArray();
            var anions = _speciesInfo.Where(s => s.Charge < 0).Select(s => s.Name).ToArray();

            PopulateCombo(cmbSolSalt, salts);
            PopulateCombo(cmbSolCation, cations);
            PopulateCombo(cmbSolAnion, anions);
            PopulateCombo(cmbActCation, cations);
            PopulateCombo(cmbActAnion, anions);

            PopulateCombo(cmbTernSalt1, salts);
            PopulateCombo(cmbTernCat1, cations);
            PopulateCombo(cmbTernAn1, anions);
            PopulateCombo(cmbTernSalt2, salts);
            PopulateCombo(cmbTernCat2, cations);
            PopulateCombo(cmbTernAn2, anions);

            // Drops every cached result, chart and grid, so that no export or view shows numbers
            // from the previous package or stream.
            _lastSolubility = null;
            _lastActivity = null;
            _lastBinary = null;
            _lastTernary = null;
            plotSolChart.Model = null;
            plotActChart.Model = null;
            plotBinChart.Model = null;
            plotTernChart.Model = null;
            dgvSol?.Rows.Clear(); dgvSol?.Columns.Clear();
            dgvAct?.Rows.Clear(); dgvAct?.Columns.Clear();
            dgvBin?.Rows.Clear(); dgvBin?.Columns.Clear();
            dgvTern?.Rows.Clear(); dgvTern?.Columns.Clear();
        }

        /// <summary>
        /// An empty array leaves the combo without a selection. The Calculate handlers' null checks
        /// then return without doing anything.
        /// </summary>
        private static void PopulateCombo(ComboBox cmb, string[] items)
        {
            cmb.Items.Clear();
            cmb.Items.AddRange(items);
            if (items.Length > 0) cmb.SelectedIndex = 0;
        }

        #endregion

        #region Background Worker

        /// <summary>
        /// A fresh worker for each run. Because it is created on the UI thread, ProgressChanged
        /// runs there too and can touch the progress bar.
        /// </summary>
        private BackgroundWorker CreateWorker()
        {
            var bw = new BackgroundWorker { WorkerReportsProgress = true, WorkerSupportsCancellation = true };
            bw.ProgressChanged += (s, e) =>
            {
                // The percentage has to lie within the bar's Minimum..Maximum range, which is left
                // at its defaults here.
                progressBar.Value = e.ProgressPercentage;
            };
            return bw;
        }

        /// <summary>
        /// Toggles the progress bar, the status text, all four Calculate buttons and the package
        /// and stream selectors together. The disabled buttons are what keep a single worker
        /// running at a time; the disabled selectors keep its package and stream in place.
        /// </summary>
        private void SetBusy(bool busy, string message = "")
        {
            progressBar.Visible = busy;
            // Completion handlers call SetBusy(false) first and then overwrite this "Ready" text
            // with their own summary.
            statusLabel.Text = busy ? message : "Ready";
            btnSolCalc.Enabled = !busy;
            btnActCalc.Enabled = !busy;
            btnBinCalc.Enabled = !busy;
            btnTernCalc.Enabled = !busy;
            cmbPropertyPackage.Enabled = !busy;
            cmbMaterialStream.Enabled = !busy;
        }

        #endregion

        #region Tab 1: Solubility vs Temperature

        /// <summary>
        /// Returns silently unless salt, cation and anion are all chosen. Every input is copied
        /// into locals on the UI thread, so DoWork reads no controls. Temperatures go from °C to K:
        /// the default 0 and 100 become 273.15 and 373.15.
        /// </summary>
        private void btnSolCalc_Click(object sender, EventArgs e)
        {
            if (cmbSolSalt.SelectedItem == null || cmbSolCation.SelectedItem == null || cmbSolAnion.SelectedItem == null) return;

            string salt = cmbSolSalt.SelectedItem.ToString();
            string cation = cmbSolCation.SelectedItem.ToString();
            string anion = cmbSolAnion.SelectedItem.ToString();
            int nuCat = (int)nudSolNuCat.Value;
            int nuAn = (int)nudSolNuAn.Value;
            double Tmin = (double)nudSolTmin.Value + 273.15;
            double Tmax = (double)nudSolTmax.Value + 273.15;
            int nPoints = (int)nudSolPoints.Value;
            // Uses the first phase's pressure of the current stream, or 101325 Pa when it is null.
            // The same rule appears in all four handlers.
            double P = PropertyPackage.CurrentMaterialStream.Phases[0].Properties.pressure ?? 101325.0;

            SetBusy(true, $"Calculating solubility of {salt}...");
            _worker = CreateWorker();
            // Runs on a pool thread. Whatever the calculator returns lands in Result, and any
            // exception it throws arrives as Error in the completion handler.
            _worker.DoWork += (s, e2) =>
            {
                e2.Result = PhaseDiagramCalculator.CalcSolubilityVsTemperature(
                    PropertyPackage, salt, cation, anion, nuCat, nuAn, Tmin, Tmax, nPoints, P, _worker);
            };
            // Runs on the UI thread. SetBusy(false) comes first so the controls are enabled again
            // even when an error message follows.
            _worker.RunWorkerCompleted += (s, e2) =>
            {
                SetBusy(false);
                if (e2.Error != null) { MessageBox.Show("Error: " + e2.Error.Message, "Phase Diagram", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }
                _lastSolubility = e2.Result as SolubilityCurve;
                plotSolChart.Model = PhaseDiagramPlotModels.BuildSolubilityModel(_lastSolubility);
                PopulateSolubilityGrid(_lastSolubility);
                // A null result counts as 0 converged points. With 30 points of which 25
                // converged, the status reads "Solubility: 25 converged points." followed by any
                // diagnostic.
                int converged = _lastSolubility?.Points.Count(p => p.Converged) ?? 0;
                string diag = _lastSolubility?.Diagnostic ?? "";
                statusLabel.Text = converged == 0 && !string.IsNullOrEmpty(diag)
                    ? "No converged points. " + diag
                    : string.Format("Solubility: {0} converged points. {1}", converged, diag);
            };
            _worker.RunWorkerAsync();
        }

        /// <summary>
        /// Converts back to °C, so 298.15 K is written as "25.00". The invariant culture keeps "."
        /// as the decimal mark, so it cannot clash with the comma separator.
        /// </summary>
        private void btnSolExport_Click(object sender, EventArgs e)
        {
            ExportCsv(_lastSolubility?.Points,
                "T_C,Solubility_mol_kg",
                p => string.Format(CultureInfo.InvariantCulture, "{0:F2},{1:F4}", p.Temperature - 273.15, p.Concentration));
        }

        private void btnSolExportPng_Click(object sender, EventArgs e)
        {
            ExportPng(plotSolChart.Model);
        }

        #endregion

        #region Tab 2: Activity Coefficients

        /// <summary>
        /// Same pattern as the solubility tab, but at one temperature, with molality running up to
        /// mMax (0–30, default 6).
        /// </summary>
        private void btnActCalc_Click(object sender, EventArgs e)
        {
            if (cmbActCation.SelectedItem == null || cmbActAnion.SelectedItem == null) return;

            string cation = cmbActCation.SelectedItem.ToString();
            string anion = cmbActAnion.SelectedItem.ToString();
            int nuCat = (int)nudActNuCat.Value;
            int nuAn = (int)nudActNuAn.Value;
            double T = (double)nudActT.Value + 273.15;
            double mMax = (double)nudActMmax.Value;
            int nPoints = (int)nudActPoints.Value;
            double P = PropertyPackage.CurrentMaterialStream.Phases[0].Properties.pressure ?? 101325.0;

            SetBusy(true, $"Calculating activity coefficients for {cation}/{anion}...");
            _worker = CreateWorker();
            _worker.DoWork += (s2, e2) =>
            {
                e2.Result = PhaseDiagramCalculator.CalcActivityVsConcentration(
                    PropertyPackage, cation, anion, nuCat, nuAn, T, P, mMax, nPoints, _worker);
            };
            _worker.RunWorkerCompleted += (s2, e2) =>
            {
                SetBusy(false);
                if (e2.Error != null) { MessageBox.Show("Error: " + e2.Error.Message, "Phase Diagram", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }
                _lastActivity = e2.Result as ActivityCurve;
                plotActChart.Model = PhaseDiagramPlotModels.BuildActivityModel(_lastActivity);
                PopulateActivityGrid(_lastActivity);
                // Counts every point, since this curve carries no converged flag here.
                statusLabel.Text = $"Activity: {_lastActivity?.Points.Count ?? 0} points";
            };
            _worker.RunWorkerAsync();
        }

        private void btnActExport_Click(object sender, EventArgs e)
        {
            // One row per point: molality to four decimals and the four gamma columns to six.
            ExportCsv(_lastActivity?.Points,
                "Molality,Gamma,LogGamma,GammaMean,LogGammaMean",
                p => string.Format(CultureInfo.InvariantCulture, "{0:F4},{1:F6},{2:F6},{3:F6},{4:F6}",
                    p.Molality, p.Gamma, p.LogGamma, p.MeanIonicGamma, p.LogMeanIonicGamma));
        }

        private void btnActExportPng_Click(object sender, EventArgs e)
        {
            ExportPng(plotActChart.Model);
        }

        #endregion

        #region Tab 3: Binary Phase Diagram

        /// <summary>
        /// Takes no species choices, and the status message says it covers all precipitation
        /// reactions. Its only precondition is a package with a current stream.
        /// </summary>
        private void btnBinCalc_Click(object sender, EventArgs e)
        {
            if (PropertyPackage?.CurrentMaterialStream == null)
            {
                MessageBox.Show("Please select a material stream.", "Phase Diagram",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            double Tmin = (double)nudBinTmin.Value + 273.15;
            double Tmax = (double)nudBinTmax.Value + 273.15;
            int nT = (int)nudBinPoints.Value;
            double P = PropertyPackage.CurrentMaterialStream.Phases[0].Properties.pressure ?? 101325.0;

            SetBusy(true, "Computing T–w diagram for all precipitation reactions...");
            _worker = CreateWorker();
            _worker.DoWork += (s2, e2) =>
            {
                e2.Result = PhaseDiagramCalculator.CalcBinaryPhaseDiagram(
                    PropertyPackage, Tmin, Tmax, nT, P, _worker);
            };
            _worker.RunWorkerCompleted += (s2, e2) =>
            {
                SetBusy(false);
                if (e2.Error != null) { MessageBox.Show("Error: " + e2.Error.Message, "Phase Diagram", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }
                _lastBinary = e2.Result as BinaryPhaseDiagram;
                plotBinChart.Model = PhaseDiagramPlotModels.BuildBinaryModel(_lastBinary);
                PopulateBinaryGrid(_lastBinary);
                // The diagram's Diagnostic becomes the whole status text, or an empty one when
                // there is no result.
                statusLabel.Text = _lastBinary?.Diagnostic ?? "";
            };
            _worker.RunWorkerAsync();
        }

        private void btnBinExport_Click(object sender, EventArgs e)
        {
            // Nothing happens when there is no result or it has no branches.
            if (_lastBinary == null || _lastBinary.Branches.Count == 0) return;
            using (var sfd = new SaveFileDialog { Filter = "CSV files (*.csv)|*.csv", DefaultExt = "csv", FileName = "binary_phase_diagram.csv" })
            {
                if (sfd.ShowDialog() != DialogResult.OK) return;
                using (var sw = new StreamWriter(sfd.FileName))
                {
                    sw.WriteLine("Reaction,T_C,MassFraction,Molality_mol_per_kg");
                    // Rows from all branches are written one after another, each starting with the
                    // branch's reaction name. The first Format call ends with a comma and the
                    // second supplies the last two columns, for example "R,100.00,0.25000,5.7000".
                    foreach (var branch in _lastBinary.Branches)
                        foreach (var pt in branch.Points)
                            sw.WriteLine(string.Format(CultureInfo.InvariantCulture, "{0},{1:F2},", branch.ReactionName, pt.Temperature - 273.15) +
                                         string.Format(CultureInfo.InvariantCulture, "{0:F5},{1:F4}", pt.MassFraction, pt.Molality));
                }
            }
        }

        private void btnBinExportPng_Click(object sender, EventArgs e)
        {
            ExportPng(plotBinChart.Model);
        }

        #endregion

        #region Tab 4: Ternary Phase Diagram

        /// <summary>
        /// Needs all six species selections. The grid size (5–100) and the molality limits m1Max
        /// and m2Max (1–30) are passed to the calculator along with both stoichiometries.
        /// </summary>
        private void btnTernCalc_Click(object sender, EventArgs e)
        {
            if (cmbTernSalt1.SelectedItem == null || cmbTernSalt2.SelectedItem == null ||
                cmbTernCat1.SelectedItem == null || cmbTernAn1.SelectedItem == null ||
                cmbTernCat2.SelectedItem == null || cmbTernAn2.SelectedItem == null) return;

            string salt1 = cmbTernSalt1.SelectedItem.ToString();
            string cat1 = cmbTernCat1.SelectedItem.ToString();
            string an1 = cmbTernAn1.SelectedItem.ToString();
            int nuC1 = (int)nudTernNuCat1.Value;
            int nuA1 = (int)nudTernNuAn1.Value;
            string salt2 = cmbTernSalt2.SelectedItem.ToString();
            string cat2 = cmbTernCat2.SelectedItem.ToString();
            string an2 = cmbTernAn2.SelectedItem.ToString();
            int nuC2 = (int)nudTernNuCat2.Value;
            int nuA2 = (int)nudTernNuAn2.Value;
            double T = (double)nudTernT.Value + 273.15;
            double m1Max = (double)nudTernM1max.Value;
            double m2Max = (double)nudTernM2max.Value;
            int grid = (int)nudTernGrid.Value;
            double P = PropertyPackage.CurrentMaterialStream.Phases[0].Properties.pressure ?? 101325.0;

            SetBusy(true, $"Calculating ternary diagram ({salt1} + {salt2})...");
            _worker = CreateWorker();
            _worker.DoWork += (s2, e2) =>
            {
                e2.Result = PhaseDiagramCalculator.CalcTernaryPhaseDiagram(
                    PropertyPackage,
                    salt1, cat1, an1, nuC1, nuA1,
                    salt2, cat2, an2, nuC2, nuA2,
                    T, P, m1Max, m2Max, grid, _worker);
            };
            _worker.RunWorkerCompleted += (s2, e2) =>
            {
                SetBusy(false);
                if (e2.Error != null) { MessageBox.Show("Error: " + e2.Error.Message, "Phase Diagram", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }
                _lastTernary = e2.Result as TernaryPhaseDiagram;
                plotTernChart.Model = PhaseDiagramPlotModels.BuildTernaryModel(_lastTernary);
                PopulateTernaryGrid(_lastTernary);
                int nConverged = _lastTernary?.Points.Count(p => p.Converged) ?? 0;
                // A null result reports 0 converged points.
                statusLabel.Text = $"Ternary: {nConverged} converged points";
            };
            _worker.RunWorkerAsync();
        }

        /// <summary>
        /// This tab has a PNG export only and no CSV export.
        /// </summary>
        private void btnTernExportPng_Click(object sender, EventArgs e)
        {
            ExportPng(plotTernChart.Model);
        }

        #endregion

        #region PNG Export Helper

        /// <summary>
        /// Refuses when there is no model or the model has no series. The chart is rendered at
        /// 1000×700 on white, and FileMode.Create overwrites an existing file.
        /// </summary>
        private void ExportPng(OxyPlot.PlotModel model)
        {
            if (model == null || model.Series.Count == 0)
            {
                MessageBox.Show("No chart to export.", "Export", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            using (var sfd = new SaveFileDialog { Filter = "PNG images (*.png)|*.png", Title = "Export Phase Diagram Chart" })
            {
                if (sfd.ShowDialog() != DialogResult.OK) return;
                var exporter = new OxyPlot.WindowsForms.PngExporter { Width = 1000, Height = 700, Background = OxyPlot.OxyColors.White };
                using (var fs = new FileStream(sfd.FileName, FileMode.Create))
                {
                    exporter.Export(model, fs);
                }
                statusLabel.Text = "Exported to " + Path.GetFileName(sfd.FileName);
            }
        }

        #endregion

        #region Data Grid Helpers

        /// <summary>
        /// Rows are cleared before columns. Each header string serves as both the column name and
        /// its header text. Every column is right-aligned first, then the first one is switched to
        /// left.
        /// </summary>
        private static void SetupColumns(DataGridView grid, params string[] headers)
        {
            grid.Rows.Clear();
            grid.Columns.Clear();
            foreach (var h in headers)
                grid.Columns.Add(h, h);
            foreach (DataGridViewColumn col in grid.Columns)
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            // First column left-aligned
            if (grid.Columns.Count > 0)
                grid.Columns[0].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
        }

        /// <summary>
        /// A NaN concentration shows as an empty cell, and temperatures are shown in °C.
        /// </summary>
        private void PopulateSolubilityGrid(SolubilityCurve curve)
        {
            SetupColumns(dgvSol, "T [°C]", "Solubility [mol/kg]", "Converged");
            if (curve == null) return;
            foreach (var pt in curve.Points)
                dgvSol.Rows.Add(
                    (pt.Temperature - 273.15).ToString("F2"),
                    double.IsNaN(pt.Concentration) ? "" : pt.Concentration.ToString("F4"),
                    pt.Converged ? "yes" : "no");
        }

        private void PopulateActivityGrid(ActivityCurve curve)
        {
            SetupColumns(dgvAct, "Molality [mol/kg]", "γ", "log γ", "γ±", "log γ±");
            if (curve == null) return;
            foreach (var pt in curve.Points)
                dgvAct.Rows.Add(
                    pt.Molality.ToString("F4"),
                    pt.Gamma.ToString("F6"),
                    pt.LogGamma.ToString("F6"),
                    pt.MeanIonicGamma.ToString("F6"),
                    pt.LogMeanIonicGamma.ToString("F6"));
        }

        /// <summary>
        /// Flattens all branches into one table, with the reaction name in the first column.
        /// </summary>
        private void PopulateBinaryGrid(BinaryPhaseDiagram diagram)
        {
            SetupColumns(dgvBin, "Reaction", "T [°C]", "Mass fraction", "Molality [mol/kg]");
            if (diagram == null) return;
            foreach (var branch in diagram.Branches)
                foreach (var pt in branch.Points)
                    dgvBin.Rows.Add(
                        branch.ReactionName,
                        (pt.Temperature - 273.15).ToString("F2"),
                        pt.MassFraction.ToString("F5"),
                        pt.Molality.ToString("F4"));
        }

        /// <summary>
        /// RegionLabel maps the region codes -1 to 3 to text and shows any other code as its
        /// number. It reads tern, but it is only called in the loop after the null return.
        /// </summary>
        private void PopulateTernaryGrid(TernaryPhaseDiagram tern)
        {
            string RegionLabel(int r)
            {
                switch (r)
                {
                    case -1: return "Unconverged";
                    case 0: return "Unsaturated";
                    case 1: return tern.Salt1Name + " ppt";
                    case 2: return tern.Salt2Name + " ppt";
                    case 3: return "Both precipitate";
                    default: return r.ToString();
                }
            }

            // Columns are set before the null check, so a null result leaves an empty grid with
            // headers.
            SetupColumns(dgvTern, "m1 [mol/kg]", "m2 [mol/kg]", "Region", "Converged");
            if (tern == null) return;
            foreach (var pt in tern.Points)
            {
                dgvTern.Rows.Add(
                    pt.M1.ToString("F4"),
                    pt.M2.ToString("F4"),
                    RegionLabel(pt.Region),
                    pt.Converged ? "yes" : "no");
            }
        }

        /// <summary>
        /// Writes the header line and then one line per item from the formatter. A null or empty
        /// sequence only shows a message and opens no dialog. The status bar shows just the file
        /// name.
        /// </summary>
        private void ExportCsv<T>(IEnumerable<T> data, string header, Func<T, string> formatter)
        {
            if (data == null || !data.Any()) { MessageBox.Show("No data to export.", "Export", MessageBoxButtons.OK, MessageBoxIcon.Information); return; }
            using (var sfd = new SaveFileDialog { Filter = "CSV files (*.csv)|*.csv", Title = "Export Phase Diagram Data" })
            {
                if (sfd.ShowDialog() != DialogResult.OK) return;
                using (var sw = new StreamWriter(sfd.FileName))
                {
                    sw.WriteLine(header);
                    foreach (var item in data)
                        sw.WriteLine(formatter(item));
                }
                statusLabel.Text = "Exported to " + Path.GetFileName(sfd.FileName);
            }
        }

        #endregion

        #region Dispose

        /// <summary>
        /// Disposes the components container if it exists, then lets Form.Dispose release the child
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }

        #endregion

        #region InitializeComponent

        private System.ComponentModel.IContainer components = null;

        // Top
        private Panel panelPPSelector;
        private Label lblPropertyPackage;
        private ComboBox cmbPropertyPackage;
        private Label lblMaterialStream;
        private ComboBox cmbMaterialStream;

        // Main tab control
        private TabControl tabControl;
        private TabPage tabSolubility;
        private TabPage tabActivity;
        private TabPage tabBinary;
        private TabPage tabTernary;

        // Status bar
        private StatusStrip statusStrip;
        private ToolStripStatusLabel statusLabel;
        private ToolStripProgressBar progressBar;

        // Tab 1 – Solubility
        private Panel panelSolControls;
        /// <summary>
        /// The Calculate handlers set its Model, and AssignStreamAndRefresh clears it to null.
        /// </summary>
        private OxyPlot.WindowsForms.PlotView plotSolChart;
        private Label lblSolSalt, lblSolCation, lblSolAnion, lblSolNuCat, lblSolNuAn, lblSolTmin, lblSolTmax, lblSolPoints;
        private ComboBox cmbSolSalt, cmbSolCation, cmbSolAnion;
        private NumericUpDown nudSolNuCat, nudSolNuAn, nudSolTmin, nudSolTmax, nudSolPoints;
        private Button btnSolCalc, btnSolExport, btnSolExportPng;

        // Tab 2 – Activity
        private Panel panelActControls;
        private OxyPlot.WindowsForms.PlotView plotActChart;
        private Label lblActCation, lblActAnion, lblActNuCat, lblActNuAn, lblActT, lblActMmax, lblActPoints;
        private ComboBox cmbActCation, cmbActAnion;
        private NumericUpDown nudActNuCat, nudActNuAn, nudActT, nudActMmax, nudActPoints;
        private Button btnActCalc, btnActExport, btnActExportPng;

        // Tab 3 – Binary
        private Panel panelBinControls;
        private OxyPlot.WindowsForms.PlotView plotBinChart;
        private Label lblBinTmin, lblBinTmax, lblBinPoints;
        private NumericUpDown nudBinTmin, nudBinTmax, nudBinPoints;
        private Button btnBinCalc, btnBinExport, btnBinExportPng;

        // Tab 4 – Ternary
        private Panel panelTernControls;
        private OxyPlot.WindowsForms.PlotView plotTernChart;
        private Label lblTernSalt1, lblTernCat1, lblTernAn1, lblTernNuCat1, lblTernNuAn1;
        private Label lblTernSalt2, lblTernCat2, lblTernAn2, lblTernNuCat2, lblTernNuAn2;
        private Label lblTernT, lblTernM1max, lblTernM2max, lblTernGrid;
        private ComboBox cmbTernSalt1, cmbTernCat1, cmbTernAn1;
        private ComboBox cmbTernSalt2, cmbTernCat2, cmbTernAn2;
        private NumericUpDown nudTernNuCat1, nudTernNuAn1, nudTernNuCat2, nudTernNuAn2;
        private NumericUpDown nudTernT, nudTernM1max, nudTernM2max, nudTernGrid;
        private Button btnTernCalc, btnTernExportPng;

        // Inner tab controls (per-tab chart/data split)
        private TabControl innerTabSol, innerTabAct, innerTabBin, innerTabTern;
        private TabPage tabSolChart, tabSolData;
        private TabPage tabActChart, tabActData;
        private TabPage tabBinChart, tabBinData;
        private TabPage tabTernChart, tabTernData;
        /// <summary>
        /// InitDataGrid configures each grid once. SetupColumns rebuilds the columns each time a
        /// grid is filled.
        /// </summary>
        private DataGridView dgvSol, dgvAct, dgvBin, dgvTern;

        /// <summary>
        /// Builds the whole UI in code while layout is suspended. Docking depends on the order of
        /// Controls.Add: WinForms docks the last-added controls first. The Fill-docked tab controls
        /// are therefore added before their Top panels, and the main tab control before the top
        /// panel and status strip, so each fills the space the others leave. Each row of inputs
        /// threads one x variable by ref through the helpers.
        /// </summary>
        private void InitializeComponent()
        {
            panelPPSelector = new Panel();
            lblPropertyPackage = new Label();
            cmbPropertyPackage = new ComboBox();
            lblMaterialStream = new Label();
            cmbMaterialStream = new ComboBox();

            tabControl = new TabControl();
            tabSolubility = new TabPage();
            tabActivity = new TabPage();
            tabBinary = new TabPage();
            tabTernary = new TabPage();

            statusStrip = new StatusStrip();
            statusLabel = new ToolStripStatusLabel();
            progressBar = new ToolStripProgressBar();

            // --- Tab 1 Solubility ---
            panelSolControls = new Panel();
            lblSolSalt = new Label(); cmbSolSalt = new ComboBox();
            lblSolCation = new Label(); cmbSolCation = new ComboBox();
            lblSolAnion = new Label(); cmbSolAnion = new ComboBox();
            lblSolNuCat = new Label(); nudSolNuCat = new NumericUpDown();
            lblSolNuAn = new Label(); nudSolNuAn = new NumericUpDown();
            lblSolTmin = new Label(); nudSolTmin = new NumericUpDown();
            lblSolTmax = new Label(); nudSolTmax = new NumericUpDown();
            lblSolPoints = new Label(); nudSolPoints = new NumericUpDown();
            btnSolCalc = new Button(); btnSolExport = new Button(); btnSolExportPng = new Button();
            plotSolChart = new OxyPlot.WindowsForms.PlotView();
            innerTabSol = new TabControl();
            tabSolChart = new TabPage();
            tabSolData = new TabPage();
            dgvSol = new DataGridView();

            // --- Tab 2 Activity ---
            panelActControls = new Panel();
            lblActCation = new Label(); cmbActCation = new ComboBox();
            lblActAnion = new Label(); cmbActAnion = new ComboBox();
            lblActNuCat = new Label(); nudActNuCat = new NumericUpDown();
            lblActNuAn = new Label(); nudActNuAn = new NumericUpDown();
            lblActT = new Label(); nudActT = new NumericUpDown();
            lblActMmax = new Label(); nudActMmax = new NumericUpDown();
            lblActPoints = new Label(); nudActPoints = new NumericUpDown();
            btnActCalc = new Button(); btnActExport = new Button(); btnActExportPng = new Button();
            plotActChart = new OxyPlot.WindowsForms.PlotView();
            innerTabAct = new TabControl();
            tabActChart = new TabPage();
            tabActData = new TabPage();
            dgvAct = new DataGridView();

            // --- Tab 3 Binary ---
            panelBinControls = new Panel();
            lblBinTmin = new Label(); nudBinTmin = new NumericUpDown();
            lblBinTmax = new Label(); nudBinTmax = new NumericUpDown();
            lblBinPoints = new Label(); nudBinPoints = new NumericUpDown();
            btnBinCalc = new Button(); btnBinExport = new Button(); btnBinExportPng = new Button();
            plotBinChart = new OxyPlot.WindowsForms.PlotView();
            innerTabBin = new TabControl();
            tabBinChart = new TabPage();
            tabBinData = new TabPage();
            dgvBin = new DataGridView();

            // --- Tab 4 Ternary ---
            panelTernControls = new Panel();
            lblTernSalt1 = new Label(); cmbTernSalt1 = new ComboBox();
            lblTernCat1 = new Label(); cmbTernCat1 = new ComboBox();
            lblTernAn1 = new Label(); cmbTernAn1 = new ComboBox();
            lblTernNuCat1 = new Label(); nudTernNuCat1 = new NumericUpDown();
            lblTernNuAn1 = new Label(); nudTernNuAn1 = new NumericUpDown();
            lblTernSalt2 = new Label(); cmbTernSalt2 = new ComboBox();
            lblTernCat2 = new Label(); cmbTernCat2 = new ComboBox();
            lblTernAn2 = new Label(); cmbTernAn2 = new ComboBox();
            lblTernNuCat2 = new Label(); nudTernNuCat2 = new NumericUpDown();
            lblTernNuAn2 = new Label(); nudTernNuAn2 = new NumericUpDown();
            lblTernT = new Label(); nudTernT = new NumericUpDown();
            lblTernM1max = new Label(); nudTernM1max = new NumericUpDown();
            lblTernM2max = new Label(); nudTernM2max = new NumericUpDown();
            lblTernGrid = new Label(); nudTernGrid = new NumericUpDown();
            btnTernCalc = new Button(); btnTernExportPng = new Button();
            plotTernChart = new OxyPlot.WindowsForms.PlotView();
            innerTabTern = new TabControl();
            tabTernChart = new TabPage();
            tabTernData = new TabPage();
            dgvTern = new DataGridView();

            tabControl.SuspendLayout();
            tabSolubility.SuspendLayout();
            tabActivity.SuspendLayout();
            tabBinary.SuspendLayout();
            tabTernary.SuspendLayout();
            statusStrip.SuspendLayout();
            SuspendLayout();

            // ---- Top panel (PP + material stream) ----
            panelPPSelector.Dock = DockStyle.Top;
            panelPPSelector.Height = 35;
            panelPPSelector.Padding = new Padding(6, 6, 6, 3);

            lblPropertyPackage.Text = "Property Package:";
            lblPropertyPackage.AutoSize = true;
            lblPropertyPackage.Location = new Point(8, 10);
            panelPPSelector.Controls.Add(lblPropertyPackage);

            cmbPropertyPackage.Location = new Point(120, 6);
            cmbPropertyPackage.Size = new Size(300, 23);
            cmbPropertyPackage.DropDownStyle = ComboBoxStyle.DropDownList;
            panelPPSelector.Controls.Add(cmbPropertyPackage);

            lblMaterialStream.Text = "Material Stream:";
            lblMaterialStream.AutoSize = true;
            lblMaterialStream.Location = new Point(430, 10);
            panelPPSelector.Controls.Add(lblMaterialStream);

            cmbMaterialStream.Location = new Point(535, 6);
            cmbMaterialStream.Size = new Size(100, 23);
            cmbMaterialStream.DropDownStyle = ComboBoxStyle.DropDownList;
            panelPPSelector.Controls.Add(cmbMaterialStream);

            // ---- Main tab control ----
            tabControl.Controls.Add(tabSolubility);
            tabControl.Controls.Add(tabActivity);
            tabControl.Controls.Add(tabBinary);
            tabControl.Controls.Add(tabTernary);
            tabControl.Dock = DockStyle.Fill;
            tabControl.Location = new Point(0, 0);
            tabControl.Name = "tabControl";
            tabControl.SelectedIndex = 0;
            tabControl.Size = new Size(1000, 620);

            // ============================================================
            // BUILD TAB 1 – SOLUBILITY
            // ============================================================
            tabSolubility.Text = "Solubility vs Temperature";
            tabSolubility.Controls.Add(innerTabSol);
            tabSolubility.Controls.Add(panelSolControls);

            innerTabSol.Dock = DockStyle.Fill;
            innerTabSol.Controls.Add(tabSolChart);
            innerTabSol.Controls.Add(tabSolData);
            tabSolChart.Text = "Chart";
            tabSolData.Text = "Data";
            tabSolChart.Controls.Add(plotSolChart);
            tabSolData.Controls.Add(dgvSol);
            InitDataGrid(dgvSol);

            panelSolControls.Dock = DockStyle.Top;
            panelSolControls.Height = 75;
            panelSolControls.Padding = new Padding(6);

            int x1 = 8, y1a = 8, gap = 6;
            AddLabelCombo(panelSolControls, lblSolSalt, "Salt:", cmbSolSalt, ref x1, y1a, 130);
            AddLabelCombo(panelSolControls, lblSolCation, "Cation:", cmbSolCation, ref x1, y1a, 100);
            AddLabelCombo(panelSolControls, lblSolAnion, "Anion:", cmbSolAnion, ref x1, y1a, 100);
            AddLabelNud(panelSolControls, lblSolNuCat, "v+:", nudSolNuCat, ref x1, y1a, 50, 1, 1, 10);
            AddLabelNud(panelSolControls, lblSolNuAn, "v-:", nudSolNuAn, ref x1, y1a, 50, 1, 1, 10);

            int x1b = 8, y1b = 42;
            AddLabelNud(panelSolControls, lblSolTmin, "T min [C]:", nudSolTmin, ref x1b, y1b, 65, 0, -50, 500);
            AddLabelNud(panelSolControls, lblSolTmax, "T max [C]:", nudSolTmax, ref x1b, y1b, 65, 100, -50, 500);
            AddLabelNud(panelSolControls, lblSolPoints, "Points:", nudSolPoints, ref x1b, y1b, 55, 30, 5, 200);

            btnSolCalc.Text = "Calculate";
            btnSolCalc.Location = new Point(x1b + gap, y1b - 2);
            btnSolCalc.Size = new Size(80, 26);
            btnSolCalc.Click += btnSolCalc_Click;
            panelSolControls.Controls.Add(btnSolCalc);
            x1b += 80 + gap + gap;

            btnSolExport.Text = "Export CSV";
            btnSolExport.Location = new Point(x1b + gap, y1b - 2);
            btnSolExport.Size = new Size(80, 26);
            btnSolExport.Click += btnSolExport_Click;
            panelSolControls.Controls.Add(btnSolExport);
            x1b += 80 + gap + gap;

            btnSolExportPng.Text = "Export PNG";
            btnSolExportPng.Location = new Point(x1b + gap, y1b - 2);
            btnSolExportPng.Size = new Size(85, 26);
            btnSolExportPng.Click += btnSolExportPng_Click;
            panelSolControls.Controls.Add(btnSolExportPng);

            plotSolChart.Dock = DockStyle.Fill;
            plotSolChart.BackColor = Color.White;

            // ============================================================
            // BUILD TAB 2 – ACTIVITY
            // ============================================================
            tabActivity.Text = "Activity Coefficients";
            tabActivity.Controls.Add(innerTabAct);
            tabActivity.Controls.Add(panelActControls);

            innerTabAct.Dock = DockStyle.Fill;
            innerTabAct.Controls.Add(tabActChart);
            innerTabAct.Controls.Add(tabActData);
            tabActChart.Text = "Chart";
            tabActData.Text = "Data";
            tabActChart.Controls.Add(plotActChart);
            tabActData.Controls.Add(dgvAct);
            InitDataGrid(dgvAct);

            panelActControls.Dock = DockStyle.Top;
            panelActControls.Height = 75;
            panelActControls.Padding = new Padding(6);

            int x1c = 8, y1c = 8;
            AddLabelCombo(panelActControls, lblActCation, "Cation:", cmbActCation, ref x1c, y1c, 100);
            AddLabelCombo(panelActControls, lblActAnion, "Anion:", cmbActAnion, ref x1c, y1c, 100);
            AddLabelNud(panelActControls, lblActNuCat, "v+:", nudActNuCat, ref x1c, y1c, 50, 1, 1, 10);
            AddLabelNud(panelActControls, lblActNuAn, "v-:", nudActNuAn, ref x1c, y1c, 50, 1, 1, 10);

            int x1d = 8, y1d = 42;
            AddLabelNud(panelActControls, lblActT, "T [C]:", nudActT, ref x1d, y1d, 65, 25, -50, 500);
            AddLabelNud(panelActControls, lblActMmax, "m max:", nudActMmax, ref x1d, y1d, 65, 6, 0, 30);
            AddLabelNud(panelActControls, lblActPoints, "Points:", nudActPoints, ref x1d, y1d, 55, 40, 5, 200);

            btnActCalc.Text = "Calculate";
            btnActCalc.Location = new Point(x1d + gap, y1d - 2);
            btnActCalc.Size = new Size(80, 26);
            btnActCalc.Click += btnActCalc_Click;
            panelActControls.Controls.Add(btnActCalc);
            x1d += 80 + gap + gap;

            btnActExport.Text = "Export CSV";
            btnActExport.Location = new Point(x1d + gap, y1d - 2);
            btnActExport.Size = new Size(80, 26);
            btnActExport.Click += btnActExport_Click;
            panelActControls.Controls.Add(btnActExport);
            x1d += 80 + gap + gap;

            btnActExportPng.Text = "Export PNG";
            btnActExportPng.Location = new Point(x1d + gap, y1d - 2);
            btnActExportPng.Size = new Size(85, 26);
            btnActExportPng.Click += btnActExportPng_Click;
            panelActControls.Controls.Add(btnActExportPng);

            plotActChart.Dock = DockStyle.Fill;
            plotActChart.BackColor = Color.White;

            // ============================================================
            // BUILD TAB 3 – BINARY T–w
            // ============================================================
            tabBinary.Text = "T–w Phase Diagram";
            tabBinary.Controls.Add(innerTabBin);
            tabBinary.Controls.Add(panelBinControls);

            innerTabBin.Dock = DockStyle.Fill;
            innerTabBin.Controls.Add(tabBinChart);
            innerTabBin.Controls.Add(tabBinData);
            tabBinChart.Text = "Chart";
            tabBinData.Text = "Data";
            tabBinChart.Controls.Add(plotBinChart);
            tabBinData.Controls.Add(dgvBin);
            InitDataGrid(dgvBin);

            panelBinControls.Dock = DockStyle.Top;
            panelBinControls.Height = 45;
            panelBinControls.Padding = new Padding(6);

            int x2 = 8, y2 = 8;
            AddLabelNud(panelBinControls, lblBinTmin, "T min [C]:", nudBinTmin, ref x2, y2, 65, 0, -50, 500);
            AddLabelNud(panelBinControls, lblBinTmax, "T max [C]:", nudBinTmax, ref x2, y2, 65, 300, -50, 500);
            AddLabelNud(panelBinControls, lblBinPoints, "Points:", nudBinPoints, ref x2, y2, 55, 30, 5, 200);

            btnBinCalc.Text = "Calculate";
            btnBinCalc.Location = new Point(x2 + gap, y2 - 2);
            btnBinCalc.Size = new Size(80, 26);
            btnBinCalc.Click += btnBinCalc_Click;
            panelBinControls.Controls.Add(btnBinCalc);
            x2 += 80 + gap + gap;

            btnBinExport.Text = "Export CSV";
            btnBinExport.Location = new Point(x2 + gap, y2 - 2);
            btnBinExport.Size = new Size(80, 26);
            btnBinExport.Click += btnBinExport_Click;
            panelBinControls.Controls.Add(btnBinExport);
            x2 += 80 + gap + gap;

            btnBinExportPng.Text = "Export PNG";
            btnBinExportPng.Location = new Point(x2 + gap, y2 - 2);
            btnBinExportPng.Size = new Size(85, 26);
            btnBinExportPng.Click += btnBinExportPng_Click;
            panelBinControls.Controls.Add(btnBinExportPng);

            plotBinChart.Dock = DockStyle.Fill;
            plotBinChart.BackColor = Color.White;

            // ============================================================
            // BUILD TAB 4 – TERNARY
            // ============================================================
            tabTernary.Text = "Ternary Phase Diagram";
            tabTernary.Controls.Add(innerTabTern);
            tabTernary.Controls.Add(panelTernControls);

            innerTabTern.Dock = DockStyle.Fill;
            innerTabTern.Controls.Add(tabTernChart);
            innerTabTern.Controls.Add(tabTernData);
            tabTernChart.Text = "Chart";
            tabTernData.Text = "Data";
            tabTernChart.Controls.Add(plotTernChart);
            tabTernData.Controls.Add(dgvTern);
            InitDataGrid(dgvTern);

            panelTernControls.Dock = DockStyle.Top;
            panelTernControls.Height = 105;
            panelTernControls.Padding = new Padding(6);

            int x3 = 8, y3a = 8;
            AddLabelCombo(panelTernControls, lblTernSalt1, "Salt 1:", cmbTernSalt1, ref x3, y3a, 130);
            AddLabelCombo(panelTernControls, lblTernCat1, "Cat1:", cmbTernCat1, ref x3, y3a, 90);
            AddLabelCombo(panelTernControls, lblTernAn1, "An1:", cmbTernAn1, ref x3, y3a, 90);
            AddLabelNud(panelTernControls, lblTernNuCat1, "v+:", nudTernNuCat1, ref x3, y3a, 45, 1, 1, 10);
            AddLabelNud(panelTernControls, lblTernNuAn1, "v-:", nudTernNuAn1, ref x3, y3a, 45, 1, 1, 10);

            int x3b = 8, y3b = 38;
            AddLabelCombo(panelTernControls, lblTernSalt2, "Salt 2:", cmbTernSalt2, ref x3b, y3b, 130);
            AddLabelCombo(panelTernControls, lblTernCat2, "Cat2:", cmbTernCat2, ref x3b, y3b, 90);
            AddLabelCombo(panelTernControls, lblTernAn2, "An2:", cmbTernAn2, ref x3b, y3b, 90);
            AddLabelNud(panelTernControls, lblTernNuCat2, "v+:", nudTernNuCat2, ref x3b, y3b, 45, 1, 1, 10);
            AddLabelNud(panelTernControls, lblTernNuAn2, "v-:", nudTernNuAn2, ref x3b, y3b, 45, 1, 1, 10);

            int x3c = 8, y3c = 70;
            AddLabelNud(panelTernControls, lblTernT, "T [C]:", nudTernT, ref x3c, y3c, 65, 25, -50, 500);
            AddLabelNud(panelTernControls, lblTernM1max, "m1 max:", nudTernM1max, ref x3c, y3c, 60, 8, 1, 30);
            AddLabelNud(panelTernControls, lblTernM2max, "m2 max:", nudTernM2max, ref x3c, y3c, 60, 8, 1, 30);
            AddLabelNud(panelTernControls, lblTernGrid, "Grid:", nudTernGrid, ref x3c, y3c, 50, 25, 5, 100);

            btnTernCalc.Text = "Calculate";
            btnTernCalc.Location = new Point(x3c + gap, y3c - 2);
            btnTernCalc.Size = new Size(80, 26);
            btnTernCalc.Click += btnTernCalc_Click;
            panelTernControls.Controls.Add(btnTernCalc);
            x3c += 80 + gap + gap;

            btnTernExportPng.Text = "Export PNG";
            btnTernExportPng.Location = new Point(x3c + gap, y3c - 2);
            btnTernExportPng.Size = new Size(85, 26);
            btnTernExportPng.Click += btnTernExportPng_Click;
            panelTernControls.Controls.Add(btnTernExportPng);

            plotTernChart.Dock = DockStyle.Fill;
            plotTernChart.BackColor = Color.White;

            // ---- Status strip ----
            statusStrip.Items.AddRange(new ToolStripItem[] { statusLabel, progressBar });
            statusStrip.Location = new Point(0, 620);
            statusLabel.Text = "Ready";
            statusLabel.Spring = true;
            statusLabel.TextAlign = ContentAlignment.MiddleLeft;
            progressBar.Size = new Size(200, 16);
            progressBar.Visible = false;

            // ---- Form ----
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(1000, 645);
            Controls.Add(tabControl);
            Controls.Add(panelPPSelector);
            Controls.Add(statusStrip);
            MinimumSize = new Size(800, 500);
            Name = "FormPhaseDiagram";
            Text = "Electrolyte Phase Diagram Utility";
            Icon = global::WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram.Properties.Resources.Test_Tube1;
            StartPosition = FormStartPosition.CenterScreen;
            Load += FormPhaseDiagram_Load;

            tabControl.ResumeLayout(false);
            tabSolubility.ResumeLayout(false);
            tabActivity.ResumeLayout(false);
            tabBinary.ResumeLayout(false);
            tabTernary.ResumeLayout(false);
            statusStrip.ResumeLayout(false);
            statusStrip.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        // Helpers for compact layout construction
        private void AddLabelCombo(Panel panel, Label lbl, string text, ComboBox cmb, ref int x, int y, int cmbWidth)
        {
            // Places the label at (x, y+3) and advances x past it by PreferredWidth + 3, then past
            // the combo by its width + 8. With x = 8, a 30-pixel label and a width of 130, the
            // combo sits at 41 and x becomes 179.
            lbl.Text = text;
            lbl.AutoSize = true;
            lbl.Location = new Point(x, y + 3);
            panel.Controls.Add(lbl);
            x += lbl.PreferredWidth + 3;

            cmb.Location = new Point(x, y);
            cmb.Size = new Size(cmbWidth, 23);
            // DropDownList limits the choice to listed names, so SelectedItem.ToString() always
            // yields one of the species names.
            cmb.DropDownStyle = ComboBoxStyle.DropDownList;
            panel.Controls.Add(cmb);
            x += cmbWidth + 8;
        }

        /// <summary>
        /// Read-only, with no blank new-row line. Columns stretch to fill the width, and copying to
        /// the clipboard includes the header text.
        /// </summary>
        private static void InitDataGrid(DataGridView g)
        {
            g.Dock = DockStyle.Fill;
            g.ReadOnly = true;
            g.AllowUserToAddRows = false;
            g.AllowUserToDeleteRows = false;
            g.AllowUserToResizeRows = false;
            g.RowHeadersVisible = false;
            g.BackgroundColor = Color.White;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            g.SelectionMode = DataGridViewSelectionMode.CellSelect;
            g.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithAutoHeaderText;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
        }

        /// <summary>
        /// Same layout rule as AddLabelCombo. Minimum and Maximum are set before Value because
        /// NumericUpDown rejects a value outside its current range. For example, the T–w T max
        /// default of 300 would exceed the default Maximum of 100.
        /// </summary>
        private void AddLabelNud(Panel panel, Label lbl, string text, NumericUpDown nud, ref int x, int y,
            int nudWidth, decimal defaultVal, decimal min, decimal max)
        {
            lbl.Text = text;
            lbl.AutoSize = true;
            lbl.Location = new Point(x, y + 3);
            panel.Controls.Add(lbl);
            x += lbl.PreferredWidth + 3;

            nud.Location = new Point(x, y);
            nud.Size = new Size(nudWidth, 23);
            nud.Minimum = min;
            nud.Maximum = max;
            nud.Value = defaultVal;
            // A maximum of 10 or less gives one decimal place, so the v+ and v- inputs (1–10) show
            // tenths. Ranges up to 30, 100, 200 or 500 show whole numbers.
            nud.DecimalPlaces = max <= 10 ? 1 : 0;
            panel.Controls.Add(nud);
            x += nudWidth + 8;
        }

        #endregion
    }
}
