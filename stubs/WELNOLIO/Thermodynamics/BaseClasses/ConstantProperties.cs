// Stand-in for the host simulator: constant data of one compound, read from the compound table
// (Thermodynamics/Data/compounds.csv) by CompoundTable.
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Thermodynamics.BaseClasses
{
    [Serializable]
    public class ConstantProperties : ICompoundConstantProperties
    {
        public string Name { get; set; } = "";
        public string CAS_Number { get; set; } = "";
        public string Formula { get; set; } = "";
        /// <summary>g/mol</summary>
        public double Molar_Weight { get; set; }
        public double Critical_Temperature { get; set; }
        /// <summary>Pa</summary>
        public double Critical_Pressure { get; set; }
        public double Acentric_Factor { get; set; }
        public double Normal_Boiling_Point { get; set; }
        /// <summary>1 for a pseudocomponent (petroleum fraction), else 0.</summary>
        public int IsPF { get; set; }
        /// <summary>Ideal-gas Cp = A + B T + C T² + D T³, J/(mol K).</summary>
        public double[] IG_Cp_Coefficients { get; set; } = new double[4];
        /// <summary>Ideal-gas formation enthalpy and Gibbs energy at 298.15 K, kJ/mol.</summary>
        public double IG_Enthalpy_of_Formation_25C { get; set; }
        public double IG_Gibbs_Energy_of_Formation_25C { get; set; }
        /// <summary>kg/m3 at Liquid_Density_Temperature (298.15 K, or Tb when lower).</summary>
        public double Liquid_Density { get; set; }
        public double Liquid_Density_Temperature => Math.Min(298.15, Normal_Boiling_Point);
        /// <summary>ln(mu / Pa.s) = A + B / T.</summary>
        public double Liquid_Viscosity_A { get; set; }
        public double Liquid_Viscosity_B { get; set; }
        public int Charge { get; set; }
        public bool IsHydratedSalt { get; set; }
        /// <summary>Melting point, K, and heat of fusion there, kJ/mol (0 where not in the table).</summary>
        public double TemperatureOfFusion { get; set; }
        public double EnthalpyOfFusionAtTf { get; set; }
        public bool IsIon { get; set; }
        public bool IsSalt { get; set; }
        /// <summary>Element symbol → atoms per molecule (a Dictionary&lt;string, int&gt;).</summary>
        public System.Collections.IDictionary Elements { get; set; } = new Dictionary<string, int>();
    }
}
