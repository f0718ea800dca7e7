// Stand-in for the host simulator: the continuous stirred-tank reactor, with the member plug-ins read (m3).
using System;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public class Reactor_CSTR : UnitOpBaseClass
    {
        public double Volume { get; set; }
    }
}
