using System;
using System.Linq;

using static System.Math;

namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger
{
    /// <summary>
    /// Two-phase flow correlations per Serth & Ganapathy.
    /// </summary>
    public static class TwoPhaseCorrelations
    {
        #region Lockhart-Martinelli

        /// <summary>
        /// Computes the Lockhart-Martinelli parameter Xtt.
        /// </summary>
        public static double LockhartMartinelliXtt(double x, double rhoL, double rhoV, double muL, double muV)
        {
            // Quality cut-offs return extreme Xtt values, large for near-liquid and small for
            // near-vapour; invalid properties give 1.
            if (x <= 1e-3) return 1e6; // essentially all liquid
            if (x >= 0.999) return 1e-6; // essentially all vapor
            if (rhoL <= 0 || rhoV <= 0 || muL <= 0 || muV <= 0) return 1.0;

            // Example: x = 0.5, rhoV/rhoL = 0.01 and muL/muV = 10 give 1 * 0.1 * 1.259, about
            // 0.126.
            double Xtt = Pow((1.0 - x) / x, 0.9) * Pow(rhoV / rhoL, 0.5) * Pow(muL / muV, 0.1);
            return Xtt;
        }

        #endregion

        #region Shell-Side Condensation (Kern Extension)

        /// <summary>
        /// Shell-side condensation film coefficient using Kern (1950) extension (Serth Eq 8.10).
        /// ho2 = 0.725 * [rho_l*(rho_l - rho_v)*g*λ*k_l³ / (Nt*mu_l*do*dT_film)]^(1/4)
        /// </summary>
        public static double ShellSideCondensation(
            double x,           // vapor quality (mass fraction vapor)
            double rhoL, double rhoV,
            double muL, double kL,
            double hfg,         // latent heat, J/kg
            double do_,         // tube OD, m
            double dTfilm,      // film temperature difference (Psat - Tw), K
            int nRows,          // number of tube rows (Nt in Eq 8.10)
            double ho_liquid)   // single-phase liquid coefficient from Delaware method
        {
            double ho2 = 0;
            // The film term is used only above a 0.1 K driving difference; otherwise the
            // liquid-based value or the floor of 10 decides.
            if (dTfilm > 0.1 && muL > 0 && do_ > 0 && nRows >= 1)
            {
                double g = 9.81;
                ho2 = 0.725 * Pow(
                    rhoL * (rhoL - rhoV) * g * hfg * Pow(kL, 3.0) / (nRows * muL * do_ * dTfilm),
                    0.25);
            }

            // For low quality two-phase, interpolate with liquid-only coefficient
            double ho_interpolated = 0;
            if (ho_liquid > 0 && rhoL > 0)
            {
                // Homogeneous mixture density from quality. sqrt(rhoL / rho_m) is 1 at x = 0 and
                // grows with vapour content.
                double rho_m = 1.0 / (x / (rhoV + 1e-30) + (1.0 - x) / (rhoL + 1e-30));
                ho_interpolated = ho_liquid * Sqrt(rhoL / (rho_m + 1e-30));
            }

            return Max(ho2, Max(ho_interpolated, 10.0));
        }

        #endregion

        #region Tube-Side Condensation

        /// <summary>
        /// Tube-side condensation coefficient using Soliman et al. (1968) three-zone model.
        /// </summary>
        public static double TubeSideCondensation(
            double hi_liquid,   // single-phase liquid-side coefficient, W/(m2·K)
            double x,           // vapor quality
            double rhoL, double rhoV,
            double muL, double muV)
        {
            // Below 1e-3 quality the liquid coefficient is returned unchanged.
            if (x <= 1e-3) return hi_liquid; // essentially all liquid

            double Xtt = LockhartMartinelliXtt(x, rhoL, rhoV, muL, muV);

            // Soliman et al. (1968)
            double Fx = 0.55 + 2.09 / (Pow(Xtt, 0.38) + 1e-30);
            double hi = hi_liquid * Fx;

            // Condensation adds energy: enhance
            return Max(hi, hi_liquid);
        }

        #endregion

        #region Shell-Side Boiling

        /// <summary>
        /// Shell-side nucleate boiler coefficient using Mostinski correlation (Serth Eq 8.33-8.34).
        /// ho3 = 0.00417 * Pc^0.69 * q^0.7 * F_P
        /// where F_P = 1.8*(P/Pc)^0.17 + 4*(P/Pc)^1.2 + 10*(P/Pc)^10
        /// </summary>
        public static double MostinskiNucleateBoiling(
            double Pc,      // critical pressure, Pa
            double P,       // system pressure, Pa
            double q)       // heat flux, W/m²
        {
            if (Pc <= 0 || P <= 0 || q <= 0) return 10.0;

            double ratio = P / Pc;
            // Clamped to 0.001 to 0.95 so the tenth-power term stays bounded.
            ratio = Max(0.001, Min(0.95, ratio));

            double Fp = 1.8 * Pow(ratio, 0.17) + 4.0 * Pow(ratio, 1.2) + 10.0 * Pow(ratio, 10.0);

            // Pc goes from Pa to kPa before the 0.69 power.
            double ho3 = 0.00417 * Pow(Pc / 1000.0, 0.69) * Pow(q, 0.7) * Fp;
            return Max(ho3, 10.0);
        }

        /// <summary>
        /// Zuber's maximum heat flux (Serth Eq 8.44-8.45).
        /// </summary>
        public static double ZuberMaxHeatFlux(double hfg, double rhoL, double rhoV,
            double sigma, double bundleFactor = 0.5)
        {
            // Invalid properties return 1e6 W/m² instead of a computed limit.
            if (rhoV <= 0 || rhoL <= 0 || sigma <= 0) return 1e6;
            double qmax = 0.149 * hfg * rhoV * Pow(sigma * 9.81 * (rhoL - rhoV) / (rhoV * rhoV), 0.25);
            // Apply bundle factor (50% is typical per Serth)
            return Max(qmax * bundleFactor, 1000.0);
        }

        /// <summary>
        /// Full shell-side boiling coefficient per Serth & Ganapathy Eq 8.46-8.48.
        /// Interpolation between nucleate and convective regimes.
        /// </summary>
        public static double ShellSideVaporisation(
            double x,           // vapor quality
            double Pc,          // critical pressure, Pa
            double P,           // operating pressure, Pa
            double q,           // heat flux
            double ho_liquid,   // liquid single-phase shell-side coefficient
            double rhoL, double rhoV,
            double muL, double muV)
        {
            // Nucleate boiling coefficient (Eq 8.33)
            double ho3 = MostinskiNucleateBoiling(Pc, P, q);

            // Convection coefficient (Eq 8.47, 8.37)
            double Xtt = LockhartMartinelliXtt(x, rhoL, rhoV, muL, muV);
            double betaOX = 1.0 / (Xtt + 1e-30);

            // F_tp from Chen correlation based on martinelli parameters
            // Convective contribution factor F (Eq 8.47)
            double F_conv;
            if (betaOX > 0.1)
            {
                // F grows with 1/Xtt and is at least 1. Example: 1/Xtt = 1 gives 2.35 *
                // 1.213^0.736, about 2.71.
                F_conv = Max(1.0, 2.35 * Pow(betaOX + 0.213, 0.736));
            }
            else
            {
                F_conv = 1.0;
            }

            // Nucleate boiling contribution factor S (Eq 8.48)
            double S;
            // Uses a fixed base Reynolds number of 10000 scaled by F^1.25. Example: F = 1 gives S
            // = 1 / (1 + 0.121), about 0.892.
            double Re_L = 10000.0 * Pow(F_conv, 1.25); // Eq implied in Serth Eq 8.48

            double S_denominator = 1.0 + 2.53e-6 * Pow(Re_L, 1.17);
            S = 1.0 / S_denominator;

            double ho = S * ho3 + F_conv * ho_liquid;
            // Floored at the liquid coefficient.
            return Max(ho, ho_liquid);
        }

        #endregion

        #region Tube-Side Boiling

        /// <summary>
        /// Forster-Zuber tube-side boiling coefficient (Serth Eq 8.40-8.43).
        /// </summary>
        public static double TubeSideBoilingChen(
            double x,           // vapor quality
            double Re_L,        // liquid-phase Reynolds number
            double Pr_L,        // liquid-phase Prandtl number
            double kL,          // liquid thermal conductivity, W/m·K
            double di,          // tube ID, m
            double rhoL, double rhoV,
            double muL, double muV,
            double cpL,         // liquid cp, J/kg·K
            double hfg,         // latent heat, J/kg
            double sigma,       // liquid-vapor surface tension, N/m
            double Tsat,        // saturation temperature, K
            double Tw,          // wall temperature, K
            double Psat,        // saturation pressure, Pa
            double hi_L)        // liquid single-phase tube-side coefficient
        {
            // F factor from Martinelli parameter (Chen)
            double Xtt = LockhartMartinelliXtt(x, rhoL, rhoV, muL, muV);
            double OX = 1.0 / (Xtt + 1e-30);

            double Fx;
            if (OX > 0.1)
            {
                Fx = Max(1.0, 2.35 * Pow(OX + 0.213, 0.736));
            }
            else
            {
                Fx = 1.0;
            }

            // S factor (Chen)
            double ReL_adj = Re_L * Pow(Fx, 1.25);
            // The same S form as the shell-side method, but built on the caller's liquid Reynolds
            // number.
            double S = 1.0 / (1.0 + 2.53e-6 * Pow(ReL_adj, 1.17));

            // Forster-Zuber correlation Eq 8.40
            double dT = Max(Abs(Tw - Tsat), 0.1);
            // Estimates a pressure difference as hfg * rhoV * dT / Tsat, with Tsat in kelvin.
            double hfg_vol = hfg * rhoV / (Tsat + 1e-10) * dT;
            double hi_NB = 0;
            // The nucleate term stays 0 unless all these properties are positive, which leaves
            // only Fx * hi_L.
            if (kL > 0 && cpL > 0 && muL > 0 && hfg > 0 && sigma > 0)
            {
                hi_NB = 0.00122 * (Pow(kL, 0.79) * Pow(cpL, 0.45) * Pow(rhoL, 0.49)) /
                    (Pow(sigma, 0.5) * Pow(muL, 0.29) * Pow(hfg, 0.24) * Pow(rhoV, 0.24))
                    * Pow(dT, 0.24) * Pow(hfg_vol, 0.75);
            }

            double hi = S * hi_NB + Fx * hi_L;
            return Max(hi, hi_L);
        }

        #endregion

        #region Friction Multipliers

        /// <summary>
        /// Lockhart-Martinelli two-phase frictional pressure drop multiplier.
        /// </summary>
        public static double LockhartMartinelliMultiplier(double x, double rhoL, double rhoV,
            double muL, double muV, double C_LM = 20.0)
        {
            if (x <= 1e-3) return 1.0;
            // Near-pure vapour returns rhoL/rhoV, at least 1.
            if (x >= 0.999) return Max(rhoL / (rhoV + 1e-30), 1.0);

            double Xtt = LockhartMartinelliXtt(x, rhoL, rhoV, muL, muV);
            // Form 1 + C/X + 1/X^2. Example: Xtt = 1 with the default C = 20 gives 22.
            double phi_L = 1.0 + C_LM / (Xtt + 1e-30) + 1.0 / (Xtt * Xtt + 1e-30);
            return Max(phi_L, 1.0);
        }

        /// <summary>
        /// Grant (1973) friction multiplier.
        /// </summary>
        public static double GrantMultiplier(double x, double rhoL, double rhoV)
        {
            if (x <= 1e-3 || rhoL <= 0 || rhoV <= 0) return 1.0;
            // Homogeneous form 1 + x * (rhoL/rhoV - 1); x = 1 gives rhoL/rhoV.
            double phi = 1.0 + x * (rhoL / (rhoV + 1e-30) - 1.0);
            return Max(phi, 1.0);
        }

        #endregion

        #region Heat Transfer Mechanism Selection

        /// <summary>
        /// Determines the flow regime from the current and previous vapor quality.
        /// </summary>
        public static FlowRegime DetectFlowRegime(double x_current, double x_previous)
        {
            // Single-phase tests run first; otherwise a change in quality beyond 1e-3 sets the
            // direction.
            if (x_current < 1e-3 && x_previous < 1e-3)
                return FlowRegime.SinglePhaseLiquid;
            if (x_current > 0.999 && x_previous > 0.999)
                return FlowRegime.SinglePhaseVapor;
            if (x_current < (x_previous - 1e-3))
                return FlowRegime.Condensing;
            if (x_current > (x_previous + 1e-3))
                return FlowRegime.Vaporising;
            return FlowRegime.TwoPhase;
        }

        #endregion

        #region Overall U

        /// <summary>
        /// Computes overall heat transfer coefficient U from individual film coefficients.
        /// Based on Serth Eq 2.1-2.3 and Appendix E.
        /// </summary>
        public static double ComputeOverallU(double ho, double hi,
            double do_, double di, double kw,
            double Rf_shell, double Rf_tube)
        {
            ho = Max(ho, 1.0);
            hi = Max(hi, 1.0);
            // Invalid geometry or wall conductivity returns 10.
            if (do_ <= 0 || di <= 0 || kw <= 0) return 10.0;

            // Resistances refer to the outer area, so tube-side terms are scaled by do/di.
            // Example: ho = hi = 1000, both foulings 0.0002, 25.4/21.2 mm tube, kw 50 give U about
            // 373.
            double R_ho = 1.0 / ho;
            double R_io = Rf_shell;
            double R_tube = do_ * Log(do_ / di) / (2.0 * kw);
            double R_fi = (do_ / di) * Rf_tube;
            double R_to = (do_ / di) / hi;

            double Ud = 1.0 / (R_ho + R_io + R_tube + R_fi + R_to);
            return Max(Ud, 0.1);
        }

        /// <summary>
        /// Computes log-mean temperature difference LMTD.
        /// </summary>
        public static double ComputeLMTD(double Th_in, double Th_out, double Tc_in, double Tc_out, bool counterCurrent)
        {
            double dT1, dT2;
            // Counter-current pairs hot inlet with cold outlet; co-current pairs the inlets.
            if (counterCurrent)
            {
                dT1 = Th_in - Tc_out;
                dT2 = Th_out - Tc_in;
            }
            else
            {
                dT1 = Th_in - Tc_in;
                dT2 = Th_out - Tc_out;
            }

            // Differences smaller than 0.01 become +0.01 before the sign test, so a tiny negative
            // one turns positive.
            if (Abs(dT1) < 0.01) dT1 = 0.01;
            if (Abs(dT2) < 0.01) dT2 = 0.01;
            // Opposite signs mean a temperature cross, and the log is replaced by the mean of the
            // magnitudes.
            if (dT1 * dT2 <= 0)
                return (Abs(dT1) + Abs(dT2)) / 2.0;
            // Nearly equal differences use the arithmetic mean to avoid 0/0 in the log form.
            if (Abs(dT1 - dT2) < 0.01)
                return (dT1 + dT2) / 2.0;

            // Example: dT1 = 40, dT2 = 20 gives 20 / ln 2, about 28.85.
            return (dT1 - dT2) / Log(dT1 / dT2);
        }

        /// <summary>
        /// Computes the LMTD correction factor F for multi-pass heat exchangers.
        /// Uses Bowman, Mueller & Nagle (1940) approach.
        /// </summary>
        public static double ComputeFCorrection(double Th_in, double Th_out, double Tc_in, double Tc_out, int Nshell)
        {
            if (Nshell < 1) Nshell = 1;

            double R = (Th_in - Th_out) / (Tc_out - Tc_in + 1e-30);
            double P = (Tc_out - Tc_in) / (Th_in - Tc_in + 1e-30);

            // Very small cold-side or inlet spans return 1.
            if (Abs(Tc_out - Tc_in) < 0.01 || Abs(Th_in - Tc_in) < 0.01)
                return 1.0;
            // P outside 0 to 1 or a negative R returns 1.
            if (P <= 0 || P >= 1 || R < 0)
                return 1.0;

            // Two shell pass, 1-2 exchanger formula
            double x = Pow((1.0 - R * P) / (1.0 - P), 1.0 / Nshell);
            double y = Abs(R - 1.0) < 0.001 ? P / (Nshell - (Nshell - 1) * P) : (x - 1.0) / (x - R + 1e-30);

            // A per-shell y outside 0 to 1 returns the floor value 0.1.
            if (y <= 0 || y >= 1)
                return 0.1;

            double F;
            // R near 1 uses the limiting form on the per-shell value, since (R - 1) in the general
            // denominator goes to zero.
            if (Abs(R - 1.0) < 0.001)
            {
                double u = y;
                if (u >= 1.0) return 0.1;
                F = u / (1.0 - u) * Sqrt(2.0) / Log((2.0 - u * (2.0 - Sqrt(2.0))) /
                    (2.0 - u * (2.0 + Sqrt(2.0))));
                return Max(Min(F, 1.0), 0.1);
            }

            // Example: R = 2, P = 0.3, one shell gives numer about 1.251, denom about 1.417 and F
            // about 0.883.
            double S = Sqrt(R * R + 1.0);
            double numer = S * Log((1.0 - y) / (1.0 - R * y + 1e-30));
            double denom = (R - 1.0) * Log((2.0 - y * (R + 1.0 - S)) / (2.0 - y * (R + 1.0 + S) + 1e-30));

            if (Abs(denom) < 1e-10)
                return 1.0;

            F = numer / denom;
            // F is kept within 0.1 to 1.
            return Max(Min(F, 1.0), 0.1);
        }

        #endregion
    }
}
