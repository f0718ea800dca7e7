using System;
using System.Collections.Generic;
using System.Linq;

using ElectrolyteNRTL;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting.ENRTL
{
    /// <summary>Single experimental point imported by the user.</summary>
    public class DataPoint
    {
        public double Molality;        // mol solute / kg solvent

        public bool HasGamma;
        public double GammaPm;         // measured mean ionic activity coefficient

        public bool HasPhi;
        public double Phi;             // measured osmotic coefficient

        public bool HasSolubility;
        public double Ksp;             // solubility product

        public double Weight = 1.0;    // user weighting (1.0 = unweighted)
    }

    /// <summary>One adjustable eNRTL interaction parameter.</summary>
    public class FitParameter
    {
        public string Name;            // "tau_wca", "tau_caw", "alpha"
        public double Initial;
        public double Lower = double.NegativeInfinity;
        public double Upper = double.PositiveInfinity;
    }

    /// <summary>Describes the salt being fitted (single electrolyte, solvent-salt).</summary>
    public class SaltSystem
    {
        public string CationName;
        public double CationCharge;
        public int NuPlus;             // cations released per formula unit (e.g. NaCl = 1, CaCl2 = 1)
        public string AnionName;
        public double AnionCharge;     // negative
        public int NuMinus;            // anions released per formula unit

        public int Nu => NuPlus + NuMinus;

        // Pure-solvent reference (water by default)
        public string SolventName = "H2O";
        public double SolventMolarMass = 0.018015;   // kg/mol
    }

    /// <summary>Result of a fit run.</summary>
    public class FitResult
    {
        public double[] Parameters;          // best-fit parameter vector
        public double Chi2;                  // final objective value
        public int Iterations;
        public List<(double m, double gammaPm, double q)> Curve = new List<(double, double, double)>();
    }

    /// <summary>
    /// Objective function and minimization driver for fitting eNRTL parameters
    /// to experimental electrolyte data:
    ///   * gamma+/- (mean ionic activity coefficient)
    ///   * phi     (osmotic coefficient)
    ///   * solubility (nu+^nu+ * nu-^nu- * (m * gamma+/-)^nu = Ksp at saturation)
    /// </summary>
    public class FittingCoreENRTL
    {
        public double Temperature { get; set; } = 298.15;              // K
        public double BaselineTauWCa = 8.0;
        public double BaselineTauCaW = -4.0;
        public double Alpha = 0.2;
        public double DielectricConstant = 78.54;
        public double SolventDensity = 997.0;

        public SaltSystem System { get; set; }

        public List<DataPoint> Data = new List<DataPoint>();
        public List<FitParameter> Parameters = new List<FitParameter>();

        #region model construction

        /// <summary>
        /// Maps a parameter vector to a model. Each entry in vals is matched by position to
        /// Parameters[i], so vals must have at least Parameters.Count elements; names not listed
        /// below are ignored, and parameters not being fitted keep their baseline values.
        /// </summary>
        private ENRTLModel BuildModel(double[] vals)
        {
            // map vals -> parameters
            double tWa = BaselineTauWCa, tCa = BaselineTauCaW, alpha = Alpha;
            for (int i = 0; i < Parameters.Count; i++)
            {
                switch (Parameters[i].Name)
                {
                    case "tau_wca": tWa = vals[i]; break;
                    case "tau_caw": tCa = vals[i]; break;
                    case "alpha":   alpha = vals[i]; break;
                }
            }

            var model = new ENRTLModel
            {
                Species = new List<Species>
                {
                    new Species(System.SolventName, SpeciesType.Solvent, 0, 0),
                    new Species(System.CationName, SpeciesType.Cation, System.CationCharge, 0),
                    new Species(System.AnionName, SpeciesType.Anion, System.AnionCharge, 0)
                },
                Alpha = alpha,
                DielectricConstant = DielectricConstant,
                SolventDensity = SolventDensity
            };

            // solvent-salt interactions
            model.SetTau(System.SolventName, System.CationName, tWa);
            // The anion gets the same tau as the cation in both directions, so the fit cannot tell
            // cation and anion interactions apart.
            model.SetTau(System.SolventName, System.AnionName, tWa);
            model.SetTau(System.CationName, System.SolventName, tCa);
            model.SetTau(System.AnionName, System.SolventName, tCa);

            return model;
        }

        #endregion

        #region data evaluation / residuals

        /// <summary>
        /// Ion ln(gamma) values at (near) infinite dilution in the pure solvent.
        /// </summary>
        private (double lnCation, double lnAnion) ReferenceShift(ENRTLModel m)
        {
            // A trace amount of ions in stoichiometric ratio stands in for infinite dilution. It
            // cannot be zero, because the ion ln(gamma) values must be evaluated at a composition
            // that contains the ions.
            double xc = System.NuPlus * 1e-10;
            double xa = System.NuMinus * 1e-10;
            double xw = 1.0 - xc - xa;

            // This writes mole fractions into the shared model, so Evaluate must call it before
            // setting the composition for the actual molality.
            m.Species[0].MoleFraction = xw;
            m.Species[1].MoleFraction = xc;
            m.Species[2].MoleFraction = xa;
            var lngamma = m.CalculateActivityCoefficients(Temperature);

            return (lngamma[System.CationName], lngamma[System.AnionName]);
        }

        /// <summary>
        /// Evaluate model activity coefficients at a given molality via
        /// the existing ENRTLModel interface, with ion activity coefficients
        /// referred to infinite dilution in the solvent.
        /// </summary>
        public (double gammaPm, double q) Evaluate(ENRTLModel m, double molality)
        {
            // Must run first, since ReferenceShift overwrites the species mole fractions that are
            // set just below.
            var ref_ = ReferenceShift(m);
            double shiftCation = ref_.lnCation, shiftAnion = ref_.lnAnion;

            // Basis is 1 kg of solvent. For water at m = 1 with NaCl: nsolvent ≈ 55.51, ions = 2,
            // so xw ≈ 0.9652.
            double nsolvent = 1.0 / System.SolventMolarMass;
            double nIons_total = System.NuPlus * molality + System.NuMinus * molality;
            double xw = nsolvent / (nsolvent + nIons_total);
            double xc = System.NuPlus * molality / (nsolvent + nIons_total);
            double xa = System.NuMinus * molality / (nsolvent + nIons_total);

            m.Species[0].MoleFraction = xw;
            m.Species[1].MoleFraction = xc;
            m.Species[2].MoleFraction = xa;
            var lngamma = m.CalculateActivityCoefficients(Temperature);

            // Subtracting the infinite-dilution value refers the ion activity coefficients to the
            // unsymmetric convention, so each ratio tends to 1 as m goes to 0.
            double gc = Math.Exp(lngamma[System.CationName] - shiftCation);
            double ga = Math.Exp(lngamma[System.AnionName] - shiftAnion);
            double gw_full = Math.Exp(lngamma[System.SolventName]);

            double xw_calc = nsolvent / (nsolvent + nIons_total);
            // This is the geometric mean over nu ions, multiplied by xw to convert the
            // mole-fraction basis to the molality basis.
            double gammaPm = Math.Pow(Math.Pow(gc, System.NuPlus) * Math.Pow(ga, System.NuMinus), 1.0 / System.Nu)
                             * xw_calc;
            double aw = gw_full * xw_calc;

            // At zero molality the ideal-solution limit of 1 is returned, which avoids dividing by
            // zero.
            double q = molality > 0 ? -Math.Log(aw) / (System.SolventMolarMass * System.Nu * molality) : 1.0;
            return (gammaPm, q);
        }

        /// <summary>
        /// Total weighted squared error between model and data
        /// </summary>
        public double Objective(double[] vals)
        {
            var model = BuildModel(vals);
            double chi2 = 0;

            foreach (var dp in Data)
            {
                var (g, q) = Evaluate(model, dp.Molality);

                if (dp.HasGamma)
                {
                    // Relative error, with the denominator floored at 1e-6 so that a measured
                    // value of zero does not divide by zero.
                    double rel = (g - dp.GammaPm) / Math.Max(1e-6, Math.Abs(dp.GammaPm));
                    chi2 += dp.Weight * rel * rel;
                }

                if (dp.HasPhi)
                {
                    double rel = (q - dp.Phi) / Math.Max(1e-6, Math.Abs(dp.Phi));
                    chi2 += dp.Weight * rel * rel;
                }

                if (dp.HasSolubility)
                {
                    // crystallization equilibrium: ln K_sp = ln(nu_plus^nu_plus) + ln(nu_minus^nu_minus) + nu*(ln m_salt + ln gamma_pm)
                    double lnKmodel = Math.Log(Math.Max(Math.Pow(System.NuPlus, System.NuPlus) *
                                                        Math.Pow(System.NuMinus, System.NuMinus) *
                                                        Math.Pow(dp.Molality * g, System.Nu), 1e-30));
                    // Ksp residuals are compared in log space, so a data Ksp of zero or below is
                    // clamped to 1e-30 rather than producing -inf or NaN.
                    double lnKdata = Math.Log(Math.Max(dp.Ksp, 1e-30));
                    double rel = lnKmodel - lnKdata;
                    chi2 += dp.Weight * rel * rel;
                }
            }

            return chi2;
        }

        #endregion

        #region fitting

        /// <summary>Run minimization. cancel may trigger stop between iterations.</summary>
        public FitResult Run(NelderMeadOptions opts, Func<bool> cancel, Action<string> logger = null)
        {
            // Start values and bounds follow the order of Parameters, which is also the order
            // BuildModel uses to read the vector.
            var x0 = Parameters.Select(p => p.Initial).ToArray();
            var lower = Parameters.Select(p => p.Lower).ToArray();
            var upper = Parameters.Select(p => p.Upper).ToArray();

            // This overwrites any OnIteration callback the caller set on opts.
            opts.OnIteration = (it, f, x) =>
            {
                if (it % 25 == 0) logger?.Invoke($"iter {it,5}: χ² = {f:E5}");
            };

            // Because bounds are enforced by a transform, best always lies within any parameter
            // bounded on both sides.
            var best = NelderMead.Minimize(Objective, x0, lower, upper, opts, out double fMin, out int iters, cancel);

            var result = new FitResult
            {
                Parameters = best,
                Chi2 = fMin,
                Iterations = iters
            };

            // build the fitted curve for diagnostics
            var model = BuildModel(best);
            // The curve is evaluated only at the data molalities, in the same order as Data.
            foreach (var dp in Data)
            {
                var (g, q) = Evaluate(model, dp.Molality);
                result.Curve.Add((dp.Molality, g, q));
            }

            return result;
        }

        #endregion
    }
}
