namespace WELNOLIO.UnitOperations.Refining.Shared
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Continuous sigmoid cut splitter for splitting full-molecular compound streams back into
    /// petroleum cuts based on boiling point.
    ///
    /// <para>
    /// Instead of a hard cut at each NBP boundary, this helper applies a continuous sigmoid
    /// blend around each cut boundary: compounds well below the boundary go almost entirely to
    /// the lower cut, compounds well above go almost entirely to the upper cut, and compounds
    /// near the boundary are shared between both.
    /// </para>
    ///
    /// <para>
    /// The blend width &#963; is given in K. Conservation of mass is preserved because the
    /// weights of each compound are normalized to sum to 1.
    /// </para>
    /// </summary>
    public static class PseudocomponentCutter
    {
        /// <summary>
        /// Split a list of full-box compounds with NBP values into N+1 outlets using sigmoid
        /// blending around the given boundaries.
        ///
        /// <para>
        /// <b>Algorithm</b>
        /// For N cut boundaries (NBP thresholds in K), the split produces N+1 outlets:
        /// <code>
        ///   outlet[0]     : cut 0 (NBP &lt; boundaries[0])
        ///   outlet[1..N-1]: cut i (NBP in [boundary i-1, boundary i])
        ///   outlet[N]     : cut N (NBP &gt;= boundaries[N-1])
        /// </code>
        ///
        /// For each compound the weights are computed as:
        /// - For outlet 0 (lowest-NBP cut): overlap[0] = 1 - S(boundary[0])
        /// - For outlet i (middle cuts): overlap[i] = max(0, S(boundary[i-1]) - S(boundary[i]))
        /// - For outlet N (highest-NBP cut): overlap[N] = S(boundary[N-1])
        ///
        /// where S(nbp) = sigmoid((nbp - boundary[i]) / sigma_K).
        ///
        /// Weights sum to 1.0 per compound (after normalization). Compounds with an unknown or
        /// non-positive NBP go entirely to the first outlet.
        /// </para>
        /// </summary>
        /// <param name="compounds">List of (name, NBP_K, molar_flow_kmol_h) triples.</param>
        /// <param name="boundariesK">Ascending list of NBP threshold values in K.</param>
        /// <param name="overlapK">Blend width in K. Pass 0 for a sharp (hard) cut.</param>
        /// <returns>Array of dictionaries, one per outlet (length N+1), keyed by compound name with molar flow values.</returns>
        public static Dictionary<string, double>[] Split(
            IList<CompoundInput> compounds,
            IList<double> boundariesK,
            double overlapK)
        {
            // N boundaries give N+1 outlets. An empty boundary list yields one outlet that
            // receives every flow unchanged.
            int numCuts = boundariesK.Count + 1;
            var results = new Dictionary<string, double>[numCuts];
            for (int i = 0; i < numCuts; i++)
                results[i] = new Dictionary<string, double>();

            // Zero or negative blend widths are floored to 1e-6 K to avoid division by zero, which
            // gives an effectively hard cut. A compound exactly on a boundary still splits 50/50.
            double sigmaK = Math.Max(overlapK, 1e-6);

            foreach (var cmp in compounds)
            {
                double[] weights = Weights(cmp.NBP, boundariesK, sigmaK);
                for (int cutIdx = 0; cutIdx < numCuts; cutIdx++)
                {
                    // Every compound gets an entry in every outlet, even when its share is zero.
                    double moles = cmp.MolarFlow * weights[cutIdx];
                    // Duplicate compound names accumulate into one entry per outlet.
                    if (results[cutIdx].ContainsKey(cmp.Name))
                        results[cutIdx][cmp.Name] += moles;
                    else
                        results[cutIdx][cmp.Name] = moles;
                }
            }

            return results;
        }

        /// <summary>
        /// Compute sigmoid weights for a single compound with the given NBP.
        /// </summary>
        /// <param name="nbpK">Compound NBP in K.</param>
        /// <param name="boundariesK">Cut boundaries in K, ascending.</param>
        /// <param name="sigmaK">Blend width in K.</param>
        /// <returns>Weight array of length boundariesK.Count + 1, summing to 1.0.</returns>
        public static double[] Weights(double nbpK, IList<double> boundariesK, double sigmaK)
        {
            int numCuts = boundariesK.Count + 1;
            double[] weights = new double[numCuts];

            if (numCuts == 1)
            {
                weights[0] = 1.0;
                return weights;
            }

            // NaN / unknown NBP -> route entirely to the lowest cut.
            if (double.IsNaN(nbpK) || double.IsInfinity(nbpK) || nbpK <= 0.0)
            {
                weights[0] = 1.0;
                return weights;
            }

            // Sigmoid per boundary: S(nbp) = sigmoid((nbp - boundary) / sigma)
            double[] sigmoidAt = new double[boundariesK.Count];
            for (int i = 0; i < boundariesK.Count; i++)
            {
                // Example with boundary 400 K, sigma 10 K and NBP 420 K: z = 2 and S = 1/(1+e^-2)
                // ≈ 0.881. So about 11.9% goes below the boundary and 88.1% above it. For a very
                // large negative z, Exp overflows to infinity and S becomes 0.
                double z = (nbpK - boundariesK[i]) / sigmaK;
                sigmoidAt[i] = 1.0 / (1.0 + Math.Exp(-z));
            }

            // Outlet 0: share below the first boundary.
            weights[0] = 1.0 - sigmoidAt[0];

            // Outlet numCuts-1: share above the last boundary.
            weights[numCuts - 1] = sigmoidAt[boundariesK.Count - 1];

            // Middle outlets: component blends between adjacent boundaries.
            for (int i = 1; i < numCuts - 1; i++)
                weights[i] = Math.Max(0.0, sigmoidAt[i - 1] - sigmoidAt[i]);

            // Normalize.
            double sum = weights.Sum();
            // With ascending boundaries the weights telescope: (1-S0)+(S0-S1)+...+S(n-1) = 1.
            // Normalizing changes the result only when an out-of-order pair clamps a middle weight
            // to zero.
            if (sum > 0.0)
            {
                for (int i = 0; i < numCuts; i++)
                    weights[i] /= sum;
            }

            return weights;
        }

        /// <summary>
        /// A compound with an NBP and a molar flow; used as input to Split.
        /// </summary>
        public sealed class CompoundInput
        {
            public string Name;
            /// <summary>
            /// Kelvin. Values that are NaN, infinite or not positive send the whole flow to outlet
            /// 0.
            /// </summary>
            public double NBP; // K
            public double MolarFlow; // kmol/h
        }
    }
}
