/*
 * Hosts an electrolyte phase-diagram window for a flowsheet, with four calculations: salt
 * solubility against temperature, activity coefficients against molality, a
 * temperature–mass-fraction diagram, and a two-salt ternary diagram. Picking a property package
 * and then a material stream points the package at that stream and refills every species drop-down
 * from the package's species list. Each Calculate button reads its inputs on the UI thread and
 * runs a PhaseDiagramCalculator method on a BackgroundWorker. When the worker finishes, control
 * returns to the UI thread, which rebuilds the plot through PhaseDiagramPlotModels, fills the Data
 * grid and keeps the result for CSV and PNG export. The property package, its current stream and
 * the last results are shared by all four tabs.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using Eto.Drawing;
using Eto.Forms;
using Eto.OxyPlot;
using WELNOLIO.Interfaces;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Thermodynamics.PropertyPackages;
using OxyPlot;
using OxyPlot.WindowsForms;
using VerticalAlignment = Eto.Forms.VerticalAlignment;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram.FormsEto
{
    /// <summary>
    /// Eto.Forms version of the electrolyte phase-diagram utility form.
    /// Uses Eto.OxyPlot for the plot panels.
    /// </summary>
    public partial class FormPhaseDiagramEto : Form
    {
        // Cached species info -- rebuilt whenever the PP or stream changes
        private List<EquilibriumSpeciesInfo> _speciesInfo;
        /// <summary>
        /// Holds the worker for the calculation that is running or ran last; each Run method
        /// replaces it with a new one from CreateWorker.
        /// </summary>
        private BackgroundWorker _worker;

        // Last computed diagrams -- kept for export
        private SolubilityCurve _lastSolubility;
        /// <summary>
        /// These stay null until a calculation of that kind finishes, and are reset to null
        /// whenever the stream changes. Export then reports that there is no data.
        /// </summary>
        private ActivityCurve _lastActivity;
        private BinaryPhaseDiagram _lastBinary;
        private TernaryPhaseDiagram _lastTernary;

        /// <summary>
        /// Supplied by the caller and kept for the window's lifetime; it has a private setter, so
        /// nothing outside the form can swap it.
        /// </summary>
        public IFlowsheet Flowsheet { get; private set; }
        /// <summary>
        /// Set from the package drop-down's selected item tag; stays null until a package is
        /// chosen, and every Run method returns early while it is null.
        /// </summary>
        public BaseElectrolytePropertyPackage PropertyPackage { get; private set; }

        /// <summary>
        /// Build must run before LoadFlowsheet, because Build creates every control and field that
        /// the loading and selection handlers touch.
        /// </summary>
        public FormPhaseDiagramEto(IFlowsheet flowsheet)
        {
            Flowsheet = flowsheet;
            Title = "Electrolyte Phase Diagram Utility";
            ClientSize = new Size(1000, 700);
            Build();
            LoadFlowsheet();
        }

        // ==================== UI ====================
        private void Build()
        {
            // Property package + material stream selector bar
            _ddPP = new DropDown { Width = 320 };
            // Changing either selector rebuilds the species lists and clears all results. A choice
            // made in the other selector stays in place.
            _ddPP.SelectedIndexChanged += (s, e) => OnPPChanged();
            _ddStream = new DropDown { Width = 200 };
            _ddStream.SelectedIndexChanged += (s, e) => OnStreamChanged();

            // The last cell is an empty scaling panel, so the labels and drop-downs keep their
            // widths and stay packed to the left.
            var ppBar = new TableLayout
            {
                Padding = new Eto.Drawing.Padding(8, 6),
                Spacing = new Eto.Drawing.Size(6, 0),
                Rows =
                {
                    new TableRow(
                        new TableCell(new Label { Text = "Property Package:", VerticalAlignment = VerticalAlignment.Center }, false),
                        new TableCell(_ddPP, false),
                        new TableCell(new Panel { Width = 12 }, false),
                        new TableCell(new Label { Text = "Material Stream:", VerticalAlignment = VerticalAlignment.Center }, false),
                        new TableCell(_ddStream, false),
                        new TableCell(new Panel(), true)
                    )
                }
            };

            // Each tab's builder also assigns that tab's input controls, plot, grid and row
            // collection to fields, so they all exist once Build returns.
            var tabs = new TabControl
            {
                Pages =
                {
                    new TabPage { Text = "Solubility vs Temperature", Content = BuildSolubilityTab() },
                    new TabPage { Text = "Activity Coefficients",     Content = BuildActivityTab() },
                    new TabPage { Text = "T–w Phase Diagram",         Content = BuildBinaryTab() },
                    new TabPage { Text = "Ternary Phase Diagram",     Content = BuildTernaryTab() }
                }
            };

            // The progress bar runs from 0 to 100 and is hidden until SetBusy(true) shows it
            // during a calculation.
            _lblStatus = new Label { Text = "Ready", VerticalAlignment = VerticalAlignment.Center };
            _progress = new ProgressBar { Visible = false, Width = 200, MinValue = 0, MaxValue = 100 };

            // The status label's cell scales and the progress bar's does not, so the bar stays
            // pinned to the right edge at a fixed width.
            var statusBar = new TableLayout
            {
                Rows =
                {
                    new TableRow(new TableCell(_lblStatus, true), new TableCell(_progress, false))
                },
                Padding = new Eto.Drawing.Padding(8, 4),
                Spacing = new Size(6, 0)
            };

            // Only the middle row has ScaleHeight, so the tab control takes all spare height while
            // the selector bar and status bar keep their natural height.
            Content = new TableLayout
            {
                Rows =
                {
                    new TableRow(ppBar),
                    new TableRow(new TableCell(tabs, true)) { ScaleHeight = true },
                    new TableRow(statusBar)
                }
            };
        }

        /// <summary>
        /// The salt, cation and anion lists start empty and are filled by AssignStreamAndRefresh;
        /// the temperatures are entered in °C and converted to kelvin only when the calculation
        /// runs.
        /// </summary>
        private Control BuildSolubilityTab()
        {
            _ddSolSalt = new DropDown { Width = 140 };
            _ddSolCation = new DropDown { Width = 110 };
            _ddSolAnion = new DropDown { Width = 110 };
            // The stoichiometric counts allow whole numbers from 1 to 10, so a salt that splits
            // into one cation and two anions uses v+ = 1 and v- = 2.
            _nudSolNuCat = MakeNud(1, 1, 10, 0);
            _nudSolNuAn = MakeNud(1, 1, 10, 0);
            _nudSolTmin = MakeNud(0, -50, 500, 0);
            _nudSolTmax = MakeNud(100, -50, 500, 0);
            // Sets how many temperatures are sampled, from 5 to 200, between T min and T max.
            _nudSolPoints = MakeNud(30, 5, 200, 0);
            _btnSolCalc = new Button { Text = "Calculate" };
            _btnSolCalc.Click += (s, e) => RunSolubility();
            var btnSolCsv = new Button { Text = "Export CSV" };
            btnSolCsv.Click += (s, e) => ExportSolubilityCsv();
            var btnSolPng = new Button { Text = "Export PNG" };
            // The null-conditional passes null if the plot is missing, and ExportPng then shows
            // the no-chart message.
            btnSolPng.Click += (s, e) => ExportPng(_plotSol?.Model);

            var controls = new TableLayout
            {
                Rows =
                {
                    new TableRow(L("Salt:"), _ddSolSalt, L("Cation:"), _ddSolCation, L("Anion:"), _ddSolAnion,
                                 L("v+:"), _nudSolNuCat, L("v-:"), _nudSolNuAn, null),
                    new TableRow(L("T min [C]:"), _nudSolTmin, L("T max [C]:"), _nudSolTmax,
                                 L("Points:"), _nudSolPoints,
                                 new TableCell(_btnSolCalc, false), new TableCell(btnSolCsv, false), new TableCell(btnSolPng, false), null)
                },
                Padding = new Eto.Drawing.Padding(6),
                Spacing = new Size(6, 4)
            };

            // An empty PlotModel has no series, so PNG export refuses until a calculation fills
            // it.
            _plotSol = new Plot { Model = new PlotModel() };
            _solRows = new ObservableCollection<SolRow>();
            _gvSol = MakeGrid();
            _gvSol.Columns.Add(TextCol<SolRow>("T [°C]", r => r.T));
            _gvSol.Columns.Add(TextCol<SolRow>("Solubility [mol/kg]", r => r.S));
            _gvSol.Columns.Add(TextCol<SolRow>("Converged", r => r.C));
            // The grid is bound to the collection once here; later runs clear and refill that same
            // collection rather than replacing it.
            _gvSol.DataStore = _solRows;

            return TabbedPanel(controls, _plotSol, _gvSol);
        }

        /// <summary>
        /// This tab needs no salt, only a cation/anion pair at one temperature, sampled from zero
        /// up to m max.
        /// </summary>
        private Control BuildActivityTab()
        {
            _ddActCation = new DropDown { Width = 110 };
            _ddActAnion = new DropDown { Width = 110 };
            _nudActNuCat = MakeNud(1, 1, 10, 0);
            _nudActNuAn = MakeNud(1, 1, 10, 0);
            _nudActT = MakeNud(25, -50, 500, 0);
            // m max has one decimal place and runs from 0 to 30 mol/kg; the default is 6.0.
            _nudActMmax = MakeNud(6.0, 0, 30, 1);
            _nudActPoints = MakeNud(40, 5, 200, 0);
            _btnActCalc = new Button { Text = "Calculate" };
            _btnActCalc.Click += (s, e) => RunActivity();
            var btnActCsv = new Button { Text = "Export CSV" };
            btnActCsv.Click += (s, e) => ExportActivityCsv();
            var btnActPng = new Button { Text = "Export PNG" };
            btnActPng.Click += (s, e) => ExportPng(_plotAct?.Model);

            var controls = new TableLayout
            {
                Rows =
                {
                    new TableRow(L("Cation:"), _ddActCation, L("Anion:"), _ddActAnion,
                                 L("v+:"), _nudActNuCat, L("v-:"), _nudActNuAn, null),
                    new TableRow(L("T [C]:"), _nudActT, L("m max:"), _nudActMmax, L("Points:"), _nudActPoints,
                                 new TableCell(_btnActCalc, false), new TableCell(btnActCsv, false), new TableCell(btnActPng, false), null)
                },
                Padding = new Eto.Drawing.Padding(6),
                Spacing = new Size(6, 4)
            };

            // Same chart-and-grid arrangement as the solubility tab, with five preformatted string
            // columns per point.
            _plotAct = new Plot { Model = new PlotModel() };
            _actRows = new ObservableCollection<ActRow>();
            _gvAct = MakeGrid();
            _gvAct.Columns.Add(TextCol<ActRow>("Molality [mol/kg]", r => r.M));
            _gvAct.Columns.Add(TextCol<ActRow>("γ", r => r.G));
            _gvAct.Columns.Add(TextCol<ActRow>("log γ", r => r.LnG));
            _gvAct.Columns.Add(TextCol<ActRow>("γ±", r => r.Gpm));
            _gvAct.Columns.Add(TextCol<ActRow>("log γ±", r => r.LnGpm));
            _gvAct.DataStore = _actRows;

            return TabbedPanel(controls, _plotAct, _gvAct);
        }

        /// <summary>
        /// This tab takes no species input. It reads the species from the current stream and
        /// computes all precipitation reactions over the temperature range.
        /// </summary>
        private Control BuildBinaryTab()
        {
            _nudBinTmin = MakeNud(0, -50, 500, 0);
            _nudBinTmax = MakeNud(300, -50, 500, 0);
            _nudBinPoints = MakeNud(30, 5, 200, 0);
            _btnBinCalc = new Button { Text = "Calculate" };
            _btnBinCalc.Click += (s, e) => RunBinary();
            var btnBinCsv = new Button { Text = "Export CSV" };
            btnBinCsv.Click += (s, e) => ExportBinaryCsv();
            var btnBinPng = new Button { Text = "Export PNG" };
            btnBinPng.Click += (s, e) => ExportPng(_plotBin?.Model);

            var controls = new TableLayout
            {
                Rows =
                {
                    new TableRow(L("T min [C]:"), _nudBinTmin, L("T max [C]:"), _nudBinTmax,
                                 L("Points:"), _nudBinPoints,
                                 new TableCell(_btnBinCalc, false), new TableCell(btnBinCsv, false), new TableCell(btnBinPng, false), null)
                },
                Padding = new Eto.Drawing.Padding(6),
                Spacing = new Size(6, 4)
            };

            // The grid lists one row per point of each reaction branch, flattened in branch order
            // by FillBinaryGrid.
            _plotBin = new Plot { Model = new PlotModel() };
            _binRows = new ObservableCollection<BinRow>();
            _gvBin = MakeGrid();
            _gvBin.Columns.Add(TextCol<BinRow>("Reaction", r => r.Rxn));
            _gvBin.Columns.Add(TextCol<BinRow>("T [°C]", r => r.T));
            _gvBin.Columns.Add(TextCol<BinRow>("Mass fraction", r => r.W));
            _gvBin.Columns.Add(TextCol<BinRow>("Molality [mol/kg]", r => r.M));
            _gvBin.DataStore = _binRows;

            return TabbedPanel(controls, _plotBin, _gvBin);
        }

        /// <summary>
        /// Each salt needs its own salt, cation, anion and stoichiometry, so there are two parallel
        /// sets of inputs.
        /// </summary>
        private Control BuildTernaryTab()
        {
            _ddTernSalt1 = new DropDown { Width = 140 };
            _ddTernCat1 = new DropDown { Width = 100 };
            _ddTernAn1 = new DropDown { Width = 100 };
            _nudTernNuCat1 = MakeNud(1, 1, 10, 0);
            _nudTernNuAn1 = MakeNud(1, 1, 10, 0);
            _ddTernSalt2 = new DropDown { Width = 140 };
            _ddTernCat2 = new DropDown { Width = 100 };
            _ddTernAn2 = new DropDown { Width = 100 };
            _nudTernNuCat2 = MakeNud(1, 1, 10, 0);
            _nudTernNuAn2 = MakeNud(1, 1, 10, 0);
            _nudTernT = MakeNud(25, -50, 500, 0);
            // The molality ranges start at 1 rather than 0, so each salt axis always spans at
            // least 1 mol/kg.
            _nudTernM1max = MakeNud(8.0, 1, 30, 1);
            _nudTernM2max = MakeNud(8.0, 1, 30, 1);
            // Sets how many steps there are along each molality axis, from 5 to 100.
            _nudTernGrid = MakeNud(25, 5, 100, 0);
            _btnTernCalc = new Button { Text = "Calculate" };
            _btnTernCalc.Click += (s, e) => RunTernary();
            var btnTernPng = new Button { Text = "Export PNG" };
            // This tab has no CSV button; only the chart can be exported.
            btnTernPng.Click += (s, e) => ExportPng(_plotTern?.Model);

            var controls = new TableLayout
            {
                Rows =
                {
                    new TableRow(L("Salt 1:"), _ddTernSalt1, L("Cat1:"), _ddTernCat1, L("An1:"), _ddTernAn1,
                                 L("v+:"), _nudTernNuCat1, L("v-:"), _nudTernNuAn1, null),
                    new TableRow(L("Salt 2:"), _ddTernSalt2, L("Cat2:"), _ddTernCat2, L("An2:"), _ddTernAn2,
                                 L("v+:"), _nudTernNuCat2, L("v-:"), _nudTernNuAn2, null),
                    new TableRow(L("T [C]:"), _nudTernT, L("m1 max:"), _nudTernM1max, L("m2 max:"), _nudTernM2max,
                                 L("Grid:"), _nudTernGrid, new TableCell(_btnTernCalc, false), new TableCell(btnTernPng, false), null)
                },
                Padding = new Eto.Drawing.Padding(6),
                Spacing = new Size(6, 4)
            };

            // The grid shows each grid point's molalities, its region label from FillTernaryGrid,
            // and whether it converged.
            _plotTern = new Plot { Model = new PlotModel() };
            _ternRows = new ObservableCollection<TernRow>();
            _gvTern = MakeGrid();
            _gvTern.Columns.Add(TextCol<TernRow>("m1 [mol/kg]", r => r.M1));
            _gvTern.Columns.Add(TextCol<TernRow>("m2 [mol/kg]", r => r.M2));
            _gvTern.Columns.Add(TextCol<TernRow>("Region", r => r.Region));
            _gvTern.Columns.Add(TextCol<TernRow>("Converged", r => r.Conv));
            _gvTern.DataStore = _ternRows;

            return TabbedPanel(controls, _plotTern, _gvTern);
        }

        /// <summary>
        /// Builds a non-scaling, vertically centred label cell so that labels in the input rows
        /// keep their natural width.
        /// </summary>
        private static TableCell L(string text) =>
            new TableCell(new Label { Text = text, VerticalAlignment = VerticalAlignment.Center }, false);

        /// <summary>
        /// Every stepper gets a fixed width of 70. Steppers with decimals = 0 hold whole values, so
        /// the later (int) casts drop nothing.
        /// </summary>
        private static NumericStepper MakeNud(double value, double min, double max, int decimals) =>
            new NumericStepper { Value = value, MinValue = min, MaxValue = max, DecimalPlaces = decimals, Width = 70 };

        /// <summary>
        /// Read-only single-selection grid with both grid lines and a header, shared by all four
        /// Data tabs.
        /// </summary>
        private static GridView MakeGrid() => new GridView
        {
            GridLines = GridLines.Both,
            AllowMultipleSelection = false,
            ShowHeader = true
        };

        /// <summary>
        /// Binds a read-only text cell to a string property of the row type through an expression,
        /// so the row classes expose already formatted strings.
        /// </summary>
        private static GridColumn TextCol<T>(string header, System.Linq.Expressions.Expression<Func<T, string>> prop) =>
            new GridColumn
            {
                HeaderText = header,
                DataCell = new TextBoxCell { Binding = Binding.Property<T, string>(prop) },
                Editable = false,
                AutoSize = true,
                Resizable = true
            };

        /// <summary>
        /// Input controls sit in a non-scaling top row, and the Chart/Data sub-tabs fill the rest
        /// of the tab's height.
        /// </summary>
        private static Control TabbedPanel(Control controls, Control chart, Control data) =>
            new TableLayout
            {
                Rows =
                {
                    new TableRow(new TableCell(controls)),
                    new TableRow(new TableCell(new TabControl
                    {
                        Pages =
                        {
                            new TabPage { Text = "Chart", Content = chart },
                            new TabPage { Text = "Data", Content = data }
                        }
                    }, true)) { ScaleHeight = true }
                }
            };

        // ==================== Loading ====================
        private void OnPPChanged()
        {
            // Yields null when nothing is selected or the tag is not an electrolyte package;
            // PropertyPackage then becomes null and the Run methods do nothing.
            PropertyPackage = (_ddPP.SelectedValue as ListItem)?.Tag as BaseElectrolytePropertyPackage;
            if (PropertyPackage == null) return;

            // If a stream is already selected, refresh species info immediately
            AssignStreamAndRefresh();
        }

        /// <summary>
        /// Ignored until a package has been chosen, since the stream is attached to the package.
        /// </summary>
        private void OnStreamChanged()
        {
            if (PropertyPackage == null) return;
            AssignStreamAndRefresh();
        }

        private void AssignStreamAndRefresh()
        {
            // The stream comes from the selected item's Tag; a missing selection or a tag that is
            // not a material stream stops here with a status message, and the old species lists
            // stay.
            var li = _ddStream.SelectedValue as ListItem;
            var stream = (li?.Tag as ISimulationObject) as IMaterialStream;
            if (stream == null)
            {
                _lblStatus.Text = "Please select a material stream.";
                return;
            }
            // The stream is assigned before GetSpeciesInfo and before any calculation. GetPressure
            // and the calculator both read the package's current stream, so this must come first.
            PropertyPackage.CurrentMaterialStream = stream;

            // The same species list feeds all tabs. A species with charge 0 goes into neither ion
            // list, and only entries flagged IsSalt go into the salt lists.
            _speciesInfo = PhaseDiagramCalculator.GetSpeciesInfo(PropertyPackage);
            var salts = _speciesInfo.Where(s => s.IsSalt).Select(s => s.Name).ToArray();
            var cations = _speciesInfo.Where(s => s.Charge > 0).Select(s => s.Name).ToArray();
            var anions = _speciesInfo.Where(s => s.Charge < 0).Select(s => s.Name).ToArray();

            // FillCombo selects the first entry of a non-empty list, so every tab has a default
            // choice straight after a stream is picked.
            FillCombo(_ddSolSalt, salts);
            FillCombo(_ddSolCation, cations);
            FillCombo(_ddSolAnion, anions);

            FillCombo(_ddActCation, cations);
            FillCombo(_ddActAnion, anions);

            FillCombo(_ddTernSalt1, salts);
            FillCombo(_ddTernCat1, cations);
            FillCombo(_ddTernAn1, anions);
            FillCombo(_ddTernSalt2, salts);
            FillCombo(_ddTernCat2, cations);
            FillCombo(_ddTernAn2, anions);

            // Clear plots and grids from a previous stream
            _lastSolubility = null;
            // Dropping the stored results makes CSV export report no data rather than write
            // figures from the previous stream.
            _lastActivity = null;
            _lastBinary = null;
            _lastTernary = null;
            // Replacing each plot's model with an empty one also makes PNG export refuse, because
            // the new model has no series.
            if (_plotSol != null) { _plotSol.Model = new PlotModel(); _plotSol.Invalidate(); }
            if (_plotAct != null) { _plotAct.Model = new PlotModel(); _plotAct.Invalidate(); }
            if (_plotBin != null) { _plotBin.Model = new PlotModel(); _plotBin.Invalidate(); }
            if (_plotTern != null) { _plotTern.Model = new PlotModel(); _plotTern.Invalidate(); }
            // Clearing the bound collections empties the Data grids; the null-conditional covers a
            // collection that has not been created yet.
            _solRows?.Clear();
            _actRows?.Clear();
            _binRows?.Clear();
            _ternRows?.Clear();
        }

        /// <summary>
        /// Drop-down items are plain strings here, so Sel later reads back the species name from
        /// the item text.
        /// </summary>
        private static void FillCombo(DropDown dd, string[] items)
        {
            dd.Items.Clear();
            foreach (var i in items) dd.Items.Add(i);
            // An empty list leaves SelectedIndex at -1, which Sel turns into null, and the Run
            // methods then return without running.
            if (items.Length > 0) dd.SelectedIndex = 0;
        }

        /// <summary>
        /// Returns the selected item's text, or null when nothing is selected, e.g. when the list
        /// was filled with no species.
        /// </summary>
        private static string Sel(DropDown dd) =>
            dd.SelectedIndex < 0 ? null : dd.Items[dd.SelectedIndex].Text;

        /// <summary>
        /// A new worker per run, with progress and cancellation turned on; it is handed to the
        /// calculator, which can then report progress through it.
        /// </summary>
        private BackgroundWorker CreateWorker()
        {
            var w = new BackgroundWorker { WorkerReportsProgress = true, WorkerSupportsCancellation = true };
            // ProgressChanged is posted to the UI thread with AsyncInvoke, and the percentage is
            // clamped to 0–100 so the bar never goes out of range: 120 shows as 100 and -5 as 0.
            w.ProgressChanged += (s, e) => Application.Instance.AsyncInvoke(() =>
            {
                _progress.Value = Math.Max(0, Math.Min(100, e.ProgressPercentage));
            });
            return w;
        }

        /// <summary>
        /// Greys out all four Calculate buttons and both selectors during a run, so a second run
        /// cannot start and the package or stream cannot change underneath the worker.
        /// </summary>
        private void SetBusy(bool busy, string message = "")
        {
            _progress.Visible = busy;
            // The status label shows the message while busy, or "Ready" afterwards; the completion
            // handlers then overwrite it with a result summary.
            _lblStatus.Text = busy ? message : "Ready";
            if (_btnSolCalc != null) _btnSolCalc.Enabled = !busy;
            if (_btnActCalc != null) _btnActCalc.Enabled = !busy;
            if (_btnBinCalc != null) _btnBinCalc.Enabled = !busy;
            if (_btnTernCalc != null) _btnTernCalc.Enabled = !busy;
            if (_ddPP != null) _ddPP.Enabled = !busy;
            if (_ddStream != null) _ddStream.Enabled = !busy;
        }

        // ==================== Calculations ====================
        private double GetPressure() =>
            PropertyPackage.CurrentMaterialStream.Phases[0].Properties.pressure.GetValueOrDefault(101325.0);

        /// <summary>
        /// Every input is read into locals on the UI thread before the worker starts, so the
        /// background code never touches Eto controls.
        /// </summary>
        private void RunSolubility()
        {
            if (PropertyPackage == null) return;
            string salt = Sel(_ddSolSalt);
            string cat = Sel(_ddSolCation);
            string an = Sel(_ddSolAnion);
            if (salt == null || cat == null || an == null) return;
            int nuCat = (int)_nudSolNuCat.Value;
            int nuAn = (int)_nudSolNuAn.Value;
            // Converts °C to kelvin, e.g. the default T max of 100 °C becomes 373.15 K.
            double Tmin = _nudSolTmin.Value + 273.15;
            double Tmax = _nudSolTmax.Value + 273.15;
            int nPoints = (int)_nudSolPoints.Value;
            double P = GetPressure();

            SetBusy(true, "Calculating solubility of " + salt + "...");
            _worker = CreateWorker();
            _worker.DoWork += (s, e) =>
            {
                // The result is stored in e.Result and passed to RunWorkerCompleted; an exception
                // thrown here ends up in e.Error instead.
                e.Result = PhaseDiagramCalculator.CalcSolubilityVsTemperature(
                    PropertyPackage, salt, cat, an, nuCat, nuAn, Tmin, Tmax, nPoints, P, _worker);
            };
            // Completion is posted to the UI thread with AsyncInvoke, because the plot, grid and
            // label are updated there.
            _worker.RunWorkerCompleted += (s, e) => Application.Instance.AsyncInvoke(() =>
            {
                SetBusy(false);
                // e.Error is checked before e.Result, since BackgroundWorker throws when Result is
                // read after a failed run.
                if (e.Error != null) { ShowError(e.Error); return; }
                // The `as` cast yields null for an unexpected result; the plot then falls back to
                // an empty model, the grid is emptied and the count is 0.
                _lastSolubility = e.Result as SolubilityCurve;
                _plotSol.Model = PhaseDiagramPlotModels.BuildSolubilityModel(_lastSolubility) ?? new PlotModel();
                _plotSol.Invalidate();
                FillSolubilityGrid(_lastSolubility);
                // Counts only converged points. With zero converged points and a non-empty
                // diagnostic, the status leads with "No converged points."; otherwise it shows the
                // count followed by any diagnostic.
                int n = _lastSolubility?.Points.Count(p => p.Converged) ?? 0;
                string diag = _lastSolubility?.Diagnostic ?? "";
                _lblStatus.Text = n == 0 && !string.IsNullOrEmpty(diag)
                    ? "No converged points. " + diag
                    : string.Format("Solubility: {0} converged points. {1}", n, diag);
            });
            _worker.RunWorkerAsync();
        }

        /// <summary>
        /// Lists every point, converged or not. Temperatures are shown in °C with two decimals, and
        /// NaN concentrations are left blank.
        /// </summary>
        private void FillSolubilityGrid(SolubilityCurve curve)
        {
            _solRows.Clear();
            if (curve == null) return;
            foreach (var p in curve.Points)
            {
                // These strings use the current UI culture, so the decimal separator may be a
                // comma here, unlike in the invariant-culture CSV.
                _solRows.Add(new SolRow
                {
                    T = (p.Temperature - 273.15).ToString("F2"),
                    S = double.IsNaN(p.Concentration) ? "" : p.Concentration.ToString("F4"),
                    C = p.Converged ? "yes" : "no"
                });
            }
        }

        private void ExportSolubilityCsv()
        {
            // Writes one line per point, converged or not, in invariant culture so the decimal
            // separator is always a period; a NaN concentration is written as "NaN".
            ExportCsv(_lastSolubility?.Points, "T_C,Solubility_mol_kg",
                      p => string.Format(CultureInfo.InvariantCulture, "{0:F2},{1:F4}", p.Temperature - 273.15, p.Concentration));
        }

        /// <summary>
        /// Same pattern as RunSolubility, with no salt: one temperature and molalities sampled up
        /// to m max.
        /// </summary>
        private void RunActivity()
        {
            if (PropertyPackage == null) return;
            string cat = Sel(_ddActCation);
            string an = Sel(_ddActAnion);
            if (cat == null || an == null) return;
            int nuCat = (int)_nudActNuCat.Value;
            int nuAn = (int)_nudActNuAn.Value;
            double T = _nudActT.Value + 273.15;
            double mMax = _nudActMmax.Value;
            int nPoints = (int)_nudActPoints.Value;
            double P = GetPressure();

            SetBusy(true, "Calculating activity coefficients for " + cat + "/" + an + "...");
            _worker = CreateWorker();
            _worker.DoWork += (s, e) =>
            {
                e.Result = PhaseDiagramCalculator.CalcActivityVsConcentration(
                    PropertyPackage, cat, an, nuCat, nuAn, T, P, mMax, nPoints, _worker);
            };
            _worker.RunWorkerCompleted += (s, e) => Application.Instance.AsyncInvoke(() =>
            {
                SetBusy(false);
                if (e.Error != null) { ShowError(e.Error); return; }
                // A failed cast gives null here too, and the grid and plot are then emptied as for
                // the solubility result.
                _lastActivity = e.Result as ActivityCurve;
                _plotAct.Model = PhaseDiagramPlotModels.BuildActivityModel(_lastActivity) ?? new PlotModel();
                _plotAct.Invalidate();
                FillActivityGrid(_lastActivity);
                // The count includes every returned point, because activity points carry no
                // convergence flag.
                _lblStatus.Text = string.Format("Activity: {0} points",
                    _lastActivity?.Points.Count ?? 0);
            });
            _worker.RunWorkerAsync();
        }

        /// <summary>
        /// Shows molality with four decimals and the γ values with six, the same precision the CSV
        /// export uses.
        /// </summary>
        private void FillActivityGrid(ActivityCurve curve)
        {
            _actRows.Clear();
            if (curve == null) return;
            foreach (var p in curve.Points)
            {
                _actRows.Add(new ActRow
                {
                    M = p.Molality.ToString("F4"),
                    G = p.Gamma.ToString("F6"),
                    LnG = p.LogGamma.ToString("F6"),
                    Gpm = p.MeanIonicGamma.ToString("F6"),
                    LnGpm = p.LogMeanIonicGamma.ToString("F6")
                });
            }
        }

        /// <summary>
        /// Writes the five columns in the grid's order under invariant culture, so the file does
        /// not depend on the UI locale.
        /// </summary>
        private void ExportActivityCsv()
        {
            ExportCsv(_lastActivity?.Points, "Molality,Gamma,LogGamma,GammaMean,LogGammaMean",
                      p => string.Format(CultureInfo.InvariantCulture, "{0:F4},{1:F6},{2:F6},{3:F6},{4:F6}",
                          p.Molality, p.Gamma, p.LogGamma,
                          p.MeanIonicGamma, p.LogMeanIonicGamma));
        }

        /// <summary>
        /// Checks for the stream as well as the package, because GetPressure reads the stream
        /// straight away.
        /// </summary>
        private void RunBinary()
        {
            if (PropertyPackage?.CurrentMaterialStream == null) return;
            double Tmin = _nudBinTmin.Value + 273.15;
            double Tmax = _nudBinTmax.Value + 273.15;
            int nT = (int)_nudBinPoints.Value;
            double P = GetPressure();

            SetBusy(true, "Computing T-w diagram for all precipitation reactions...");
            _worker = CreateWorker();
            _worker.DoWork += (s, e) =>
            {
                // Only the temperature range, number of points and pressure are passed; the
                // calculator takes the reactions from the package itself.
                e.Result = PhaseDiagramCalculator.CalcBinaryPhaseDiagram(
                    PropertyPackage, Tmin, Tmax, nT, P, _worker);
            };
            _worker.RunWorkerCompleted += (s, e) => Application.Instance.AsyncInvoke(() =>
            {
                SetBusy(false);
                if (e.Error != null) { ShowError(e.Error); return; }
                _lastBinary = e.Result as BinaryPhaseDiagram;
                _plotBin.Model = PhaseDiagramPlotModels.BuildBinaryModel(_lastBinary) ?? new PlotModel();
                _plotBin.Invalidate();
                FillBinaryGrid(_lastBinary);
                // The status shows the result's diagnostic text in full, or nothing when there is
                // no result.
                _lblStatus.Text = _lastBinary?.Diagnostic ?? "";
            });
            _worker.RunWorkerAsync();
        }

        /// <summary>
        /// Flattens the branches into one list, with each point labelled by its branch's reaction
        /// name; temperature in °C with two decimals, mass fraction with five.
        /// </summary>
        private void FillBinaryGrid(BinaryPhaseDiagram diagram)
        {
            _binRows.Clear();
            if (diagram == null) return;
            foreach (var b in diagram.Branches)
                foreach (var p in b.Points)
                    _binRows.Add(new BinRow
                    {
                        Rxn = b.ReactionName,
                        T = (p.Temperature - 273.15).ToString("F2"),
                        W = p.MassFraction.ToString("F5"),
                        M = p.Molality.ToString("F4")
                    });
        }

        /// <summary>
        /// Unlike ExportCsv, this checks for empty output by branch count, and it offers a default
        /// file name.
        /// </summary>
        private void ExportBinaryCsv()
        {
            if (_lastBinary == null || _lastBinary.Branches.Count == 0)
            {
                MessageBox.Show(this, "No data to export.", "Export", MessageBoxButtons.OK, MessageBoxType.Information);
                return;
            }
            var dlg = new SaveFileDialog { Title = "Export Phase Diagram Data", FileName = "binary_phase_diagram.csv" };
            dlg.Filters.Add(new FileFilter("CSV files", new[] { ".csv" }));
            if (dlg.ShowDialog(this) != DialogResult.Ok) return;
            // StreamWriter creates or overwrites the chosen file, and disposing it flushes and
            // closes the file even if a write throws.
            using (var sw = new StreamWriter(dlg.FileName))
            {
                sw.WriteLine("Reaction,T_C,MassFraction,Molality_mol_per_kg");
                // Each line is built from two invariant-culture formats joined together; the first
                // ends with a comma, so the row has four fields: reaction, T in °C, mass fraction,
                // molality.
                foreach (var branch in _lastBinary.Branches)
                    foreach (var p in branch.Points)
                        sw.WriteLine(string.Format(CultureInfo.InvariantCulture, "{0},{1:F2},", branch.ReactionName, p.Temperature - 273.15)
                            + string.Format(CultureInfo.InvariantCulture, "{0:F5},{1:F4}", p.MassFraction, p.Molality));
            }
            _lblStatus.Text = "Exported to " + Path.GetFileName(dlg.FileName);
        }

        /// <summary>
        /// All six species must be selected, or nothing runs. Both salts share the temperature,
        /// pressure and grid size, while each salt has its own molality maximum.
        /// </summary>
        private void RunTernary()
        {
            if (PropertyPackage == null) return;
            string s1 = Sel(_ddTernSalt1);
            string c1 = Sel(_ddTernCat1);
            string a1 = Sel(_ddTernAn1);
            string s2 = Sel(_ddTernSalt2);
            string c2 = Sel(_ddTernCat2);
            string a2 = Sel(_ddTernAn2);
            if (s1 == null || c1 == null || a1 == null || s2 == null || c2 == null || a2 == null) return;
            int nuC1 = (int)_nudTernNuCat1.Value;
            int nuA1 = (int)_nudTernNuAn1.Value;
            int nuC2 = (int)_nudTernNuCat2.Value;
            int nuA2 = (int)_nudTernNuAn2.Value;
            double T = _nudTernT.Value + 273.15;
            double m1Max = _nudTernM1max.Value;
            double m2Max = _nudTernM2max.Value;
            int grid = (int)_nudTernGrid.Value;
            double P = GetPressure();

            SetBusy(true, "Calculating ternary diagram (" + s1 + " + " + s2 + ")...");
            _worker = CreateWorker();
            _worker.DoWork += (s, e) =>
            {
                e.Result = PhaseDiagramCalculator.CalcTernaryPhaseDiagram(
                    PropertyPackage, s1, c1, a1, nuC1, nuA1,
                    s2, c2, a2, nuC2, nuA2,
                    T, P, m1Max, m2Max, grid, _worker);
            };
            _worker.RunWorkerCompleted += (s, e) => Application.Instance.AsyncInvoke(() =>
            {
                SetBusy(false);
                if (e.Error != null) { ShowError(e.Error); return; }
                _lastTernary = e.Result as TernaryPhaseDiagram;
                _plotTern.Model = PhaseDiagramPlotModels.BuildTernaryModel(_lastTernary) ?? new PlotModel();
                _plotTern.Invalidate();
                FillTernaryGrid(_lastTernary);
                // Only converged grid points are counted in the status; unconverged ones still
                // appear in the grid.
                int n = _lastTernary?.Points.Count(p => p.Converged) ?? 0;
                _lblStatus.Text = string.Format("Ternary: {0} converged points", n);
            });
            _worker.RunWorkerAsync();
        }

        /// <summary>
        /// Turns the numeric region code of each grid point into text for the grid.
        /// </summary>
        private void FillTernaryGrid(TernaryPhaseDiagram tern)
        {
            _ternRows.Clear();
            if (tern == null) return;
            // Codes -1 to 3 map to fixed labels, with 1 and 2 using the diagram's salt names; any
            // other value is shown as its number.
            string regionLabel(int r)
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
            foreach (var p in tern.Points)
            {
                _ternRows.Add(new TernRow
                {
                    M1 = p.M1.ToString("F4"),
                    M2 = p.M2.ToString("F4"),
                    Region = regionLabel(p.Region),
                    Conv = p.Converged ? "yes" : "no"
                });
            }
        }

        // ==================== Export helpers ====================
        private void ExportCsv<T>(IEnumerable<T> data, string header, Func<T, string> formatter)
        {
            // Any() only checks for at least one item; the foreach below enumerates the data a
            // second time.
            if (data == null || !data.Any())
            {
                MessageBox.Show(this, "No data to export.", "Export", MessageBoxButtons.OK, MessageBoxType.Information);
                return;
            }
            // No default file name is set, unlike the binary export.
            var dlg = new SaveFileDialog { Title = "Export Phase Diagram Data" };
            dlg.Filters.Add(new FileFilter("CSV files", new[] { ".csv" }));
            if (dlg.ShowDialog(this) != DialogResult.Ok) return;
            using (var sw = new StreamWriter(dlg.FileName))
            {
                sw.WriteLine(header);
                foreach (var item in data) sw.WriteLine(formatter(item));
            }
            _lblStatus.Text = "Exported to " + Path.GetFileName(dlg.FileName);
        }

        /// <summary>
        /// A model with no series counts as empty, which covers a cleared plot, an empty fallback
        /// model and a null model.
        /// </summary>
        private void ExportPng(PlotModel model)
        {
            if (model == null || model.Series.Count == 0)
            {
                MessageBox.Show(this, "No chart to export.", "Export", MessageBoxButtons.OK, MessageBoxType.Information);
                return;
            }
            var dlg = new SaveFileDialog { Title = "Export Phase Diagram Chart" };
            dlg.Filters.Add(new FileFilter("PNG images", new[] { ".png" }));
            if (dlg.ShowDialog(this) != DialogResult.Ok) return;
            // Renders at a fixed 1000×700 pixels on white, whatever the window size.
            var exporter = new PngExporter
            {
                Width = 1000,
                Height = 700,
                Background = OxyColors.White
            };
            // FileMode.Create overwrites an existing file of the same name.
            using (var fs = new FileStream(dlg.FileName, FileMode.Create))
            {
                exporter.Export(model, fs);
            }
            _lblStatus.Text = "Exported to " + Path.GetFileName(dlg.FileName);
        }

        /// <summary>
        /// Shows only the exception message, without type or stack trace, in a modal error box
        /// owned by this form.
        /// </summary>
        private void ShowError(Exception ex)
        {
            MessageBox.Show(this, "Error: " + ex.Message, "Phase Diagram",
                MessageBoxButtons.OK, MessageBoxType.Error);
        }

        // ==================== Grid row types ====================
        public class SolRow { public string T { get; set; } public string S { get; set; } public string C { get; set; } }
        /// <summary>
        /// All row types hold preformatted strings; the grids bind to them through TextCol and
        /// cannot edit them.
        /// </summary>
        public class ActRow { public string M { get; set; } public string G { get; set; } public string LnG { get; set; } public string Gpm { get; set; } public string LnGpm { get; set; } }
        /// <summary>
        /// One row per branch point, with the branch's reaction name repeated on each row.
        /// </summary>
        public class BinRow { public string Rxn { get; set; } public string T { get; set; } public string W { get; set; } public string M { get; set; } }
        /// <summary>
        /// Region holds the label from FillTernaryGrid, not the raw code.
        /// </summary>
        public class TernRow { public string M1 { get; set; } public string M2 { get; set; } public string Region { get; set; } public string Conv { get; set; } }

        // ==================== Fields ====================
        private DropDown _ddPP;
        /// <summary>
        /// Both selectors are disabled by SetBusy while a calculation runs.
        /// </summary>
        private DropDown _ddStream;
        /// <summary>
        /// Shared status line, written by the selectors, the completion handlers and the exports.
        /// </summary>
        private Label _lblStatus;
        /// <summary>
        /// Updated only through the clamped ProgressChanged handler in CreateWorker.
        /// </summary>
        private ProgressBar _progress;
        // Plots
        private Plot _plotSol, _plotAct, _plotBin, _plotTern;
        /// <summary>
        /// Each grid is bound once to the matching collection below.
        /// </summary>
        private GridView _gvSol, _gvAct, _gvBin, _gvTern;
        /// <summary>
        /// These are created in the tab builders and cleared or refilled in place, so the grid
        /// bindings stay valid.
        /// </summary>
        private ObservableCollection<SolRow> _solRows;
        private ObservableCollection<ActRow> _actRows;
        private ObservableCollection<BinRow> _binRows;
        private ObservableCollection<TernRow> _ternRows;
        // Solubility
        private Button _btnSolCalc;
        /// <summary>
        /// Filled from the species info on each stream change; Sel reads their selected text.
        /// </summary>
        private DropDown _ddSolSalt, _ddSolCation, _ddSolAnion;
        /// <summary>
        /// Holds the two stoichiometric counts, the temperature range in °C, and the number of
        /// sample points.
        /// </summary>
        private NumericStepper _nudSolNuCat, _nudSolNuAn, _nudSolTmin, _nudSolTmax, _nudSolPoints;
        // Activity
        private Button _btnActCalc;
        /// <summary>
        /// Cation and anion lists filled from species with positive and negative charge.
        /// </summary>
        private DropDown _ddActCation, _ddActAnion;
        /// <summary>
        /// Holds the counts, the temperature in °C, the maximum molality and the number of points.
        /// </summary>
        private NumericStepper _nudActNuCat, _nudActNuAn, _nudActT, _nudActMmax, _nudActPoints;
        // Binary
        private Button _btnBinCalc;
        /// <summary>
        /// Holds the temperature range in °C and the number of points.
        /// </summary>
        private NumericStepper _nudBinTmin, _nudBinTmax, _nudBinPoints;
        // Ternary
        private Button _btnTernCalc;
        /// <summary>
        /// Inputs for the first salt.
        /// </summary>
        private DropDown _ddTernSalt1, _ddTernCat1, _ddTernAn1;
        /// <summary>
        /// Inputs for the second salt.
        /// </summary>
        private DropDown _ddTernSalt2, _ddTernCat2, _ddTernAn2;
        /// <summary>
        /// Holds the per-salt stoichiometric counts, read as integers by RunTernary.
        /// </summary>
        private NumericStepper _nudTernNuCat1, _nudTernNuAn1, _nudTernNuCat2, _nudTernNuAn2;
        /// <summary>
        /// Holds the shared temperature in °C, a molality maximum for each salt, and the grid size.
        /// </summary>
        private NumericStepper _nudTernT, _nudTernM1max, _nudTernM2max, _nudTernGrid;
    }
}
