using System.Collections.Generic;

namespace EquilibriumSolver;

/// <summary>
/// A chemical reaction with stoichiometry and K_eq at 298.15 K.
/// 
/// Stoich dictionary:  species_name → stoichiometric coefficient
///   Positive = product side, negative = reactant side.
/// e.g. KNH2_s + H2O → KOH_aq + NH3_g
///   { "KNH2_s":-1, "H2O":-1, "KOH_aq":+1, "NH3_g":+1 }
/// </summary>
public class Reaction
{
    public string Name { get; }
    public ReactionType Type { get; }

    /// <summary>log₁₀(K_eq) at 298.15 K.</summary>
    public double LogK { get; set; }

    /// <summary>ΔH°  J/mol (for van't Hoff correction).  Zero if unknown.</summary>
    public double DeltaH0 { get; set; }

    public Dictionary<string, double> Stoich { get; } = new();

    public Reaction(string name, ReactionType type, double logK, double deltaH0 = 0.0)
    {
        this.Name   = name;
        this.Type   = type;
        this.LogK   = logK;
        this.DeltaH0 = deltaH0;
    }

    /// <summary>
    /// log₁₀(K_eq) corrected to temperature T (van't Hoff).
    /// </summary>
    public double LogKAtT(double T)
    {
        // ΔH° taken as zero means log K is treated as temperature independent.
        if (System.Math.Abs(this.DeltaH0) < 1e-12) return this.LogK;
        double Tref   = 298.15;
        // Integrated van't Hoff with constant ΔH°: log K(T) = log K(298.15) − ΔH°/(R ln 10)·(1/T −
        // 1/Tref).
        double dLogK  = -this.DeltaH0 / (PhysConst.R * System.Math.Log(10.0)) * (1.0 / T - 1.0 / Tref);
        return this.LogK + dLogK;
    }
}
