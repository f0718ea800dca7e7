// Stand-in for the host simulator: the conversion reactor, with the conversion of each reaction (0-1)
// by reaction ID.
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public class Reactor_Conversion : Reactor
    {
        protected override ObjectType HostObjectType => ObjectType.RCT_Conversion;

        public Dictionary<string, double> Conversions { get; set; } = new Dictionary<string, double>();
    }
}
