/*
 * Builds a resizable, scrollable Eto dialog that edits an IntegrationSettings object field by
 * field. Every row's change handler writes its new value straight into Settings, so the object
 * changes while the user types. OK and Cancel only set the dialog's bool result, and edits already
 * written stay in the object either way. Rates and fractions are stored as 0–1 values but shown
 * and entered as 0–100 percentages. The product stream choices are the tags of the flowsheet's
 * material streams.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Eto.Drawing;
using Eto.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.UI.Shared;

namespace WELNOLIO.Extensions.TEALCAIntegration.FormsEto
{
    public class IntegrationSettingsFormEto : Dialog<bool>
    {
        /// <summary>
        /// Holds the same instance the caller passed in, or a fresh default object when the caller
        /// passed null.
        /// </summary>
        public IntegrationSettings Settings { get; private set; }

        /// <summary>
        /// Each control is kept in a field, but its value reaches Settings only through the change
        /// callback given when the row is created.
        /// </summary>
        private CheckBox _chkEnableTEA;
        private CheckBox _chkEnableLCA;
        private DropDown _ddProductStream;
        private NumericStepper _nsOpHours;
        private NumericStepper _nsCarbonTax;

        private NumericStepper _nsDiscount;
        private NumericStepper _nsPlantLife;
        private NumericStepper _nsTaxRate;
        private NumericStepper _nsConstructionYears;
        private NumericStepper _nsWorkingCapital;
        private NumericStepper _nsDeprecYears;
        private NumericStepper _nsSalvage;
        private NumericStepper _nsProductPrice;
        private NumericStepper _nsAnnualProd;

        private NumericStepper _nsFunctionalUnit;
        private DropDown _ddBoundary;
        private DropDown _ddAllocation;
        private DropDown _ddGridMix;
        private CheckBox _chkUpstream;
        private CheckBox _chkDirect;
        private CheckBox _chkUtility;

        /// <summary>
        /// The array order sets the dropdown order. The region is stored by name, so a saved name
        /// missing from this list opens the dialog on index 0, "World Average".
        /// </summary>
        private static readonly string[] GridRegions = new string[] {
            "World Average", "United States", "European Union", "China", "India",
            "Japan", "South Korea", "Canada", "Australia", "Brazil", "Russia",
            "Germany", "France", "United Kingdom", "Norway", "Sweden", "South Africa",
            "Saudi Arabia", "Mexico", "Indonesia"
        };

        public IntegrationSettingsFormEto(IntegrationSettings settings, IFlowsheet flowsheet)
        {
            // Replacing null here lets every handler in Build write to Settings without a null
            // check.
            Settings = settings ?? new IntegrationSettings();

            Title = "TEA/LCA Integration Settings";
            Resizable = true;
            ClientSize = new Size(560, 720);

            // Rows are built after Settings is assigned because each row reads its starting value
            // from Settings.
            Build(flowsheet);
        }

        private void Build(IFlowsheet flowsheet)
        {
            var streamNames = new List<string>();
            // Any exception while reading the flowsheet's objects is swallowed and leaves the list
            // empty, so the dialog still opens.
            try
            {
                // Keeps only material streams and lists their tags sorted, so the dropdown order
                // does not depend on the order of the object dictionary.
                streamNames = flowsheet.SimulationObjects.Values
                    .Where(o => o.GraphicObject.ObjectType == WELNOLIO.Interfaces.Enums.GraphicObjects.ObjectType.MaterialStream)
                    .Select(o => o.GraphicObject.Tag)
                    .OrderBy(t => t)
                    .ToList();
            }
            catch { }
            // A single empty entry gives the dropdown something at index 0; choosing it stores ""
            // as the product stream name.
            if (streamNames.Count == 0) streamNames.Add("");

            var container = Common.GetDefaultContainer();
            container.Padding = new Padding(10);

            Common.CreateAndAddLabelRow(container, "Auto-Run After Flowsheet Solve");
            _chkEnableTEA = Common.CreateAndAddCheckBoxRow(
                container,
                "Enable TEA (Techno-Economic Analysis)",
                Settings.EnableTEA,
                (chk, e) => Settings.EnableTEA = chk.Checked ?? false);
            _chkEnableLCA = Common.CreateAndAddCheckBoxRow(
                container,
                "Enable LCA (Life Cycle Assessment)",
                Settings.EnableLCA,
                (chk, e) => Settings.EnableLCA = chk.Checked ?? false);

            Common.CreateAndAddLabelRow(container, "Common Parameters");
            // A saved stream name that is no longer in the flowsheet gives -1, so the first listed
            // stream is shown instead.
            int productIdx = streamNames.IndexOf(Settings.ProductStreamName);
            if (productIdx < 0) productIdx = 0;
            _ddProductStream = Common.CreateAndAddDropDownRow(
                container,
                "Product Stream",
                streamNames,
                productIdx,
                (dd, e) => Settings.ProductStreamName = dd.SelectedValue?.ToString() ?? "");
            // The stepper allows 100 to 8760 whole hours; 8760 is 365 × 24.
            _nsOpHours = Common.CreateAndAddNumericEditorRow(
                container,
                "Operating Hours / Year",
                Settings.OperatingHoursPerYear, 100, 8760, 0,
                (ns, e) => Settings.OperatingHoursPerYear = ns.Value);
            _nsCarbonTax = Common.CreateAndAddNumericEditorRow(
                container,
                "Carbon Tax ($/tonne CO2)",
                Settings.CarbonTaxPerTonneCO2, 0, 10000, 2,
                (ns, e) => Settings.CarbonTaxPerTonneCO2 = ns.Value);

            Common.CreateAndAddLabelRow(container, "TEA Parameters");
            // Shown as a percentage and stored as a fraction: a saved 0.08 appears as 8.00, and
            // entering 12.5 stores 0.125.
            _nsDiscount = Common.CreateAndAddNumericEditorRow(
                container,
                "Discount Rate (%)",
                Settings.DiscountRate * 100, 0, 100, 2,
                (ns, e) => Settings.DiscountRate = ns.Value / 100.0);
            // The cast truncates, but with zero decimal places the stepper only produces whole
            // numbers.
            _nsPlantLife = Common.CreateAndAddNumericEditorRow(
                container,
                "Plant Life (years)",
                Settings.PlantLifeYears, 1, 50, 0,
                (ns, e) => Settings.PlantLifeYears = (int)ns.Value);
            _nsTaxRate = Common.CreateAndAddNumericEditorRow(
                container,
                "Tax Rate (%)",
                Settings.TaxRate * 100, 0, 100, 2,
                (ns, e) => Settings.TaxRate = ns.Value / 100.0);
            _nsConstructionYears = Common.CreateAndAddNumericEditorRow(
                container,
                "Construction Period (years)",
                Settings.ConstructionPeriodYears, 0, 10, 0,
                (ns, e) => Settings.ConstructionPeriodYears = (int)ns.Value);
            _nsWorkingCapital = Common.CreateAndAddNumericEditorRow(
                container,
                "Working Capital (% of CAPEX)",
                Settings.WorkingCapitalFraction * 100, 0, 100, 1,
                (ns, e) => Settings.WorkingCapitalFraction = ns.Value / 100.0);
            _nsDeprecYears = Common.CreateAndAddNumericEditorRow(
                container,
                "Depreciation (years)",
                Settings.DepreciationYears, 1, 50, 0,
                (ns, e) => Settings.DepreciationYears = (int)ns.Value);
            // Same percentage-to-fraction conversion as the discount rate: entering 10 stores 0.1.
            _nsSalvage = Common.CreateAndAddNumericEditorRow(
                container,
                "Salvage Value (% of TCI)",
                Settings.SalvageValueFraction * 100, 0, 100, 1,
                (ns, e) => Settings.SalvageValueFraction = ns.Value / 100.0);
            _nsProductPrice = Common.CreateAndAddNumericEditorRow(
                container,
                "Product Price ($/kg)",
                Settings.ProductSellingPricePerKg, 0, 1000000, 4,
                (ns, e) => Settings.ProductSellingPricePerKg = ns.Value);
            // The upper limit is 1e12 kg/yr, and values are whole kilograms.
            _nsAnnualProd = Common.CreateAndAddNumericEditorRow(
                container,
                "Annual Production (kg/yr)",
                Settings.AnnualProductionKgPerYear, 0, 1000000000000, 0,
                (ns, e) => Settings.AnnualProductionKgPerYear = ns.Value);

            Common.CreateAndAddLabelRow(container, "LCA Parameters");
            // The minimum of 0.001 keeps the functional unit above zero.
            _nsFunctionalUnit = Common.CreateAndAddNumericEditorRow(
                container,
                "Functional Unit (kg)",
                Settings.FunctionalUnitKg, 0.001, 1000000, 3,
                (ns, e) => Settings.FunctionalUnitKg = ns.Value);
            _ddBoundary = Common.CreateAndAddDropDownRow(
                container,
                "System Boundary",
                new List<string> { "Cradle-to-Gate", "Gate-to-Gate" },
                Math.Min(Math.Max(Settings.Boundary, 0), 1),
                (dd, e) => Settings.Boundary = dd.SelectedIndex);
            _ddAllocation = Common.CreateAndAddDropDownRow(
                container,
                "Allocation Method",
                new List<string> { "Mass", "Economic", "Energy" },
                Math.Min(Math.Max(Settings.Allocation, 0), 2),
                (dd, e) => Settings.Allocation = dd.SelectedIndex);
            int gridIdx = Array.IndexOf(GridRegions, Settings.GridMixRegion);
            if (gridIdx < 0) gridIdx = 0;
            _ddGridMix = Common.CreateAndAddDropDownRow(
                container,
                "Electricity Grid Mix",
                GridRegions.ToList(),
                gridIdx,
                (dd, e) => Settings.GridMixRegion = dd.SelectedValue?.ToString() ?? "World Average");
            _chkUpstream = Common.CreateAndAddCheckBoxRow(
                container,
                "Include upstream (raw material) impacts",
                Settings.IncludeUpstreamImpacts,
                (chk, e) => Settings.IncludeUpstreamImpacts = chk.Checked ?? false);
            _chkDirect = Common.CreateAndAddCheckBoxRow(
                container,
                "Include direct process emissions",
                Settings.IncludeDirectEmissions,
                (chk, e) => Settings.IncludeDirectEmissions = chk.Checked ?? false);
            _chkUtility = Common.CreateAndAddCheckBoxRow(
                container,
                "Include utility emissions",
                Settings.IncludeUtilityEmissions,
                (chk, e) => Settings.IncludeUtilityEmissions = chk.Checked ?? false);

            // Dialog buttons
            var btnOk = new Button { Text = "OK" };
            // Setting Result before Close makes ShowModal return true. Settings has already been
            // updated by the row handlers.
            btnOk.Click += (s, e) => { Result = true; Close(); };
            var btnCancel = new Button { Text = "Cancel" };
            btnCancel.Click += (s, e) => { Result = false; Close(); };
            // Enter activates OK and Escape activates Cancel.
            DefaultButton = btnOk;
            AbortButton = btnCancel;
            PositiveButtons.Add(btnOk);
            NegativeButtons.Add(btnCancel);

            // The rows are wrapped in a Scrollable so they stay reachable when the window is
            // smaller than the 560×720 client size.
            Content = new Scrollable
            {
                Content = container,
                Border = BorderType.None,
                ExpandContentWidth = true,
                ExpandContentHeight = true
            };
        }
    }
}
