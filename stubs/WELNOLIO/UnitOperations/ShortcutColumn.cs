// Stand-in for the host simulator: the shortcut distillation column, with the members plug-ins read
// (diameter and height m, condenser and reboiler duties kW).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class ShortcutColumn : UnitOpBaseClass
    {
        public double EstimatedDiameter { get; set; } = double.NaN;
        public double EstimatedHeight { get; set; } = double.NaN;
        public double m_Qc { get; set; }
        public double m_Qb { get; set; }
    }
}
