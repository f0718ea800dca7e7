// Stand-in for the host simulator: unit systems. Each field holds the unit string of one quantity;
// Converter turns values between these units and SI.
using System;
using WELNOLIO.Interfaces;

namespace WELNOLIO.SharedClasses.SystemsOfUnits
{
    [Serializable]
    public class Units : IUnitsOfMeasure
    {
        public string Name { get; set; } = "SI";
        public string temperature { get; set; } = "K";
        public string pressure { get; set; } = "Pa";
        public string deltaP { get; set; } = "Pa";
        public string deltaT { get; set; } = "K";
        public string massflow { get; set; } = "kg/s";
        public string molarflow { get; set; } = "mol/s";
        public string volumetricFlow { get; set; } = "m3/s";
        public string mass { get; set; } = "kg";
        public string density { get; set; } = "kg/m3";
        public string molecularWeight { get; set; } = "kg/kmol";
        public string molar_conc { get; set; } = "mol/m3";
        public string distance { get; set; } = "m";
        public string diameter { get; set; } = "m";
        public string thickness { get; set; } = "m";
        public string area { get; set; } = "m2";
        public string volume { get; set; } = "m3";
        public string velocity { get; set; } = "m/s";
        public string time { get; set; } = "s";
        public string heatflow { get; set; } = "kW";
        public string enthalpy { get; set; } = "kJ/kg";
        public string entropy { get; set; } = "kJ/[kg.K]";
        public string heatCapacityCp { get; set; } = "kJ/[kg.K]";
        public string molar_enthalpy { get; set; } = "kJ/kmol";
        public string molar_entropy { get; set; } = "kJ/[kmol.K]";
        public string heat_transf_coeff { get; set; } = "W/[m2.K]";
        public string foulingfactor { get; set; } = "K.m2/W";
        public string thermalConductivity { get; set; } = "W/[m.K]";
        public string viscosity { get; set; } = "Pa.s";

        /// <summary>The systems the stand-in offers, by name: "SI", "English", "Metric".</summary>
        public static Units Get(string name)
        {
            switch (name)
            {
                case "SI": return new SI();
                case "English": return new English();
                case "Metric": return new Metric();
                default: throw new ArgumentException("Unknown unit system: " + name);
            }
        }
    }

    [Serializable]
    public class SI : Units { }

    [Serializable]
    public class English : Units
    {
        public English()
        {
            Name = "English";
            temperature = "F"; pressure = "psi"; deltaP = "psi"; deltaT = "F.";
            massflow = "lb/h"; molarflow = "lbmol/h"; volumetricFlow = "ft3/s";
            mass = "lb"; density = "lb/ft3"; molecularWeight = "lb/lbmol"; molar_conc = "lbmol/ft3";
            distance = "ft"; diameter = "in"; thickness = "in"; area = "ft2"; volume = "ft3"; velocity = "ft/s"; time = "h";
            heatflow = "BTU/h"; enthalpy = "BTU/lb"; entropy = "BTU/[lb.R]"; heatCapacityCp = "BTU/[lb.R]";
            molar_enthalpy = "BTU/lbmol"; molar_entropy = "BTU/[lbmol.R]";
            heat_transf_coeff = "BTU/[ft2.h.R]"; foulingfactor = "ft2.h.R/BTU"; thermalConductivity = "BTU/[ft.h.R]";
            viscosity = "cP";
        }
    }

    [Serializable]
    public class Metric : Units
    {
        public Metric()
        {
            Name = "Metric";
            temperature = "C"; pressure = "bar"; deltaP = "bar"; deltaT = "C.";
            massflow = "kg/h"; molarflow = "kmol/h"; volumetricFlow = "m3/h";
            diameter = "mm"; thickness = "mm"; time = "h"; viscosity = "cP";
        }
    }
}
