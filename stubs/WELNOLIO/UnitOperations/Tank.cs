// Stand-in for the host simulator: the tank, with the member plug-ins read (m3).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Tank : UnitOpBaseClass
    {
        public double Volume { get; set; }
    }
}
