// Stand-in for the host simulator: the continuous stirred-tank reactor, with the members plug-ins read
// after the host calculated it: sizes (m3, m), catalyst (kg/m3), isothermal temperature (K), impeller
// (m, rpm), residence times (s), reaction extents (mol/s) and heats (kW) by reaction.
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public class Reactor_CSTR : Reactor
    {
        protected override ObjectType HostObjectType => ObjectType.RCT_CSTR;

        public double Volume { get; set; }
        public double Diameter { get; set; }
        public double Headspace { get; set; }
        public double CatalystAmount { get; set; }
        public double IsothermalTemperature { get; set; } = 298.15;
        public double ImpellerDiameter { get; set; }
        public double ImpellerSpeed { get; set; }
        public ImpellerType Impeller { get; set; } = ImpellerType.FlatBladeTurbine;
        public double ResidenceTimeL { get; set; }
        public double ResidenceTimeV { get; set; }
        public Dictionary<string, double> RxiT { get; set; } = new Dictionary<string, double>();
        public Dictionary<string, double> DHRi { get; set; } = new Dictionary<string, double>();
    }
}
