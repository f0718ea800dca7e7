// Stand-in for the host simulator: the two-stream heat exchanger, with the members plug-ins read (kW, m2).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class HeatExchanger : UnitOpBaseClass
    {
        public double? Q { get; set; }
        public double? Area { get; set; }
    }
}
