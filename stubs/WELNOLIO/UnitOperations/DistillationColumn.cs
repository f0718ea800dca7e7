// Stand-in for the host simulator: the distillation column, with the members plug-ins read after the host
// calculated it besides the column's own (reflux ratio, distillate molar flow mol/s).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class DistillationColumn : Column
    {
        public double RefluxRatio { get; set; }
        public double DistillateFlowRate { get; set; }
    }
}
