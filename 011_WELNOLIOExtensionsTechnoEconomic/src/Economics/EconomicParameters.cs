/*
 * Holds two standalone formulas. The capital recovery factor turns a present sum into equal yearly
 * payments, and straight-line depreciation is used by CashFlowAnalysis.
 */
using System;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Economics
{
    public static class EconomicParameters
    {
        public static double CapitalRecoveryFactor(double discountRate, int years)
        {
            // A zero or negative rate or horizon returns 0 instead of applying the formula.
            if (discountRate <= 0 || years <= 0) return 0;
            double f = Math.Pow(1.0 + discountRate, years);
            // For i = 0.1 and 10 years, f is 2.594 and the result is about 0.1627.
            return discountRate * f / (f - 1.0);
        }

        public static double AnnualDepreciation(double totalCapitalInvestment, double salvageValue, int depreciationYears)
        {
            if (depreciationYears <= 0) return 0;
            // For example, a tci of 1,000,000 with 100,000 salvage over 10 years gives 90,000 per
            // year.
            return (totalCapitalInvestment - salvageValue) / depreciationYears;
        }
    }
}
