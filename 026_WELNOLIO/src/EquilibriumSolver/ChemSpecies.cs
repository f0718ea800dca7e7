using System;

namespace EquilibriumSolver;

/// <summary>
/// A chemical species that can appear in the system, regardless of phase.
/// Holds everything needed for the formation energies, Antoine, Henry, and all activity models.
/// </summary>
public class ChemSpecies
{
    /// <summary>
    /// Unique name, e.g. "H2O", "KNH2_s", "KNO2_aq", "NH3_g".
    /// </summary>
    public string Name { get; }
    public SpeciesType Type { get; }
    public Phase Phase { get; }

    /// <summary>
    /// Ionic charge (0 for neutral species).
    /// </summary>
    public double Charge { get; }

    /// <summary>
    /// Molar mass in kg/mol.
    /// </summary>
    public double MolarMass { get; }

    /// <summary>
    /// Standard Gibbs energy of formation.
    /// </summary>
    public double DeltaGf0 { get; set; }

    /// <summary>
    /// Antoine coefficients: log₁₀(P_sat) = A − B/(T + C).
    /// </summary>
    public double AntoineA { get; set; }
    public double AntoineB { get; set; }
    public double AntoineC { get; set; }

    /// <summary>
    /// Henry's law constant.
    /// </summary>
    public double HenryKH { get; set; }

    /// <summary>
    /// UNIQUAC volume (r) and surface area (q) parameters.
    /// </summary>
    public double UNIQUAC_r { get; set; }
    public double UNIQUAC_q { get; set; }

    // ---------------------------------------------------------------------------
    // Thermodynamic state — filled by the solver
    // ---------------------------------------------------------------------------

    /// <summary>
    /// Should the species be present in the equilibrium calculation ?
    /// aka is there any of that specie in the reaction physically ?
    /// </summary>
    public bool Present { get; set; } = true;

    /// <summary>
    /// Moles of this species at equilibrium (mol).
    /// </summary>
    public double Amount { get; set; } = 0.0;

    // ---------------------------------------------------------------------------
    // Constructor
    // ---------------------------------------------------------------------------

    public ChemSpecies(string name, SpeciesType type, Phase phase,
                       double charge, double molarMass, double deltaGf0 = 0.0)
    {
        this.Name = name;
        this.Type = type;
        this.Phase = phase;
        this.Charge = charge;
        this.MolarMass = molarMass;
        this.DeltaGf0 = deltaGf0;
    }

    // Convenience checks
    public bool IsAqueous => this.Phase == EquilibriumSolver.Phase.Aqueous;
    public bool IsSolid => this.Phase == EquilibriumSolver.Phase.Solid;
    public bool IsGas => this.Phase == EquilibriumSolver.Phase.Gas;
    public bool IsIon => this.Type == SpeciesType.Cation || this.Type == SpeciesType.Anion;
}
