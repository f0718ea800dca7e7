/*
 * Builds a tabbed window that collects life cycle assessment settings, runs an analysis of the
 * given flowsheet in the background, and shows its inventory, impacts, contributions and report.
 * The settings controls write straight into one shared LCASettings object through their change
 * handlers. The Run Analysis button passes that object and the flowsheet to LCAApi.Analyze on a
 * worker task. When the task ends, control returns to the UI thread, which re-enables the tabs and
 * then shows either the error text or the results in the three grids, the bar chart, the markdown
 * report and the summary label. Build runs in the constructor, so every control exists before a
 * run can start.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UI.Shared;
using Eto.Drawing;
using Eto.Forms;
using Eto.OxyPlot;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;

namespace WELNOLIO.Extensions.LifeCycleAssessment.FormsEto
{
    /// <summary>
    /// Eto.Forms LCA main window.
    /// </summary>
    public class LCAMainFormEto : Form
    {
        /// <summary>
        /// The flowsheet the analysis reads. It may be null: the stream lookup then throws inside a
        /// swallowed try, and RunAnalysis refuses to run.
        /// </summary>
        private readonly IFlowsheet _flowsheet;
        private TabControl _tabs;

        // Inventory tab
        private GridView _gvInventory;
        // Impact results tab
        private GridView _gvImpacts;
        // Contribution analysis tab
        private GridView _gvContributions;
        /// <summary>
        /// Stays null if creating the Plot throws, so every later use checks it first.
        /// </summary>
        private Plot _contribPlot;
        // Report tab
        private WELNOLIO.UI.Controls.MarkdownViewerPanel _reportView;

        // Summary label
        private Label _lblSummary;

        /// <summary>
        /// Shared state: the settings controls write to it and the background analysis reads it,
        /// and its starting values seed those controls.
        /// </summary>
        private readonly LCASettings _settings = new LCASettings();
        /// <summary>
        /// Used here only to list the regions offered in the grid-mix dropdown.
        /// </summary>
        private readonly Inventory.UtilityEmissions _utilEmissions = new Inventory.UtilityEmissions();

        public LCAMainFormEto(IFlowsheet flowsheet)
        {
            _flowsheet = flowsheet;
            Title = "Plant-Wide Life Cycle Assessment";
            ClientSize = new Size(980, 700);
            Build();
        }

        private void Build()
        {
            _tabs = new TabControl();
            _tabs.Pages.Add(new TabPage { Text = "Settings", Content = BuildSettingsTab() });
            _tabs.Pages.Add(new TabPage { Text = "Inventory", Content = BuildInventoryTab() });
            _tabs.Pages.Add(new TabPage { Text = "Impact Results", Content = BuildImpactsTab() });
            _tabs.Pages.Add(new TabPage { Text = "Contribution Analysis", Content = BuildContributionTab() });
            _tabs.Pages.Add(new TabPage { Text = "Report", Content = BuildReportTab() });

            _lblSummary = new Label { Text = "Ready." };
            // Two rows: the tabs take all the spare height, and the padded summary label sits
            // below them.
            Content = new TableLayout(new[]
            {
                new TableRow(new TableCell(_tabs, true)) { ScaleHeight = true },
                new TableRow((TableCell)new TableLayout(new[]{
                    new TableRow(new TableCell(_lblSummary, true))
                }) { Padding = new Padding(6, 4) })
            });
        }

        private Eto.Forms.Control BuildSettingsTab()
        {
            // Product-stream candidates: all material streams in the flowsheet.
            var productStreamNames = new List<string>();
            try
            {
                // Collects the tags of material-stream objects in sorted order; any exception
                // leaves the list empty.
                productStreamNames = _flowsheet.SimulationObjects.Values
                    .Where(o => o.GraphicObject.ObjectType == ObjectType.MaterialStream)
                    .Select(o => o.GraphicObject.Tag)
                    .OrderBy(t => t)
                    .ToList();
            }
            catch { }
            // A blank entry keeps the dropdown non-empty so index 0 is always valid; choosing it
            // stores "" as the product stream name.
            if (productStreamNames.Count == 0) productStreamNames.Add("");

            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            container.Padding = new Padding(10);

            Common.CreateAndAddLabelRow(container, "LCA Scope");

            // A saved name that is missing from the list falls back to the first entry; for
            // example, "S5" against ["S1","S2"] gives -1, then 0.
            int ps = productStreamNames.IndexOf(_settings.ProductStreamName ?? "");
            if (ps < 0) ps = 0;
            _ddProductStream = Common.CreateAndAddDropDownRow(container, "Product Stream",
                productStreamNames, ps, (dd, e) => _settings.ProductStreamName = dd.SelectedValue?.ToString() ?? "");

            Common.CreateAndAddNumericEditorRow(container, "Functional Unit (kg)",
                _settings.FunctionalUnitKg, 0.001, 1000000, 3,
                (ns, e) => _settings.FunctionalUnitKg = ns.Value);

            // Index 0 maps to CradleToGate and any other index to GateToGate, so the list order
            // must stay as written.
            _ddBoundary = Common.CreateAndAddDropDownRow(container, "System Boundary",
                new List<string> { "Cradle-to-Gate", "Gate-to-Gate" },
                _settings.Boundary == SystemBoundary.CradleToGate ? 0 : 1,
                (dd, e) => _settings.Boundary = dd.SelectedIndex == 0 ? SystemBoundary.CradleToGate : SystemBoundary.GateToGate);

            // The enum is cast to an index and back, so this list's order must match the
            // AllocationMethod members' numeric values, starting at 0.
            _ddAllocation = Common.CreateAndAddDropDownRow(container, "Allocation Method",
                new List<string> { "Mass", "Economic", "Energy" },
                (int)_settings.Allocation, (dd, e) => _settings.Allocation = (AllocationMethod)dd.SelectedIndex);

            // Populate grid-mix dropdown from the emission table's available
            // regions. Falls back to World Average if no regions are available.
            var regions = new List<string>();
            // If the lookup fails or returns nothing, a single "World Average" entry is used
            // instead.
            try { regions.AddRange(_utilEmissions.GetAvailableRegions()); } catch { }
            if (regions.Count == 0) regions.Add("World Average");

            // Matching ignores case, so a stored "world average" still selects "World Average"; no
            // match selects the first region.
            int gridIdx = regions.FindIndex(r => string.Equals(r, _settings.GridMixRegion, StringComparison.OrdinalIgnoreCase));
            if (gridIdx < 0) gridIdx = 0;

            _ddGridMix = Common.CreateAndAddDropDownRow(container, "Electricity Grid Mix",
                regions, gridIdx, (dd, e) => _settings.GridMixRegion = dd.SelectedValue?.ToString() ?? "World Average");

            // The upper limit of 8760 is the number of hours in a 365-day year.
            Common.CreateAndAddNumericEditorRow(container, "Operating Hours / Year",
                _settings.OperatingHoursPerYear, 100, 8760, 0,
                (ns, e) => _settings.OperatingHoursPerYear = ns.Value);

            // Carbon-tax rate in $/tonne CO2.
            Common.CreateAndAddNumericEditorRow(container, "Carbon Tax ($/tonne CO2)",
                _settings.CarbonTaxPerTonneCO2, 0, 1000, 2,
                (ns, e) => _settings.CarbonTaxPerTonneCO2 = ns.Value);

            // Checked is a nullable bool, and an indeterminate (null) state is stored as false.
            Common.CreateAndAddCheckBoxRow(container, "Include upstream (raw material) impacts",
                _settings.IncludeUpstreamImpacts, (chk, e) => _settings.IncludeUpstreamImpacts = chk.Checked ?? false);
            Common.CreateAndAddCheckBoxRow(container, "Include direct process emissions",
                _settings.IncludeDirectEmissions, (chk, e) => _settings.IncludeDirectEmissions = chk.Checked ?? false);
            Common.CreateAndAddCheckBoxRow(container, "Include utility emissions",
                _settings.IncludeUtilityEmissions, (chk, e) => _settings.IncludeUtilityEmissions = chk.Checked ?? false);

            Common.CreateAndAddEmptySpace(container);
            Common.CreateAndAddButtonRow(container, "Run Analysis", null, (btn, e) => RunAnalysis());

            return new Scrollable { Content = container, Border = BorderType.None, ExpandContentWidth = true, ExpandContentHeight = true };
        }

        /// <summary>
        /// Binds the cell to GridRow's indexer with the given key, so each key must match one set
        /// in PopulateResults.
        /// </summary>
        private static GridColumn TextColumn(string header, string binding)
        {
            return new GridColumn
            {
                HeaderText = header,
                DataCell = new TextBoxCell { Binding = Binding.Property<GridRow, string>(r => r[binding]) },
                AutoSize = true,
                Sortable = true,
                Resizable = true
            };
        }

        /// <summary>
        /// A string bag keyed by column name, which lets one row type serve all three grids.
        /// </summary>
        private class GridRow
        {
            private readonly Dictionary<string, string> _data = new Dictionary<string, string>();
            public string this[string key]
            {
                // A missing key or a stored null both read as "", so a column without data shows
                // blank instead of throwing.
                get { _data.TryGetValue(key, out var v); return v ?? ""; }
                set { _data[key] = value; }
            }
        }

        private Eto.Forms.Control BuildInventoryTab()
        {
            _gvInventory = new GridView { GridLines = GridLines.Both, ShowHeader = true };
            _gvInventory.Columns.Add(TextColumn("Name", "Name"));
            _gvInventory.Columns.Add(TextColumn("Type", "Type"));
            _gvInventory.Columns.Add(TextColumn("Source", "Source"));
            // The header text and the binding key differ here ("Flow Rate" against "Flow"); the
            // key is what PopulateResults fills.
            _gvInventory.Columns.Add(TextColumn("Flow Rate", "Flow"));
            _gvInventory.Columns.Add(TextColumn("Annual Amount", "Annual"));
            _gvInventory.Columns.Add(TextColumn("Emission Factor", "EF"));
            return _gvInventory;
        }

        private Eto.Forms.Control BuildImpactsTab()
        {
            _gvImpacts = new GridView { GridLines = GridLines.Both, ShowHeader = true };
            _gvImpacts.Columns.Add(TextColumn("Category", "Category"));
            _gvImpacts.Columns.Add(TextColumn("Full Name", "FullName"));
            _gvImpacts.Columns.Add(TextColumn("Unit", "Unit"));
            _gvImpacts.Columns.Add(TextColumn("Per FU", "PerFU"));
            _gvImpacts.Columns.Add(TextColumn("Annual", "Annual"));
            return _gvImpacts;
        }

        private Eto.Forms.Control BuildContributionTab()
        {
            _gvContributions = new GridView { GridLines = GridLines.Both, ShowHeader = true };
            // Here the key "Unit" holds the unit-operation name, not a measurement unit as in the
            // impacts grid.
            _gvContributions.Columns.Add(TextColumn("Unit Op", "Unit"));
            _gvContributions.Columns.Add(TextColumn("Type", "Type"));
            _gvContributions.Columns.Add(TextColumn("GWP (kg CO2e)", "GWP"));
            _gvContributions.Columns.Add(TextColumn("Contribution %", "Pct"));
            _gvContributions.Columns.Add(TextColumn("Dominant", "Dom"));

            try
            {
                _contribPlot = new Plot { Model = new PlotModel { Title = "GWP Contribution by Unit Operation" } };
            }
            catch { }

            // The grid sits above the chart; if the plot failed to build, an empty Panel fills the
            // lower pane.
            var split = new Splitter
            {
                Orientation = Orientation.Vertical,
                Position = 300,
                Panel1 = _gvContributions,
                Panel2 = (Eto.Forms.Control)_contribPlot ?? new Panel()
            };
            return split;
        }

        private Eto.Forms.Control BuildReportTab()
        {
            try
            {
                // If the viewer cannot be created, a text label replaces it and _reportView stays
                // null, which PopulateResults checks.
                _reportView = new WELNOLIO.UI.Controls.MarkdownViewerPanel { ViewerTitle = "LCA Report" };
                return _reportView;
            }
            catch
            {
                return new Label { Text = "WebView not available on this platform." };
            }
        }

        private void RunAnalysis()
        {
            // Without a flowsheet, the user gets a warning and nothing else changes.
            if (_flowsheet == null)
            {
                MessageBox.Show(this, "No active flowsheet.", "LCA", MessageBoxButtons.OK, MessageBoxType.Warning);
                return;
            }
            _tabs.Enabled = false;
            _lblSummary.Text = "Running analysis...";
            // The analysis runs off the UI thread; the tabs stay disabled until it ends, so the
            // settings it reads cannot change and no second run starts meanwhile.
            System.Threading.Tasks.Task.Run(() =>
            {
                // These locals pass the outcome from the worker thread to the UI callback below.
                LCAApiResult result = null;
                string error = null;
                try
                {
                    // Only the exception message is kept, so it can be shown on the summary label.
                    result = LCAApi.Analyze(_flowsheet, _settings);
                }
                catch (Exception ex) { error = ex.Message; }

                // Eto controls must be updated on the UI thread. The tabs are re-enabled on both
                // the success path and the error path.
                Eto.Forms.Application.Instance.Invoke(() =>
                {
                    _tabs.Enabled = true;
                    if (error != null)
                    {
                        _lblSummary.Text = "Error: " + error;
                        return;
                    }
                    PopulateResults(result);
                });
            });
        }

        /// <summary>
        /// Invariant culture keeps '.' as the decimal separator. For example, 1234.5678 with G4
        /// gives "1235", and 1234.5 with N2 gives "1,234.50".
        /// </summary>
        private static string Fmt(double v, string f = "G4") => v.ToString(f, CultureInfo.InvariantCulture);

        private void PopulateResults(LCAApiResult r)
        {
            // Inventory
            var invRows = new System.Collections.ObjectModel.ObservableCollection<GridRow>();
            // A null list is treated as empty, which leaves the grid with no rows.
            foreach (var item in r.Inventory ?? new List<Models.InventoryItem>())
            {
                // Inventory items with no matched factor show "(unmatched)" in the Emission Factor
                // column.
                invRows.Add(new GridRow
                {
                    ["Name"] = item.Name,
                    ["Type"] = item.FlowType.ToString(),
                    ["Source"] = item.SourceUnitOp,
                    ["Flow"] = Fmt(item.FlowRate, "G4"),
                    ["Annual"] = Fmt(item.AnnualAmount, "G4"),
                    ["EF"] = item.MatchedFactor?.Name ?? "(unmatched)"
                });
            }
            // A new collection replaces the previous run's rows instead of adding to them.
            _gvInventory.DataStore = invRows;

            // Impacts
            var imRows = new System.Collections.ObjectModel.ObservableCollection<GridRow>();
            foreach (var im in r.Impacts ?? new List<LCAImpactItem>())
            {
                imRows.Add(new GridRow
                {
                    ["Category"] = im.Category,
                    ["FullName"] = im.FullName,
                    ["Unit"] = im.Unit,
                    ["PerFU"] = Fmt(im.PerFunctionalUnit, "G4"),
                    ["Annual"] = Fmt(im.TotalAnnual, "G4")
                });
            }
            // The impacts grid is replaced the same way, one row per impact category.
            _gvImpacts.DataStore = imRows;

            // Contribution
            var cRows = new System.Collections.ObjectModel.ObservableCollection<GridRow>();
            foreach (var c in r.Contributions ?? new List<LCAContributionItem>())
            {
                cRows.Add(new GridRow
                {
                    ["Unit"] = c.UnitOperation,
                    ["Type"] = c.ObjectType,
                    ["GWP"] = Fmt(c.GWP_kgCO2eq, "G4"),
                    ["Pct"] = Fmt(c.ContributionPercent, "N2"),
                    ["Dom"] = c.DominantCategory
                });
            }
            // The contributions grid lists every item, while the chart below shows at most
            // fifteen.
            _gvContributions.DataStore = cRows;

            // Contribution bar chart
            if (_contribPlot != null && r.Contributions != null && r.Contributions.Count > 0)
            {
                // Takes the first 15 contributions in the order the result gives them.
                var top = r.Contributions.Take(15).ToList();
                var model = new PlotModel { Title = "GWP Contribution by Unit Operation" };
                // Labels and bar items are added in the same order, so the label at index i names
                // the bar at index i.
                var cat = new CategoryAxis { Position = AxisPosition.Left };
                foreach (var c in top) cat.Labels.Add(c.UnitOperation ?? "");
                model.Axes.Add(cat);
                model.Axes.Add(new LinearAxis { Position = AxisPosition.Bottom, Title = "GWP (kg CO2-eq / yr)" });
                var series = new BarSeries { FillColor = OxyColor.FromRgb(70, 130, 180) };
                foreach (var c in top)
                    series.Items.Add(new BarItem { Value = c.GWP_kgCO2eq });
                model.Series.Add(series);
                // A fresh model replaces the old one, and Invalidate forces a redraw; plotting
                // errors are ignored so the other results still appear.
                try { _contribPlot.Model = model; _contribPlot.Invalidate(); } catch { }
            }

            // Report markdown
            if (_reportView != null)
            {
                // A null report shows as an empty document.
                try { _reportView.SetContent(r.MarkdownReport ?? ""); } catch { }
            }

            // Hotspots are joined as a comma-separated list; a null list gives an empty string.
            var hotspotsStr = string.Join(", ", r.Hotspots ?? new List<string>());
            // Formatted with the invariant culture and G4, matching the grids' number style.
            _lblSummary.Text = string.Format(
                CultureInfo.InvariantCulture,
                "GWP: {0:G4} kg CO2-eq/FU   AP: {1:G4}   EP: {2:G4}   Hotspots: {3}",
                r.GWP, r.AP, r.EP, hotspotsStr);
        }

        // ---------- Form state ----------
        private DropDown _ddProductStream;
        /// <summary>
        /// These hold the dropdowns BuildSettingsTab creates; the chosen values themselves are
        /// stored in _settings by each dropdown's handler.
        /// </summary>
        private DropDown _ddBoundary;
        private DropDown _ddAllocation;
        private DropDown _ddGridMix;
    }
}
