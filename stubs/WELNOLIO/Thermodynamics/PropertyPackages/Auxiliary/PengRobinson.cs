// Stand-in for the host simulator: the Peng-Robinson model's binary interaction parameters (kij per pair),
// zero until set (the stand-in's PR package computes as the ideal one), and the partial molar volumes 020 calls.
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
{
    [Serializable]
    public class PengRobinson
    {
        public Dictionary<string, Dictionary<string, PR_IPData>> InteractionParameters { get; set; } = CompoundTable.Pairs(() => new PR_IPData());

        /// <summary>Partial molar volumes (m3/mol) of the compounds in the liquid ("L") or vapour root, by
        /// differentiating the mixture volume n v(n) in the mole numbers (step delta).</summary>
        public double[] CalcPartialVolume(double T, double P, double[] Vx, double[,] Kij, double[] Tc, double[] Pc, double[] w, double[] Tb, string phase, double delta)
        {
            Func<double[], double> nV = n =>
            {
                double nt = n.Sum(), am = 0, bm = 0;
                var a = Tc.Select((tc, i) =>
                {
                    double m = 0.37464 + 1.54226 * w[i] - 0.26992 * w[i] * w[i];
                    double al = 1 + m * (1 - Math.Sqrt(T / tc));
                    return 0.45724 * Math.Pow(PropertyPackage.R * tc, 2) / Pc[i] * al * al;
                }).ToArray();
                for (int i = 0; i < n.Length; i++)
                {
                    bm += n[i] / nt * 0.0778 * PropertyPackage.R * Tc[i] / Pc[i];
                    for (int j = 0; j < n.Length; j++) am += n[i] * n[j] / (nt * nt) * Math.Sqrt(a[i] * a[j]) * (1 - Kij[i, j]);
                }
                double A = am * P / Math.Pow(PropertyPackage.R * T, 2), B = bm * P / (PropertyPackage.R * T);
                // Z from Z^3 - (1-B)Z^2 + (A-3B^2-2B)Z - (AB-B^2-B^3) = 0 by Newton from the liquid or vapour side.
                double Z = phase == "L" ? B * 1.01 : 1.0;
                for (int it = 0; it < 100; it++)
                {
                    double f = ((Z - (1 - B)) * Z + (A - 3 * B * B - 2 * B)) * Z - (A * B - B * B - B * B * B);
                    double d = (3 * Z - 2 * (1 - B)) * Z + (A - 3 * B * B - 2 * B);
                    Z -= f / d;
                }
                return nt * Z * PropertyPackage.R * T / P;
            };
            return Vx.Select((x, i) =>
            {
                var n = (double[])Vx.Clone();
                n[i] += delta;
                return (nV(n) - nV(Vx)) / delta;
            }).ToArray();
        }
    }

    [Serializable]
    public class PR_IPData
    {
        public double kij;
    }
}
