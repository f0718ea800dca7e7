using System;
using System.Collections.Generic;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.CorrosionScaling.Models
{
    // =========================================================================
    //  RESULTADOS & INDICES DE SATURAÇÃO/INCRUSTAÇÃO
    // =========================================================================

    public class ScalingResult
    {
        // ── Saturation / Stability Indices ────────────────────────────────

        /// <summary>Langelier Saturation Index (CaCO₃ scale tendency).</summary>
        public double LSI              { get; set; }

        /// <summary>Ryznar Stability Index (CaCO₃).</summary>
        public double RSI              { get; set; }

        /// <summary>Stiff-Davis Saturation Index.</summary>
        public double SDI              { get; set; }

        /// <summary>Gypsum (CaSO₄·2H₂O) saturation index; >0 = oversaturated.</summary>
        public double SI_Gypsum        { get; set; }

        /// <summary>Anhydrite (CaSO₄) saturation index.</summary>
        public double SI_Anhydrite     { get; set; }

        /// <summary>Barite (BaSO₄) saturation index — critical scale in offshore.</summary>
        public double SI_Barite        { get; set; }

        /// <summary>Celestite (SrSO₄) saturation index.</summary>
        public double SI_Celestite     { get; set; }

        /// <summary>Siderite (FeCO₃) saturation index.</summary>
        public double SI_Siderite      { get; set; }

        /// <summary>Mackinawite (FeS) saturation index — critical in sour service.</summary>
        public double SI_MackinawiteFeS { get; set; }

        /// <summary>Qualitative risk: CaCO₃ scaling</summary>
        public ScalingRisk CaCO3Risk   { get; set; }

        /// <summary>Qualitative risk: sulfate scaling (gypsum + anhydrite + barite)</summary>
        public ScalingRisk SulfateRisk { get; set; }

        /// <summary>List of minerals currently exceeding SI = 0</summary>
        public List<string> PrecipitatingSpecies { get; set; } = new List<string>();

        /// <summary>
        /// Free-text warnings; PrecipitatingSpecies lists names only, not index values.
        /// </summary>
        public List<string> Warnings { get; set; } = new List<string>();

        /// <summary>
        /// Conditions at which the indices were evaluated; temperature is in °C, while speciation
        /// works in K.
        /// </summary>
        public double pH            { get; set; }
        public double Temperature_C { get; set; }
        public double IonicStrength { get; set; }
    }
}
