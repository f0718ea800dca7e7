// Stand-in for the host simulator: the rigorous column, with the members plug-ins read after the host
// calculated it: duties (kW), stages (top first: K, Pa, mol/s), pressure drop (Pa), condenser type.
using System;
using System.Collections.Generic;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.SepOps;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Column : UnitOpBaseClass
    {
        public double CondenserDuty { get; set; }
        public double ReboilerDuty { get; set; }
        public int NumberOfStages { get; set; }
        public string CondenserType { get; set; } = "Total_Condenser";
        public List<Stage> Stages { get; set; } = new List<Stage>();
        public double ColumnPressureDrop { get; set; }
    }
}
