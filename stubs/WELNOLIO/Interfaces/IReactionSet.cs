// Stand-in for the host simulator: a reaction set of the flowsheet (Thermodynamics.BaseClasses.ReactionSet
// implements it); its entries name flowsheet reactions by ID.
using System.Collections.Generic;

namespace WELNOLIO.Interfaces
{
    public interface IReactionSet
    {
        string ID { get; set; }
        string Name { get; set; }
        string Description { get; set; }
        /// <summary>Reaction ID → its entry in the set.</summary>
        Dictionary<string, IReactionSetBase> Reactions { get; }
    }

    public interface IReactionSetBase
    {
        string ReactionID { get; set; }
        int Rank { get; set; }
        bool IsActive { get; set; }
    }
}
