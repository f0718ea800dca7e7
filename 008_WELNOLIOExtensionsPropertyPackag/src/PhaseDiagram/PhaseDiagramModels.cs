/*
 * Plain result containers for electrolyte phase-diagram calculations: solubility curves of
 * temperature/pressure/concentration points, activity-coefficient curves, ternary diagrams, binary
 * diagrams split into branches, and per-species descriptors. The classes hold no logic; they only
 * carry values between the code that computes them and the code that reads them. Every list starts
 * empty and most strings start as "", so a fresh object can be filled or read without null checks,
 * unless a caller assigns null.
 */
using System;
using System.Collections.Generic;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram
{
    public class PhaseDiagramPoint
    {
        public double Temperature { get; set; }
        public double Pressure { get; set; }
        public double Concentration { get; set; }
        public double IonicStrength { get; set; }
        public bool Converged { get; set; }
        /// <summary>
        /// Defaults to NaN rather than 0, so a point whose pH was never assigned cannot be mistaken
        /// for a real pH of zero.
        /// </summary>
        public double pH { get; set; } = Double.NaN;
        public List<string> SolidPhases { get; set; } = new List<string>();
    }

    public class SolubilityCurve
    {
        public string SaltName { get; set; } = "";
        /// <summary>
        /// Callers that fill Points in another unit must overwrite this default.
        /// </summary>
        public string ConcentrationUnit { get; set; } = "mol/kg";
        public List<PhaseDiagramPoint> Points { get; set; } = new List<PhaseDiagramPoint>();
        public string Diagnostic { get; set; } = "";
    }

    public class ActivityCurvePoint
    {
        public double Molality { get; set; }
        public double Gamma { get; set; }
        /// <summary>
        /// Nothing here keeps LogGamma in step with Gamma, or the log mean ionic value with the
        /// mean ionic one, so whoever fills a point must set each pair.
        /// </summary>
        public double LogGamma { get; set; }
        public double MeanIonicGamma { get; set; }
        public double LogMeanIonicGamma { get; set; }
        public double OsmoticCoefficient { get; set; }
    }

    public class ActivityCurve
    {
        public string SpeciesName { get; set; } = "";
        public double Temperature { get; set; }
        public List<ActivityCurvePoint> Points { get; set; } = new List<ActivityCurvePoint>();
    }

    public class TernaryPoint
    {
        public double M1 { get; set; }
        public double M2 { get; set; }
        public int Region { get; set; }
        public bool Converged { get; set; }
    }

    public class TernaryPhaseDiagram
    {
        public double Temperature { get; set; }
        public double Pressure { get; set; }
        public string Salt1Name { get; set; } = "";
        public string Salt2Name { get; set; } = "";
        public List<TernaryPoint> Points { get; set; } = new List<TernaryPoint>();
    }

    public class BinaryPhasePoint
    {
        public double MassFraction { get; set; }
        public double Molality { get; set; }
        public double Temperature { get; set; }
    }

    public class BinaryPhaseBranch
    {
        public string ReactionName { get; set; } = "";
        public List<BinaryPhasePoint> Points { get; set; } = new List<BinaryPhasePoint>();
        public int HydrationNumber { get; set; }
        public int NuCat { get; set; }
        public int NuAn { get; set; }
        /// <summary>
        /// Both SolidComposition and MwSalt start as NaN, so an unset value stays distinguishable
        /// from a computed zero.
        /// </summary>
        public double SolidComposition { get; set; } = Double.NaN;
        public string Cation { get; set; } = "";
        public string Anion { get; set; } = "";
        public bool IsIce { get; set; }
        public double MwSalt { get; set; } = Double.NaN;
    }

    public class BinaryPhaseDiagram
    {
        public string CationName { get; set; } = "";
        public string AnionName { get; set; } = "";
        /// <summary>
        /// Unlike MwSalt on a branch, this defaults to 0, not NaN.
        /// </summary>
        public double ParentSaltMolarMass { get; set; }
        public List<BinaryPhaseBranch> Branches { get; set; } = new List<BinaryPhaseBranch>();
        public string Diagnostic { get; set; } = "";
    }

    public class EquilibriumSpeciesInfo
    {
        public int Index { get; set; }
        public string Name { get; set; } = "";
        public string Type { get; set; } = "";
        public int Charge { get; set; }
        /// <summary>
        /// These three flags are independent properties; nothing in the class stops more than one
        /// from being true at once.
        /// </summary>
        public bool IsSalt { get; set; }
        public bool IsSolvent { get; set; }
        public bool IsIon { get; set; }
    }
}
