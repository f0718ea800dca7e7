/*
 * Performs two-phase vapor-liquid flashes for the sour-water property package and hands any other
 * package to the inherited nested-loop algorithm. Flash_PT is the core: it seeds K-values, solves
 * Rachford-Rice for the vapor fraction, rebuilds phase compositions, asks the package for new
 * K-values at those compositions and repeats with damping until they settle. Flash_PV and Flash_TV
 * bisect on temperature or pressure, calling Flash_PT through VaporFrac at each trial point, and
 * finish with one more Flash_PT at the answer.
 */
using System;
using System.Linq;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Equilibrium
{
    public class SWFlash : NestedLoops
    {
        /// <summary>
        /// Iteration caps and tolerances: SSTol bounds the K-value loop, RRTol the Rachford-Rice
        /// solve and VFTol the vapor-fraction match in the bisecting flashes.
        /// </summary>
        private const int MaxSSIter = 300;
        private const int MaxRRIter = 100;
        private const int MaxBisect = 80;
        private const double SSTol = 1e-8;
        private const double RRTol = 1e-12;
        private const double VFTol = 1e-6;
        /// <summary>
        /// Fraction of the new log K taken each step: stronger damping for the first 10 iterations,
        /// then a larger step.
        /// </summary>
        private const double DampEarly = 0.3;
        private const double DampLate = 0.55;

        public override object Flash_PT(double[] Vz, double P, double T, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            var swPP = PP as SourWaterPropertyPackage;
            if (swPP == null) return base.Flash_PT(Vz, P, T, PP, ReuseKI, PrevKi);
            int n = Vz.Length;
            // Zero vector from the package fills result slots this flash does not compute.
            var emptyZero = PP.RET_NullVector();

            double[] K;
            // Caller-supplied K-values are reused only when the length matches and every entry is
            // positive and finite; they are cloned so the damping below never writes into the
            // caller's array.
            if (ReuseKI && PrevKi != null && PrevKi.Length == n && IsValidK(PrevKi))
                K = (double[])PrevKi.Clone();
            else
                K = InitialKValues(Vz, T, P, swPP);

            // If no K exceeds 1 (within 1e-6) the feed stays all liquid; if none is below 1 it is
            // all vapor, and no iteration is done.
            double maxK = K.Max(), minK = K.Min();
            if (maxK <= 1.0 + 1e-6) return MakePT(1.0, 0.0, (double[])Vz.Clone(), emptyZero, 0, K, emptyZero);
            if (minK >= 1.0 - 1e-6) return MakePT(0.0, 1.0, emptyZero, (double[])Vz.Clone(), 0, K, emptyZero);

            double beta = InitialBeta(Vz, K);
            var x = new double[n]; var y = new double[n];
            int ecount = 0;

            for (int it = 0; it < MaxSSIter; it++)
            {
                // ecount ends as the number of passes taken, reported in slot 4 of the result.
                ecount = it + 1;
                beta = RachfordRice(Vz, K, beta);
                beta = Clamp01(beta);
                PhaseCompositions(Vz, K, beta, x, y);
                // The package evaluates K-values at the current compositions; entries that come
                // back non-positive, NaN or infinite keep their previous value.
                var Ki_new = swPP.DW_CalcKvalue3(x, y, T, P);
                SanitizeK(Ki_new, K);

                // Convergence measure is the sum of squared changes in ln K, tested against SSTol
                // squared (1e-16) after the update.
                double rr = 0;
                for (int i = 0; i < n; i++) if (K[i] > 0 && Ki_new[i] > 0) { double d = Math.Log(Ki_new[i] / K[i]); rr += d * d; }

                double alpha = it < 10 ? DampEarly : DampLate;
                // Damped update as a geometric mean in log space: with K = 2, new K = 4 and alpha
                // = 0.3, K becomes exp(0.7 ln 2 + 0.3 ln 4) = 2^1.3 ≈ 2.46; a non-positive old K
                // takes the new value outright.
                for (int i = 0; i < n; i++)
                    K[i] = (K[i] > 0 && Ki_new[i] > 0) ? Math.Exp(Math.Log(K[i]) * (1 - alpha) + Math.Log(Ki_new[i]) * alpha) : Ki_new[i];
                if (rr < SSTol * SSTol) break;
            }

            // Re-solve with the final damped K so beta, x and y match the K returned.
            beta = RachfordRice(Vz, K, beta);
            beta = Clamp01(beta);
            PhaseCompositions(Vz, K, beta, x, y);

            // At a boundary vapor fraction the present phase takes the feed composition exactly
            // and the absent one is zeroed.
            if (beta <= 0) { beta = 0; Array.Copy(Vz, x, n); Array.Clear(y, 0, n); }
            if (beta >= 1) { beta = 1; Array.Clear(x, 0, n); Array.Copy(Vz, y, n); }

            return MakePT(1.0 - beta, beta, x, y, ecount, K, emptyZero);
        }

        /// <summary>
        /// Finds the temperature at which the vapor fraction reaches Vtgt at pressure P by
        /// bisection, assuming the vapor fraction rises with temperature.
        /// </summary>
        public override object Flash_PV(double[] Vz, double P, double Vtgt, double Tref, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            if (!(PP is SourWaterPropertyPackage)) return base.Flash_PV(Vz, P, Vtgt, Tref, PP, ReuseKI, PrevKi);
            // Starting bracket is Tref − 80 K to Tref + 120 K, held within 273.15–623.15 K, with a
            // non-positive Tref standing for 313.15 K; for Tref = 350 the bracket is 273.15 to 470
            // K.
            double lo = Math.Max(273.15, (Tref > 0 ? Tref : 313.15) - 80), hi = Math.Min(623.15, (Tref > 0 ? Tref : 313.15) + 120);
            double T = Tref > 0 ? Clamp(Tref, lo, hi) : 313.15;
            double fl = VaporFrac(Vz, P, lo, PP), fh = VaporFrac(Vz, P, hi, PP);
            // Widen the bracket: raise hi by 30 K (up to 25 times, while below 800 K) while there
            // is still too little vapor, and lower lo by 15 K (not under 200 K) while there is
            // already too much.
            for (int k = 0; k < 25 && fh < Vtgt && hi < 800; k++) { hi += 30; fh = VaporFrac(Vz, P, hi, PP); }
            for (int k = 0; k < 25 && fl > Vtgt && lo > 200; k++) { lo = Math.Max(200, lo - 15); fl = VaporFrac(Vz, P, lo, PP); }
            int it = 0;
            for (int k = 0; k < MaxBisect; k++)
            {
                it++;
                T = 0.5 * (lo + hi);
                double f = VaporFrac(Vz, P, T, PP);
                // Stops when the vapor fraction is within VFTol of target or the bracket is
                // narrower than 1e-4 K.
                if (Math.Abs(f - Vtgt) < VFTol || hi - lo < 1e-4) break;
                if (f < Vtgt) lo = T; else hi = T;
            }
            // One last PT flash at the found T; unlike MakePT's layout, slot 4 holds T, slot 5 the
            // bisection count and slot 6 the K-values.
            var fr = (object[])Flash_PT(Vz, P, T, PP);
            return new object[] { fr[0], fr[1], fr[2], fr[3], T, it, fr[9], 0.0, PP.RET_NullVector(), 0.0, PP.RET_NullVector() };
        }

        /// <summary>
        /// Bisects on pressure instead; vapor fraction falls as pressure rises, so the bracket
        /// tests are mirrored.
        /// </summary>
        public override object Flash_TV(double[] Vz, double T, double Vtgt, double Pref, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            if (!(PP is SourWaterPropertyPackage)) return base.Flash_TV(Vz, T, Vtgt, Pref, PP, ReuseKI, PrevKi);
            // Bracket runs from 1% to 15 times Pref, kept within 1e3–2e7; with Pref = 101325, also
            // the default for a non-positive Pref, that is 1013.25 to 1519875.
            double lo = Math.Max(1e3, (Pref > 0 ? Pref : 101325) * 0.01), hi = Math.Min(2e7, (Pref > 0 ? Pref : 101325) * 15);
            double P = Pref > 0 ? Clamp(Pref, lo, hi) : 101325;
            double fl = VaporFrac(Vz, lo, T, PP), fh = VaporFrac(Vz, hi, T, PP);
            // lo drops tenfold while there is still too little vapor at lo, and hi doubles while
            // there is too much vapor at hi, each up to 20 times.
            for (int k = 0; k < 20 && fl < Vtgt && lo > 1; k++) { lo *= 0.1; fl = VaporFrac(Vz, lo, T, PP); }
            for (int k = 0; k < 20 && fh > Vtgt; k++) { hi *= 2; fh = VaporFrac(Vz, hi, T, PP); }
            int it = 0;
            for (int k = 0; k < MaxBisect; k++)
            {
                it++;
                P = 0.5 * (lo + hi);
                double f = VaporFrac(Vz, P, T, PP);
                // Converges on vapor fraction or on a bracket width below 1e-9 of the midpoint;
                // too much vapor means pressure must rise, so lo moves up.
                if (Math.Abs(f - Vtgt) < VFTol || Math.Abs(hi - lo) / (P + 1e-30) < 1e-9) break;
                if (f > Vtgt) lo = P; else hi = P;
            }
            var fr = (object[])Flash_PT(Vz, P, T, PP);
            return new object[] { fr[0], fr[1], fr[2], fr[3], P, it, fr[9], 0.0, PP.RET_NullVector(), 0.0, PP.RET_NullVector() };
        }

        /// <summary>
        /// Vapor fraction is slot 1 of a PT flash; a flash that throws is treated as a 0.5 vapor
        /// fraction in the bisection comparisons.
        /// </summary>
        private double VaporFrac(double[] Vz, double P, double T, PropertyPackage PP)
        { try { return (double)((object[])Flash_PT(Vz, P, T, PP))[1]; } catch { return 0.5; } }

        /// <summary>
        /// First asks the package for K-values with the feed as both liquid and vapor composition;
        /// if that throws or gives any non-positive or non-finite K, it falls back to the Wilson
        /// estimate K = Pc/P · exp(5.373 (1 + ω)(1 − Tc/T)), using 1.0 for any entry that comes out
        /// non-positive or non-finite.
        /// </summary>
        private static double[] InitialKValues(double[] Vz, double T, double P, SourWaterPropertyPackage swPP)
        {
            try
            {
                var k0 = swPP.DW_CalcKvalue3(Vz, Vz, T, P);
                if (IsValidK(k0)) return k0;
            }
            catch { }
            int n = Vz.Length;
            var Tc = swPP.RET_VTC(); var Pc = swPP.RET_VPC(); var omega = swPP.RET_VW();
            var K = new double[n];
            for (int i = 0; i < n; i++)
            {
                double Kb = Pc[i] / P * Math.Exp(5.373 * (1 + omega[i]) * (1 - Tc[i] / T));
                K[i] = (Kb > 0 && !double.IsNaN(Kb) && !double.IsInfinity(Kb)) ? Kb : 1.0;
            }
            return K;
        }

        /// <summary>
        /// Estimates beta by linear interpolation of the Rachford-Rice function between g(0) =
        /// Σz(K−1) and g(1) = Σz(1 − 1/K). With z = [0.5, 0.5] and K = [2, 0.5], num = 0.25, den =
        /// −0.25 and beta = 0.25 / 0.5 = 0.5; equal ends give 0.5.
        /// </summary>
        private static double InitialBeta(double[] z, double[] K)
        {
            double num = 0, den = 0;
            for (int i = 0; i < z.Length; i++) { num += z[i] * (K[i] - 1.0); if (K[i] > 1e-30) den += z[i] * (1.0 - 1.0 / K[i]); }
            double d = num - den;
            if (Math.Abs(d) < 1e-30) return 0.5;
            return Clamp01(num / d);
        }

        /// <summary>
        /// Solves Σ z(K−1)/(1 + beta(K−1)) = 0 by Newton steps kept inside a shrinking bracket that
        /// starts at [1e-12, 1 − 1e-12]. The function falls as beta rises, so a positive value
        /// means the root lies above beta and lo moves up; a Newton step that leaves the bracket is
        /// replaced by a half-step toward the proper side.
        /// </summary>
        private static double RachfordRice(double[] z, double[] K, double beta0)
        {
            double lo = RRTol, hi = 1.0 - 1e-12, beta = Clamp(beta0, lo, hi);
            for (int it = 0; it < MaxRRIter; it++)
            {
                double g = 0, dg = 0;
                for (int i = 0; i < z.Length; i++)
                {
                    double denom = 1.0 + beta * (K[i] - 1.0);
                    // Guards against division by zero when beta(K−1) reaches −1.
                    if (Math.Abs(denom) < 1e-30) denom = 1e-30;
                    double term = z[i] * (K[i] - 1.0) / denom;
                    // dg accumulates the analytic derivative, −Σ z(K−1)²/denom².
                    g += term; dg -= term * (K[i] - 1.0) / denom;
                }
                if (Math.Abs(g) < RRTol) break;
                double bn = Math.Abs(dg) > 1e-30 ? beta - g / dg : beta;
                if (bn < lo || bn > hi) bn = (g > 0) ? 0.5 * (beta + hi) : 0.5 * (lo + beta);
                if (g > 0) lo = beta; else hi = beta;
                if (Math.Abs(bn - beta) < RRTol) break;
                beta = bn;
            }
            return Clamp01(beta);
        }

        /// <summary>
        /// Sets x_i = z_i / (1 + beta(K_i − 1)) and y_i = K_i x_i, then rescales each set to sum to
        /// 1 so the compositions stay mole fractions even when beta only nearly solves
        /// Rachford-Rice.
        /// </summary>
        private static void PhaseCompositions(double[] z, double[] K, double beta, double[] x, double[] y)
        {
            int n = z.Length;
            double sx = 0, sy = 0;
            for (int i = 0; i < n; i++)
            {
                double den = 1.0 + beta * (K[i] - 1.0);
                if (Math.Abs(den) < 1e-30) den = 1e-30;
                x[i] = z[i] / den; y[i] = K[i] * x[i];
                sx += x[i]; sy += y[i];
            }
            if (sx > 0) for (int i = 0; i < n; i++) x[i] /= sx;
            if (sy > 0) for (int i = 0; i < n; i++) y[i] /= sy;
        }

        /// <summary>
        /// Keeps the previous K for any entry that is non-positive, NaN or infinite, so the damped
        /// update stays in valid log space.
        /// </summary>
        private static void SanitizeK(double[] KiNew, double[] KiOld)
        {
            for (int i = 0; i < KiNew.Length; i++)
                if (KiNew[i] <= 0 || double.IsNaN(KiNew[i]) || double.IsInfinity(KiNew[i])) KiNew[i] = KiOld[i];
        }

        private static bool IsValidK(double[] K)
        { return K != null && K.All(k => k > 0 && !double.IsNaN(k) && !double.IsInfinity(k)); }

        /// <summary>
        /// Result layout: slot 0 liquid fraction, 1 vapor fraction, 2 liquid and 3 vapor
        /// compositions, 4 iteration count, 9 K-values; the remaining slots carry zero or the zero
        /// vector.
        /// </summary>
        private static object[] MakePT(double L, double V, double[] Vx, double[] Vy, int ecount, double[] Ki, double[] Ki2)
        {
            return new object[] { L, V, Vx, Vy, ecount, 0.0, Ki2, 0.0, Ki2, Ki, Ki2 };
        }

        private static double Clamp(double v, double lo, double hi) { return Math.Max(lo, Math.Min(hi, v)); }
        private static double Clamp01(double v) { return Math.Max(0.0, Math.Min(1.0, v)); }
    }
}
