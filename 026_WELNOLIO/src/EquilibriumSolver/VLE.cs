using System;

namespace EquilibriumSolver;

/// <summary>
/// Standalone functions for vapour-liquid equilibrium (VLE) and other
/// thermodynamic calculations that are evaluated after the primary
/// equilibrium solve.
/// </summary>
public static class VLE
{
    /// <summary>Antoine equation: log₁₀(P_sat) = A − B/(T + C)</summary>
    public static double Psat(ChemSpecies s, double T)
        => Math.Abs(s.AntoineA) < 1e-12 ? 0.0 : Math.Pow(10, s.AntoineA - s.AntoineB / (T + s.AntoineC));

    /// <summary>Henry's law activity for a gas dissolved in the liquid phase.</summary>
    public static double HenryActivity(ChemSpecies gasSpec, double molality,
                                       double lnGamma, double T)
        => gasSpec.HenryKH * molality * Math.Exp(lnGamma);

    /// <summary>Water partial fugacity in the gas phase.</summary>
    public static double WaterFugacity(ChemSpecies water, double xw,
                                       double lnGammaW, double T)
        => xw * Math.Exp(lnGammaW) * Psat(water, T);
}
