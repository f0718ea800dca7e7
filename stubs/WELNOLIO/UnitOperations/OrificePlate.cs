// Stand-in for the host simulator: the orifice plate, with the member plug-ins read (m).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class OrificePlate : UnitOpBaseClass
    {
        public double OrificeDiameter { get; set; }
    }
}
