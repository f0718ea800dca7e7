// Stand-in for the host simulator: the valve, with the members plug-ins read after the host calculated
// it: Kv (m3/h at 1 bar), opening (%), outlet pressure and drop (Pa), temperature change (K), enthalpies
// (kJ/kg).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Valve : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Valve;

        public string CalcMode { get; set; } = "OutletPressure";
        public double Kv { get; set; }
        public double ActualKv { get; set; }
        public double OpeningPct { get; set; } = 100;
        public bool EnableOpeningKvRelationship { get; set; }
        public string DefinedOpeningKvRelationShipType { get; set; } = "Linear";
        public double OutletPressure { get; set; }
        public double DeltaP { get; set; }
        public double DeltaT { get; set; }
        public double Hinlet { get; set; }
        public double Houtlet { get; set; }
    }
}
