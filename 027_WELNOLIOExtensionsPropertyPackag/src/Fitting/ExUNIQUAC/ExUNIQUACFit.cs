/*
 * Fits Extended UNIQUAC interaction energies for one salt in one solvent against measured mean
 * activity coefficients, osmotic coefficients and solubility products. Run gathers start values
 * and bounds from Parameters, hands Objective to NelderMead.Minimize, and evaluates the best model
 * at each data molality to fill the result curve. Each Objective call builds a fresh model through
 * BuildModel, which sets the baseline interactions first and then overwrites one u0 or u1 per
 * fitted parameter. Evaluate turns a molality into mole fractions for that model. System,
 * BaselineInteractions, Data and Parameters must all be set before Run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting;
using ExtendedUNIQUAC;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting.ExUNIQUAC
{
    /// <summary>
    /// One measurement at a given molality. Each Has flag switches on its matching value in
    /// Objective, and Weight multiplies every squared deviation that this point adds.
    /// </summary>
    public class DataPoint
    {
        public double Molality;
        public bool HasGamma;
        public double GammaPm;
        public bool HasPhi;
        public double Phi;
        public bool HasSolubility;
        public double Ksp;
        public double Weight = 1;
    }

    /// <summary>
    /// One fitted number: the u0 term of the named pair's interaction when IsU0 is true, otherwise
    /// the u1 term. Lower and Upper default to no bound.
    /// </summary>
    public class FitParameter
    {
        public string SpeciesI, SpeciesJ;
        public bool IsU0;
        public double Initial;
        public double Lower = double.NegativeInfinity, Upper = double.PositiveInfinity;
    }

    public class SaltSystem
    {
        public string CationName; public double CationCharge, CationR, CationQ; public int NuPlus;
        public string AnionName;  public double AnionCharge,  AnionR,  AnionQ;  public int NuMinus;
        /// <summary>
        /// Total ions per formula unit, e.g. 1 + 1 = 2 for a 1:1 salt.
        /// </summary>
        public int Nu => NuPlus + NuMinus;
        public string SolventName = "H2O";
        public double SolventMolarMass = 0.018015;
        public double SolventR = 0.92;
        public double SolventQ = 1.4;
    }

    public class FitResult
    {
        public double[] Parameters;
        public double Chi2;
        public int Iterations;
        public List<string> Log = new List<string>();
        public List<(double m, double gamma, double phi)> Curve = new List<(double, double, double)>();
    }

    public class FittingCoreExUNIQUAC
    {
        public double Temperature { get; set; } = 298.15;

        public Dictionary<(string, string), (double u0, double u1)> BaselineInteractions =
            new Dictionary<(string, string), (double, double)>();

        public List<DataPoint> Data = new List<DataPoint>();
        public List<FitParameter> Parameters = new List<FitParameter>();
        public SaltSystem System { get; set; }

        ExtendedUNIQUACModel BuildModel(double[] paramValues)
        {
            var m = new ExtendedUNIQUACModel { Species = new List<Species>() };
            int iW = m.AddSpecies(System.SolventName, SpeciesType.Water, 0, System.SolventR, System.SolventQ);
            int iC = m.AddSpecies(System.CationName, SpeciesType.Cation, System.CationCharge, System.CationR, System.CationQ);
            int iA = m.AddSpecies(System.AnionName, SpeciesType.Anion, System.AnionCharge, System.AnionR, System.AnionQ);

            // A collection initializer calls Add, so a cation or anion that shares a name with
            // another species throws here.
            var names = new Dictionary<string, int>
            {
                { System.SolventName, iW },
                { System.CationName, iC },
                { System.AnionName, iA }
            };

            // Baseline pairs that name species outside this system are ignored.
            foreach (var kv in BaselineInteractions)
            {
                if (names.TryGetValue(kv.Key.Item1, out int a) && names.TryGetValue(kv.Key.Item2, out int b))
                    m.Interactions.Set(a, b, kv.Value.u0, kv.Value.u1);
            }

            // Index p ties each FitParameter to paramValues[p]. A skipped parameter still uses its
            // slot, and a later entry for the same pair and term overwrites an earlier one.
            for (int p = 0; p < Parameters.Count; p++)
            {
                var fp = Parameters[p];
                if (names.TryGetValue(fp.SpeciesI, out int a) && names.TryGetValue(fp.SpeciesJ, out int b))
                {
                    // Only the chosen term changes; the other term keeps whatever Get returns for
                    // the pair.
                    var (u0, u1) = m.Interactions.Get(a, b);
                    double nu0 = fp.IsU0 ? paramValues[p] : u0;
                    double nu1 = fp.IsU0 ? u1 : paramValues[p];
                    m.Interactions.Set(a, b, nu0, nu1);
                }
            }

            return m;
        }

        public (double gamma, double phi) Evaluate(ExtendedUNIQUACModel m, double molality)
        {
            // Takes one kilogram of solvent. For example, NuPlus = NuMinus = 1 at 1 mol/kg gives
            // nW ≈ 55.51 and nP = nM = 1, so xW ≈ 0.965.
            double nW = 1.0 / System.SolventMolarMass;
            double nP = System.NuPlus * molality;
            double nM = System.NuMinus * molality;
            double nT = nW + nP + nM;
            double xW = nW / nT, xP = nP / nT, xM = nM / nT;

            var act = m.Calculate(new[] { xW, xP, xM }, Temperature);
            double gP = act.Gamma(1);
            double gM = act.Gamma(2);

            // Stoichiometry-weighted geometric mean of the ion coefficients, multiplied by xW. In
            // the 1:1 example this is √(gP·gM) × 0.965.
            double gammaPm = Math.Pow(Math.Pow(gP, System.NuPlus) * Math.Pow(gM, System.NuMinus), 1.0 / System.Nu) * xW;
            double aW = act.Gamma(0) * xW;
            // At zero molality the formula would divide by zero, so 1 is returned instead.
            double phi = molality > 0
                ? -Math.Log(aW) / (System.SolventMolarMass * System.Nu * molality)
                : 1.0;

            return (gammaPm, phi);
        }

        /// <summary>
        /// Sums the weighted squared deviations over all points. No data, or no Has flags set,
        /// gives 0.
        /// </summary>
        public double Objective(double[] paramValues)
        {
            var m = BuildModel(paramValues);
            double chi2 = 0;
            foreach (var p in Data)
            {
                var (gamma, phi) = Evaluate(m, p.Molality);
                if (p.HasGamma)
                {
                    // Relative deviation. The 1e-6 floor stops a zero measured value from causing
                    // a division by zero.
                    double ds = (gamma - p.GammaPm) / Math.Max(1e-6, Math.Abs(p.GammaPm));
                    chi2 += p.Weight * ds * ds;
                }
                if (p.HasPhi)
                {
                    double ds = (phi - p.Phi) / Math.Max(1e-6, Math.Abs(p.Phi));
                    chi2 += p.Weight * ds * ds;
                }
                if (p.HasSolubility)
                {
                    // Log of the modelled solubility product ν+^ν+·ν−^ν−·(mγ)^ν, floored at 1e-30
                    // so the log stays finite. For a 1:1 salt this is ln((mγ)²). Its deviation
                    // from ln Ksp is absolute, not relative.
                    double lnProd = Math.Log(Math.Max(
                        Math.Pow(System.NuPlus, System.NuPlus) *
                        Math.Pow(System.NuMinus, System.NuMinus) *
                        Math.Pow(p.Molality * gamma, System.Nu), 1e-30));
                    double ds = (lnProd - Math.Log(Math.Max(p.Ksp, 1e-30)));
                    chi2 += p.Weight * ds * ds;
                }
            }
            return chi2;
        }

        public FitResult Run(NelderMeadOptions opts,
            Func<bool> cancel = null, Action<string> logger = null)
        {
            var x0 = Parameters.Select(p => p.Initial).ToArray();
            var lo = Parameters.Select(p => p.Lower).ToArray();
            var hi = Parameters.Select(p => p.Upper).ToArray();

            // Replaces any callback already on opts, so the caller's options object is changed.
            // Iteration 0 and every 25th iteration after it are logged.
            opts.OnIteration = (iter, f, x) =>
            {
                if (iter % 25 == 0)
                    logger?.Invoke($"iter {iter,5}: χ² = {f:E5}");
            };

            var best = NelderMead.Minimize(Objective, x0, lo, hi, opts,
                out double fMin, out int iterations, cancel);

            var result = new FitResult { Parameters = best, Chi2 = fMin, Iterations = iterations };

            // Curve holds the fitted model only at the data molalities, in Data order.
            var mOpt = BuildModel(best);
            foreach (var p in Data)
            {
                var (gamma, phi) = Evaluate(mOpt, p.Molality);
                result.Curve.Add((p.Molality, gamma, phi));
            }

            return result;
        }
    }
}
