/*
 * Static calculations for an ion-exchange bed that work on parallel arrays indexed by ion, so
 * entries of c_feed, K and y_feed at the same index describe the same ion. ComputeEquilibrium
 * finds a single-contact resin composition and effluent from a volume mass balance. ComputeKremser
 * gives the amount left after N stages from the Kremser fraction. BedVolumesToBreakthrough
 * estimates run length from capacity over feed load. Zero volumes are floored at 1e-15 and zero
 * totals get fallback values, so no division by zero occurs.
 */
using System;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    public static class IonExchangeModel
    {
        public static void ComputeEquilibrium(double[] c_feed, double[] K,
            double resinCapacity_meqL, double bedVolume_L, double liquidVolume_L,
            out double[] x_resin, out double[] c_effluent)
        {
            int Nions = c_feed.Length;
            x_resin = new double[Nions];
            c_effluent = new double[Nions];

            // With no ions both out arrays stay empty and nothing else runs.
            if (Nions == 0) return;

            double CT_feed = 0;
            for (int i = 0; i < Nions; i++) CT_feed += c_feed[i];
            // A zero or negative total leaves nothing to weight by, so the resin is split evenly
            // and the feed passes through unchanged.
            if (CT_feed <= 0)
            {
                for (int i = 0; i < Nions; i++)
                {
                    x_resin[i] = 1d / Nions;
                    c_effluent[i] = c_feed[i];
                }
                return;
            }

            double[] y_feed = new double[Nions];
            for (int i = 0; i < Nions; i++)
                y_feed[i] = c_feed[i] / CT_feed;

            // The resin equivalent fraction of ion i is K_i*y_i divided by the sum of K_j*y_j. For
            // y = [0.5, 0.5] and K = [2, 1] the sum is 1.5 and x = [0.667, 0.333].
            double denom = 0;
            for (int i = 0; i < Nions; i++) denom += K[i] * y_feed[i];
            if (denom <= 0) denom = 1;

            for (int i = 0; i < Nions; i++)
                x_resin[i] = K[i] * y_feed[i] / denom;

            double V_liq = Math.Max(liquidVolume_L, 1e-15);
            double V_bed = Math.Max(bedVolume_L, 1e-15);

            for (int i = 0; i < Nions; i++)
            {
                double loading = x_resin[i] * resinCapacity_meqL;
                // The effluent is the feed minus what the bed holds, per litre of liquid. A
                // loading of 1.2 with V_bed 1 and V_liq 10 on a feed of 2 gives (20 - 1.2)/10 =
                // 1.88. The clamp then keeps it between zero and the feed.
                double ceff = (V_liq * c_feed[i] - V_bed * loading) / V_liq;
                c_effluent[i] = Math.Max(0, Math.Min(c_feed[i], ceff));
            }
        }

        /// <summary>
        /// Returns the amount left per ion, in c_feed units, from the fraction taken up by N stages.
        /// For example, K*A = 2 with N = 1 gives (4-2)/(4-1) = 0.667 taken up and 0.333 left.
        /// </summary>
        public static double[] ComputeKremser(double[] c_feed, double[] K,
            int N_stages, double resinCapacity_meqL, double bedVolume_L,
            double liquidVolume_L, out double[] x_resin)
        {
            int Nions = c_feed.Length;
            double[] remaining = new double[Nions];
            x_resin = new double[Nions];

            if (Nions == 0) return remaining;

            int N = Math.Max(1, N_stages);
            double V_liq = Math.Max(liquidVolume_L, 1e-15);
            double V_res = Math.Max(bedVolume_L, 1e-15);
            double A = V_res / V_liq;

            for (int i = 0; i < Nions; i++)
            {
                double K_A = K[i] * A;
                double frac_taken;

                // At K*A = 1 the general formula becomes 0/0, so its limit N/(N+1) is used
                // instead. The tolerance catches values that equal one only up to rounding.
                if (Math.Abs(K_A - 1d) < 1e-9)
                {
                    frac_taken = (double)N / (N + 1);
                }
                else
                {
                    double KAN1 = Math.Pow(K_A, N + 1);
                    frac_taken = (KAN1 - K_A) / (KAN1 - 1);
                }

                frac_taken = Math.Max(0, Math.Min(1, frac_taken));
                remaining[i] = c_feed[i] * (1 - frac_taken);
            }

            // The resin fractions use the same K-weighted split as ComputeEquilibrium and do not
            // depend on the stage count.
            double CT = 0;
            for (int i = 0; i < Nions; i++) CT += c_feed[i];

            if (CT > 0)
            {
                double sumK = 0;
                for (int i = 0; i < Nions; i++)
                    sumK += K[i] * (c_feed[i] / CT);
                if (sumK <= 0) sumK = 1;

                for (int i = 0; i < Nions; i++)
                    x_resin[i] = K[i] * (c_feed[i] / CT) / sumK;
            }
            else
            {
                for (int i = 0; i < Nions; i++)
                    x_resin[i] = 1d / Nions;
            }

            return remaining;
        }

        public static double BedVolumesToBreakthrough(double resinCapacity_meqL,
            double bedVolume_L, double CT_feed_meqL, double[] K, double[] y_feed)
        {
            if (CT_feed_meqL <= 0) return double.PositiveInfinity;

            double sumK = 0;
            // y_feed must have at least as many entries as K.
            for (int i = 0; i < K.Length; i++) sumK += y_feed[i] * K[i];
            if (sumK <= 0) sumK = 1;

            // Capacity over feed load, scaled by the feed-weighted selectivity sum: capacity 1800,
            // feed 10 and a sum of 1.2 give 216 bed volumes. Results below one are raised to one.
            double bvb = (resinCapacity_meqL / CT_feed_meqL) * sumK;
            return Math.Max(1, bvb);
        }
    }
}
