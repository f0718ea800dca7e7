/*
 * Answers "what if" questions about a project's economics by calling CashFlowAnalysis.RunAnalysis
 * again and again with changed inputs and reading the NPV it returns. Breakeven uses bisection to
 * find the price, production or capital cost at which NPV crosses zero. SensitivityAnalysis moves
 * one input at a time up and down and ranks the inputs by how far NPV swings. MonteCarloAnalysis
 * adds triangular noise to capital, revenue and operating cost on each draw, then summarises the
 * NPV spread. Changed settings are applied to copies made by CloneSettings, so the caller's
 * settings object is not modified.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Economics;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Analysis
{
    public static class AdvancedAnalysis
    {
        /// <summary>
        /// Each field stays 0 when its search is skipped because the required input is not
        /// positive.
        /// </summary>
        public struct BreakevenResult
        {
            public double BreakevenPrice;
            public double BreakevenProduction;
            public double BreakevenCapex;
        }

        /// <summary>
        /// Each search runs 100 bisection steps and assumes NPV changes in one direction across the
        /// range. If the true breakeven lies beyond the upper bound, the result converges to that
        /// bound.
        /// </summary>
        public static BreakevenResult Breakeven(double tci, double workingCapital,
            double annualRevenue, double annualOpex, TEASettings settings,
            double annualProductionKg, double sellingPrice)
        {
            var r = new BreakevenResult();

            if (annualProductionKg > 0)
            {
                // The upper bound is ten times the current price, or 100 when no price is given.
                // For example, a price of 2 gives the range 0 to 20, narrowed 100 times by
                // halving.
                double lo = 0, hi = sellingPrice > 0 ? sellingPrice * 10 : 100.0;
                for (int i = 0; i < 100; i++)
                {
                    double mid = (lo + hi) / 2.0;
                    double rev = mid * annualProductionKg;
                    var res = CashFlowAnalysis.RunAnalysis(tci, workingCapital, rev, annualOpex, settings);
                    // Higher price means more NPV, so a positive NPV moves the upper bound down
                    // toward the zero crossing.
                    if (res.NPVUSD > 0) hi = mid; else lo = mid;
                }
                r.BreakevenPrice = (lo + hi) / 2.0;
            }

            if (sellingPrice > 0)
            {
                // Same search over annual kg at a fixed price. With no production given, the upper
                // bound is 1e8 kg.
                double lo = 0, hi = annualProductionKg > 0 ? annualProductionKg * 10 : 1e8;
                for (int i = 0; i < 100; i++)
                {
                    double mid = (lo + hi) / 2.0;
                    double rev = sellingPrice * mid;
                    var res = CashFlowAnalysis.RunAnalysis(tci, workingCapital, rev, annualOpex, settings);
                    if (res.NPVUSD > 0) hi = mid; else lo = mid;
                }
                r.BreakevenProduction = (lo + hi) / 2.0;
            }

            // Only runs when the plant earns more than it spends each year, since otherwise no
            // capital cost gives a positive NPV.
            if (annualRevenue > annualOpex)
            {
                double lo = 0, hi = tci * 10;
                for (int i = 0; i < 100; i++)
                {
                    double mid = (lo + hi) / 2.0;
                    // Working capital scales with the trial capital through the settings fraction,
                    // so the workingCapital argument is not used in this search.
                    double wc = mid * settings.WorkingCapitalFraction;
                    var res = CashFlowAnalysis.RunAnalysis(mid, wc, annualRevenue, annualOpex, settings);
                    // The direction is reversed here because NPV falls as capital cost rises.
                    if (res.NPVUSD > 0) lo = mid; else hi = mid;
                }
                r.BreakevenCapex = (lo + hi) / 2.0;
            }

            return r;
        }

        public class SensitivityParameter
        {
            public string Name { get; set; }
            public double BaseValue { get; set; }
            public double Low { get; set; }
            public double High { get; set; }
            public double NpvAtLow { get; set; }
            public double NpvAtHigh { get; set; }
            /// <summary>
            /// Absolute NPV difference between the high and low cases. It is the key used to sort
            /// the list.
            /// </summary>
            public double NpvSwing { get; set; }
        }

        public static List<SensitivityParameter> SensitivityAnalysis(double tci, double workingCapital,
            double annualRevenue, double annualOpex, TEASettings settings, double variationPct = 20.0)
        {
            // A variation of 20 gives multipliers 0.8 and 1.2 on each base value.
            double frac = variationPct / 100.0;
            var baseResult = CashFlowAnalysis.RunAnalysis(tci, workingCapital, annualRevenue, annualOpex, settings);
            var parameters = new List<SensitivityParameter>();

            // Evaluates one input at its low and high values and records the two NPVs plus their
            // gap.
            Action<string, double, Func<double, TEAResult>> addParam = (name, baseVal, evaluate) =>
            {
                double lo = baseVal * (1 - frac), hi = baseVal * (1 + frac);
                var rLo = evaluate(lo); var rHi = evaluate(hi);
                parameters.Add(new SensitivityParameter
                {
                    Name = name, BaseValue = baseVal, Low = lo, High = hi,
                    NpvAtLow = rLo.NPVUSD, NpvAtHigh = rHi.NPVUSD,
                    NpvSwing = Math.Abs(rHi.NPVUSD - rLo.NPVUSD)
                });
            };

            // Working capital is recomputed from each trial capital value, so the two move
            // together.
            addParam("Total Capital Investment", tci, v => CashFlowAnalysis.RunAnalysis(v, v * settings.WorkingCapitalFraction, annualRevenue, annualOpex, settings));
            addParam("Annual Revenue", annualRevenue, v => CashFlowAnalysis.RunAnalysis(tci, workingCapital, v, annualOpex, settings));
            addParam("Annual OPEX", annualOpex, v => CashFlowAnalysis.RunAnalysis(tci, workingCapital, annualRevenue, v, settings));
            addParam("Discount Rate", settings.DiscountRate, v => {
                // A copy is changed so that the caller's settings keep their discount rate.
                var s = CloneSettings(settings); s.DiscountRate = v;
                return CashFlowAnalysis.RunAnalysis(tci, workingCapital, annualRevenue, annualOpex, s);
            });
            addParam("Tax Rate", settings.TaxRate, v => {
                var s = CloneSettings(settings); s.TaxRate = v;
                return CashFlowAnalysis.RunAnalysis(tci, workingCapital, annualRevenue, annualOpex, s);
            });
            addParam("Plant Life (years)", settings.PlantLifeYears, v => {
                // Life is rounded to whole years and kept at least 1. For example, a 20-year base
                // gives 16 and 24.
                var s = CloneSettings(settings); s.PlantLifeYears = Math.Max(1, (int)Math.Round(v));
                return CashFlowAnalysis.RunAnalysis(tci, workingCapital, annualRevenue, annualOpex, s);
            });
            addParam("Operating Hours/Year", settings.OperatingHoursPerYear, v => {
                // Hours scale revenue and OPEX by the same ratio. The Max guard avoids dividing by
                // zero when base hours are 0.
                double ratio = v / Math.Max(settings.OperatingHoursPerYear, 1);
                return CashFlowAnalysis.RunAnalysis(tci, workingCapital, annualRevenue * ratio, annualOpex * ratio, settings);
            });

            // Sorted by swing, largest first, so the most influential input leads the list.
            parameters.Sort((a, b) => b.NpvSwing.CompareTo(a.NpvSwing));
            return parameters;
        }

        /// <summary>
        /// NPVDistribution holds the per-draw NPVs sorted ascending. ProbabilityPositiveNPV is a
        /// percentage.
        /// </summary>
        public class MonteCarloResult
        {
            public double MeanNPV { get; set; }
            public double StdDevNPV { get; set; }
            public double P10NPV { get; set; }
            public double P50NPV { get; set; }
            public double P90NPV { get; set; }
            public double ProbabilityPositiveNPV { get; set; }
            public double MeanIRR { get; set; }
            public double MeanPayback { get; set; }
            public int Iterations { get; set; }
            public List<double> NPVDistribution { get; set; } = new List<double>();
        }

        /// <summary>
        /// The fixed default seed makes repeated runs give the same draws. iterations must be
        /// positive, because Average throws on an empty list.
        /// </summary>
        public static MonteCarloResult MonteCarloAnalysis(double tci, double workingCapital,
            double annualRevenue, double annualOpex, TEASettings settings,
            double uncertaintyPct = 15.0, int iterations = 1000, int seed = 42)
        {
            double frac = uncertaintyPct / 100.0;
            var rng = new Random(seed);
            var npvs = new List<double>(iterations);
            double totalIRR = 0, totalPayback = 0;

            for (int it = 0; it < iterations; it++)
            {
                // Each factor is drawn independently from a symmetric triangle centred on 0, so
                // with 15 percent each draw falls between 0.85 and 1.15 times the base value.
                double noisyTci = tci * (1 + Triangular(rng, -frac, frac));
                double noisyRev = annualRevenue * (1 + Triangular(rng, -frac, frac));
                double noisyOpex = annualOpex * (1 + Triangular(rng, -frac, frac));
                double noisyWc = noisyTci * settings.WorkingCapitalFraction;

                var res = CashFlowAnalysis.RunAnalysis(noisyTci, noisyWc, noisyRev, noisyOpex, settings);
                npvs.Add(res.NPVUSD);
                totalIRR += res.IRR;
                // A run that never pays back reports -1. It is counted as the full plant life so
                // that it does not lower the mean.
                totalPayback += res.PaybackPeriodYears >= 0 ? res.PaybackPeriodYears : settings.PlantLifeYears;
            }

            // Sorting is required because Percentile reads sorted positions.
            npvs.Sort();
            double mean = npvs.Average();
            // Population variance, divided by n rather than n minus 1.
            double variance = npvs.Sum(x => (x - mean) * (x - mean)) / npvs.Count;

            return new MonteCarloResult
            {
                MeanNPV = mean,
                StdDevNPV = Math.Sqrt(variance),
                P10NPV = Percentile(npvs, 10),
                P50NPV = Percentile(npvs, 50),
                P90NPV = Percentile(npvs, 90),
                ProbabilityPositiveNPV = (double)npvs.Count(x => x > 0) / npvs.Count * 100.0,
                MeanIRR = totalIRR / iterations,
                MeanPayback = totalPayback / iterations,
                NPVDistribution = npvs,
                Iterations = iterations
            };
        }

        /// <summary>
        /// Inverse-CDF sampling of a symmetric triangle whose mode is the midpoint, so u below 0.5
        /// falls on the left slope. For example, with min -0.15, max 0.15 and u 0.125, the result
        /// is -0.15 + sqrt(0.125 * 0.15 * 0.3) = -0.075.
        /// </summary>
        private static double Triangular(Random rng, double min, double max)
        {
            double u = rng.NextDouble();
            double mode = (min + max) / 2.0;
            if (u < 0.5)
                return min + Math.Sqrt(u * (mode - min) * (max - min));
            return max - Math.Sqrt((1.0 - u) * (max - mode) * (max - min));
        }

        /// <summary>
        /// Linear interpolation between neighbouring ranks. With 1000 values, P10 has idx 99.9 and
        /// returns 0.1 times sorted[99] plus 0.9 times sorted[100].
        /// </summary>
        private static double Percentile(List<double> sorted, double pct)
        {
            double idx = pct / 100.0 * (sorted.Count - 1);
            int lo = (int)Math.Floor(idx);
            // Clamping keeps hi in range when idx lands on the last element, as it does for pct
            // 100.
            int hi = Math.Min(lo + 1, sorted.Count - 1);
            double frac = idx - lo;
            return sorted[lo] * (1 - frac) + sorted[hi] * frac;
        }

        /// <summary>
        /// Builds a new settings object field by field so that a sensitivity case can change one
        /// value without touching the original.
        /// </summary>
        private static TEASettings CloneSettings(TEASettings s)
        {
            return new TEASettings
            {
                DiscountRate = s.DiscountRate, PlantLifeYears = s.PlantLifeYears,
                TaxRate = s.TaxRate, ConstructionPeriodYears = s.ConstructionPeriodYears,
                WorkingCapitalFraction = s.WorkingCapitalFraction,
                OperatingHoursPerYear = s.OperatingHoursPerYear,
                ProductSellingPricePerKg = s.ProductSellingPricePerKg,
                ProductStreamName = s.ProductStreamName,
                AnnualProductionKgPerYear = s.AnnualProductionKgPerYear,
                CarbonTaxPerTonneCO2 = s.CarbonTaxPerTonneCO2,
                DepreciationYears = s.DepreciationYears,
                SalvageValueFraction = s.SalvageValueFraction
            };
        }
    }
}
