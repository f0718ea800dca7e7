// Stand-in for the host simulator: vapour-liquid flashes (PT, PH, PS, P-VF, T-VF) by Rachford-Rice over the
// package's K-values (PropertyPackage.DW_CalcKvalue), so a package that overrides its K-values or
// fugacity coefficients is what runs. Results are object arrays:
//   PT:             { L, V, x, y, iterations, L2, x2, S, xs, K, K2 }
//   PH, PS, PV:     { L, V, x, y, T, iterations, K, L2, x2, S, xs }
//   TV:             { L, V, x, y, P, iterations, K, L2, x2, S, xs }
using System;
using System.Linq;

namespace WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms
{
    [Serializable]
    public abstract class FlashAlgorithm
    {
        public int MaxIterations = 100;
        public double Tolerance = 1e-10;

        public virtual object Flash_PT(double[] Vz, double P, double T, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null) =>
            NestedLoopsPT(Vz, P, T, PP, ReuseKI, PrevKi);

        /// <summary>The nested-loop PT flash on the package's K-values; P-VF and T-VF run on it even where a
        /// subclass overrides Flash_PT.</summary>
        private object NestedLoopsPT(double[] Vz, double P, double T, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            int n = Vz.Length;
            var K = ReuseKI && PrevKi != null && PrevKi.Length == n ? (double[])PrevKi.Clone() : Capped(PP.DW_CalcKvalue(Vz, Vz, T, P));
            // An equation of state gives K = 1 for the feed itself: start from Wilson's estimate then.
            if (K.All(k => Math.Abs(Math.Log(k)) < 1e-6)) K = Wilson(PP, T, P);
            double V = 0.5;
            var x = (double[])Vz.Clone();
            var y = (double[])Vz.Clone();
            int it = 0;
            for (; it < MaxIterations; it++)
            {
                V = RachfordRice(Vz, K, V);
                // Both phases' trial compositions (also the one not present), as an equation of state needs them.
                Compositions(Vz, K, V, x, y, false);
                var Knew = Capped(PP.DW_CalcKvalue(x, y, T, P));
                double err = 0;
                for (int i = 0; i < n; i++) err += Math.Abs(Knew[i] - K[i]) / (Math.Abs(K[i]) + 1e-20);
                K = Knew;
                if (err < 1e-8) break;
            }
            V = RachfordRice(Vz, K, V);
            Compositions(Vz, K, V, x, y);
            var nul = new double[n];
            return new object[] { 1 - V, V, x, y, it + 1, 0.0, nul, 0.0, nul, K, nul };
        }

        public virtual object Flash_PH(double[] Vz, double P, double H, double Tref, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            return SolveForT(Vz, P, H, Tref, PP, (x, T, st) => PP.DW_CalcEnthalpy(x, T, P, st));
        }

        public virtual object Flash_PS(double[] Vz, double P, double S, double Tref, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            return SolveForT(Vz, P, S, Tref, PP, (x, T, st) => PP.DW_CalcEntropy(x, T, P, st));
        }

        public virtual object Flash_PV(double[] Vz, double P, double V, double Tref, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            // The Rachford-Rice residual at the target vapour fraction rises with T. Where the flash finds one
            // phase with K = 1 (an equation of state's trivial solution), the side is taken from the Wilson estimate.
            double Tw = Bisect(T => Residual(Vz, Wilson(PP, T, P), V), 1.0, 6000.0, true);
            Func<double, double> g = T => Side(Vz, (double[])((object[])NestedLoopsPT(Vz, P, T, PP))[9], V, T > Tw);
            double lo = 1.0, hi = 6000.0;
            int it = 0;
            for (; it < 200 && hi - lo > 1e-7; it++)
            {
                double T = Math.Sqrt(lo * hi);
                if (g(T) > 0) hi = T; else lo = T;
            }
            // A bubble (V = 0) or dew (V = 1) point is taken on the side where a PT flash gives that one phase.
            double Ts = V <= 0 ? lo : V >= 1 ? hi : 0.5 * (lo + hi);
            var r = Fixed(Vz, (object[])NestedLoopsPT(Vz, P, Ts, PP), V);
            return new object[] { r[0], r[1], r[2], r[3], Ts, it, r[9], 0.0, r[6], 0.0, r[8] };
        }

        public virtual object Flash_TV(double[] Vz, double T, double V, double Pref, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            // The residual falls as P rises; bisection on ln P between 1 Pa and 1e9 Pa (trivial solutions as above).
            double Pw = Bisect(P => Residual(Vz, Wilson(PP, T, P), V), 1.0, 1e9, false);
            Func<double, double> g = P => Side(Vz, (double[])((object[])NestedLoopsPT(Vz, P, T, PP))[9], V, P < Pw);
            double lo = 0.0, hi = Math.Log(1e9);
            int it = 0;
            for (; it < 200 && hi - lo > 1e-12; it++)
            {
                double m = 0.5 * (lo + hi);
                if (g(Math.Exp(m)) > 0) lo = m; else hi = m;
            }
            double Ps = Math.Exp(V <= 0 ? hi : V >= 1 ? lo : 0.5 * (lo + hi));
            var r = Fixed(Vz, (object[])NestedLoopsPT(Vz, Ps, T, PP), V);
            return new object[] { r[0], r[1], r[2], r[3], Ps, it, r[9], 0.0, r[6], 0.0, r[8] };
        }

        /// <summary>Finds T where the flashed mixture's mass property (enthalpy or entropy) meets the target:
        /// Newton steps kept inside a bracket (at first Flash_PV's 1 to 6000 K), bisection when they leave
        /// it; a target that no temperature there meets is an error. Where the property jumps at one
        /// temperature (a pure compound boiling), the vapour fraction is taken from the jump.</summary>
        private object SolveForT(double[] Vz, double P, double target, double Tref, PropertyPackage PP, Func<double[], double, State, double> prop)
        {
            Func<double, object[]> flash = T => (object[])Flash_PT(Vz, P, T, PP);
            Func<double, double> f = T => MixtureValue(Vz, flash(T), T, PP, prop) - target;
            const double Tmin = 1.0, Tmax = 6000.0;
            double Tx = Tref > Tmin && Tref < Tmax ? Tref : 298.15;
            double lo = Tmin, hi = Tmax, tol = 1e-7 * Math.Max(1.0, Math.Abs(target));
            int it = 0;
            for (; it < 300; it++)
            {
                double fx = f(Tx);
                if (Math.Abs(fx) < tol) break;
                if (fx < 0) lo = Tx; else hi = Tx;
                if (hi - lo < 1e-9) break;
                double d = (f(Tx + 0.01) - fx) / 0.01;
                double Tn = d > 0 ? Tx - fx / d : double.NaN;
                if (double.IsNaN(Tn) || Tn <= lo || Tn >= hi) Tn = 0.5 * (lo + hi);
                Tx = Tn;
            }
            if (Tx - Tmin < 1e-6 || Tmax - Tx < 1e-6)
                throw new Exception("Flash: no temperature between " + Tmin + " and " + Tmax + " K gives " + target + " at " + P + " Pa.");
            var r = flash(Tx);
            if (Math.Abs(MixtureValue(Vz, r, Tx, PP, prop) - target) > 1e-4 * Math.Max(1.0, Math.Abs(target)))
            {
                double mw = PP.AUX_MMM(Vz);
                double hl = prop(Vz, Tx, State.Liquid), hv = prop(Vz, Tx, State.Vapor);
                double V = Math.Max(0, Math.Min(1, (target - hl) / (hv - hl)));
                r = Fixed(Vz, r, V);
            }
            return new object[] { r[0], r[1], r[2], r[3], Tx, it, r[9], 0.0, r[6], 0.0, r[8] };
        }

        /// <summary>Mass-weighted value of the two phases (kJ/kg or kJ/(kg K)) for a PT result.</summary>
        protected static double MixtureValue(double[] Vz, object[] r, double T, PropertyPackage PP, Func<double[], double, State, double> prop)
        {
            double L = (double)r[0], V = (double)r[1];
            var x = (double[])r[2];
            var y = (double[])r[3];
            double mwz = PP.AUX_MMM(Vz), sum = 0;
            if (L > 0) sum += L * PP.AUX_MMM(x) * prop(x, T, State.Liquid);
            if (V > 0) sum += V * PP.AUX_MMM(y) * prop(y, T, State.Vapor);
            return sum / mwz;
        }

        /// <summary>A result with the vapour fraction fixed and both phases at the feed composition, where
        /// the flash's own fraction misses it (a pure compound boiling at one temperature).</summary>
        private static object[] Fixed(double[] Vz, object[] r, double V)
        {
            if (Math.Abs((double)r[1] - V) < 1e-4) return r;
            var copy = (object[])r.Clone();
            copy[0] = 1 - V; copy[1] = V; copy[2] = Vz.Clone(); copy[3] = Vz.Clone();
            return copy;
        }

        /// <summary>K-values that overflow (a package's own model far outside its range, even for a compound absent from
        /// the mixture) held at 1e100, so that they weigh as infinite and still multiply to 0 by a zero fraction.</summary>
        private static double[] Capped(double[] K) => K.Select(k => Math.Min(k, 1e100)).ToArray();

        private static double Residual(double[] z, double[] K, double V)
        {
            double s = 0;
            for (int i = 0; i < z.Length; i++) s += z[i] * (K[i] - 1) / (1 + V * (K[i] - 1));
            return s;
        }

        /// <summary>Vapour fraction from the Rachford-Rice equation, 0 or 1 outside the two-phase region.</summary>
        public static double RachfordRice(double[] z, double[] K, double Vguess = 0.5)
        {
            if (Residual(z, K, 0) <= 0) return 0;
            if (Residual(z, K, 1) >= 0) return 1;
            double lo = 0, hi = 1, V = Math.Max(1e-12, Math.Min(1 - 1e-12, Vguess));
            for (int it = 0; it < 200; it++)
            {
                double f = Residual(z, K, V);
                if (f > 0) lo = V; else hi = V;
                double d = 0;
                for (int i = 0; i < z.Length; i++) { double t = 1 + V * (K[i] - 1); d -= z[i] * (K[i] - 1) * (K[i] - 1) / (t * t); }
                double Vn = V - f / d;
                if (Vn <= lo || Vn >= hi || double.IsNaN(Vn)) Vn = 0.5 * (lo + hi);
                if (Math.Abs(Vn - V) < 1e-14) { V = Vn; break; }
                V = Vn;
            }
            return V;
        }

        /// <summary>The residual, or +1/-1 (above) where all K-values are 1.</summary>
        private static double Side(double[] z, double[] K, double V, bool above) =>
            K.All(k => Math.Abs(Math.Log(k)) < 1e-6) ? (above ? 1 : -1) : Residual(z, K, V);

        /// <summary>The root of a monotone function by bisection (geometric), rising or falling.</summary>
        private static double Bisect(Func<double, double> f, double lo, double hi, bool rising)
        {
            for (int it = 0; it < 200 && hi / lo > 1 + 1e-12; it++)
            {
                double m = Math.Sqrt(lo * hi);
                if ((f(m) > 0) == rising) hi = m; else lo = m;
            }
            return Math.Sqrt(lo * hi);
        }

        /// <summary>Wilson's K-value estimate from the compounds' critical constants.</summary>
        private static double[] Wilson(PropertyPackage PP, double T, double P) =>
            PP.Compounds().Select(c => c.Critical_Pressure / P * Math.Exp(5.373 * (1 + c.Acentric_Factor) * (1 - c.Critical_Temperature / T))).ToArray();

        private static void Compositions(double[] z, double[] K, double V, double[] x, double[] y, bool clear = true)
        {
            for (int i = 0; i < z.Length; i++)
            {
                x[i] = z[i] / (1 + V * (K[i] - 1));
                y[i] = K[i] * x[i];
            }
            double sx = x.Sum(), sy = y.Sum();
            for (int i = 0; i < z.Length; i++) { x[i] /= sx; y[i] /= sy; }
            if (clear && V <= 0) Array.Clear(y, 0, y.Length);
            if (clear && V >= 1) Array.Clear(x, 0, x.Length);
        }
    }

    /// <summary>The host's default flash.</summary>
    [Serializable]
    public class NestedLoops : FlashAlgorithm { }

    /// <summary>The host's flash with a solid phase; here the same vapour-liquid flash.</summary>
    [Serializable]
    public class NestedLoopsSVLLE : NestedLoops { }
}
