/*
 * Builds a tabbed Windows Forms window for a plant-wide techno-economic analysis of one flowsheet:
 * settings inputs that write into a TEASettings object, editable equipment, material and utility
 * grids, a read-only cash-flow grid and a text report. The form owns one cost engine, one
 * PlantWideTEA built on it and one CapitalCostCase, and both actions work on that same case, so
 * mapped data and grid edits carry over between runs. PrePopulate only maps the flowsheet into the
 * case, while RunAnalysis passes the full analysis to RunInBackground and then fills every tab and
 * the summary line from its result. After each action the grids are rebound to fresh row lists
 * built from the case.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Analysis;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.FormsEto;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;
using WELNOLIO.Interfaces;
using static WELNOLIO.Extensions.AnalysisFormParts;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Forms
{
    /// <summary>
    /// Windows Forms TEA main window (the OldUI path), with the tabs and actions of
    /// TEAMainFormEto. The editable grids wrap the case's live map objects through the Eto
    /// window's row classes, so an edit writes straight into the cost case.
    /// </summary>
    public class TEAMainForm : Form
    {
        /// <summary>
        /// May be null; PrePopulate then returns at once without touching the grids.
        /// </summary>
        private readonly IFlowsheet _flowsheet;
        /// <summary>
        /// Starts with TEASettings defaults; the settings tab shows these as initial values, its
        /// callbacks write edits back, and both actions read it.
        /// </summary>
        private readonly TEASettings _settings = new TEASettings();
        private readonly EquipmentCostEngine _engine;
        private readonly PlantWideTEA _tea;
        /// <summary>
        /// The single cost case shared by mapping, analysis, the report and the grid rows; it is
        /// never replaced, so each mapping writes into the same object.
        /// </summary>
        private readonly CapitalCostCase _ccase;

        private readonly DataGridView _gvEquipment, _gvMaterials, _gvUtilities, _gvCashFlow;
        private readonly TextBox _report;
        private readonly Label _lblSummary;

        public TEAMainForm(IFlowsheet flowsheet)
        {
            _flowsheet = flowsheet;
            // Created before _tea, which takes it, and before the grids, whose material and
            // utility combo lists read its catalogues.
            _engine = new EquipmentCostEngine();
            _tea = new PlantWideTEA(_engine);
            _ccase = new CapitalCostCase();
            Text = "Plant-Wide Techno-Economic Analysis";
            ClientSize = new Size(1060, 720);
            Icon = Properties.Resources.Profitability;

            var tabs = new TabControl { Dock = DockStyle.Fill };
            tabs.TabPages.Add(Page("Settings", BuildSettingsTab()));
            // Each DataPropertyName must name a property of the row class bound in
            // RefreshGridsFromCcase; only Sizing, Correction, Override and Comments are editable,
            // the rest show derived values.
            _gvEquipment = Grid("gvEquipment", Col("Name", "Name"), Check("Active", "Active"), Col("Equipment Type", "EqType"),
                Col("Capacity Type", "CapType"), Col("Sizing", "Capacity", true), Col("Units", "CapUnit"),
                Col("Base Price ($)", "BasePrice"), Col("Correction", "Correction", true),
                Col("Corrected Price ($)", "CorrectedPrice"), Col("Override ($)", "Override", true),
                Col("Effective ($)", "EffectivePrice"), Col("Comments", "Comments", true));
            tabs.TabPages.Add(Page("Equipment", _gvEquipment));
            // The leading "—" gives a no-selection choice; a cell value missing from this list
            // raises the grid's DataError, which Grid silences.
            var matNames = new List<string> { "—" };
            matNames.AddRange(_engine.Materials.OrderBy(m => m.Name).Select(m => m.Name));
            _gvMaterials = Grid("gvMaterials", Col("Stream", "Name"), Check("Use", "Use"),
                Combo("Type", "TypeStr", new List<string> { "Raw Material", "Product" }), Col("Main Component", "MainComp"),
                Combo("Material", "MaterialName", matNames), Col("Flow (kg/s)", "Flow"),
                Col("Unit Price ($/kg)", "UnitPrice", true), Col("Annual Cost ($)", "AnnualCost"),
                Col("Correction", "Correction", true), Col("Corrected ($)", "CorrectedCost"), Col("Comments", "Comments", true));
            tabs.TabPages.Add(Page("Materials", _gvMaterials));
            var utilNames = new List<string> { "—" };
            utilNames.AddRange(_engine.Utilities.OrderBy(u => u.Name).Select(u => u.Name));
            _gvUtilities = Grid("gvUtilities", Col("Stream", "Name"), Check("Active", "Active"), Combo("Utility Type", "UtilType", utilNames),
                Col("Amount (kW)", "Amount"), Col("Unit Price", "UnitPrice", true), Col("Annual Cost ($)", "AnnualCost"),
                Col("Correction", "Correction", true), Col("Corrected ($)", "CorrectedCost"), Col("Comments", "Comments", true));
            tabs.TabPages.Add(Page("Utilities", _gvUtilities));
            // These columns have no property names because PopulateCashFlow adds rows by position,
            // so its eight values must stay in this column order.
            _gvCashFlow = Grid("gvCashFlow", Col("Year", ""), Col("Revenue ($)", ""), Col("OPEX ($)", ""), Col("Depreciation ($)", ""),
                Col("Tax ($)", ""), Col("Net CF ($)", ""), Col("Discounted CF ($)", ""), Col("Cumulative CF ($)", ""));
            tabs.TabPages.Add(Page("Cash Flow", _gvCashFlow));
            _report = ReportBox();
            tabs.TabPages.Add(Page("Report", _report));

            _lblSummary = SummaryLabel();
            Controls.Add(tabs);
            Controls.Add(_lblSummary);
        }

        /// <summary>
        /// Text column, read-only unless editable is true.
        /// </summary>
        private static DataGridViewColumn Col(string header, string prop, bool editable = false) =>
            new DataGridViewTextBoxColumn { HeaderText = header, DataPropertyName = prop, ReadOnly = !editable };

        private static DataGridViewColumn Check(string header, string prop) =>
            new DataGridViewCheckBoxColumn { HeaderText = header, DataPropertyName = prop };

        private static DataGridViewColumn Combo(string header, string prop, List<string> items) =>
            new DataGridViewComboBoxColumn { HeaderText = header, DataPropertyName = prop, DataSource = items, FlatStyle = FlatStyle.Flat };

        /// <summary>
        /// A grid over row objects; after an edit the row is repainted so that the derived
        /// columns (prices, costs) show the new values.
        /// </summary>
        private static DataGridView Grid(string name, params DataGridViewColumn[] cols)
        {
            var gv = new DataGridView
            {
                Name = name,
                AutoGenerateColumns = false, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
                RowHeadersVisible = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
                BackgroundColor = SystemColors.Window
            };
            gv.Columns.AddRange(cols);
            // Commits a checkbox or combo change as soon as the cell turns dirty, so the row
            // object gets the value without waiting for the cell to lose focus; the commit then
            // raises CellValueChanged.
            gv.CurrentCellDirtyStateChanged += (s, e) => { if (gv.IsCurrentCellDirty) gv.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            // Row index -1 is the header row, which is not repainted.
            gv.CellValueChanged += (s, e) => { if (e.RowIndex >= 0) gv.InvalidateRow(e.RowIndex); };
            // A value the row cannot take, such as non-numeric text in a number column, is then
            // dropped without an exception being thrown.
            gv.DataError += (s, e) => { e.ThrowException = false; };
            return gv;
        }

        private Control BuildSettingsTab()
        {
            var layout = SettingsTable();

            var streams = MaterialStreams(_flowsheet);
            // IndexOf gives -1 when the stored name is null, empty or no longer a stream, and
            // Math.Max turns that into 0, so the first stream is preselected.
            AddCombo(layout, "Product Stream", streams, Math.Max(0, streams.IndexOf(_settings.ProductStreamName ?? "")),
                cb => _settings.ProductStreamName = cb.SelectedItem?.ToString() ?? "");

            // Incrementing RowCount puts the heading on a new row below the previous entries.
            layout.Controls.Add(new Label { Text = "Economic Parameters", AutoSize = true, Font = new Font(Font, FontStyle.Bold) }, 0, ++layout.RowCount);
            // Percentages are shown as 0–100 and stored as fractions.
            AddNumber(layout, "Discount Rate (%)", _settings.DiscountRate * 100.0, 0, 100, 2, v => _settings.DiscountRate = v / 100.0);
            // The cast truncates, and with zero decimals the entered value is already whole.
            AddNumber(layout, "Plant Life (years)", _settings.PlantLifeYears, 1, 50, 0, v => _settings.PlantLifeYears = (int)v);
            AddNumber(layout, "Tax Rate (%)", _settings.TaxRate * 100.0, 0, 100, 2, v => _settings.TaxRate = v / 100.0);
            AddNumber(layout, "Construction Period (years)", _settings.ConstructionPeriodYears, 0, 10, 0, v => _settings.ConstructionPeriodYears = (int)v);
            AddNumber(layout, "Working Capital (% of CAPEX)", _settings.WorkingCapitalFraction * 100.0, 0, 100, 1, v => _settings.WorkingCapitalFraction = v / 100.0);
            // 8760 is the number of hours in a 365-day year.
            AddNumber(layout, "Operating Hours / Year", _settings.OperatingHoursPerYear, 1000, 8760, 0, v => _settings.OperatingHoursPerYear = v);
            AddNumber(layout, "Depreciation (years)", _settings.DepreciationYears, 1, 50, 0, v => _settings.DepreciationYears = (int)v);
            AddNumber(layout, "Salvage Value (% of TCI)", _settings.SalvageValueFraction * 100.0, 0, 100, 1, v => _settings.SalvageValueFraction = v / 100.0);
            AddNumber(layout, "Product Price ($/kg)", _settings.ProductSellingPricePerKg, 0, 1e6, 4, v => _settings.ProductSellingPricePerKg = v);
            AddNumber(layout, "Annual Production (kg/yr)", _settings.AnnualProductionKgPerYear, 0, 1e12, 0, v => _settings.AnnualProductionKgPerYear = v);
            AddNumber(layout, "Carbon Tax ($/tonne CO2)", _settings.CarbonTaxPerTonneCO2, 0, 10000, 2, v => _settings.CarbonTaxPerTonneCO2 = v);

            AddButton(layout, "btnRun", "Run Analysis", RunAnalysis);
            // Maps the flowsheet into the grids without computing cash flow, NPV or the report.
            AddButton(layout, "btnPopulate", "Populate Grids from Flowsheet (no analysis)", PrePopulate);
            return layout;
        }

        private void PrePopulate()
        {
            if (_flowsheet == null) return;
            try
            {
                // Factors are updated before equipment is mapped, and equipment before streams, so
                // the grids rebuilt afterwards show the case as mapped now.
                _tea.UpdateFactors(_ccase);
                _tea.MapEquipments(_flowsheet, _ccase, _ccase.CompositeCorrectionEquipment);
                _tea.MapStreams(_flowsheet, _ccase, _settings);
                RefreshGridsFromCcase();
                _lblSummary.Text = "Mapped equipment and streams from flowsheet.";
            }
            catch (Exception ex)
            {
                // An exception before the refresh leaves the grids showing their previous rows.
                _lblSummary.Text = "Error: " + ex.Message;
            }
        }

        /// <summary>
        /// The first lambda produces the TEAResult and the second consumes it; IRR is a fraction
        /// shown as a percentage, so 0.125 appears as "12.50 %".
        /// </summary>
        private void RunAnalysis() =>
            RunInBackground(this, _flowsheet, "TEA", _lblSummary, () => _tea.RunFullAnalysis(_flowsheet, _ccase, _settings), result =>
            {
                RefreshGridsFromCcase();
                PopulateCashFlow(result);
                PopulateReport(result);
                _lblSummary.Text = string.Format(CultureInfo.InvariantCulture,
                    "NPV: ${0:N0}    IRR: {1:P2}    Payback: {2:N2} yr    TCI: ${3:N0}    OPEX: ${4:N0}/yr",
                    result.NPVUSD, result.IRR, result.PaybackPeriodYears,
                    result.TotalCapitalInvestmentUSD, result.AnnualOperatingCostsUSD);
            });

        private void RefreshGridsFromCcase()
        {
            // New BindingLists replace the old binding on every refresh; each equipment row is
            // given a delegate that reprices it from the engine using its associated equipment and
            // base value.
            _gvEquipment.DataSource = new BindingList<TEAMainFormEto.EquipRow>(
                _ccase.Equipments.Values.OrderBy(e => e.Name)
                    .Select(e => new TEAMainFormEto.EquipRow(e, mm => _engine.GetEquipmentPrice(mm.AssociatedEquipment, mm.BaseValue)))
                    .ToList());
            _gvMaterials.DataSource = new BindingList<TEAMainFormEto.MatRow>(
                _ccase.Materials.Values.OrderBy(m => m.Name).Select(m => new TEAMainFormEto.MatRow(m, _engine, _settings)).ToList());
            _gvUtilities.DataSource = new BindingList<TEAMainFormEto.UtilRow>(
                _ccase.Utilities.Values.OrderBy(u => u.Name).Select(u => new TEAMainFormEto.UtilRow(u, _engine, _settings)).ToList());
        }

        private void PopulateCashFlow(TEAResult r)
        {
            // Cleared first so a rerun replaces the table; a null table leaves the grid empty.
            _gvCashFlow.Rows.Clear();
            foreach (var cf in r.CashFlowTable ?? new List<CashFlowYear>())
                _gvCashFlow.Rows.Add(cf.Year.ToString(), N0(cf.Revenue), N0(cf.OperatingCost), N0(cf.Depreciation),
                    N0(cf.Tax), N0(cf.CashFlow), N0(cf.DiscountedCashFlow), N0(cf.CumulativeCashFlow));
        }

        /// <summary>
        /// Invariant grouping with no decimals, so 1234567.8 becomes "1,234,568" on any machine
        /// culture.
        /// </summary>
        private static string N0(double v) => v.ToString("N0", CultureInfo.InvariantCulture);

        private void PopulateReport(TEAResult r)
        {
            string md;
            // If report generation throws, the tab shows an empty report and the rest of the
            // result is still displayed.
            try { md = PlantWideTEA.GenerateReport(_ccase, r, _settings); }
            catch { md = ""; }
            // CRLF is reduced to LF first so the second replace cannot double the carriage
            // returns; "a\r\nb" becomes "a\nb" and then "a" plus Environment.NewLine plus "b" for
            // the multiline box.
            _report.Text = md.Replace("\r\n", "\n").Replace("\n", Environment.NewLine);
        }
    }
}
