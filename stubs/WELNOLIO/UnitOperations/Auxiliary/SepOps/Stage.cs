// Stand-in for the host simulator: one stage of a column: temperature (K), pressure (Pa), liquid and
// vapour leaving it (mol/s).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations.Auxiliary.SepOps
{
    [Serializable]
    public class Stage
    {
        public double T { get; set; }
        public double P { get; set; }
        public double? Lout { get; set; }
        public double? Vout { get; set; }
    }
}
