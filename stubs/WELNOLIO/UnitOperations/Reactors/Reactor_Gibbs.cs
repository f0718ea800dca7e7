// Stand-in for the host simulator: the Gibbs reactor, with its solver settings, the Gibbs energies
// before and after (kJ/mol) and the element balance error.
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public class Reactor_Gibbs : Reactor
    {
        protected override ObjectType HostObjectType => ObjectType.RCT_Gibbs;

        public bool AlternateSolvingMethod { get; set; }
        public string ReactivePhaseBehavior { get; set; } = "Vapor";
        public double InitialGibbsEnergy { get; set; }
        public double FinalGibbsEnergy { get; set; }
        public double ElementBalance { get; set; }
    }
}
