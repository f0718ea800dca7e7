// Stand-in for the host simulator: the Gibbs reactor on a mineral/aqueous database, with the database,
// the phases it considers and the conversion of each compound (0-1).
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public class Reactor_ReaktoroGibbs : Reactor
    {
        protected override ObjectType HostObjectType => ObjectType.RCT_GibbsReaktoro;
        protected override int OutletCount => 1;

        public string DatabaseName { get; set; } = "";
        public bool AqueousPhase { get; set; } = true;
        public bool GaseousPhase { get; set; } = true;
        public bool LiquidPhase { get; set; }
        public bool MineralPhase { get; set; }
        public Dictionary<string, double> CompoundConversions { get; set; } = new Dictionary<string, double>();
    }
}
