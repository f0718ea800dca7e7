// Stand-in for the host simulator: one stage of a column: temperature (K), pressure (Pa), liquid and
// vapour leaving it (mol/s, each in a value holder).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations.Auxiliary.SepOps
{
    [Serializable]
    public class Stage
    {
        public double T { get; set; }
        public double P { get; set; }
        public StageFlow Lout { get; set; } = new StageFlow();
        public StageFlow Vout { get; set; } = new StageFlow();
    }

    [Serializable]
    public class StageFlow
    {
        public double Value { get; set; }
    }
}
