// Stand-in for the host simulator: a flowsheet reaction. Its equilibrium constant is a constant, the
// expression ln K = A + B/T + C ln T + D T, or from the components' ideal-gas Gibbs energies of formation
// (ln K = −ΔG°/(R T), ΔG° at 25 °C).
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Thermodynamics.BaseClasses
{
    /// <summary>
    /// ReactionStoichBase holds one compound's coefficient and orders, and Reaction keys these by
    /// compound name in Components. In the Gibbs case, EvaluateK sums each coefficient times that
    /// compound's formation Gibbs energy, scaled by 1000 to match R in J/(mol K). Any KExprType
    /// other than Constant or Gibbs uses the A–D expression.
    /// </summary>
    public class ReactionStoichBase : IReactionStoichBase
    {
        public string CompName { get; set; } = "";
        public double StoichCoeff { get; set; }
        public bool IsBaseReactant { get; set; }
        public double DirectOrder { get; set; }
        public double ReverseOrder { get; set; }
        public ReactionStoichBase() { }
        public ReactionStoichBase(string name, double coeff) { CompName = name; StoichCoeff = coeff; }
    }

    public class Reaction : IReaction
    {
        public string ID { get; set; } = Guid.NewGuid().ToString();
        public string Name { get; set; } = "";
        public ReactionType ReactionType { get; set; } = ReactionType.Equilibrium;
        public Dictionary<string, IReactionStoichBase> Components { get; } = new Dictionary<string, IReactionStoichBase>();
        public ReactionPhase ReactionPhase { get; set; } = ReactionPhase.Vapor;
        public string BaseReactant { get; set; } = "";
        public string Equation { get; set; } = "";
        public string Description { get; set; } = "";
        public double Tmin { get; set; }
        public double Tmax { get; set; }
        public double A_Forward { get; set; }
        public double E_Forward { get; set; }
        public double A_Reverse { get; set; }
        public double E_Reverse { get; set; }
        public string ConcUnit { get; set; } = "";
        public string VelUnit { get; set; } = "";
        public string RateEquationNumerator { get; set; } = "";
        public string RateEquationDenominator { get; set; } = "";
        public string Expression { get; set; } = "";
        public KOpt KExprType { get; set; } = KOpt.Expression;
        public double ConstantKeqValue { get; set; } = 1.0;
        public double A { get; set; }
        public double B { get; set; }
        public double C { get; set; }
        public double D { get; set; }

        public double EvaluateK(double T, IPropertyPackage pp)
        {
            switch (KExprType)
            {
                case KOpt.Constant: return ConstantKeqValue;
                case KOpt.Gibbs:
                    double dG = Components.Values.Sum(c => c.StoichCoeff * CompoundTable.Get(c.CompName).IG_Gibbs_Energy_of_Formation_25C * 1000);
                    return Math.Exp(-dG / (8.314462618 * T));
                default: return Math.Exp(A + B / T + C * Math.Log(T) + D * T);
            }
        }
    }
}
