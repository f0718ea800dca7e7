// Stand-in for the host simulator: the solids filter, with the member plug-ins read (m2).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Filter : UnitOpBaseClass
    {
        public double TotalFilterArea { get; set; }
    }
}
