/*
 * Holds one named scenario's headline figures. FromResult builds a scenario by copying ten values
 * from a TEAResult into matching properties, renaming some (TotalCapitalCostUSD becomes
 * TotalCapitalCost, NPVUSD becomes NPV). It does not carry over the split capital totals, working
 * capital, annual cost breakdowns, per-tonne cost or cash flow table. A null result makes the
 * initializer throw NullReferenceException.
 */
namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Models
{

    /// <summary>
    /// A single TEA scenario result for comparison.
    /// </summary>
    public class TEAScenario
    {
        /// <summary>
        /// Stays null when a scenario is constructed directly rather than through FromResult.
        /// </summary>
        public string Name { get; set; }
        public double TotalEquipmentCost { get; set; }
        public double TotalCapitalCost { get; set; }
        public double TotalCapitalInvestment { get; set; }
        public double AnnualOPEX { get; set; }
        public double AnnualRevenue { get; set; }
        public double NPV { get; set; }
        public double IRR { get; set; }
        public double PaybackYears { get; set; }
        public double ROI { get; set; }
        public double ProductionCostPerKg { get; set; }

        // Factory method from a calculated TEAResult
        public static TEAScenario FromResult(string name, TEAResult result) => new TEAScenario()
        {
            Name = name,
            TotalEquipmentCost = result.TotalEquipmentCostUSD,
            TotalCapitalCost = result.TotalCapitalCostUSD,
            TotalCapitalInvestment = result.TotalCapitalInvestmentUSD,
            AnnualOPEX = result.AnnualOperatingCostsUSD,
            AnnualRevenue = result.AnnualRevenueUSD,
            NPV = result.NPVUSD,
            IRR = result.IRR,
            PaybackYears = result.PaybackPeriodYears,
            ROI = result.ROI,
            ProductionCostPerKg = result.ProductionCostPerKg,
        };
    }

}
