// Stand-in for the host simulator: the rigorous column, with the members plug-ins read (duties, kW).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Column : UnitOpBaseClass
    {
        public double CondenserDuty { get; set; }
        public double ReboilerDuty { get; set; }
    }
}
