using System.Collections.Generic;

namespace AmineGasEquilibrium
{
    // ---------------------------------------------------------------
    // AmineGasEquilibrium — Full 2-loop Unified Aqueous Speciation Solver
    // Generalized for all Alkanolamines (MDEA, MEA, DEA, DGA, AMP, PZ)
    // Reference: Kent-Eisenberg K-values and Chemistry Correlations
    // ---------------------------------------------------------------

    /// <summary>Solver output for one (T, P, alpha_CO2, alpha_H2S, TotalAmine) point.</summary>
    public record EquilibriumResult
    {
        // ---- Primary outputs ----

        /// <summary>CO2 loading (alpha_CO2).</summary>
        public double AlphaCO2 { get; init; }

        /// <summary>H2S loading (alpha_H2S).</summary>
        public double AlphaH2S { get; init; }

        /// <summary>Equilibrium pH of the aqueous solution.</summary>
        public double pH { get; init; }

        /// <summary>Total amine concentration in the liquid phase (mol L⁻¹).</summary>
        public double TotalAmine_molL { get; init; }

        /// <summary>Dictionary of all aqueous/liquid species amounts.</summary>
        public Dictionary<string, double> Species { get; init; } = new();

        /// <summary>Dictionary of evaluated equilibrium constants at given T.</summary>
        public Dictionary<string, double> EquilibriumConstants { get; init; } = new();

        /// <summary>Dictionary of evaluated Henry's constants at given T.</summary>
        public Dictionary<string, double> HenryConstants { get; init; } = new();

        /// <summary>
        /// Selectivity factor (alpha_H2S / alpha_CO2).
        /// Returns NaN when alpha_CO2 is negligibly small.
        /// </summary>
        public double Selectivity =>
            AlphaCO2 > 1e-12 ? AlphaH2S / AlphaCO2 : double.NaN;

        /// <summary>
        /// Total acid gas loading (alpha_CO2 + alpha_H2S).
        /// </summary>
        public double TotalLoading => AlphaCO2 + AlphaH2S;

        /// <summary>
        /// Dynamically evaluates the operating regime of the amine solution.
        /// Underloaded: Total loading &lt;= 0.5
        /// Loaded     : Total loading &lt;= 0.7
        /// Overloaded : Total loading &gt; 0.7
        /// </summary>
        public string OperatingRegime =>
            TotalLoading > 0.7 ? "Overloaded" :
            TotalLoading > 0.5 ? "Loaded" :
            "Underloaded";
    }
}
