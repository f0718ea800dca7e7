using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Extensions.ReactionFinder.KnowledgeBase;
using WELNOLIO.Extensions.ReactionFinder.Library;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Extensions.ReactionFinder.Logic
{
    /// <summary>
    /// Finds the reactions the flowsheet's compounds can take part in: combustion of each fuel,
    /// acid dissociations, salt dissolutions, and the known kinetic, catalytic and library
    /// reactions whose compounds are all present. Every reaction is balanced from the formulas.
    /// </summary>
    public static class ReactionSuggester
    {
        public static List<SuggestedReaction> SuggestAll(IFlowsheet flowsheet)
        {
            var species = Species.FromFlowsheet(flowsheet);
            var list = new List<SuggestedReaction>();
            Combustion(species, list);
            AcidBase(species, list);
            Precipitation(species, list);
            foreach (var t in KineticData.Templates.Concat(ReactionLibrary.Entries)) FromTemplate(species, t, list);
            return list;
        }

        private static bool TryAdd(List<SuggestedReaction> list, SuggestionCategory category, string name,
            List<Species> reactants, List<Species> products, System.Action<Reaction> fill)
        {
            var coeffs = ElementBalance.Balance(reactants, products);
            if (coeffs == null) return false;
            var r = ReactionFactory.Create(name, reactants, products, coeffs);
            fill(r);
            r.Equation = ReactionFactory.BuildEquationString(r);
            list.Add(new SuggestedReaction(category, r));
            return true;
        }

        /// <summary>
        /// Each fuel (a neutral compound of C, H, S, N and O holding C, H or S) burns with oxygen to
        /// CO2, H2O, SO2 and N2, when oxygen and each product its elements need are in the flowsheet.
        /// </summary>
        private static void Combustion(List<Species> species, List<SuggestedReaction> list)
        {
            var oxygen = species.FirstOrDefault(s => s.Is("O2"));
            if (oxygen == null) return;
            var productOf = new Dictionary<string, Species>
            {
                { "C", species.FirstOrDefault(s => s.Is("CO2")) }, { "H", species.FirstOrDefault(s => s.Is("H2O")) },
                { "S", species.FirstOrDefault(s => s.Is("SO2")) }, { "N", species.FirstOrDefault(s => s.Is("N2")) },
            };
            foreach (var fuel in species)
            {
                if (fuel == oxygen || fuel.Charge != 0 || productOf.ContainsValue(fuel)) continue;
                if (!fuel.Elements.Keys.All(e => e == "O" || productOf.ContainsKey(e))) continue;
                if (!new[] { "C", "H", "S" }.Any(fuel.Elements.ContainsKey)) continue;
                var products = fuel.Elements.Keys.Where(e => e != "O").Select(e => productOf[e]).ToList();
                if (products.Contains(null)) continue;
                TryAdd(list, SuggestionCategory.Combustion, fuel.Name + " combustion",
                    new List<Species> { fuel, oxygen }, products, r =>
                    {
                        r.ReactionType = ReactionType.Conversion; r.ReactionPhase = ReactionPhase.Vapor;
                        r.Expression = "100";
                    });
            }
        }

        /// <summary>
        /// With H+ present: each acid giving a species one proton lighter (HA &lt;--> A- + H+), and
        /// each compound that does so after taking up water (CO2 + H2O &lt;--> HCO3- + H+).
        /// </summary>
        private static void AcidBase(List<Species> species, List<SuggestedReaction> list)
        {
            var proton = species.FirstOrDefault(s => s.Is("H", 1));
            if (proton == null) return;
            var water = species.FirstOrDefault(s => s.Is("H2O"));
            foreach (var acid in species)
            {
                if (acid == proton) continue;
                foreach (var conj in species)
                {
                    if (conj == proton || conj == acid || conj.Charge != acid.Charge - 1) continue;
                    var acidSide = new List<Species> { acid };
                    if (!Balances(acidSide, conj, proton))
                    {
                        if (water == null || acid == water) continue;
                        acidSide.Add(water);
                        if (!Balances(acidSide, conj, proton)) continue;
                    }
                    TryAdd(list, SuggestionCategory.AcidBase, acid.Name + " dissociation", acidSide,
                        new List<Species> { conj, proton }, r =>
                        {
                            r.ReactionType = ReactionType.Equilibrium; r.ReactionPhase = ReactionPhase.Liquid;
                            r.KExprType = KOpt.Gibbs;
                        });
                }
            }
        }

        /// <summary>True when the acid side gives the conjugate base and one proton, one of each.</summary>
        private static bool Balances(List<Species> acidSide, Species conj, Species proton)
        {
            var c = ElementBalance.Balance(acidSide, new List<Species> { conj, proton });
            return c != null && c.All(x => System.Math.Abs(x) == 1);
        }

        /// <summary>
        /// Each salt dissolving into a cation and an anion of the flowsheet (with water for a
        /// hydrate): CaCO3 &lt;--> Ca+2 + CO3-2.
        /// </summary>
        private static void Precipitation(List<Species> species, List<SuggestedReaction> list)
        {
            var water = species.FirstOrDefault(s => s.Is("H2O"));
            foreach (var salt in species.Where(s => s.IsSalt && s.Charge == 0))
            {
                foreach (var cation in species.Where(s => s.Charge > 0))
                {
                    foreach (var anion in species.Where(s => s.Charge < 0))
                    {
                        var ions = new List<Species> { cation, anion };
                        System.Action<Reaction> fill = r =>
                        {
                            r.ReactionType = ReactionType.Equilibrium; r.ReactionPhase = ReactionPhase.Mixture;
                            r.KExprType = KOpt.Gibbs;
                        };
                        string name = salt.Name + " dissolution";
                        if (!TryAdd(list, SuggestionCategory.Precipitation, name, new List<Species> { salt }, ions, fill) && water != null)
                            TryAdd(list, SuggestionCategory.Precipitation, name, new List<Species> { salt }, new List<Species> { cation, anion, water }, fill);
                    }
                }
            }
        }

        /// <summary>A known reaction, when all its compounds (matched by name, any case) are present.</summary>
        private static void FromTemplate(List<Species> species, ReactionTemplate t, List<SuggestedReaction> list)
        {
            var byName = species.GroupBy(s => s.Name.ToLowerInvariant()).ToDictionary(g => g.Key, g => g.First());
            var reactants = t.Reactants.Select(n => byName.TryGetValue(n.ToLowerInvariant(), out var s) ? s : null).ToList();
            var products = t.Products.Select(n => byName.TryGetValue(n.ToLowerInvariant(), out var s) ? s : null).ToList();
            if (reactants.Contains(null) || products.Contains(null)) return;
            TryAdd(list, t.Category, t.Name, reactants, products, t.Fill);
        }
    }
}
