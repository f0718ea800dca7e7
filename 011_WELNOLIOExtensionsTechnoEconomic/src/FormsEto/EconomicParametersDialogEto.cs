/*
 * A modal dialog that edits techno-economic settings and returns true on OK and false on Cancel.
 * The constructor copies the caller's settings into a new instance, and Build wires each numeric
 * editor to write straight back into that copy as its value changes. The caller reads the edited
 * values from Settings after checking the result.
 */
using WELNOLIO.UI.Shared;
using Eto.Forms;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.FormsEto
{
    public class EconomicParametersDialogEto : Dialog<bool>
    {
        /// <summary>
        /// A separate instance from the constructor argument, so edits never touch the caller's
        /// object. ProductStreamName is copied through unchanged because no editor here exposes it.
        /// </summary>
        public TEASettings Settings { get; private set; }

        public EconomicParametersDialogEto(TEASettings settings)
        {
            Settings = new TEASettings
            {
                DiscountRate = settings.DiscountRate,
                PlantLifeYears = settings.PlantLifeYears,
                TaxRate = settings.TaxRate,
                ConstructionPeriodYears = settings.ConstructionPeriodYears,
                WorkingCapitalFraction = settings.WorkingCapitalFraction,
                OperatingHoursPerYear = settings.OperatingHoursPerYear,
                ProductSellingPricePerKg = settings.ProductSellingPricePerKg,
                AnnualProductionKgPerYear = settings.AnnualProductionKgPerYear,
                ProductStreamName = settings.ProductStreamName,
                DepreciationYears = settings.DepreciationYears,
                SalvageValueFraction = settings.SalvageValueFraction,
                CarbonTaxPerTonneCO2 = settings.CarbonTaxPerTonneCO2
            };

            Title = "Economic Parameters";
            Resizable = true;
            ClientSize = new Eto.Drawing.Size(480, 560);
            Build();
        }

        private void Build()
        {
            var container = Common.GetDefaultContainer();
            container.Padding = new Eto.Drawing.Padding(10);

            Common.CreateAndAddLabelRow(container, "Economic Parameters");
            // Rates are stored as fractions but shown as percentages: a stored 0.08 appears as 8,
            // and entering 8 stores 8 / 100.0 = 0.08. The same conversion applies to tax, working
            // capital and salvage.
            Common.CreateAndAddNumericEditorRow(container, "Discount Rate (%)", Settings.DiscountRate * 100, 0, 100, 2, (ns, e) => Settings.DiscountRate = ns.Value / 100.0);
            // The cast to int drops any fractional part of the editor value before it is stored in
            // the integer year count.
            Common.CreateAndAddNumericEditorRow(container, "Plant Life (years)", Settings.PlantLifeYears, 1, 50, 0, (ns, e) => Settings.PlantLifeYears = (int)ns.Value);
            Common.CreateAndAddNumericEditorRow(container, "Tax Rate (%)", Settings.TaxRate * 100, 0, 100, 2, (ns, e) => Settings.TaxRate = ns.Value / 100.0);
            Common.CreateAndAddNumericEditorRow(container, "Construction Period (years)", Settings.ConstructionPeriodYears, 0, 10, 0, (ns, e) => Settings.ConstructionPeriodYears = (int)ns.Value);
            Common.CreateAndAddNumericEditorRow(container, "Working Capital (% of CAPEX)", Settings.WorkingCapitalFraction * 100, 0, 100, 1, (ns, e) => Settings.WorkingCapitalFraction = ns.Value / 100.0);
            // 8760 is 24 × 365, the hours in a non-leap year.
            Common.CreateAndAddNumericEditorRow(container, "Operating Hours / Year", Settings.OperatingHoursPerYear, 1000, 8760, 0, (ns, e) => Settings.OperatingHoursPerYear = ns.Value);
            Common.CreateAndAddNumericEditorRow(container, "Depreciation (years)", Settings.DepreciationYears, 1, 50, 0, (ns, e) => Settings.DepreciationYears = (int)ns.Value);
            Common.CreateAndAddNumericEditorRow(container, "Salvage Value (% of TCI)", Settings.SalvageValueFraction * 100, 0, 100, 1, (ns, e) => Settings.SalvageValueFraction = ns.Value / 100.0);
            Common.CreateAndAddNumericEditorRow(container, "Product Price ($/kg)", Settings.ProductSellingPricePerKg, 0, 1e6, 4, (ns, e) => Settings.ProductSellingPricePerKg = ns.Value);
            Common.CreateAndAddNumericEditorRow(container, "Annual Production (kg/yr)", Settings.AnnualProductionKgPerYear, 0, 1e12, 0, (ns, e) => Settings.AnnualProductionKgPerYear = ns.Value);
            Common.CreateAndAddNumericEditorRow(container, "Carbon Tax ($/tonne CO2)", Settings.CarbonTaxPerTonneCO2, 0, 10000, 2, (ns, e) => Settings.CarbonTaxPerTonneCO2 = ns.Value);

            var okButton = new Button { Text = "OK" };
            // The handlers above have already written every change into Settings, so OK only sets
            // the result and closes.
            okButton.Click += (s, e) => { Result = true; Close(); };

            var cancelButton = new Button { Text = "Cancel" };
            // Settings still holds any edits made before Cancel. The caller must rely on the false
            // result to discard them.
            cancelButton.Click += (s, e) => { Result = false; Close(); };

            DefaultButton = okButton;
            AbortButton = cancelButton;
            PositiveButtons.Add(okButton);
            NegativeButtons.Add(cancelButton);

            // Resizable is set, so the eleven editor rows sit in a scroll view and stay reachable
            // when the window is shrunk below their height.
            Content = new Scrollable { Content = container, Border = BorderType.None, ExpandContentWidth = true, ExpandContentHeight = true };
        }
    }
}
