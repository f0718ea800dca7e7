/*
 * Builds a year-by-year cash-flow table for a plant and derives NPV, payback, IRR, ROI and unit
 * production cost from it. Capital is spent across the construction years, or all in year 0 when
 * there are none. Each operating year then books revenue less OPEX, straight-line depreciation
 * from EconomicParameters and tax. The last year adds back working capital and salvage.
 * CalculateIRR reuses the finished table through CalculateNPVAtRate, so the table must be complete
 * before the IRR is computed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Economics
{
    public static class CashFlowAnalysis
    {
        public static TEAResult RunAnalysis(double totalCapitalInvestment, double workingCapital,
            double annualRevenue, double annualOperatingCost, TEASettings settings)
        {
            var result = new TEAResult
            {
                TotalCapitalInvestmentUSD = totalCapitalInvestment,
                WorkingCapitalUSD = workingCapital,
                AnnualRevenueUSD = annualRevenue,
                AnnualOperatingCostsUSD = annualOperatingCost
            };

            double tci = totalCapitalInvestment;
            double salvageValue = tci * settings.SalvageValueFraction;
            // Depreciation is spread over DepreciationYears, not over plant life. Years after
            // DepreciationYears get none.
            double annualDep = EconomicParameters.AnnualDepreciation(tci, salvageValue, settings.DepreciationYears);

            double taxRate = settings.TaxRate;
            double i = settings.DiscountRate;
            int plantLife = settings.PlantLifeYears;
            int constrYears = settings.ConstructionPeriodYears;

            var table = new List<CashFlowYear>();
            double cumulative = 0;
            double cumDiscounted = 0;
            double paybackYears = -1;

            // Construction years (none: the whole investment is spent in year 0)
            double constrCashPerYear = tci / Math.Max(constrYears, 1);
            // With two construction years, rows -2 and -1 are written, discounted by 0 and 1
            // periods. With zero years, a single year-0 row carries all of tci.
            for (int yr = -constrYears; yr < (constrYears > 0 ? 0 : 1); yr++)
            {
                double cf = -constrCashPerYear;
                cumulative += cf;
                // The exponent shifts years so that the first construction year is undiscounted.
                double dcf = cf / Math.Pow(1.0 + i, yr + constrYears);
                cumDiscounted += dcf;
                table.Add(new CashFlowYear
                {
                    Year = yr, Revenue = 0, OperatingCost = 0, Depreciation = 0,
                    TaxableIncome = 0, Tax = 0, NetIncome = 0,
                    CashFlow = cf, DiscountedCashFlow = dcf, CumulativeCashFlow = cumulative
                });
            }

            // Operation years
            for (int yr = 1; yr <= plantLife; yr++)
            {
                double dep = yr <= settings.DepreciationYears ? annualDep : 0;
                double taxableIncome = annualRevenue - annualOperatingCost - dep;
                // A loss yields zero tax rather than a credit, so net income equals the full loss.
                double tax = Math.Max(taxableIncome * taxRate, 0);
                double netIncome = taxableIncome - tax;
                // Depreciation is not a cash expense, so it is added back after tax.
                double cf = netIncome + dep;

                if (yr == plantLife)
                    cf += workingCapital + salvageValue;

                cumulative += cf;
                // Operating year yr is discounted by yr + constrYears periods. For example, with
                // two construction years, year 1 uses (1+i)^3.
                double dcf = cf / Math.Pow(1.0 + i, yr + constrYears);
                cumDiscounted += dcf;

                if (paybackYears < 0 && cumulative >= 0)
                {
                    double prevCum = cumulative - cf;
                    // Interpolates within the year in which cumulative cash first turns
                    // non-negative. For example, with no construction, a cumulative of -100 before
                    // a year-4 flow of 300 gives 3 + 100/300 = 3.33 years. The 1e-10 floor avoids
                    // dividing by zero.
                    paybackYears = (yr - 1) + (constrYears) + (-prevCum) / Math.Max(cf, 1e-10);
                }

                table.Add(new CashFlowYear
                {
                    Year = yr, Revenue = annualRevenue, OperatingCost = annualOperatingCost,
                    Depreciation = dep, TaxableIncome = taxableIncome, Tax = tax,
                    NetIncome = netIncome, CashFlow = cf, DiscountedCashFlow = dcf,
                    CumulativeCashFlow = cumulative
                });
            }

            result.CashFlowTable = table;
            result.NPVUSD = cumDiscounted;
            result.PaybackPeriodYears = paybackYears >= 0 ? paybackYears : -1;
            result.IRR = CalculateIRR(table, tci, constrYears);

            double totalNetIncome = 0;
            int opYears = 0;
            foreach (var row in table)
            {
                if (row.Year > 0) { totalNetIncome += row.NetIncome; opYears++; }
            }
            // Mean yearly net income divided by capital. For example, 1,000,000 over 10 years on a
            // tci of 5,000,000 gives 0.02.
            result.ROI = opYears > 0 && tci > 0 ? totalNetIncome / opYears / tci : 0;

            if (settings.AnnualProductionKgPerYear > 0)
            {
                // Unit cost uses OPEX only and stays at its default when no production is set.
                result.ProductionCostPerKg = annualOperatingCost / settings.AnnualProductionKgPerYear;
                result.ProductionCostPerTonne = result.ProductionCostPerKg * 1000.0;
            }

            return result;
        }

        /// <summary>
        /// Bisects the rate between -50 percent and 500 percent, assuming NPV falls as the rate
        /// rises. It stops once NPV is within 1 USD of zero, or after 200 halvings, and returns the
        /// midpoint.
        /// </summary>
        private static double CalculateIRR(List<CashFlowYear> table, double tci, int constrYears)
        {
            double lo = -0.5, hi = 5.0;
            for (int iter = 0; iter < 200; iter++)
            {
                double mid = (lo + hi) / 2.0;
                double npv = CalculateNPVAtRate(table, mid, constrYears);
                if (Math.Abs(npv) < 1.0) return mid;
                if (npv > 0) lo = mid; else hi = mid;
            }
            return (lo + hi) / 2.0;
        }

        private static double CalculateNPVAtRate(List<CashFlowYear> table, double rate, int constrYears)
        {
            double npv = 0;
            foreach (var row in table)
            {
                // Uses the same year shift as RunAnalysis, so the NPV here matches NPVUSD when
                // rate equals the discount rate.
                int t = row.Year + constrYears;
                if (t < 0) t = 0;
                npv += row.CashFlow / Math.Pow(1.0 + rate, t);
            }
            return npv;
        }
    }
}
