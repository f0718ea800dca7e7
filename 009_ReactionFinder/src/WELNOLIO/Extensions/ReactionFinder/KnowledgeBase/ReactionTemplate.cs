using System;
using WELNOLIO.Extensions.ReactionFinder.Logic;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Extensions.ReactionFinder.KnowledgeBase
{
    /// <summary>
    /// A known reaction, named by its compounds. It is suggested when all of them are in the
    /// flowsheet; its coefficients come from the element balance of their formulas.
    /// </summary>
    public class ReactionTemplate
    {
        public string Name;
        public SuggestionCategory Category;
        /// <summary>Compound names; the first reactant is the base reactant. R1..Rn and P1..Pm
        /// in rate expressions follow this order.</summary>
        public string[] Reactants, Products;
        /// <summary>Sets the type, phase and rate or equilibrium data of the built reaction.</summary>
        public Action<Reaction> Fill;
    }
}
