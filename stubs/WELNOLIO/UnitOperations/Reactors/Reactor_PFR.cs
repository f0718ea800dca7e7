// Stand-in for the host simulator: the plug-flow reactor, with the member plug-ins read (m3).
using System;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public class Reactor_PFR : UnitOpBaseClass
    {
        public double Volume { get; set; }
    }
}
