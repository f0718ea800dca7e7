/*
 * Minimises a function with the Nelder–Mead simplex method, optionally within box bounds. A
 * parameter with both bounds finite is searched on an unbounded variable u and mapped back through
 * a logistic curve, so every trial point stays strictly inside its bounds. A parameter with a
 * missing or infinite bound is used unchanged. The simplex stays in u-space throughout, F wraps f
 * with the mapping, and only the best point is mapped back for the callback and the return value.
 */
using System;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting
{
    public class NelderMeadOptions
    {
        public int MaxIterations = 2000;
        public double XTol = 1e-6;
        public double FTol = 1e-8;
        public double InitialStep = 0.5;
        public Action<int, double, double[]> OnIteration;
    }

    public static class NelderMead
    {
        public static double[] Minimize(Func<double[], double> f, double[] x0,
            double[] lower, double[] upper, NelderMeadOptions opts, out double fMin,
            out int iterations, Func<bool> cancel = null)
        {
            int n = x0.Length;

            Func<double[], double[]> toX = u =>
            {
                var x = new double[n];
                for (int i = 0; i < n; i++)
                {
                    bool hasLo = lower != null && !double.IsNegativeInfinity(lower[i]);
                    bool hasHi = upper != null && !double.IsPositiveInfinity(upper[i]);
                    if (hasLo && hasHi)
                    {
                        // Logistic map: u = 0 gives the midpoint, and a large |u| approaches a
                        // bound without reaching it.
                        double s = 1.0 / (1.0 + Math.Exp(-u[i]));
                        x[i] = lower[i] + s * (upper[i] - lower[i]);
                    }
                    else { x[i] = u[i]; }
                }
                return x;
            };

            Func<double[], double[]> toU = x =>
            {
                var u = new double[n];
                for (int i = 0; i < n; i++)
                {
                    bool hasLo = lower != null && !double.IsNegativeInfinity(lower[i]);
                    bool hasHi = upper != null && !double.IsPositiveInfinity(upper[i]);
                    if (hasLo && hasHi)
                    {
                        // Inverse of toX. For example, bounds 0 and 10 with x = 2.5 give s = 0.25
                        // and u = ln(1/3) ≈ −1.10. The clamp keeps a start on or past a bound
                        // finite, at about ±20.7.
                        double s = (x[i] - lower[i]) / (upper[i] - lower[i]);
                        s = Math.Max(1e-9, Math.Min(1 - 1e-9, s));
                        u[i] = Math.Log(s / (1 - s));
                    }
                    else { u[i] = x[i]; }
                }
                return u;
            };

            Func<double[], double> F = u => f(toX(u));

            var start = toU(x0);
            var simplex = new double[n + 1][];
            var fs = new double[n + 1];
            simplex[0] = (double[])start.Clone();
            fs[0] = F(simplex[0]);
            for (int i = 0; i < n; i++)
            {
                var v = (double[])start.Clone();
                // The step is relative to the u-space coordinate, e.g. u = 4 with InitialStep 0.5
                // moves to 6. Coordinates near zero get the absolute step instead.
                double step = opts.InitialStep * (Math.Abs(v[i]) > 1e-3 ? v[i] : 1.0);
                if (step == 0) step = opts.InitialStep;
                v[i] += step;
                simplex[i + 1] = v;
                fs[i + 1] = F(v);
            }

            int iter = 0;
            for (; iter < opts.MaxIterations; iter++)
            {
                // Cancellation is checked once per iteration, before sorting.
                if (cancel != null && cancel()) break;

                // sort
                for (int i = 1; i < n + 1; i++)
                {
                    // Insertion sort keeps fs ascending with the simplex rows paired to it, so
                    // index 0 is the best vertex and index n the worst.
                    for (int j = i; j > 0 && fs[j] < fs[j - 1]; j--)
                    {
                        var ts = simplex[j]; simplex[j] = simplex[j - 1]; simplex[j - 1] = ts;
                        var tf = fs[j]; fs[j] = fs[j - 1]; fs[j - 1] = tf;
                    }
                }

                // The callback receives the best point in bounded x-space.
                opts.OnIteration?.Invoke(iter, fs[0], toX(simplex[0]));

                // The loop stops only when both the value spread and the widest coordinate range,
                // measured in u-space, fall below their tolerances.
                double dF = fs[n] - fs[0];
                double dX = 0;
                for (int i = 0; i < n; i++)
                {
                    double mn = simplex[0][i], mx = simplex[0][i];
                    for (int j = 1; j <= n; j++)
                    {
                        if (simplex[j][i] < mn) mn = simplex[j][i];
                        if (simplex[j][i] > mx) mx = simplex[j][i];
                    }
                    dX = Math.Max(dX, mx - mn);
                }
                if (dF < opts.FTol && dX < opts.XTol) break;

                // centroid
                var c = new double[n];
                // Centroid of the n best vertices, leaving out the worst at index n.
                for (int i = 0; i < n; i++) for (int j = 0; j < n; j++) c[j] += simplex[i][j];
                for (int j = 0; j < n; j++) c[j] /= n;

                // Point on the line from p through the centroid: t = 1 reflects and t = 2 expands.
                double[] reflect(double[] p, double t)
                {
                    var r = new double[n];
                    for (int j = 0; j < n; j++) r[j] = c[j] + t * (c[j] - p[j]);
                    return r;
                }

                var xr = reflect(simplex[n], 1.0);
                double fr = F(xr);
                // Better than the best vertex: try expanding as well, and keep whichever of the
                // two points is lower.
                if (fr < fs[0])
                {
                    var xe = reflect(simplex[n], 2.0);
                    double fe = F(xe);
                    if (fe < fr) { simplex[n] = xe; fs[n] = fe; }
                    else { simplex[n] = xr; fs[n] = fr; }
                }
                else if (fr < fs[n - 1])
                {
                    // The reflection beats the second-worst vertex, so it replaces the worst.
                    simplex[n] = xr; fs[n] = fr;
                }
                else
                {
                    // Otherwise, contract halfway from the centroid towards the worst vertex.
                    var xc = new double[n];
                    for (int j = 0; j < n; j++) xc[j] = c[j] + 0.5 * (simplex[n][j] - c[j]);
                    double fc = F(xc);
                    if (fc < fs[n]) { simplex[n] = xc; fs[n] = fc; }
                    else
                    {
                        // The contraction did not improve on the worst vertex, so every vertex is
                        // shrunk halfway towards the best, in place, and re-evaluated.
                        for (int i = 1; i <= n; i++)
                        {
                            for (int j = 0; j < n; j++)
                                simplex[i][j] = simplex[0][j] + 0.5 * (simplex[i][j] - simplex[0][j]);
                            fs[i] = F(simplex[i]);
                        }
                    }
                }
            }

            // iterations equals the number of completed update passes. The returned point is the
            // best vertex mapped back to x.
            iterations = iter;
            fMin = fs[0];
            return toX(simplex[0]);
        }
    }
}
