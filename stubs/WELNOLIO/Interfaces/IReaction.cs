// Stand-in for the host simulator: a chemical reaction of the flowsheet (Thermodynamics.BaseClasses.Reaction
// implements it).
using System.Collections.Generic;

namespace WELNOLIO.Interfaces
{
    public interface IReaction
    {
        string ID { get; set; }
        string Name { get; set; }
        Enums.ReactionType ReactionType { get; set; }
        /// <summary>Compound name → its stoichiometric coefficient (products positive).</summary>
        Dictionary<string, IReactionStoichBase> Components { get; }
        /// <summary>The equilibrium constant at T (K).</summary>
        double EvaluateK(double T, IPropertyPackage pp);
    }

    public interface IReactionStoichBase
    {
        string CompName { get; set; }
        double StoichCoeff { get; set; }
    }
}
