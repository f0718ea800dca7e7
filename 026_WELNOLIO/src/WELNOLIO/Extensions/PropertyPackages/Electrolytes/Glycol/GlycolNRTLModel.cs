using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;
using System;
using Eto;
using Eto.Forms;
using sd = System.Drawing;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Glycol
{
    /// <summary>
    /// Non-Random-Two-Liquid (NRTL) activity coefficient model for glycol-water-gas systems.
    ///
    /// Equations (Renon &amp; Prausnitz 1968):
    ///
    ///   G_ij  = exp(-alpha_ij * tau_ij)
    ///
    ///   ln(gamma_i) = Sum_j(x_j * tau_ji * G_ji) / Sum_k(x_k * G_ki)
    ///               + Sum_j [x_j * G_ij / Sum_k(x_k * G_kj)]
    ///                 * (tau_ij - Sum_m(x_m * tau_mj * G_mj) / Sum_k(x_k * G_kj))
    ///
    /// This implementation computes the activity coefficient only.
    /// </summary>
    public class GlycolNRTLModel : IActivityCoefficientBase
    {
        /// <summary>
        /// CAS numbers of the components (index corresponds to Vx array index).
        /// Used when no CAS numbers are passed in otherargs.
        /// </summary>
        public string[] CASNumbers { get; set; }

        /// <summary>
        /// If otherargs is a string[], it is used as CAS numbers indexed like Vx; otherwise
        /// CASNumbers is used. It must hold at least Vx.Length entries, and every Vx element must
        /// be a boxed double or the cast throws.
        /// </summary>
        public Array CalcActivityCoefficients(double T, Array Vx, object otherargs)
        {
            var cas = otherargs as string[] ?? CASNumbers;
            int n = Vx.Length;
            var x = new double[n];
            for (int i = 0; i < n; i++) x[i] = (double)Vx.GetValue(i);

            var lnGamma = CalcLnGamma(x, cas, T);
            var gamma = new double[n];
            for (int i = 0; i < n; i++) gamma[i] = Math.Exp(lnGamma[i]);
            return gamma;
        }

        /// <summary>
        /// Excess enthalpy from NRTL via finite difference on gamma:
        /// HE = -RT^2 * Sum_i x_i * d(ln(gamma_i))/dT
        /// </summary>
        public double CalcExcessEnthalpy(double T, Array Vx, object otherargs)
        {
            var cas = otherargs as string[] ?? CASNumbers;
            int n = Vx.Length;
            var x = new double[n];
            for (int i = 0; i < n; i++) x[i] = (double)Vx.GetValue(i);

            const double R = 8.314;
            // This is a forward difference over 0.01 K, so γ must be defined at T + 0.01.
            double h = 0.01;
            var lnGamma0 = CalcLnGamma(x, cas, T);
            var lnGamma1 = CalcLnGamma(x, cas, T + h);
            double he = 0.0;
            for (int i = 0; i < n; i++)
            {
                double dlnGdT = (lnGamma1[i] - lnGamma0[i]) / h;
                he += -R * T * T * x[i] * dlnGdT;
            }
            return he;
        }

        /// <summary>
        /// Excess heat capacity from NRTL via numerical differentiation.
        /// </summary>
        public double CalcExcessHeatCapacity(double T, Array Vx, object otherargs)
        {
            // This differences a difference: four CalcLnGamma evaluations, spanning T to T + 0.02
            // K.
            double h = 0.01;
            double h0 = CalcExcessEnthalpy(T, Vx, otherargs);
            double h1 = CalcExcessEnthalpy(T + h, Vx, otherargs);
            return (h1 - h0) / h;
        }

        /// <summary>
        /// Compute ln(gamma_i) for each component using the NRTL form.
        /// Uses GlycolBIPDatabase for tau_ij and alpha_ij parameters.
        /// </summary>
        public static double[] CalcLnGamma(double[] x, string[] cas, double T)
        {
            int n = x.Length;
            // One component returns {0}, giving γ = 1. An empty x returns an empty array.
            if (n == 1) return new double[1]; // single component: gamma = 1

            // Compute G_ij and tau_ij matrices
            var Tau = new double[n, n];   // tau_ij = A_ij + B_ij / T
            var G   = new double[n, n];   // G_ij = exp(-alpha_ij * tau_ij)

            for (int i = 0; i < n; i++)
            {
                for (int j = 0; j < n; j++)
                {
                    if (i == j)
                    {
                        Tau[i, j] = 0.0;
                        G[i, j] = 1.0;
                        continue;
                    }
                    // Only Tau_ij is taken here; Tau_ji is filled when the loop reaches (j, i).
                    // Pairs missing from the database get tau = 0 and G = 1.
                    var (tauRaw, _, alpha) = GlycolBIPDatabase.GetParameters(cas[i], cas[j], T);
                    // GetParameters returns (Tau_ij, Tau_ji, Alpha) with swapping applied.
                    Tau[i, j] = tauRaw;
                    G[i, j] = Math.Exp(-alpha * Tau[i, j]);
                }
            }

            var lnGamma = new double[n];
            for (int i = 0; i < n; i++)
            {
                // first term: Sum_j x_j * tau_ji * G_ji / Sum_j x_j * G_ji
                double sumTauGx = 0, sumGx = 0;
                for (int j = 0; j < n; j++)
                {
                    // The indices are transposed on purpose, [j, i], giving tau_ji·G_ji.
                    sumTauGx += Tau[j, i] * G[j, i] * x[j];
                    sumGx    += G[j, i] * x[j];
                }
                // G is always positive, so sumGx is zero only when the weighting compositions are all
                // zero. The guard then yields 0 instead of NaN.
                double first = sumGx > 0 ? sumTauGx / sumGx : 0.0;

                // second term
                double second = 0.0;
                for (int j = 0; j < n; j++)
                {
                    double denom = 0, innerTau = 0;
                    for (int k = 0; k < n; k++)
                    {
                        denom    += G[k, j] * x[k];
                        innerTau += x[k] * Tau[k, j] * G[k, j];
                    }
                    if (denom > 0)
                        second += x[j] * G[i, j] / denom * (Tau[i, j] - innerTau / denom);
                }

                lnGamma[i] = first + second;
            }
            return lnGamma;
        }
    }
}
