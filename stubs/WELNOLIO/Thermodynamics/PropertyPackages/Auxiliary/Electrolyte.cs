// Stand-in for the host simulator: the electrolyte helpers of ElectrolyteBasePropertyPackage (m_elec).
// Ideal-solution estimates on molalities (mol/kg of water); enthalpies kJ/kg, Cp kJ/(kg K).
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
{
    public class Electrolyte
    {
        private static int Water(List<ICompoundConstantProperties> cprops) => cprops.FindIndex(c => c.Name == "Water");

        private static double MolarMass(Array Vx, List<ICompoundConstantProperties> cprops)
        {
            double mw = 0;
            for (int i = 0; i < Vx.Length; i++) mw += (double)Vx.GetValue(i) * cprops[i].Molar_Weight;
            return mw;
        }

        /// <summary>Solute molality: moles of every non-water compound per kg of water.</summary>
        private static double Molality(Array Vx, List<ICompoundConstantProperties> cprops)
        {
            int w = Water(cprops);
            if (w < 0) return 0;
            double xw = (double)Vx.GetValue(w), s = 0;
            for (int i = 0; i < Vx.Length; i++) if (i != w) s += (double)Vx.GetValue(i);
            return xw > 0 ? s / (xw * 0.018015) : 0;
        }

        /// <summary>Liquid Cp: water's 4.18 kJ/(kg K) for the water mass, 2.0 kJ/(kg K) for the solutes' mass.</summary>
        public double HeatCapacityCp(double T, Array Vx, List<ICompoundConstantProperties> cprops)
        {
            double mw = MolarMass(Vx, cprops), cp = 0;
            for (int i = 0; i < Vx.Length; i++)
            {
                double massFrac = (double)Vx.GetValue(i) * cprops[i].Molar_Weight / mw;
                cp += massFrac * (cprops[i].Name == "Water" ? 4.18 : 2.0);
            }
            return cp;
        }

        /// <summary>The electrolyte term of the liquid enthalpy, kJ/kg: what the packages take off the ideal
        /// gas less the heat of vaporisation (the mixing heat of the ions). An ideal solution has none.</summary>
        public double LiquidEnthalpy(double T, Array Vx, List<ICompoundConstantProperties> cprops, double[] activcoeff, double[] dactivcoeffdT) => 0.0;

        /// <summary>The solid's own term beyond the heat of fusion, kJ/kg: none in an ideal solution.</summary>
        public double SolidEnthalpy(double T, Array Vx, List<ICompoundConstantProperties> cprops) => 0.0;

        /// <summary>Osmotic coefficient of an ideal solution: 1.</summary>
        public double OsmoticCoeff(Array Vx, double[] activcoeff, List<ICompoundConstantProperties> cprops) => 1.0;

        /// <summary>{ freezing point (K), depression (K) } from the cryoscopic constant of water (1.86 K kg/mol).</summary>
        public double[] FreezingPointDepression(Array Vx, double[] activcoeff, List<ICompoundConstantProperties> cprops)
        {
            double dT = 1.86 * Molality(Vx, cprops);
            return new[] { 273.15 - dT, dT };
        }

        /// <summary>pH from the H+ (or H3O+) molality, 7 where there is none.</summary>
        public double pH(Array Vx, double T, double[] activcoeff, List<ICompoundConstantProperties> cprops)
        {
            int w = Water(cprops);
            for (int i = 0; i < Vx.Length; i++)
                if (w >= 0 && (cprops[i].Formula == "H+" || cprops[i].Formula == "H3O+"))
                {
                    double m = (double)Vx.GetValue(i) / ((double)Vx.GetValue(w) * 0.018015) * activcoeff[i];
                    if (m > 0) return -Math.Log10(m);
                }
            return 7.0;
        }
    }
}
