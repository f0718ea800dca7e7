// Stand-in for the host simulator: ideal-mixture property helpers and PROPS (pure-compound correlations).
// Enthalpies kJ/kg, entropies and heat capacities kJ/(kg K); st is "L" or "V".
using System;

namespace WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
{
    public class PROPS
    {
        /// <summary>Lee-Kesler vapour pressure, Pa.</summary>
        public static double Pvp_leekesler(double T, double Tc, double Pc, double w)
        {
            double Tr = T / Tc;
            double f0 = 5.92714 - 6.09648 / Tr - 1.28862 * Math.Log(Tr) + 0.169347 * Math.Pow(Tr, 6);
            double f1 = 15.2518 - 15.6875 / Tr - 13.4721 * Math.Log(Tr) + 0.43577 * Math.Pow(Tr, 6);
            return Pc * Math.Exp(f0 + w * f1);
        }
    }

    public class Ideal
    {
        /// <summary>{ 0, Cp, Cv } of the ideal mixture from the compounds' ideal-gas Cp (kJ/(kg K)) and
        /// molar masses; Cv = Cp − R/M for the vapour.</summary>
        public object CpCv(string st, double T, double P, Array Vx, double[,] Kij, Array Vw, double[] Tc, double[] Pc,
                           double[] Cp, double[] MM, double[] W, double[] ZRa)
        {
            double cp = 0, mw = 0;
            for (int i = 0; i < Vx.Length; i++) { cp += (double)Vw.GetValue(i) * Cp[i]; mw += (double)Vx.GetValue(i) * MM[i]; }
            double cv = st == "V" ? cp - 8.314462618 / mw : cp;
            return new object[] { 0.0, cp, cv };
        }

        /// <summary>Enthalpy of the ideal mixture: the ideal-gas value, less the heat of vaporisation
        /// (mole-fraction weighted, kJ/kg of each compound) for a liquid.</summary>
        public double H_RA_MIX(string st, double T, double P, Array Vx, double[,] Kij, double[] Tc, double[] Pc,
                               double[] W, double[] MM, double Hid, double[] Hvap) =>
            st == "V" ? Hid : Hid - Weighted(Vx, MM, Hvap);

        /// <summary>Entropy of the ideal mixture, liquid less ΔHvap/T.</summary>
        public double S_RA_MIX(string st, double T, double P, Array Vx, double[,] Kij, double[] Tc, double[] Pc,
                               double[] W, double[] MM, double Sid, double[] Hvap) =>
            st == "V" ? Sid : Sid - Weighted(Vx, MM, Hvap) / T;

        private static double Weighted(Array Vx, double[] MM, double[] perMass)
        {
            double num = 0, mw = 0;
            for (int i = 0; i < Vx.Length; i++) { double x = (double)Vx.GetValue(i); num += x * MM[i] * perMass[i]; mw += x * MM[i]; }
            return mw > 0 ? num / mw : 0;
        }
    }
}
