// Stand-in for the host simulator: the valve, with the members plug-ins write and read: its flow
// coefficient (Kv, m3/h at 1 bar), the liquid pressure recovery factor FL and the pressure differential
// ratio xT, the calculation mode, the opening (%) with its opening-Kv relationship, and what the host's
// calculation leaves: the Kv in use, outlet pressure and drop (Pa), temperature change (K), enthalpies
// (kJ/kg).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Valve : HostUnitOperation
    {
        public enum CalculationMode { DeltaP, OpeningbyCv }
        public enum FlowCoefficientType { Cv, Kv }
        public enum OpeningKvRelationshipType { Linear, Logarithmic, Exponential }

        protected override ObjectType HostObjectType => ObjectType.Valve;

        public CalculationMode CalcMode { get; set; }
        public FlowCoefficientType FlowCoefficient { get; set; }
        public double Kv { get; set; }
        public double xT { get; set; } = 0.7;
        public double FL { get; set; } = 0.9;
        public double OpeningPct { get; set; } = 50;
        public bool EnableOpeningKvRelationship { get; set; }
        public OpeningKvRelationshipType DefinedOpeningKvRelationShipType { get; set; }
        public double ActualKv { get; set; }
        public double OutletPressure { get; set; }
        public double DeltaP { get; set; }
        public double DeltaT { get; set; }
        public double Hinlet { get; set; }
        public double Houtlet { get; set; }
    }
}
