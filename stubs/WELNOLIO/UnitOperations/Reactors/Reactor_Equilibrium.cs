// Stand-in for the host simulator: the equilibrium reactor, with the Gibbs energies before and after
// (kJ/mol) and the extent of each reaction (mol/s) by reaction ID.
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public class Reactor_Equilibrium : Reactor
    {
        protected override ObjectType HostObjectType => ObjectType.RCT_Equilibrium;

        public double InitialGibbsEnergy { get; set; }
        public double FinalGibbsEnergy { get; set; }
        public Dictionary<string, double> ReactionExtents { get; set; } = new Dictionary<string, double>();
    }
}
