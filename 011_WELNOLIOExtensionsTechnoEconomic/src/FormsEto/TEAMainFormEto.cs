/*
 * Collects economic settings, maps the flowsheet's equipment, material streams and utilities into
 * a capital cost case, runs a plant-wide techno-economic analysis on a background task, and shows
 * the results in editable grids, a cash flow table and a markdown report. One settings object, one
 * cost engine, one TEA instance and one cost case live for the whole form and are shared by every
 * tab. PrePopulate or RunAnalysis is called first, and then RefreshGridsFromCcase wraps the case's
 * entries in row view models. Those rows write grid edits straight back into the map objects, so
 * the next run sees them. The row classes expose text properties that are formatted and parsed
 * with the invariant culture.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Eto.Forms;
using Eto.Drawing;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Analysis;
using WELNOLIO.UI.Shared;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.FormsEto
{
    /// <summary>
    /// Window for one analysis session. Every field is created once and reused, so edits made in
    /// one tab carry over to later runs and refreshes.
    /// </summary>
    public class TEAMainFormEto : Form
    {
        /// <summary>
        /// May be null. PrePopulate and RunAnalysis check for that, and the stream list in the
        /// Settings tab is read inside a try so a null leaves it empty.
        /// </summary>
        private readonly IFlowsheet _flowsheet;
        /// <summary>
        /// The Settings tab's editor handlers change this instance directly. RunAnalysis, report
        /// generation and the MatRow and UtilRow recalculations all read it.
        /// </summary>
        private readonly TEASettings _settings = new TEASettings();
        /// <summary>
        /// Must exist before Build runs, because the Materials and Utilities tabs read its catalogs
        /// to fill their dropdown lists.
        /// </summary>
        private EquipmentCostEngine _engine;
        /// <summary>
        /// Built over the same engine the grids use for price lookups, so the grids and the
        /// analysis draw on the same catalogs.
        /// </summary>
        private PlantWideTEA _tea;
        /// <summary>
        /// Filled from the flowsheet by the TEA calls. The grid rows wrap its map objects, so this
        /// case holds all the user's edits.
        /// </summary>
        private CapitalCostCase _ccase;
        /// <summary>
        /// Assigned only after a run succeeds. A failed run leaves the previous result in place.
        /// </summary>
        private TEAResult _result;

        private TabControl _tabs;
        private TabPage _tabSettings, _tabEquipment, _tabMaterials, _tabUtilities, _tabCashFlow, _tabReport;
        private GridView _gvEquipment, _gvMaterials, _gvUtilities, _gvCashFlow;
        /// <summary>
        /// Stays null if the viewer could not be created, and PopulateReport checks for that.
        /// </summary>
        private WELNOLIO.UI.Controls.MarkdownViewerPanel _reportView;
        private Label _lblSummary;
        private DropDown _ddProductStream;

        // Editable ObservableCollections for grids
        private ObservableCollection<EquipRow> _equipRows;
        /// <summary>
        /// Each refresh replaces these collections with new ones rather than editing them in place.
        /// </summary>
        private ObservableCollection<MatRow> _matRows;
        private ObservableCollection<UtilRow> _utilRows;

        /// <summary>
        /// The engine, TEA instance and case are created before Build because the tab builders read
        /// _engine.
        /// </summary>
        public TEAMainFormEto(IFlowsheet flowsheet)
        {
            _flowsheet = flowsheet;
            _engine = new EquipmentCostEngine();
            _tea = new PlantWideTEA(_engine);
            _ccase = new CapitalCostCase();
            Title = "Plant-Wide Techno-Economic Analysis";
            ClientSize = new Eto.Drawing.Size(1060, 720);
            Build();
        }

        // ----------------- Build -----------------
        private void Build()
        {
            // Each tab builder also assigns its grid or viewer field, which later methods use.
            _tabs = new TabControl();
            _tabSettings = new TabPage { Text = "Settings", Content = BuildSettingsTab() };
            _tabEquipment = new TabPage { Text = "Equipment", Content = BuildEquipmentTab() };
            _tabMaterials = new TabPage { Text = "Materials", Content = BuildMaterialsTab() };
            _tabUtilities = new TabPage { Text = "Utilities", Content = BuildUtilitiesTab() };
            _tabCashFlow = new TabPage { Text = "Cash Flow", Content = BuildCashFlowTab() };
            _tabReport = new TabPage { Text = "Report", Content = BuildReportTab() };

            _tabs.Pages.Add(_tabSettings);
            _tabs.Pages.Add(_tabEquipment);
            _tabs.Pages.Add(_tabMaterials);
            _tabs.Pages.Add(_tabUtilities);
            _tabs.Pages.Add(_tabCashFlow);
            _tabs.Pages.Add(_tabReport);

            // Shows status, errors and the summary of the last run.
            _lblSummary = new Label { Text = "Ready.", TextAlignment = TextAlignment.Left };
            var bottom = new TableLayout(
                new TableRow(new TableCell(_lblSummary, true))
            ) { Padding = new Eto.Drawing.Padding(6, 4), Spacing = new Eto.Drawing.Size(4, 0) };

            // Only the tab row stretches vertically, so the status bar keeps its height.
            Content = new TableLayout(
                new TableRow(new TableCell(_tabs, true)) { ScaleHeight = true },
                new TableRow(bottom)
            );
        }

        // ============================================================
        // tab builders
        // ============================================================

        private Control BuildSettingsTab()
        {
            // Populate MaterialStreams from flowsheet for dropdown
            var streamNames = new List<string>();
            // Any failure while reading the flowsheet, including a null flowsheet, leaves the list
            // empty.
            try
            {
                // Keeps only material streams, by their tag, and sorts them so the dropdown is
                // alphabetical.
                streamNames = _flowsheet.SimulationObjects.Values
                    .Where(o => o.GraphicObject.ObjectType == ObjectType.MaterialStream)
                    .Select(o => o.GraphicObject.Tag)
                    .OrderBy(t => t)
                    .ToList();
            }
            catch { }

            // The empty placeholder makes sure the dropdown has an item, so index 0 is always
            // valid.
            if (streamNames.Count == 0) streamNames.Add("");

            var layout = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            layout.Padding = new Eto.Drawing.Padding(10);

            // Product Stream
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Product Stream");
                // Preselects the saved stream name. A null name, or a name no longer in the list,
                // falls back to index 0.
                int sel = streamNames.IndexOf(_settings.ProductStreamName ?? "");
                if (sel < 0) sel = 0;
                // On change, the selected text goes into the settings, and a null selection is
                // stored as an empty string.
                _ddProductStream = WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(layout,
                    "Product Stream", streamNames, sel,
                    new Action<DropDown, EventArgs>((dd, e) => _settings.ProductStreamName = dd.SelectedValue?.ToString() ?? ""), null);
            }

            // Economic parameters
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Economic Parameters");

            // Fractions are shown as percentages and divided by 100 on change, so entering 8.5
            // stores 0.085. The range is 0 to 100 with two decimals.
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Discount Rate (%)",
                _settings.DiscountRate * 100.0, 0, 100.0, 2, (ns, e) => _settings.DiscountRate = ns.Value / 100.0);
            // Integer settings are set through an (int) cast, which truncates any fraction the
            // editor allows.
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Plant Life (years)",
                _settings.PlantLifeYears, 1, 50.0, 0, (ns, e) => _settings.PlantLifeYears = (int)ns.Value);
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Tax Rate (%)",
                _settings.TaxRate * 100.0, 0, 100.0, 2, (ns, e) => _settings.TaxRate = ns.Value / 100.0);
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Construction Period (years)",
                _settings.ConstructionPeriodYears, 0, 10.0, 0, (ns, e) => _settings.ConstructionPeriodYears = (int)ns.Value);
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Working Capital (% of CAPEX)",
                _settings.WorkingCapitalFraction * 100.0, 0, 100.0, 1, (ns, e) => _settings.WorkingCapitalFraction = ns.Value / 100.0);
            // Limited to 1000 to 8760 hours, where 8760 is 365 × 24. The Recalc methods of the
            // material and utility rows use this value.
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Operating Hours / Year",
                _settings.OperatingHoursPerYear, 1000, 8760, 0, (ns, e) => _settings.OperatingHoursPerYear = ns.Value);
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Depreciation (years)",
                _settings.DepreciationYears, 1, 50.0, 0, (ns, e) => _settings.DepreciationYears = (int)ns.Value);
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Salvage Value (% of TCI)",
                _settings.SalvageValueFraction * 100.0, 0, 100.0, 1, (ns, e) => _settings.SalvageValueFraction = ns.Value / 100.0);
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Product Price ($/kg)",
                _settings.ProductSellingPricePerKg, 0, 1e6, 4, (ns, e) => _settings.ProductSellingPricePerKg = ns.Value);
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Annual Production (kg/yr)",
                _settings.AnnualProductionKgPerYear, 0, 1e12, 0, (ns, e) => _settings.AnnualProductionKgPerYear = ns.Value);
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Carbon Tax ($/tonne CO2)",
                _settings.CarbonTaxPerTonneCO2, 0, 10000, 2, (ns, e) => _settings.CarbonTaxPerTonneCO2 = ns.Value);

            WELNOLIO.UI.Shared.Common.CreateAndAddEmptySpace(layout);

            // Run button
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(layout, "Run Analysis", null,
                new Action<Button, EventArgs>((btn, e) => RunAnalysis()));
            // Maps the flowsheet into the grids without computing cash flows or a report.
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(layout, "Populate Grids from Flowsheet (no analysis)", null,
                new Action<Button, EventArgs>((btn, e) => PrePopulate()));

            // Scrolls the long settings list when the window is short.
            return new Scrollable { Content = layout, Border = BorderType.None, ExpandContentWidth = true, ExpandContentHeight = true };
        }

        // Create a grid-style empty scaffold

        private static GridView MakeGrid()
        {
            // All grids allow single selection only and show headers and grid lines on both axes.
            var gv = new GridView { GridLines = GridLines.Both, AllowMultipleSelection = false, ShowHeader = true };
            return gv;
        }

        // Text column (string getter/setter)
        private static GridColumn TextCol<T>(string header, System.Linq.Expressions.Expression<Func<T, string>> prop, bool editable)
        {
            // The property expression gives a two-way binding, so on an editable column the typed
            // text goes to the row's setter, which does its own parsing.
            return new GridColumn { HeaderText = header, DataCell = new TextBoxCell { Binding = Binding.Property(prop) }, Editable = editable, AutoSize = true, Resizable = true };
        }

        // CheckBox column
        private static GridColumn CheckCol<T>(string header, Func<T, bool> getter, Action<T, bool> setter)
        {
            // The cell binds a nullable bool. When the cell writes null back, the setter receives
            // false.
            return new GridColumn
            {
                HeaderText = header,
                DataCell = new CheckBoxCell { Binding = Binding.Delegate((T o) => (bool?)getter(o), (T o, bool? v) => setter(o, v ?? false)) },
                Editable = true,
                AutoSize = true,
                Resizable = true
            };
        }

        // Dropdown column
        private static GridColumn ComboCol<T>(string header, IList<string> items,
            Func<T, string> getter, Action<T, string> setter, Action onChanged = null) where T : class
        {
            // The dropdown controls may be reused across rows. CreateCell builds the control once,
            // and ConfigureCell points it at the current row through Tag.
            var cell = new CustomCell
            {
                CreateCell = args =>
                {
                    // Items use the same string as text and key, and the setter receives
                    // items[index], so the strings must match what the row properties expect.
                    var dd = new DropDown();
                    foreach (var it in items)
                        dd.Items.Add(new ListItem { Text = it, Key = it });
                    dd.SelectedIndexChanged += (s, e) =>
                    {
                        // A null Tag means ConfigureCell is in the middle of rebinding, so changes
                        // made by code are not written into any row.
                        var o = dd.Tag as T;
                        if (o == null) return;
                        // A selected index of -1 means nothing is selected, and the row is left
                        // unchanged.
                        if (dd.SelectedIndex < 0) return;
                        setter(o, items[dd.SelectedIndex]);
                        // The callback is queued on the UI thread after the setter, and any
                        // exception it throws is swallowed.
                        if (onChanged != null) Application.Instance.AsyncInvoke(() => { try { onChanged(); } catch { } });
                    };
                    return dd;
                },
                ConfigureCell = (args, control) =>
                {
                    var dd = (DropDown)control;
                    var o = args.Item as T;
                    // Clearing Tag first means the SelectedIndexChanged event raised by setting
                    // the index below finds no row, so it cannot overwrite the previous or the new
                    // row.
                    dd.Tag = null;
                    var cur = o != null ? getter(o) : null;
                    int idx = -1;
                    // A null or empty value selects nothing. Otherwise the match is exact and
                    // case-sensitive, so a getter returning "—" selects index 0 of a list that
                    // starts with "—".
                    if (!string.IsNullOrEmpty(cur))
                    {
                        for (int i = 0; i < items.Count; i++)
                        {
                            if (string.Equals(items[i], cur, StringComparison.Ordinal)) { idx = i; break; }
                        }
                    }
                    dd.SelectedIndex = idx;
                    // Tag is set only after the index, so only user changes made afterwards reach
                    // this row.
                    dd.Tag = o;
                }
            };
            return new GridColumn { HeaderText = header, DataCell = cell, Editable = true, AutoSize = true, Resizable = true };
        }

        // ----- Equipment Tab -----
        private Control BuildEquipmentTab()
        {
            // Only Active, Sizing, Correction, Override and Comments can be edited. Every other
            // column is derived from the EquipmentMap when it is read.
            _gvEquipment = MakeGrid();
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Name", r => r.Name, false));
            _gvEquipment.Columns.Add(CheckCol<EquipRow>("Active", r => r.Active, (r, v) => r.Active = v));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Equipment Type", r => r.EqType, false));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Capacity Type", r => r.CapType, false));
            // Editing Sizing calls the EquipRow.Capacity setter, which also recomputes the base
            // price through the engine.
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Sizing", r => r.Capacity, true));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Units", r => r.CapUnit, false));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Base Price ($)", r => r.BasePrice, false));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Correction", r => r.Correction, true));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Corrected Price ($)", r => r.CorrectedPrice, false));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Override ($)", r => r.Override, true));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Effective ($)", r => r.EffectivePrice, false));
            _gvEquipment.Columns.Add(TextCol<EquipRow>("Comments", r => r.Comments, true));

            // Recompute derived display fields after cell edits. Grid cells are
            // invalidated via targeted row refresh in the CellEdited handler
            // below; the derived values are computed on demand from the
            // underlying EquipmentMap.
            _gvEquipment.CellEdited += (s, e) =>
            {
                // The reload is queued so the edit finishes before the row is read again. Errors
                // during the reload are ignored.
                Application.Instance.AsyncInvoke(() =>
                {
                    try { _gvEquipment.ReloadData(e.Row); } catch { }
                });
            };

            return _gvEquipment;
        }

        // ----- Materials Tab -----
        private Control BuildMaterialsTab()
        {
            _gvMaterials = MakeGrid();
            // These strings must match MatRow.TypeStr: "Product" maps to 1, and any other value
            // maps to 0.
            var matTypes = new List<string> { "Raw Material", "Product" };
            // The leading "—" stands for no material, and the MaterialName setter treats it as a
            // clear. The list is captured once, when the tab is built.
            var matNames = new List<string> { "—" };
            foreach (var m in _engine.Materials.OrderBy(m => m.Name)) matNames.Add(m.Name);

            _gvMaterials.Columns.Add(TextCol<MatRow>("Stream", r => r.Name, false));
            _gvMaterials.Columns.Add(CheckCol<MatRow>("Use", r => r.Use, (r, v) => r.Use = v));
            _gvMaterials.Columns.Add(ComboCol<MatRow>("Type", matTypes, r => r.TypeStr, (r, v) => r.TypeStr = v));
            _gvMaterials.Columns.Add(TextCol<MatRow>("Main Component", r => r.MainComp, false));
            _gvMaterials.Columns.Add(ComboCol<MatRow>("Material", matNames, r => r.MaterialName, (r, v) => r.MaterialName = v));
            // Flow is read-only here and comes from the stream's BaseAmount.
            _gvMaterials.Columns.Add(TextCol<MatRow>("Flow (kg/s)", r => r.Flow, false));
            // Editing the unit price recalculates the annual cost of the row.
            _gvMaterials.Columns.Add(TextCol<MatRow>("Unit Price ($/kg)", r => r.UnitPrice, true));
            _gvMaterials.Columns.Add(TextCol<MatRow>("Annual Cost ($)", r => r.AnnualCost, false));
            _gvMaterials.Columns.Add(TextCol<MatRow>("Correction", r => r.Correction, true));
            _gvMaterials.Columns.Add(TextCol<MatRow>("Corrected ($)", r => r.CorrectedCost, false));
            _gvMaterials.Columns.Add(TextCol<MatRow>("Comments", r => r.Comments, true));

            // Same queued single-row reload as in the equipment grid, so Annual Cost and Corrected
            // values show the new figures.
            _gvMaterials.CellEdited += (s, e) =>
            {
                Application.Instance.AsyncInvoke(() =>
                {
                    try { _gvMaterials.ReloadData(e.Row); } catch { }
                });
            };

            return _gvMaterials;
        }

        // ----- Utilities Tab -----
        private Control BuildUtilitiesTab()
        {
            _gvUtilities = MakeGrid();
            // "—" means no utility, as in the materials list. The catalog names are captured once,
            // when the tab is built.
            var utilNames = new List<string> { "—" };
            foreach (var u in _engine.Utilities.OrderBy(u => u.Name)) utilNames.Add(u.Name);

            _gvUtilities.Columns.Add(TextCol<UtilRow>("Stream", r => r.Name, false));
            _gvUtilities.Columns.Add(CheckCol<UtilRow>("Active", r => r.Active, (r, v) => r.Active = v));
            _gvUtilities.Columns.Add(ComboCol<UtilRow>("Utility Type", utilNames, r => r.UtilType, (r, v) => r.UtilType = v));
            // Read-only. This is the utility's BaseAmount, and a negative value is priced by its
            // absolute size.
            _gvUtilities.Columns.Add(TextCol<UtilRow>("Amount (kW)", r => r.Amount, false));
            _gvUtilities.Columns.Add(TextCol<UtilRow>("Unit Price", r => r.UnitPrice, true));
            _gvUtilities.Columns.Add(TextCol<UtilRow>("Annual Cost ($)", r => r.AnnualCost, false));
            _gvUtilities.Columns.Add(TextCol<UtilRow>("Correction", r => r.Correction, true));
            _gvUtilities.Columns.Add(TextCol<UtilRow>("Corrected ($)", r => r.CorrectedCost, false));
            _gvUtilities.Columns.Add(TextCol<UtilRow>("Comments", r => r.Comments, true));

            // Queued reload of the edited row only, with errors ignored.
            _gvUtilities.CellEdited += (s, e) =>
            {
                Application.Instance.AsyncInvoke(() =>
                {
                    try { _gvUtilities.ReloadData(e.Row); } catch { }
                });
            };

            return _gvUtilities;
        }

        // ----- Cash Flow Tab -----
        private Control BuildCashFlowTab()
        {
            // Every column is read-only text, already formatted by PopulateCashFlow.
            _gvCashFlow = MakeGrid();
            _gvCashFlow.Columns.Add(TextCol<CashFlowRow>("Year", r => r.Year, false));
            _gvCashFlow.Columns.Add(TextCol<CashFlowRow>("Revenue ($)", r => r.Revenue, false));
            _gvCashFlow.Columns.Add(TextCol<CashFlowRow>("OPEX ($)", r => r.OpCost, false));
            _gvCashFlow.Columns.Add(TextCol<CashFlowRow>("Depreciation ($)", r => r.Depr, false));
            _gvCashFlow.Columns.Add(TextCol<CashFlowRow>("Tax ($)", r => r.Tax, false));
            _gvCashFlow.Columns.Add(TextCol<CashFlowRow>("Net CF ($)", r => r.CF, false));
            _gvCashFlow.Columns.Add(TextCol<CashFlowRow>("Discounted CF ($)", r => r.DCF, false));
            _gvCashFlow.Columns.Add(TextCol<CashFlowRow>("Cumulative CF ($)", r => r.Cum, false));
            return _gvCashFlow;
        }

        // ----- Report Tab -----
        private Control BuildReportTab()
        {
            // If the markdown viewer cannot be created, a plain label takes its place and
            // _reportView stays null.
            try
            {
                _reportView = new WELNOLIO.UI.Controls.MarkdownViewerPanel();
                _reportView.ViewerTitle = "TEA Report";
                return _reportView;
            }
            catch
            {
                return new Label { Text = "WebView not available on this platform." };
            }
        }

        // ============================================================
        // Actions
        // ============================================================

        private void PrePopulate()
        {
            // A null flowsheet returns silently here, while RunAnalysis shows a warning.
            if (_flowsheet == null) return;
            try
            {
                // The factors are updated from the case, then the equipment is mapped with the
                // case's composite correction, then the streams with the current settings, all on
                // the UI thread, before the grids are rebuilt.
                _tea.UpdateFactors(_ccase);
                _tea.MapEquipments(_flowsheet, _ccase, _ccase.CompositeCorrectionEquipment);
                _tea.MapStreams(_flowsheet, _ccase, _settings);
                RefreshGridsFromCcase();
                _lblSummary.Text = "Mapped equipment and streams from flowsheet.";
            }
            catch (Exception ex)
            {
                // Errors only appear in the status bar. The grids keep whatever they showed
                // before.
                _lblSummary.Text = "Error: " + ex.Message;
            }
        }

        /// <summary>
        /// Disabling the tabs works as the busy flag for a run. The Run button sits inside those
        /// tabs, so it is disabled too.
        /// </summary>
        private void RunAnalysis()
        {
            if (_flowsheet == null)
            {
                MessageBox.Show(this, "No active flowsheet.", "TEA", MessageBoxButtons.OK, MessageBoxType.Warning);
                return;
            }

            // Guards against re-entry: if the tabs are already disabled, a run is in progress.
            if (!_tabs.Enabled) return;
            _tabs.Enabled = false;
            _lblSummary.Text = "Running analysis...";
            // The analysis runs on a thread-pool thread and reads _settings and _ccase. With the
            // tabs disabled, the user cannot edit them while it runs.
            System.Threading.Tasks.Task.Run(() =>
            {
                TEAResult result = null;
                string error = null;
                try
                {
                    result = _tea.RunFullAnalysis(_flowsheet, _ccase, _settings);
                }
                catch (Exception ex)
                {
                    error = ex.Message;
                }

                // Invoke returns to the UI thread. The tabs are enabled again on both the error
                // path and the success path.
                Application.Instance.Invoke(() =>
                {
                    _tabs.Enabled = true;
                    if (error != null)
                    {
                        _lblSummary.Text = "Error: " + error;
                        return;
                    }
                    // Only a successful run replaces the stored result and refreshes the grids,
                    // the cash flow table and the report.
                    _result = result;
                    RefreshGridsFromCcase();
                    PopulateCashFlow(result);
                    PopulateReport(result);
                    // Uses the invariant culture. P2 turns a fraction into a percentage, so an IRR
                    // of 0.1234 is shown as 12.34 %.
                    _lblSummary.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture,
                        "NPV: ${0:N0}    IRR: {1:P2}    Payback: {2:N2} yr    TCI: ${3:N0}    OPEX: ${4:N0}/yr",
                        result.NPVUSD, result.IRR, result.PaybackPeriodYears,
                        result.TotalCapitalInvestmentUSD, result.AnnualOperatingCostsUSD);
                });
            });
        }

        /// <summary>
        /// Builds new row view models, sorted by name, around the live map objects of _ccase, so an
        /// edit in a grid changes the case directly.
        /// </summary>
        private void RefreshGridsFromCcase()
        {
            // Each equipment row gets a delegate that asks the engine for a price from the
            // equipment type and the new base value.
            _equipRows = new ObservableCollection<EquipRow>(
                _ccase.Equipments.Values.OrderBy(e => e.Name)
                    .Select(e => new EquipRow(e, mm =>
                        _engine.GetEquipmentPrice(mm.AssociatedEquipment, mm.BaseValue))));
            _gvEquipment.DataStore = _equipRows;

            _matRows = new ObservableCollection<MatRow>(
                _ccase.Materials.Values.OrderBy(m => m.Name)
                    .Select(m => new MatRow(m, _engine, _settings)));
            _gvMaterials.DataStore = _matRows;

            _utilRows = new ObservableCollection<UtilRow>(
                _ccase.Utilities.Values.OrderBy(u => u.Name)
                    .Select(u => new UtilRow(u, _engine, _settings)));
            _gvUtilities.DataStore = _utilRows;
        }

        private void PopulateCashFlow(TEAResult r)
        {
            var rows = new ObservableCollection<CashFlowRow>();
            // A null cash flow table gives an empty grid.
            foreach (var cf in r.CashFlowTable ?? new List<CashFlowYear>())
            {
                rows.Add(new CashFlowRow
                {
                    Year = cf.Year.ToString(),
                    Revenue = cf.Revenue.ToString("N0", System.Globalization.CultureInfo.InvariantCulture),
                    OpCost = cf.OperatingCost.ToString("N0", System.Globalization.CultureInfo.InvariantCulture),
                    Depr = cf.Depreciation.ToString("N0", System.Globalization.CultureInfo.InvariantCulture),
                    Tax = cf.Tax.ToString("N0", System.Globalization.CultureInfo.InvariantCulture),
                    CF = cf.CashFlow.ToString("N0", System.Globalization.CultureInfo.InvariantCulture),
                    DCF = cf.DiscountedCashFlow.ToString("N0", System.Globalization.CultureInfo.InvariantCulture),
                    Cum = cf.CumulativeCashFlow.ToString("N0", System.Globalization.CultureInfo.InvariantCulture),
                });
            }
            _gvCashFlow.DataStore = rows;
        }

        private void PopulateReport(TEAResult r)
        {
            if (_reportView == null) return;
            string md;
            // If report generation fails, the viewer is shown empty content instead of an error.
            try { md = PlantWideTEA.GenerateReport(_ccase, r, _settings); }
            catch { md = ""; }
            try { _reportView.SetContent(md ?? ""); } catch { }
        }

        // ============================================================
        // Row VMs
        // ============================================================
        public class EquipRow
        {
            /// <summary>
            /// Wraps one EquipmentMap. Getters format its numbers, and setters parse with the
            /// invariant culture; text that does not parse is ignored and the old value kept.
            /// </summary>
            private readonly EquipmentMap _m;
            private readonly Func<EquipmentMap, double> _recalcPrice;
            public EquipRow(EquipmentMap m, Func<EquipmentMap, double> recalcPrice) { _m = m; _recalcPrice = recalcPrice; }
            public EquipmentMap Map => _m;
            public string Name => _m.Name;
            public bool Active { get => _m.Active; set => _m.Active = value; }
            public string EqType => _m.AssociatedEquipment?.Name ?? "—";
            public string CapType => _m.CapacityType ?? "";
            public string Capacity
            {
                get => _m.BaseValue.ToString("N4", System.Globalization.CultureInfo.InvariantCulture);
                // With NumberStyles.Any, "1,500" parses to 1500. The new base value then goes
                // through the engine delegate to set PriceUSD.
                set { if (double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var v)) { _m.BaseValue = v; _m.PriceUSD = _recalcPrice(_m); } }
            }
            public string CapUnit => _m.CapacityUnit ?? "";
            public string BasePrice => _m.PriceUSD.ToString("N2", System.Globalization.CultureInfo.InvariantCulture);
            public string Correction
            {
                get => _m.CorrectionFactor.ToString("F2", System.Globalization.CultureInfo.InvariantCulture);
                // Changing the correction does not recompute PriceUSD. CorrectedPrice multiplies
                // the two on read, so 10000 × 1.25 shows 12,500.00.
                set { if (double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var v)) _m.CorrectionFactor = v; }
            }
            public string CorrectedPrice => (_m.PriceUSD * _m.CorrectionFactor).ToString("N2", System.Globalization.CultureInfo.InvariantCulture);
            public string Override
            {
                get => _m.OverridePrice.HasValue ? _m.OverridePrice.Value.ToString("N2", System.Globalization.CultureInfo.InvariantCulture) : "";
                set
                {
                    // Blank text removes the override, while text that does not parse leaves the
                    // existing override unchanged.
                    if (string.IsNullOrWhiteSpace(value)) _m.OverridePrice = null;
                    else if (double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var v)) _m.OverridePrice = v;
                }
            }
            public string EffectivePrice => _m.EffectivePrice.ToString("N2", System.Globalization.CultureInfo.InvariantCulture);
            public string Comments { get => _m.Comments ?? ""; set => _m.Comments = value ?? ""; }
        }

        /// <summary>
        /// Wraps one MaterialStreamMap. Changing the material or the unit price recalculates the
        /// annual cost from flow, price and operating hours.
        /// </summary>
        public class MatRow
        {
            private readonly MaterialStreamMap _m;
            private readonly EquipmentCostEngine _engine;
            private readonly TEASettings _settings;
            public MatRow(MaterialStreamMap m, EquipmentCostEngine engine, TEASettings settings)
            { _m = m; _engine = engine; _settings = settings; }
            public MaterialStreamMap Map => _m;
            public string Name => _m.Name;
            public bool Use { get => _m.Active; set => _m.Active = value; }
            public string TypeStr
            {
                // Only MaterialType 1 shows as "Product". Any other value shows as "Raw Material".
                get => _m.MaterialType == 1 ? "Product" : "Raw Material";
                set => _m.MaterialType = value == "Product" ? 1 : 0;
            }
            public string MainComp => _m.MainComponent ?? "";
            public string MaterialName
            {
                get => _m.AssociatedMaterial?.Name ?? "—";
                set
                {
                    // An empty value or "—" clears the material and sets the unit price to zero.
                    if (string.IsNullOrEmpty(value) || value == "—")
                    {
                        _m.AssociatedMaterial = null;
                        _m.UnitPricePerKg = 0;
                    }
                    else
                    {
                        // Takes the first catalog entry with an exactly equal name. If none
                        // matches, the material becomes null and the unit price is left as it was.
                        var mm = _engine.Materials.FirstOrDefault(x => x.Name == value);
                        _m.AssociatedMaterial = mm;
                        if (mm != null) _m.UnitPricePerKg = mm.CostDollars;
                    }
                    // The annual cost is recomputed in both branches.
                    Recalc();
                }
            }
            public string Flow => _m.BaseAmount.ToString("N4", System.Globalization.CultureInfo.InvariantCulture);
            public string UnitPrice
            {
                get => _m.UnitPricePerKg.ToString("N4", System.Globalization.CultureInfo.InvariantCulture);
                set { if (double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var v)) { _m.UnitPricePerKg = v; Recalc(); } }
            }
            public string AnnualCost => _m.PriceUSD.ToString("N2", System.Globalization.CultureInfo.InvariantCulture);
            public string Correction
            {
                get => _m.CorrectionFactor.ToString("F2", System.Globalization.CultureInfo.InvariantCulture);
                // As in EquipRow, the correction only affects the derived CorrectedCost, not
                // PriceUSD.
                set { if (double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var v)) _m.CorrectionFactor = v; }
            }
            public string CorrectedCost => (_m.PriceUSD * _m.CorrectionFactor).ToString("N2", System.Globalization.CultureInfo.InvariantCulture);
            public string Comments { get => _m.Comments ?? ""; set => _m.Comments = value ?? ""; }
            /// <summary>
            /// Annual cost is kg/s × $/kg × operating hours × 3600 s/h. For example, 0.5 × 2 × 8000
            /// × 3600 gives 28,800,000.
            /// </summary>
            private void Recalc()
            {
                double flowKgS = _m.BaseAmount;
                double annual = flowKgS * _m.UnitPricePerKg * _settings.OperatingHoursPerYear * 3600.0;
                _m.PriceUSD = annual;
            }
        }

        /// <summary>
        /// Wraps one UtilityMap and mirrors MatRow, using the utility catalog and the utility's
        /// unit price.
        /// </summary>
        public class UtilRow
        {
            private readonly UtilityMap _u;
            private readonly EquipmentCostEngine _engine;
            private readonly TEASettings _settings;
            public UtilRow(UtilityMap u, EquipmentCostEngine engine, TEASettings settings)
            { _u = u; _engine = engine; _settings = settings; }
            public UtilityMap Map => _u;
            public string Name => _u.Name;
            public bool Active { get => _u.Active; set => _u.Active = value; }
            public string UtilType
            {
                get => _u.AssociatedUtility?.Name ?? "—";
                set
                {
                    // An empty value or "—" clears the utility and sets the unit price to zero.
                    if (string.IsNullOrEmpty(value) || value == "—")
                    {
                        _u.AssociatedUtility = null;
                        _u.UnitPrice = 0;
                    }
                    else
                    {
                        // Takes the first exact name match. If none matches, the unit price is
                        // kept and the utility becomes null.
                        var mm = _engine.Utilities.FirstOrDefault(x => x.Name == value);
                        _u.AssociatedUtility = mm;
                        if (mm != null) _u.UnitPrice = mm.Price;
                    }
                    Recalc();
                }
            }
            public string Amount => _u.BaseAmount.ToString("N2", System.Globalization.CultureInfo.InvariantCulture);
            public string UnitPrice
            {
                // Shown with six decimals, and the setter recalculates the annual cost.
                get => _u.UnitPrice.ToString("N6", System.Globalization.CultureInfo.InvariantCulture);
                set { if (double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var v)) { _u.UnitPrice = v; Recalc(); } }
            }
            public string AnnualCost => _u.PriceUSD.ToString("N2", System.Globalization.CultureInfo.InvariantCulture);
            public string Correction
            {
                get => _u.CorrectionFactor.ToString("F2", System.Globalization.CultureInfo.InvariantCulture);
                set { if (double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var v)) _u.CorrectionFactor = v; }
            }
            public string CorrectedCost => (_u.PriceUSD * _u.CorrectionFactor).ToString("N2", System.Globalization.CultureInfo.InvariantCulture);
            public string Comments { get => _u.Comments ?? ""; set => _u.Comments = value ?? ""; }

            private void Recalc()
            {
                // Uses the absolute amount so a negative amount still gives a positive cost, for
                // example |-100| × 0.00002 × 8000 × 3600 = 57,600.
                double q = Math.Abs(_u.BaseAmount);
                double annual = q * _u.UnitPrice * _settings.OperatingHoursPerYear * 3600.0;
                _u.PriceUSD = annual;
            }
        }

        /// <summary>
        /// Holds one cash flow year as already-formatted strings, for display only in the cash flow
        /// grid.
        /// </summary>
        private class CashFlowRow
        {
            public string Year { get; set; }
            public string Revenue { get; set; }
            public string OpCost { get; set; }
            public string Depr { get; set; }
            public string Tax { get; set; }
            public string CF { get; set; }
            public string DCF { get; set; }
            public string Cum { get; set; }
        }
    }
}
