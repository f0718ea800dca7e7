using System;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting.ENRTL
{
    /// <summary>
    /// Options for the derivative-free Nelder-Mead simplex minimizer.
    /// </summary>
    public class NelderMeadOptions
    {
        public int MaxIterations = 2000;    // hard cap
        public double XTol = 1e-6;          // simplex-spread convergence tolerance
        public double FTol = 1e-8;          // objective-value convergence tolerance
        public double InitialStep = 0.5;    // relative initial perturbation scaling
        public Action<int, double, double[]> OnIteration;   // iteration, chi2, best vector
    }

    /// <summary>
    /// Derivative-free Nelder–Mead simplex minimizer with optional per-parameter
    /// bounds handled through a logistic transformation.
    /// </summary>
    public static class NelderMead
    {
        /// <summary>
        /// Minimize f(x). Parameters bounded on both sides are handled internally via a
        /// logistic transformation into the unbounded domain, so the simplex operations
        /// work without clipping and the returned vector lies inside the bounds.
        /// </summary>
        public static double[] Minimize(
            Func<double[], double> f,
            double[] x0,
            double[] lower,
            double[] upper,
            NelderMeadOptions opts,
            out double fMin,
            out int iterations,
            Func<bool> cancel = null)
        {
            // The number of parameters. lower and upper, when not null, must have at least n
            // entries.
            int n = x0.Length;

            // ------- internal logistic transformation g:(-inf,+inf) -> [lower,upper] -------
            Func<double[], double[]> toX = u =>
            {
                var x = new double[n];
                for (int j = 0; j < n; j++)
                {
                    // The logistic mapping applies only when both bounds are finite. A one-sided
                    // bound is passed through unchanged and is not enforced.
                    bool hasLo = lower != null && !double.IsNegativeInfinity(lower[j]);
                    bool hasHi = upper != null && !double.IsPositiveInfinity(upper[j]);
                    if (hasLo && hasHi)
                    {
                        // Maps to the open interval between the bounds. For example, u = 0 gives
                        // the midpoint, and lower = 0, upper = 1, u = 2 gives about 0.881.
                        double s = 1.0 / (1.0 + Math.Exp(-u[j]));
                        x[j] = lower[j] + s * (upper[j] - lower[j]);
                    }
                    else
                        x[j] = u[j]; // unbounded in this direction
                }
                return x;
            };

            // ------- inverse transformation (inverse of the logistic sigmoid) -------
            Func<double[], double[]> toU = x =>
            {
                var u = new double[n];
                for (int j = 0; j < n; j++)
                {
                    bool hasLo = lower != null && !double.IsNegativeInfinity(lower[j]);
                    bool hasHi = upper != null && !double.IsPositiveInfinity(upper[j]);
                    if (hasLo && hasHi)
                    {
                        double s = (x[j] - lower[j]) / (upper[j] - lower[j]);
                        // Clamping keeps an x0 that lies on or outside a bound finite in u, at
                        // about ±20.7.
                        s = Math.Max(1e-9, Math.Min(1 - 1e-9, s)); // guard log(0) / log(1) overflow
                        u[j] = Math.Log(s / (1.0 - s));
                    }
                    else
                        u[j] = x[j]; // unbounded in this direction
                }
                return u;
            };

            // objective is computed only on the back-transformed (bounded) vector
            Func<double[], double> objective = u => f(toX(u));

            // ---------------- initial simplex in transformed space ----------------
            var B0 = toU(x0);
            var simplex = new double[n + 1][];
            var fVal = new double[n + 1];
            simplex[0] = (double[])B0.Clone();
            fVal[0] = objective(simplex[0]);

            for (int i = 0; i < n; i++)
            {
                double[] B = (double[])B0.Clone();
                // perturb each parameter; relative to its magnitude with floor step
                double step = opts.InitialStep * (Math.Abs(B[i]) > 1e-3 ? B[i] : 1.0);
                if (step == 0) step = opts.InitialStep;
                B[i] += step;
                simplex[i + 1] = B;
                fVal[i + 1] = objective(B);
            }

            int it = 0;
            for (; it < opts.MaxIterations; it++)
            {
                // Cancellation is checked once per iteration. A cancelled run still returns the
                // current best vertex.
                if (cancel != null && cancel()) break;

                // sort simplex by objective
                for (int i = 1; i <= n; i++)
                {
                    // An insertion sort keeps vertex 0 the best and vertex n the worst, which the
                    // steps below rely on.
                    for (int j = i; j > 0 && fVal[j] < fVal[j - 1]; j--)
                    {
                        var ts = simplex[j]; simplex[j] = simplex[j - 1]; simplex[j - 1] = ts;
                        double tf = fVal[j]; fVal[j] = fVal[j - 1]; fVal[j - 1] = tf;
                    }
                }

                // Reports the best value before the convergence test, so iteration 0 is reported
                // even if the run converges immediately.
                opts.OnIteration?.Invoke(it, fVal[0], toX(simplex[0]));

                // convergence test on simplex spread (evaluated in transformed space)
                double fSpread = fVal[n] - fVal[0];
                double xSpread = 0;
                for (int j = 0; j < n; j++)
                {
                    double lo = simplex[0][j];
                    double hi = simplex[0][j];
                    for (int i = 1; i <= n; i++)
                    {
                        if (simplex[i][j] < lo) lo = simplex[i][j];
                        if (simplex[i][j] > hi) hi = simplex[i][j];
                    }
                    xSpread = Math.Max(xSpread, hi - lo);
                }

                if (fSpread < opts.FTol && xSpread < opts.XTol) break;

                // centroid of all but worst (transformed space)
                var centroid = new double[n];
                // Only vertices 0 to n-1 enter the centroid, which leaves out the worst vertex.
                for (int i = 0; i < n; i++)
                    for (int j = 0; j < n; j++)
                        centroid[j] += simplex[i][j];
                for (int j = 0; j < n; j++) centroid[j] /= n;

                // reflect worst point through the centroid
                var reflected = new double[n];
                for (int j = 0; j < n; j++)
                    reflected[j] = centroid[j] + 1.0 * (centroid[j] - simplex[n][j]);

                double fReflected = objective(reflected);

                // Standard coefficients are used here: reflection 1, expansion 2, contraction 0.5,
                // shrink 0.5.
                if (fReflected < fVal[0])
                {
                    // expand
                    var expanded = new double[n];
                    for (int j = 0; j < n; j++)
                        expanded[j] = centroid[j] + 2.0 * (reflected[j] - centroid[j]);

                    double fExpanded = objective(expanded);
                    if (fExpanded < fReflected)
                    {
                        simplex[n] = expanded;
                        fVal[n] = fExpanded;
                    }
                    else
                    {
                        simplex[n] = reflected;
                        fVal[n] = fReflected;
                    }
                }
                else if (fReflected < fVal[n - 1])
                {
                    simplex[n] = reflected;
                    fVal[n] = fReflected;
                }
                else
                {
                    // contract
                    var contracted = new double[n];
                    for (int j = 0; j < n; j++)
                        contracted[j] = centroid[j] + 0.5 * (simplex[n][j] - centroid[j]);

                    double fContracted = objective(contracted);
                    if (fContracted < fVal[n])
                    {
                        simplex[n] = contracted;
                        fVal[n] = fContracted;
                    }
                    else
                    {
                        // shrink toward best vertex
                        for (int i = 1; i <= n; i++)
                        {
                            for (int j = 0; j < n; j++)
                                simplex[i][j] = simplex[0][j] + 0.5 * (simplex[i][j] - simplex[0][j]);
                            fVal[i] = objective(simplex[i]);
                        }
                    }
                }
            }

            // This equals MaxIterations when the loop runs to the cap without converging.
            iterations = it;
            fMin = fVal[0];
            // simplex[0] is the best vertex only as of the last sort. Replacements made after that
            // sort are not re-ranked before returning.
            return toX(simplex[0]);
        }
    }
}
