// Stand-in for the host simulator: the expander, with the member plug-ins read (power, kW).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Expander : UnitOpBaseClass
    {
        public double DeltaQ { get; set; }
    }
}
