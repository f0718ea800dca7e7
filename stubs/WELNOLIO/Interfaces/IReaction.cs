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
        Enums.ReactionPhase ReactionPhase { get; set; }
        string BaseReactant { get; set; }
        string Equation { get; set; }
        string Description { get; set; }
        /// <summary>Valid temperature range (K); both 0 when none is set.</summary>
        double Tmin { get; set; }
        double Tmax { get; set; }
        /// <summary>Kinetic: Arrhenius factors and activation energies (J/mol), units of the rate law.</summary>
        double A_Forward { get; set; }
        double E_Forward { get; set; }
        double A_Reverse { get; set; }
        double E_Reverse { get; set; }
        string ConcUnit { get; set; }
        string VelUnit { get; set; }
        /// <summary>Heterogeneous catalytic: rate = numerator / denominator (T, R1..Rn, P1..Pm).</summary>
        string RateEquationNumerator { get; set; }
        string RateEquationDenominator { get; set; }
        /// <summary>Equilibrium: how K is given; conversion: the conversion (%) expression.</summary>
        Enums.KOpt KExprType { get; set; }
        string Expression { get; set; }
        /// <summary>The equilibrium constant at T (K).</summary>
        double EvaluateK(double T, IPropertyPackage pp);
    }

    public interface IReactionStoichBase
    {
        string CompName { get; set; }
        double StoichCoeff { get; set; }
        bool IsBaseReactant { get; set; }
        double DirectOrder { get; set; }
        double ReverseOrder { get; set; }
    }
}
