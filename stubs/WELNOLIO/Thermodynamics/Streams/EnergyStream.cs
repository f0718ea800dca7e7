// Stand-in for the host simulator: an energy stream (heat or work flow, kW).
using System;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.UnitOperations;

namespace WELNOLIO.Thermodynamics.Streams
{
    [Serializable]
    public class EnergyStream : BaseClass
    {
        /// <summary>kW</summary>
        public double? EnergyFlow { get; set; }

        public EnergyStream() { ObjectClass = SimulationObjectClass.Streams; }

        public EnergyStream(string name, string description) : this() { ComponentName = name; ComponentDescription = description; }

        public override string GetDisplayName() => "Energy Stream";

        public override void Calculate(object args = null) { Calculated = EnergyFlow.HasValue; }

        public override string[] GetProperties(PropertyType proptype) => new[] { "Energy Flow" };

        /// <summary>"PROP_ES_0" is the host's code for the energy flow.</summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su = null) =>
            (prop == "Energy Flow" || prop == "PROP_ES_0") && EnergyFlow.HasValue ? SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(GetPropertyUnit(prop, su), EnergyFlow.Value) : (object)null;

        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su = null) =>
            prop == "Energy Flow" || prop == "PROP_ES_0" ? (su as SharedClasses.SystemsOfUnits.Units ?? new SharedClasses.SystemsOfUnits.SI()).heatflow : "";

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su = null)
        {
            if (prop != "Energy Flow") return false;
            EnergyFlow = SharedClasses.SystemsOfUnits.Converter.ConvertToSI(GetPropertyUnit(prop, su), Convert.ToDouble(propval, System.Globalization.CultureInfo.InvariantCulture));
            return true;
        }
    }
}
