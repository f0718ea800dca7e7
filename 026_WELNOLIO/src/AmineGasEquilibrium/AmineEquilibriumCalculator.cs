using System;
using System.Collections.Generic;

namespace AmineGasEquilibrium
{
    /// <summary>
    /// Calculates gas-amine equilibrium for CO2 and/or H2S absorption
    /// in aqueous amine solutions (MEA / DEA / MDEA).
    ///
    /// Reference: Kent & Eisenberg correlations.
    /// When CO2 and H2S coexist, both equilibria are solved simultaneously
    /// by iterating on the hydrogen ion concentration.
    /// </summary>
    public class AmineEquilibriumCalculator
    {
        // --------------------------------------------------------
        // INTERNAL CORRELATIONS — Kent & Eisenberg
        // --------------------------------------------------------
        private static readonly KentParams _K1 = new KentParams(-12092.1, 235.482, -36.7816);   // CO2 -> HCO3-
        private static readonly KentParams _K2 = new KentParams(-12431.7, 220.067, -35.4819);   // HCO3- -> CO3=
        private static readonly KentParams _Kw = new KentParams(-13445.9, 140.932, -22.4773);   // Water
        private static readonly KentParams _Kh2s = new KentParams(-12995.4, 218.599, -33.5471); // H2S -> HS-

        private static readonly Dictionary<AmineType, KentParams> _Kp = new Dictionary<AmineType, KentParams>
        {
            { AmineType.MEA,  new KentParams(-6014.0, -1.1,  0.0) },  // Amine protonation (MEA)
            { AmineType.DEA,  new KentParams(-5051.0, -3.5,  0.0) },  // DEA
            { AmineType.MDEA, new KentParams(-4330.0, -5.19, 0.0) }   // MDEA
        };

        // Carbamate formation (MEA and DEA only)
        private static readonly Dictionary<AmineType, KentParams> _Kc = new Dictionary<AmineType, KentParams>
        {
            { AmineType.MEA,  new KentParams(2545.0, -3.05, 0.0) },
            { AmineType.DEA,  new KentParams(1350.0, -4.20, 0.0) },
            { AmineType.MDEA, null }   // MDEA does not form stable carbamate
        };

        // Henry constants
        private static readonly HenryParams _HCO2 = new HenryParams(29.41, 2400.0);
        private static readonly HenryParams _HH2S = new HenryParams(9.86, 2100.0);

        // Molecular weight per amine (g/mol)
        private static readonly Dictionary<AmineType, double> _MW = new Dictionary<AmineType, double>
        {
            { AmineType.MEA,  61.08  },
            { AmineType.DEA,  105.14 },
            { AmineType.MDEA, 119.16 }
        };

        // --------------------------------------------------------
        // MAIN METHOD
        // --------------------------------------------------------
        public EquilibriumResult Calculate(
            double temperatureC,
            AmineType amine = AmineType.MEA,
            double amineWeightPercent = 30.0,
            double partialPressureCO2_bar = 0.1,
            double partialPressureH2S_bar = 0.05,
            AcidGasType gasType = AcidGasType.CO2,
            int maxIterations = 300,
            double tolerance = 1e-10)
        {
            // Kelvin is used for every constant below, so each correlation is evaluated at this
            // absolute temperature.
            double T = temperatureC + 273.15;

            double K1 = _K1.Calc(T);
            double K2 = _K2.Calc(T);
            double Kw = _Kw.Calc(T);
            double Kh2s = _Kh2s.Calc(T);
            // Throws KeyNotFoundException for an amine value with no entry in the dictionary.
            double Kp = _Kp[amine].Calc(T);
            // MDEA maps to null, so Kc becomes 0 and the carbamate term drops out of the balances.
            double Kc = _Kc[amine]?.Calc(T) ?? 0.0;
            double Hco2 = _HCO2.Calc(T);
            double Hh2s = _HH2S.Calc(T);

            // Both enables CO2 and H2S together; CO2 alone disables H2S, and H2S alone disables
            // CO2.
            bool useCO2 = gasType != AcidGasType.H2S;
            bool useH2S = gasType != AcidGasType.CO2;

            // Dissolved molecular gas from Henry's law; a disabled gas stays at 0, so its ions are
            // also 0 on every iteration.
            double hCO2 = useCO2 ? partialPressureCO2_bar / Hco2 : 0.0;
            double hH2S = useH2S ? partialPressureH2S_bar / Hh2s : 0.0;

            // Total amine concentration [mol/L]
            double rhoSolvent = 1000.0 + 3.0 * amineWeightPercent;
            // For 30 wt% MEA: rho = 1090, so 0.30 * 1090 / 61.08 ≈ 5.35 mol/L.
            double aConc = amineWeightPercent / 100.0 * rhoSolvent / _MW[amine];

            // Initial guess for H+
            double H = 1e-9;

            // Declared outside the loop so the last iterate's species survive when maxIterations
            // runs out without converging.
            double x = 0, y = 0, w = 0, z = 0;
            double xh = 0, yh = 0, yc = 0;

            // Newton iteration on ln H; if it never meets the tolerance, the final H is still used
            // as is.
            for (int iter = 0; iter < maxIterations; iter++)
            {
                x = K1 * hCO2 / H;
                y = K2 * x / H;
                w = Kw / H;
                z = Kh2s * hH2S / H;
                // The 1e-15 guard keeps carbamate at zero when no CO2 is dissolved, for example
                // with pure H2S or pCO2 = 0.
                double cCarb = (Kc > 0 && hCO2 > 1e-15) ? Kc * Kp * hCO2 / H : 0.0;

                // Amine balance: free + protonated + carbamate
                double denomReg = 1.0 + H / Kp + cCarb;
                // Free amine from the total: aConc = yh * (1 + H/Kp + cCarb).
                yh = aConc / denomReg;
                xh = yh * H / Kp;
                yc = yh * cCarb;

                // F(H+) = ln(sum(positive charges)) - ln(sum(negative charges))
                double num = H + xh;
                // Carbonate carries charge -2, so it counts twice in the anion sum.
                double den = w + x + 2.0 * y + z + yc;

                // Logs need positive sums; on failure H drops by a decade, with a floor of 1e-14,
                // and the step is retried.
                if (num <= 0 || den <= 0) { H = Math.Max(H * 0.1, 1e-14); continue; }

                // Objective (log difference)
                double F = Math.Log(num) - Math.Log(den);

                // Derivative dF/dlnH  (analytical): d(num)/dlnH = H + xh*(1 - dln(denomReg)/dlnH)
                double dxh_dlnH = H + xh * (1.0 - (H / Kp - cCarb) / denomReg);
                // Every anion term scales as 1/H, so d(den)/d(lnH) is -den.
                double dden_dlnH = -(w + x + 2.0 * y + z + yc);

                double dF_dlnH = dxh_dlnH / num - dden_dlnH / den;

                // A near-zero slope would blow up the Newton step, so half of F is used as the
                // step instead.
                double dlnH = Math.Abs(dF_dlnH) > 1e-30 ? F / dF_dlnH : F * 0.5;
                double hNew = H * Math.Exp(-dlnH);
                // Clamping keeps H between 1e-14 and 1 mol/L, which is pH 0 to 14.
                hNew = Math.Max(1e-14, Math.Min(1.0, hNew));

                // Relative change test; the 1e-30 only protects the division.
                if (Math.Abs(hNew - H) / (Math.Abs(H) + 1e-30) < tolerance)
                {
                    H = hNew;
                    break;
                }
                H = hNew;
            }

            // Loadings — C_T balance: amine = free + AmineH+ + Carbamate
            double alphaCO2 = useCO2 ? (x + y + yc) / aConc : 0;
            // Loadings are in mol of absorbed gas per mol of total amine.
            double alphaH2S = useH2S ? z / aConc : 0;
            double ph = -Math.Log10(H);

            var species = new Dictionary<string, double>
            {
                { "CO2(aq)",    hCO2 },
                { "HCO3-",      x     },
                { "CO3(2-)",    y     },
                { "H2S(aq)",    hH2S   },
                { "HS-",        z     },
                { "Free amine", yh    },
                { "AmineH+",    xh    },
                { "Carbamate",  yc    },
                { "OH-",        w     },
                { "H+",         H     }
            };

            var constants = new Dictionary<string, double>
            {
                { "K1 (CO2 -> HCO3-)",           K1    },
                { "K2 (HCO3- -> CO3=)",          K2    },
                { "Kw (water)",                   Kw    },
                { "Kh2s (H2S -> HS-)",            Kh2s  },
                { "Kp (amine protonation)",       Kp    },
                { "Kc (carbamate)",               Kc    }
            };

            var henry = new Dictionary<string, double>
            {
                { "H_CO2 (bar.L/mol)", Hco2 },
                { "H_H2S (bar.L/mol)", Hh2s }
            };

            return new EquilibriumResult
            {
                AlphaCO2 = alphaCO2,
                AlphaH2S = alphaH2S,
                pH = ph,
                TotalAmine_molL = aConc,
                Species = species,
                EquilibriumConstants = constants,
                HenryConstants = henry
            };
        }

        // Loading versus partial pressure of the selected gas
        public List<(double, double)> EquilibriumCurve(
            double temperatureC,
            AmineType amine,
            double amineWeightPercent,
            AcidGasType gasType,
            IEnumerable<double> pressurePoints)
        {
            var curve = new List<(double, double)>();
            foreach (double ptotal in pressurePoints)
            {
                // ptotal is applied entirely to each selected gas (both for Both), and the other gas
                // pressure is 0.
                double pco2 = gasType != AcidGasType.H2S ? ptotal : 0;
                double ph2s = gasType != AcidGasType.CO2 ? ptotal : 0;
                var result = Calculate(temperatureC, amine, amineWeightPercent, pco2, ph2s, gasType);
                // Only CO2 or H2S selects a loading; for Both the H2S loading is returned.
                double alpha = gasType == AcidGasType.CO2 ? result.AlphaCO2 : result.AlphaH2S;
                curve.Add((ptotal, alpha));
            }
            return curve;
        }
    }
}
