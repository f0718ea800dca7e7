/*
 * Checks the reaction-finder extension. Its menu item builds a reaction set from the suggestions,
 * and the finder panel then hides what the flowsheet already holds. It also checks that the
 * suggester balances reactions from the compound formulas. Suggestions are produced for whatever
 * compounds a flowsheet contains, and a reaction is offered only when every compound it needs is
 * present.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ReactionFinder.Forms;
using WELNOLIO.Extensions.ReactionFinder;
using WELNOLIO.Extensions.ReactionFinder.KnowledgeBase;
using WELNOLIO.Extensions.ReactionFinder.Logic;
using WELNOLIO.FlowsheetBase;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F009ReactionFinderTests
    {
        /// <summary>
        /// Builds a bare flowsheet from a comma-separated list and returns each suggestion as
        /// "Category: text", in the suggester's order.
        /// </summary>
        static List<string> Suggest(string compounds)
        {
            // The flowsheet's log output is discarded.
            var fs = new Flowsheet { Log = TextWriter.Null };
            // Names are trimmed, so spaces after the commas do not become part of a compound name.
            foreach (var c in compounds.Split(',')) fs.AddCompound(c.Trim());
            return ReactionSuggester.SuggestAll(fs).Select(s => s.Category + ": " + s).ToList();
        }

        [Fact]
        public void MenuItemListsSuggestionsAndAddsTheCheckedOnesToANewThenTheSameSet()
        {
            var output = new StringWriter();
            var r = F004LifeCycleAssessmentTests.Example("009-reaction-finder.xml", typeof(ReactionFinderExtender).Assembly, output);
            // Unlike the refusing extensions, this example must finish with no errors.
            F004LifeCycleAssessmentTests.Errors(0, r);
            var fs = r.Flowsheet;
            // Single fails unless the run created exactly one reaction set.
            var set = fs.ReactionSets.Values.Single();
            Assert.Equal("Auto-Suggested", set.Name);
            Assert.Equal(new[] { "Methane combustion", "Calcium carbonate dissolution", "Water dissociation" },
                set.Reactions.Keys.Select(id => fs.Reactions[id].Name));
            var combustion = fs.Reactions.Values.First(x => x.Name == "Methane combustion");
            // Reactants carry negative coefficients: methane −1 and oxygen −2 on the left; carbon
            // dioxide 1 and water 2 on the right.
            Assert.Equal(new[] { -1.0, -2, 1, 2 }, combustion.Components.Values.Select(c => c.StoichCoeff));

            // What the flowsheet holds is no longer offered: the shift (given at twice the scale) in its
            // catalytic and library forms, the added ones, and the methane kinetics of the same stoichiometry.
            var panel = new ReactionFinderControl();
            // The panel must be given the flowsheet before AlreadyInFlowsheet can compare
            // suggestions with it.
            panel.SetFlowsheet(fs);
            // The hidden names follow SuggestAll's order, not the order the reactions were added.
            var hidden = ReactionSuggester.SuggestAll(fs).Where(panel.AlreadyInFlowsheet).Select(s => s.Reaction.Name);
            Assert.Equal(new[] { "Methane combustion", "Water dissociation", "Calcium carbonate dissolution", "Methane oxidation (single step)",
                "Water-gas shift (LHHW)", "Water-gas shift" }, hidden);
        }

        [Fact]
        public void ReactionsAreBalancedFromTheFormulasAndNeedEveryCompound()
        {
            // Fractional coefficients are kept as they come out of the balance, for example 0.75
            // oxygen per ammonia.
            Assert.Equal(new[]
            {
                "Combustion: Ammonia combustion: Ammonia + 0.75 Oxygen --> 1.5 Water + 0.5 Nitrogen",
                "Combustion: Hydrogen combustion: Hydrogen + 0.5 Oxygen --> Water",
                "AcidBase: Carbon dioxide dissociation: Carbon dioxide + Water <--> Bicarbonate ion + Hydrogen ion",
                "AcidBase: Bicarbonate ion dissociation: Bicarbonate ion <--> Carbonate ion + Hydrogen ion",
                "Precipitation: Calcium carbonate dissolution: Calcium carbonate <--> Calcium ion + Carbonate ion",
                "Library: Ammonia synthesis: Nitrogen + 3 Hydrogen <--> 2 Ammonia",
            }, Suggest("Ammonia, Oxygen, Water, Nitrogen, Hydrogen, Carbon dioxide, Hydrogen ion, Bicarbonate ion, Carbonate ion, Calcium ion, Calcium carbonate"));
            // Without nitrogen, the proton, the calcium ion or hydrogen none of them can be made.
            Assert.Empty(Suggest("Ammonia, Oxygen, Water, Carbon dioxide, Bicarbonate ion, Carbonate ion, Calcium carbonate"));

            // Parentheses multiply their contents: (OH)2 gives O:2 and H:2. Elements are listed in
            // order of first appearance.
            Assert.Equal("Ca:1 O:2 H:2", string.Join(" ", Species.ParseFormula("Ca(OH)2").Select(kv => kv.Key + ":" + kv.Value)));
            // The hydrate dot adds 2 H2O to CaSO4, so O is 4 + 2 = 6 and H is 4.
            Assert.Equal("Ca:1 S:1 O:6 H:4", string.Join(" ", Species.ParseFormula("CaSO4.2H2O").Select(kv => kv.Key + ":" + kv.Value)));
            // The trailing "-2" charge adds no element to the result.
            Assert.Equal("C:1 O:3", string.Join(" ", Species.ParseFormula("CO3-2").Select(kv => kv.Key + ":" + kv.Value)));
        }
    }
}
