/*
 * Builds a tabbed window where every settings control writes straight into one shared LCASettings
 * object and the other tabs display results. "Run Analysis" hands RunInBackground a call to
 * LCAApi.Analyze with the flowsheet and those settings, plus PopulateResults as the handler for
 * the result. PopulateResults refills the grids, report and summary and stores up to 15
 * contributions. The chart panel then repaints from that stored list.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;
using WELNOLIO.Interfaces;
using static WELNOLIO.Extensions.AnalysisFormParts;

namespace WELNOLIO.Extensions.LifeCycleAssessment.Forms
{
    /// <summary>
    /// Windows Forms LCA main window (the OldUI path), with the tabs and actions of
    /// LCAMainFormEto: settings and "Run Analysis", inventory, impact results, contribution
    /// grid and bar chart, Markdown report, and a summary line.
    /// </summary>
    public class LCAMainForm : Form
    {
        private readonly IFlowsheet _flowsheet;
        /// <summary>
        /// The settings controls change this object, and the analysis reads it when it runs.
        /// </summary>
        private readonly LCASettings _settings = new LCASettings();
        /// <summary>
        /// Used here only to list the grid-mix regions for the settings combo.
        /// </summary>
        private readonly Inventory.UtilityEmissions _utilEmissions = new Inventory.UtilityEmissions();

        private readonly DataGridView _gvInventory, _gvImpacts, _gvContributions;
        private readonly Panel _chart;
        private readonly TextBox _report;
        private readonly Label _lblSummary;
        /// <summary>
        /// Starts empty, so a paint before any run draws only the chart title.
        /// </summary>
        private List<LCAContributionItem> _chartItems = new List<LCAContributionItem>();

        public LCAMainForm(IFlowsheet flowsheet)
        {
            _flowsheet = flowsheet;
            Text = "Plant-Wide Life Cycle Assessment";
            ClientSize = new Size(980, 700);
            Icon = Properties.Resources.Resources1;

            var tabs = new TabControl { Dock = DockStyle.Fill };
            tabs.TabPages.Add(Page("Settings", BuildSettingsTab()));
            _gvInventory = Grid("gvInventory", "Name", "Type", "Source", "Flow Rate", "Annual Amount", "Emission Factor");
            tabs.TabPages.Add(Page("Inventory", _gvInventory));
            _gvImpacts = Grid("gvImpacts", "Category", "Full Name", "Unit", "Per FU", "Annual");
            tabs.TabPages.Add(Page("Impact Results", _gvImpacts));
            _gvContributions = Grid("gvContributions", "Unit Op", "Type", "GWP (kg CO2e)", "Contribution %", "Dominant");
            _chart = new Panel { Dock = DockStyle.Fill, BackColor = Color.White };
            _chart.Paint += DrawChart;
            var split = new TableLayoutPanel { Dock = DockStyle.Fill, RowCount = 2, ColumnCount = 1 };
            // The contribution grid gets the top 45% of the tab and the bar chart the bottom 55%.
            split.RowStyles.Add(new RowStyle(SizeType.Percent, 45));
            split.RowStyles.Add(new RowStyle(SizeType.Percent, 55));
            split.Controls.Add(_gvContributions, 0, 0);
            split.Controls.Add(_chart, 0, 1);
            tabs.TabPages.Add(Page("Contribution Analysis", split));
            _report = ReportBox();
            tabs.TabPages.Add(Page("Report", _report));

            _lblSummary = SummaryLabel();
            Controls.Add(tabs);
            Controls.Add(_lblSummary);
        }

        private static DataGridView Grid(string name, params string[] headers)
        {
            var gv = new DataGridView
            {
                Name = name,
                ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells, BackgroundColor = SystemColors.Window
            };
            // Spaces are removed for the column name, while the header keeps them, so "Flow Rate"
            // becomes a column named "FlowRate".
            foreach (var h in headers) gv.Columns.Add(h.Replace(" ", ""), h);
            return gv;
        }

        private Control BuildSettingsTab()
        {
            var layout = SettingsTable();
            layout.Controls.Add(new Label { Text = "LCA Scope", AutoSize = true, Font = new Font(Font, FontStyle.Bold) }, 0, 0);

            var streams = MaterialStreams(_flowsheet);
            // IndexOf returns -1 when the saved stream name is absent or empty. Math.Max turns
            // that into 0, so the first stream is preselected.
            AddCombo(layout, "Product Stream", streams, Math.Max(0, streams.IndexOf(_settings.ProductStreamName ?? "")),
                cb => _settings.ProductStreamName = cb.SelectedItem?.ToString() ?? "");
            AddNumber(layout, "Functional Unit (kg)", _settings.FunctionalUnitKg, 0.001, 1000000, 3, v => _settings.FunctionalUnitKg = v);
            // Index 0 maps to cradle-to-gate, and any other index maps to gate-to-gate.
            AddCombo(layout, "System Boundary", new List<string> { "Cradle-to-Gate", "Gate-to-Gate" },
                _settings.Boundary == SystemBoundary.CradleToGate ? 0 : 1,
                cb => _settings.Boundary = cb.SelectedIndex == 0 ? SystemBoundary.CradleToGate : SystemBoundary.GateToGate);
            // The enum is cast from the list position, so the order "Mass", "Economic", "Energy"
            // must match the underlying values of AllocationMethod.
            AddCombo(layout, "Allocation Method", new List<string> { "Mass", "Economic", "Energy" },
                (int)_settings.Allocation, cb => _settings.Allocation = (AllocationMethod)cb.SelectedIndex);

            var regions = new List<string>();
            // Any exception from the region lookup is swallowed. The fallback below keeps the
            // combo from being empty.
            try { regions.AddRange(_utilEmissions.GetAvailableRegions()); } catch { }
            if (regions.Count == 0) regions.Add("World Average");
            // The match ignores case. A region that is not found gives -1, which the Math.Max
            // below turns into the first entry.
            int gridIdx = regions.FindIndex(r => string.Equals(r, _settings.GridMixRegion, StringComparison.OrdinalIgnoreCase));
            AddCombo(layout, "Electricity Grid Mix", regions, Math.Max(0, gridIdx),
                cb => _settings.GridMixRegion = cb.SelectedItem?.ToString() ?? "World Average");
            AddNumber(layout, "Operating Hours / Year", _settings.OperatingHoursPerYear, 100, 8760, 0, v => _settings.OperatingHoursPerYear = v);
            AddNumber(layout, "Carbon Tax ($/tonne CO2)", _settings.CarbonTaxPerTonneCO2, 0, 1000, 2, v => _settings.CarbonTaxPerTonneCO2 = v);
            AddCheck(layout, "Include upstream (raw material) impacts", _settings.IncludeUpstreamImpacts, v => _settings.IncludeUpstreamImpacts = v);
            AddCheck(layout, "Include direct process emissions", _settings.IncludeDirectEmissions, v => _settings.IncludeDirectEmissions = v);
            AddCheck(layout, "Include utility emissions", _settings.IncludeUtilityEmissions, v => _settings.IncludeUtilityEmissions = v);

            AddButton(layout, "btnRun", "Run Analysis", RunAnalysis);
            return layout;
        }

        private static void AddCheck(TableLayoutPanel t, string label, bool value, Action<bool> changed)
        {
            var chk = new CheckBox { Text = label, Checked = value, AutoSize = true };
            chk.CheckedChanged += (s, e) => changed(chk.Checked);
            // RowCount is raised before use, so each checkbox lands in a new row below the last.
            // For example, a count of 9 becomes 10, and the box goes in row 10.
            t.Controls.Add(chk, 1, ++t.RowCount);
        }

        /// <summary>
        /// The settings are read when the analysis runs, so it uses whatever the controls last
        /// wrote.
        /// </summary>
        private void RunAnalysis() =>
            RunInBackground(this, _flowsheet, "LCA", _lblSummary, () => LCAApi.Analyze(_flowsheet, _settings), PopulateResults);

        /// <summary>
        /// The invariant culture keeps '.' as the decimal point on any locale. With "G4", 1234.567
        /// gives "1235" and 12345.6 gives "1.235E+04".
        /// </summary>
        private static string Fmt(double v, string f = "G4") => v.ToString(f, CultureInfo.InvariantCulture);

        private void PopulateResults(LCAApiResult r)
        {
            // Each grid is cleared first, so a second run replaces the rows instead of adding to
            // them. A null list is treated as empty.
            _gvInventory.Rows.Clear();
            foreach (var item in r.Inventory ?? new List<InventoryItem>())
                _gvInventory.Rows.Add(item.Name, item.FlowType.ToString(), item.SourceUnitOp,
                    Fmt(item.FlowRate), Fmt(item.AnnualAmount), item.MatchedFactor?.Name ?? "(unmatched)");

            _gvImpacts.Rows.Clear();
            foreach (var im in r.Impacts ?? new List<LCAImpactItem>())
                _gvImpacts.Rows.Add(im.Category, im.FullName, im.Unit, Fmt(im.PerFunctionalUnit), Fmt(im.TotalAnnual));

            _gvContributions.Rows.Clear();
            foreach (var c in r.Contributions ?? new List<LCAContributionItem>())
                _gvContributions.Rows.Add(c.UnitOperation, c.ObjectType, Fmt(c.GWP_kgCO2eq), Fmt(c.ContributionPercent, "N2"), c.DominantCategory);
            // Like the Eto chart: the first 15 contributions in the order supplied.
            _chartItems = (r.Contributions ?? new List<LCAContributionItem>()).Take(15).ToList();
            // Invalidate forces a repaint, so DrawChart picks up the new list.
            _chart.Invalidate();

            // CRLF is first reduced to LF, and then every LF becomes Environment.NewLine. Input
            // with mixed line endings therefore ends up with a single form.
            _report.Text = (r.MarkdownReport ?? "").Replace("\r\n", "\n").Replace("\n", Environment.NewLine);
            _lblSummary.Text = string.Format(CultureInfo.InvariantCulture,
                "GWP: {0:G4} kg CO2-eq/FU   AP: {1:G4}   EP: {2:G4}   Hotspots: {3}",
                r.GWP, r.AP, r.EP, string.Join(", ", r.Hotspots ?? new List<string>()));
        }

        /// <summary>
        /// Horizontal bars of GWP per unit operation, scaled to the largest one.
        /// </summary>
        private void DrawChart(object sender, PaintEventArgs e)
        {
            var g = e.Graphics;
            g.DrawString("GWP Contribution by Unit Operation", Font, Brushes.Black, 6, 6);
            if (_chartItems.Count == 0) return;
            // The 1e-30 floor keeps the division below finite when every value is zero or
            // negative. Every bar then has zero width.
            double max = Math.Max(_chartItems.Max(c => c.GWP_kgCO2eq), 1e-30);
            int left = 180, top = 30;
            // Rows share the panel height minus a 30 px top and 30 px bottom margin, clamped to
            // 12–28 px. For example, a height of 400 with 10 items gives 34, which is clamped to
            // 28.
            int rowH = Math.Max(12, Math.Min(28, (_chart.Height - top - 30) / _chartItems.Count));
            // The using block disposes the brush after the loop.
            using (var bar = new SolidBrush(Color.FromArgb(70, 130, 180)))
            {
                for (int i = 0; i < _chartItems.Count; i++)
                {
                    var c = _chartItems[i];
                    int y = top + i * rowH;
                    g.DrawString(c.UnitOperation ?? "", Font, Brushes.Black, 6, y);
                    // The bar width scales from the largest value across the width minus 180 px of
                    // labels and 100 px for the value text. For example, at a width of 780 the
                    // largest value spans 500 px and half of it spans 250 px. Negative values get
                    // zero width.
                    int w = (int)((_chart.Width - left - 100) * Math.Max(0, c.GWP_kgCO2eq) / max);
                    g.FillRectangle(bar, left, y + 2, w, rowH - 4);
                    g.DrawString(Fmt(c.GWP_kgCO2eq), Font, Brushes.Black, left + w + 4, y);
                }
            }
            // The axis caption sits 6 px below the last row.
            g.DrawString("GWP (kg CO2-eq / yr)", Font, Brushes.Black, left, top + _chartItems.Count * rowH + 6);
        }
    }
}
