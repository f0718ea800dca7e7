// Stand-in for the host simulator: one phase of a material stream, its compounds and its properties.
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Newtonsoft.Json;

namespace WELNOLIO.Thermodynamics.BaseClasses
{
    [Serializable]
    public class Phase
    {
        public string Name { get; set; } = "";
        /// <summary>Keyed by compound name, in any case ("Carbon monoxide" and "Carbon Monoxide" alike).</summary>
        public Dictionary<string, WELNOLIO.Interfaces.ICompound> Compounds { get; set; } = new Dictionary<string, WELNOLIO.Interfaces.ICompound>(StringComparer.OrdinalIgnoreCase);
        public PhaseProperties Properties { get; set; } = new PhaseProperties();

        public Phase() { }

        public Phase(string name) { Name = name; }
    }

    [Serializable]
    public class Compound : WELNOLIO.Interfaces.ICompound
    {
        public string Name { get; set; } = "";
        public double? MoleFraction { get; set; } = 0;
        public double? MassFraction { get; set; } = 0;
        /// <summary>mol/s</summary>
        public double? MolarFlow { get; set; } = 0;
        /// <summary>kg/s</summary>
        public double? MassFlow { get; set; } = 0;

        [XmlIgnore, JsonIgnore]
        public ConstantProperties ConstantProperties { get; set; }
        WELNOLIO.Interfaces.ICompoundConstantProperties WELNOLIO.Interfaces.ICompound.ConstantProperties => ConstantProperties;
        public double? ActivityCoeff { get; set; }
        public double? FugacityCoeff { get; set; }
        public double? PartialVolume { get; set; }
        public double? PartialPressure { get; set; }
        /// <summary>m3/s</summary>
        public double? VolumetricFlow { get; set; }

        public Compound() { }

        public Compound(string name, ConstantProperties cp) { Name = name; ConstantProperties = cp; }
    }

    /// <summary>Phase properties, in SI as the host keeps them (K, Pa, kg/s, mol/s, m3/s, kg/m3,
    /// kJ/kg, kJ/(kg K), Pa s, W/(m K)); null where not computed.</summary>
    [Serializable]
    public class PhaseProperties
    {
        public double? temperature, pressure, molarfraction, massfraction, molarflow, massflow, volumetric_flow;
        public double? density, molecularWeight, enthalpy, entropy, molar_enthalpy, molar_entropy, enthalpyF, entropyF;
        public double? heatCapacityCp, heatCapacityCv, idealGasHeatCapacityRatio, viscosity, kinematic_viscosity, thermalConductivity, compressibilityFactor;
        /// <summary>Electrolyte properties: N/m, kJ/kg, kJ/(kg K), K, mol/kg.</summary>
        public double? surfaceTension, excessEnthalpy, excessEntropy, molar_enthalpyF, molar_entropyF;
        public double? osmoticCoefficient, freezingPoint, freezingPointDepression, pH, ionicStrength;

        public void Clear()
        {
            foreach (var f in GetType().GetFields()) f.SetValue(this, null);
        }
    }
}
