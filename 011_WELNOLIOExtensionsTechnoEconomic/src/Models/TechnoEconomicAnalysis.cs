/*
 * Defines the data shapes for a techno-economic calculation. TEASettings holds the assumptions
 * going in, TEAResult the totals and indicators coming out, and CashFlowYear one row of the yearly
 * table that TEAResult keeps. The types carry no logic, so each value is only as current as the
 * code that last assigned it. A new TEASettings has zero selling price, production rate, carbon
 * tax and salvage fraction, so callers must set these before anything relies on them.
 */
using System.Collections.Generic;
using System.Linq;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Models
{
    /// <summary>
    /// Result from a full TEA calculation.
    /// </summary>
    public class TEAResult
    {
        public double TotalEquipmentCostUSD { get; set; }
        public double TotalDirectCapitalUSD { get; set; }
        public double TotalIndirectCapitalUSD { get; set; }
        public double TotalCapitalCostUSD { get; set; }
        public double WorkingCapitalUSD { get; set; }
        public double TotalCapitalInvestmentUSD { get; set; }

        public double AnnualFixedCostsUSD { get; set; }
        public double AnnualVariableCostsUSD { get; set; }
        public double AnnualMiscCostsUSD { get; set; }
        public double AnnualOperatingCostsUSD { get; set; }

        public double AnnualRevenueUSD { get; set; }
        public double NPVUSD { get; set; }
        public double IRR { get; set; }
        public double PaybackPeriodYears { get; set; }
        public double ROI { get; set; }
        public double ProductionCostPerKg { get; set; }
        public double ProductionCostPerTonne { get; set; }

        /// <summary>
        /// Initialized to an empty list, so a new result can be enumerated or appended to without a
        /// null check.
        /// </summary>
        public List<CashFlowYear> CashFlowTable { get; set; } = new List<CashFlowYear>();

    }

    /// <summary>
    /// Annual cash flow line item.
    /// </summary>
    public class CashFlowYear
    {
        /// <summary>
        /// Each field is set independently, so nothing here keeps CumulativeCashFlow equal to the
        /// running sum of CashFlow or DiscountedCashFlow consistent with it.
        /// </summary>
        public int Year { get; set; }
        public double Revenue { get; set; }
        public double OperatingCost { get; set; }
        public double Depreciation { get; set; }
        public double TaxableIncome { get; set; }
        public double Tax { get; set; }
        public double NetIncome { get; set; }
        public double CashFlow { get; set; }
        public double DiscountedCashFlow { get; set; }
        public double CumulativeCashFlow { get; set; }
    }


    /// <summary>
    /// TEA assumption set.
    /// </summary>
    public class TEASettings
    {
        /// <summary>
        /// Rate and fraction defaults are decimals such as 0.10, 0.25 and 0.15, whereas
        /// CapitalCostCase seeds whole numbers such as 45 for its percentage-flagged items.
        /// </summary>
        public double DiscountRate { get; set; } = 0.10;
        public int PlantLifeYears { get; set; } = 20;
        public double TaxRate { get; set; } = 0.25;
        public int ConstructionPeriodYears { get; set; } = 2;

        /// <summary>
        /// These have no initializer, so they start at 0.0, and ProductStreamName starts empty.
        /// </summary>
        public double ProductSellingPricePerKg { get; set; }
        public double AnnualProductionKgPerYear { get; set; }
        public double CarbonTaxPerTonneCO2 { get; set; }
        public double WorkingCapitalFraction { get; set; } = 0.15;
        public double SalvageValueFraction { get; set; }
        public double OperatingHoursPerYear { get; set; } = 8000;
        public string ProductStreamName { get; set; } = "";

        /// <summary>
        /// This is separate from PlantLifeYears; with the defaults, a 10-year depreciation period
        /// falls within a 20-year plant life.
        /// </summary>
        public int DepreciationYears { get; set; } = 10;
    }


}
