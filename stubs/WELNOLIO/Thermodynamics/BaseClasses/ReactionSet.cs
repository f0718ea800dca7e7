// Stand-in for the host simulator: a reaction set and its entries (a reaction ID, a rank, active or not).
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Thermodynamics.BaseClasses
{
    public class ReactionSetBase : IReactionSetBase
    {
        public string ReactionID { get; set; }
        public int Rank { get; set; }
        public bool IsActive { get; set; }
        public ReactionSetBase(string id, int rank, bool isActive) { ReactionID = id; Rank = rank; IsActive = isActive; }
    }

    public class ReactionSet : IReactionSet
    {
        public string ID { get; set; } = Guid.NewGuid().ToString();
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public Dictionary<string, IReactionSetBase> Reactions { get; } = new Dictionary<string, IReactionSetBase>();
    }
}
