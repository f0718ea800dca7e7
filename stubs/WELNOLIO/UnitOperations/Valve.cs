// Stand-in for the host simulator: the valve, with the members plug-ins write: its flow coefficient
// (Kv, m3/h at 1 bar), the liquid pressure recovery factor FL and the pressure differential ratio xT,
// the calculation mode and the opening (%) with its opening-Kv relationship.
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Valve : UnitOpBaseClass
    {
        public enum CalculationMode { DeltaP, OpeningbyCv }
        public enum FlowCoefficientType { Cv, Kv }
        public enum OpeningKvRelationshipType { Linear, Logarithmic, Exponential }

        public CalculationMode CalcMode { get; set; }
        public FlowCoefficientType FlowCoefficient { get; set; }
        public double Kv { get; set; }
        public double xT { get; set; } = 0.7;
        public double FL { get; set; } = 0.9;
        public double OpeningPct { get; set; } = 50;
        public bool EnableOpeningKvRelationship { get; set; }
        public OpeningKvRelationshipType DefinedOpeningKvRelationShipType { get; set; }
    }
}
