/*
 * Holds rate-law templates that ReactionSuggester checks before ReactionLibrary's entries. A
 * template is suggested only when all its named compounds are in the flowsheet and ElementBalance
 * can balance them. ReactionFactory.Create then builds the reaction, with orders taken from the
 * coefficients. Fill runs after that to set the type, phase, rate data and units, replacing any
 * orders Create set.
 */
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Extensions.ReactionFinder.Logic;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.ReactionFinder.KnowledgeBase
{
    /// <summary>
    /// Published rate laws: Arrhenius kinetics and Langmuir-Hinshelwood-Hougen-Watson (LHHW)
    /// catalytic rates. E in J/mol.
    /// </summary>
    public static class KineticData
    {
        // Xu and Froment (1989) adsorption terms, partial pressures in bar.
        private const string KCO = "8.23E-5*exp(70650/(8.314*T))", KH2 = "6.12E-9*exp(82900/(8.314*T))",
            KCH4 = "6.65E-4*exp(38280/(8.314*T))", KH2O = "1.77E5*exp(-88680/(8.314*T))";

        /// <summary>
        /// SuggestAll adds these before the library entries. Steam reforming and water-gas shift
        /// therefore appear twice: once here as catalytic, and once there as equilibrium.
        /// </summary>
        public static readonly List<ReactionTemplate> Templates = new List<ReactionTemplate>
        {
            new ReactionTemplate
            {
                Name = "Ethane cracking", Category = SuggestionCategory.Kinetic,
                Reactants = new[] { "Ethane" }, Products = new[] { "Ethylene", "Hydrogen" },
                Fill = r =>
                {
                    r.ReactionType = ReactionType.Kinetic; r.ReactionPhase = ReactionPhase.Vapor;
                    // No order is set here. The balance C2H6 -> C2H4 + H2 gives ethane a
                    // coefficient of -1, so Create already made its forward order 1.
                    r.A_Forward = 4.652E13; r.E_Forward = 272800;
                    r.ConcUnit = "kmol/m3"; r.VelUnit = "kmol/[m3.s]";
                    r.Description = "Thermal cracking, first order in ethane (Sundaram and Froment, 1977).";
                }
            },
            new ReactionTemplate
            {
                Name = "Methane oxidation (single step)", Category = SuggestionCategory.Kinetic,
                Reactants = new[] { "Methane", "Oxygen" }, Products = new[] { "Carbon dioxide", "Water" },
                Fill = r =>
                {
                    r.ReactionType = ReactionType.Kinetic; r.ReactionPhase = ReactionPhase.Vapor;
                    // Orders -0.3 in methane and 1.3 in oxygen sum to 1, so A (1/s) holds in any concentration unit.
                    r.A_Forward = 1.3E8; r.E_Forward = 48400 * 4.184;
                    // Index 0 is methane and index 1 is oxygen, because Create adds reactants
                    // first. These values replace the orders 1 and 2 that Create took from CH4 + 2
                    // O2. E above is 48400 cal/mol times 4.184, which gives J/mol.
                    r.Components.Values.ElementAt(0).DirectOrder = -0.3;
                    r.Components.Values.ElementAt(1).DirectOrder = 1.3;
                    r.ConcUnit = "kmol/m3"; r.VelUnit = "kmol/[m3.s]";
                    r.Description = "Global rate for flames (Westbrook and Dryer, 1981).";
                }
            },
            new ReactionTemplate
            {
                Name = "Steam methane reforming (LHHW)", Category = SuggestionCategory.Catalytic,
                Reactants = new[] { "Methane", "Water" }, Products = new[] { "Carbon monoxide", "Hydrogen" },
                Fill = r =>
                {
                    r.ReactionType = ReactionType.Heterogeneous_Catalytic; r.ReactionPhase = ReactionPhase.Vapor;
                    // Here R1 is methane, R2 is water, P1 is carbon monoxide and P2 is hydrogen.
                    // The bracket is the forward term minus the product term divided by a
                    // temperature-dependent equilibrium constant.
                    r.RateEquationNumerator = "4.225E15*exp(-240100/(8.314*T))/P2^2.5*(R1*R2-P2^3*P1/exp(30.114-26830/T))";
                    // Each adsorption constant multiplies its own compound's symbol: KCO with P1,
                    // KH2 with P2 and KCH4 with R1. Water's term is R2 divided by hydrogen's P2.
                    r.RateEquationDenominator = "(1+" + KCO + "*P1+" + KH2 + "*P2+" + KCH4 + "*R1+" + KH2O + "*R2/P2)^2";
                    r.ConcUnit = "bar"; r.VelUnit = "kmol/[kg.h]";
                    r.Tmin = 773; r.Tmax = 848;
                    r.Description = "Ni/MgAl2O4 catalyst (Xu and Froment, 1989).";
                }
            },
            new ReactionTemplate
            {
                Name = "Water-gas shift (LHHW)", Category = SuggestionCategory.Catalytic,
                Reactants = new[] { "Carbon monoxide", "Water" }, Products = new[] { "Carbon dioxide", "Hydrogen" },
                Fill = r =>
                {
                    r.ReactionType = ReactionType.Heterogeneous_Catalytic; r.ReactionPhase = ReactionPhase.Vapor;
                    r.RateEquationNumerator = "1.955E6*exp(-67130/(8.314*T))/P2*(R1*R2-P2*P1/exp(4400/T-4.036))";
                    // The compound order differs from steam reforming: R1 is now carbon monoxide
                    // and P1 is carbon dioxide. So KCO multiplies R1 here, and there is no KCH4
                    // term because methane is not one of these compounds.
                    r.RateEquationDenominator = "(1+" + KCO + "*R1+" + KH2 + "*P2+" + KH2O + "*R2/P2)^2";
                    r.ConcUnit = "bar"; r.VelUnit = "kmol/[kg.h]";
                    r.Tmin = 573; r.Tmax = 848;
                    r.Description = "Ni/MgAl2O4 catalyst (Xu and Froment, 1989); methane adsorption term left out.";
                }
            },
        };
    }
}
