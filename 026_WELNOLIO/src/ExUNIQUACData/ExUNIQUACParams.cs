using System;
using System.Collections.Generic;

namespace ExUNIQUACData
{
    // ---------------------------------------------------------------------
    // Top-level container — mirrors the JSON structure
    // ---------------------------------------------------------------------

    /// <summary>
    /// Root of the extended UNIQUAC electrolyte database, with
    /// structural parameters per species and interaction parameters
    /// per pair.
    /// </summary>
    public class ExUNIQUACDatabase
    {
        /// <summary>
        /// UNIQUAC coordination number z; defaults to 10.
        /// </summary>
        public double CoordinationNumber { get; set; } = 10.0;

        /// <summary>
        /// Debye-Hückel parameters, with
        /// A(T) = A₀ + A₁·(T - Tᵣₑf) + A₂·(T - Tᵣₑf)².
        /// </summary>
        public ExUNIQUACDHParams DebyeHuckel { get; set; } = new ExUNIQUACDHParams();

        /// <summary>
        /// Lists start empty so an absent JSON section yields an empty list rather than null.
        /// </summary>
        public List<ExUNIQUACSpeciesEntry> Species       { get; set; } = new List<ExUNIQUACSpeciesEntry>();
        public List<ExUNIQUACInteractionEntry> Interactions { get; set; } = new List<ExUNIQUACInteractionEntry>();
    }

    // ---------------------------------------------------------------------
    // Debye-Hückel parameters
    // ---------------------------------------------------------------------

    public class ExUNIQUACDHParams
    {
        /// <summary>
        /// Closest-approach parameter b, kg^½ mol^-½. Default 1.5.
        /// </summary>
        public double B { get; set; } = 1.5;

        /// <summary>
        /// Defaults apply when the JSON omits a value; they feed the quadratic A(T) with reference
        /// temperature 273.15 K.
        /// </summary>
        public double A0 { get; set; } = 1.131;
        public double A1 { get; set; } = 0.001335;
        public double A2 { get; set; } = 1.164e-5;
        public double TRefK { get; set; } = 273.15;

        public double AAtT(double T)
        {
            // Example: at 298.15 K, dT = 25, so A = 1.131 + 0.033375 + 0.007275 ≈ 1.1717.
            double dT = T - TRefK;
            return A0 + A1 * dT + A2 * dT * dT;
        }
    }

    // ---------------------------------------------------------------------
    // Per-species data — r, q, charge
    // ---------------------------------------------------------------------

    /// <summary>
    /// Structural and electrostatic data for one species.
    ///
    /// <para>R and Q are optional and may be null.</para>
    /// </summary>
    public class ExUNIQUACSpeciesEntry
    {
        public string Formula { get; set; } = "";
        /// <summary>
        /// Display name, e.g. "Water", "Methanol", "Glycerin",
        /// "Hydrogen ion".
        /// </summary>
        public string Name { get; set; } = "";

        /// <summary>
        /// "system" | "molecular_solvent" | "molecular_solute" | "ion".
        /// </summary>
        public string Type { get; set; } = "";

        /// <summary>
        /// Signed ionic charge; zero for molecular species and the default when the JSON omits it.
        /// </summary>
        public int Charge { get; set; } = 0;

        /// <summary>
        /// UNIQUAC volume parameter r.
        /// </summary>
        public double? R { get; set; }

        /// <summary>
        /// UNIQUAC surface parameter q.
        /// </summary>
        public double? Q { get; set; }

        public string Source { get; set; } = "";
        public string Notes  { get; set; } = "";
    }

    // ---------------------------------------------------------------------
    // Per-pair data — U constants and optional UT linear T-coefficient
    // ---------------------------------------------------------------------

    /// <summary>
    /// Interaction-energy parameters between two species in the
    /// UNIQUAC sense, symmetric in the pair:
    ///
    /// <code>
    /// u_ij(T) = U0_ij + UT_ij · (T - 298.15)
    /// u_ij(T) = u_ji(T)
    /// </code>
    /// </summary>
    public class ExUNIQUACInteractionEntry
    {
        public string Key     { get; set; } = "";
        public string Species1 { get; set; } = "";
        public string Species2 { get; set; } = "";
        /// <summary>
        /// Nullable so a missing value can be told apart from a real zero.
        /// </summary>
        public double? U0 { get; set; }
        public double? UT { get; set; }
        public string Source  { get; set; } = "";
        public string Notes   { get; set; } = "";

        /// <summary>
        /// Computes u at a given temperature, returning <c>null</c>
        /// when U0 or UT is missing.
        /// </summary>
        public double? UAtT(double T)
        {
            // Both terms are required; a zero UT must be written explicitly rather than omitted.
            if (U0 == null || UT == null) return null;
            // The reference temperature here is 298.15 K, unlike the 273.15 K default of the
            // Debye-Hückel fit.
            return U0.Value + UT.Value * (T - 298.15);
        }
    }
}
