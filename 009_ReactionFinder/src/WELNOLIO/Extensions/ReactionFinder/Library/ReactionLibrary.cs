/*
 * Lists equilibrium reactions that ReactionSuggester checks after the kinetic templates. It
 * matches the compound names case-insensitively against the flowsheet and balances them from their
 * formulas. The Fill delegate then marks each one as an equilibrium in the given phase.
 */
using System.Collections.Generic;
using WELNOLIO.Extensions.ReactionFinder.KnowledgeBase;
using WELNOLIO.Extensions.ReactionFinder.Logic;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.ReactionFinder.Library
{
    /// <summary>
    /// Built-in equilibrium reactions of common processes; K comes from the Gibbs energies of
    /// formation of the compounds.
    /// </summary>
    public static class ReactionLibrary
    {
        /// <summary>
        /// Reactants come first, and the first reactant is the base reactant. Each entry is added
        /// only when all of its compounds are present.
        /// </summary>
        public static readonly List<ReactionTemplate> Entries = new List<ReactionTemplate>
        {
            Entry("Water-gas shift", ReactionPhase.Vapor, new[] { "Carbon monoxide", "Water" }, new[] { "Carbon dioxide", "Hydrogen" }),
            Entry("Steam methane reforming", ReactionPhase.Vapor, new[] { "Methane", "Water" }, new[] { "Carbon monoxide", "Hydrogen" }),
            Entry("Methanol synthesis", ReactionPhase.Vapor, new[] { "Carbon monoxide", "Hydrogen" }, new[] { "Methanol" }),
            Entry("Ammonia synthesis", ReactionPhase.Vapor, new[] { "Nitrogen", "Hydrogen" }, new[] { "Ammonia" }),
            Entry("Ethylene hydration", ReactionPhase.Vapor, new[] { "Ethylene", "Water" }, new[] { "Ethanol" }),
            Entry("Ethyl acetate esterification", ReactionPhase.Liquid, new[] { "Acetic acid", "Ethanol" }, new[] { "Ethyl acetate", "Water" }),
        };

        private static ReactionTemplate Entry(string name, ReactionPhase phase, string[] reactants, string[] products)
        {
            return new ReactionTemplate
            {
                Name = name, Category = SuggestionCategory.Library, Reactants = reactants, Products = products,
                Fill = r =>
                {
                    r.ReactionType = ReactionType.Equilibrium; r.ReactionPhase = phase;
                    // K comes from Gibbs energies of formation, so no rate or K data is filled in
                    // and the coefficients come only from the balance.
                    r.KExprType = KOpt.Gibbs;
                }
            };
        }
    }
}
