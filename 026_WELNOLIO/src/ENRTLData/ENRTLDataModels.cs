using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace ENRTLData
{
    // ===========================================================================
    // SECTION 3 — tabulated_temperature_dependence  (LR-ENRTL LLE formalism)
    // ===========================================================================

    /// <summary>
    /// One water+electrolyte binary from tabulated_temperature_dependence.
    /// Carries T-dependent tau_w_ca and tau_ca_w as real data, not an expression.
    /// </summary>
    public class TabulatedTemperaturePair
    {
        [JsonProperty("salt")]
        public string Salt { get; set; } = "";

        [JsonProperty("pair_label")]
        public string PairLabel { get; set; } = "";

        /// <summary>alpha_w,ca = alpha_ca,w — LLE symmetric non-randomness parameter.
        /// Tabulated pairs all use 0.2 (Chen 2004 convention).</summary>
        [JsonProperty("alpha")]
        public double Alpha { get; set; } = 0.2;

        /// <summary>T range over which lab measurements were made [T_min, T_max] in K.
        /// Outside this range the model extrapolates — treat with caution.</summary>
        [JsonProperty("T_range")]
        public List<double> TRange { get; set; } = new List<double>();

        [JsonProperty("points")]
        public List<TabulatedPoint> Points { get; set; } = new List<TabulatedPoint>();

        [JsonProperty("references")]
        public List<string> References { get; set; } = new List<string>();

        [JsonProperty("notes")]
        public string Notes { get; set; }

        // -- Convenience helpers --------------------------------------------------

        /// <summary>
        /// Returns (TauWaterCa, TauCaWater) interpolated at temperature T [K].
        /// Uses the two bracketing tabulated points with linear interpolation.
        /// Extrapolates from the nearest point if T is outside the tabulated range.
        /// </summary>
        public (double TauWaterCa, double TauCaWater) InterpolateAt(double T)
        {
            // With no points there is nothing to interpolate or clamp to, so both values come back
            // as NaN and callers must check for it.
            if (Points.Count == 0)
                return (double.NaN, double.NaN);

            // Points are sorted on every call because the JSON order is not guaranteed; sorting a
            // copy leaves the stored list as it was read.
            var sorted = Points.OrderBy(p => p.T).ToList();

            // Below the lowest point the values are held flat at that point rather than
            // extrapolated along a slope, so a T of 250 K with a lowest point at 273.15 K returns
            // the 273.15 K values unchanged.
            if (T <= sorted[0].T)
                return (sorted[0].TauWaterCa, sorted[0].TauCaWater);

            // Above the highest point the values are likewise clamped to the last point.
            if (T >= sorted[sorted.Count - 1].T)
                return (sorted[sorted.Count - 1].TauWaterCa, sorted[sorted.Count - 1].TauCaWater);

            for (int i = 0; i < sorted.Count - 1; i++)
            {
                var lo = sorted[i];
                var hi = sorted[i + 1];
                // Both ends are inclusive, so a T equal to a tabulated point matches the lower
                // pair first and gives f = 1, returning that point exactly.
                if (T >= lo.T && T <= hi.T)
                {
                    // Example: lo.T = 298.15, hi.T = 323.15, T = 310.65 gives f = 12.5 / 25 = 0.5,
                    // so each tau is the mean of the two points. Two points at the same T would
                    // divide by zero, but the inclusive bounds and earlier clamps mean such a pair
                    // is only reached when T equals that T.
                    double f = (T - lo.T) / (hi.T - lo.T);
                    // Both taus use the same fraction f, so they are always read from the same
                    // pair of points.
                    return (
                        lo.TauWaterCa + f * (hi.TauWaterCa - lo.TauWaterCa),
                        lo.TauCaWater + f * (hi.TauCaWater - lo.TauCaWater)
                    );
                }
            }

            // Fallback — should not reach here
            return (sorted[sorted.Count - 1].TauWaterCa,
                    sorted[sorted.Count - 1].TauCaWater);
        }

        /// <summary>Lowest temperature in the tabulated data [K].</summary>
        public double TMin => TRange.Count > 0 ? TRange[0] : Points.Count > 0 ? Points[0].T : 273.15;

        /// <summary>Highest temperature in the tabulated data [K].</summary>
        public double TMax => TRange.Count > 1 ? TRange[1] : Points.Count > 0 ? Points[Points.Count - 1].T : 573.15;

        public override string ToString()
        {
            return $"{Salt,-10} | tabulated {Points.Count} pts  " +
                   $"T=[{TMin:F0},{TMax:F0}]K";
        }
    }

    /// <summary>
    /// Wrapper for the tabulated_temperature_dependence section.
    /// </summary>
    public class TabulatedTemperatureSection
    {
        [JsonProperty("interpolation")]
        public string Interpolation { get; set; } = "linear";

        [JsonProperty("T_unit")]
        public string TUnit { get; set; } = "K";

        /// <summary>
        /// Each pair is interpolated on its own; Interpolation and TUnit are only read from the
        /// file and are not consulted by InterpolateAt.
        /// </summary>
        [JsonProperty("pairs")]
        public List<TabulatedTemperaturePair> Pairs { get; set; } = new List<TabulatedTemperaturePair>();
    }

    // ===========================================================================
    // SECTION 4 — molecule_electrolyte_pairs  (Chen 1986 PSRK LLE formalism)
    //
    // IMPORTANT: These are Chen 1986 molecule-electrolyte pairs where Gibbs energy
    // values are defined as G_{m,Ca} — the LLE base (reference) phase is the
    // NEUTRAL MOLECULE, not water.
    //
    // This is the correct formalism for PSRK-NRTL modelling of LLE partition
    // coefficients (e.g. acetone between water and CaCl2 brine).
    //
    // Do NOT use these tau values with LR-ENRTL LLE calculations — for that,
    // use water_electrolyte_pairs (section 1) or tabulated_temperature_dependence
    // (section 3), which use the water base.
    //
    // Do NOT mix with section 2 (electrolyte_electrolyte_pairs) — those use the
    // Song 2000 / Chen 1993 ionic vapour reference phase and have a different
    // formalism again.
    // ===========================================================================

    public class MoleculeElectrolytePair
    {
        /// <summary>Neutral molecule label. Confirmed: ACE, MEA.</summary>
        [JsonProperty("molecule")]
        public string Molecule { get; set; } = "";

        /// <summary>Electrolyte pair label, e.g. CaCl2, Ca(NO3)2.</summary>
        [JsonProperty("salt")]
        public string Salt { get; set; } = "";

        [JsonProperty("cation")]
        public string Cation { get; set; } = "";

        [JsonProperty("anion")]
        public string Anion { get; set; } = "";

        [JsonProperty("tau_m_ca")]
        public double TauMoleculeCa { get; set; }

        [JsonProperty("tau_ca_m")]
        public double TauCaMolecule { get; set; }

        [JsonProperty("m_max")]
        public double MolalityMax { get; set; }

        /// <summary>alpha_m,ca = alpha_ca,m = 0.2 for all confirmed pairs.</summary>
        [JsonProperty("alpha")]
        public double Alpha { get; set; } = 0.2;

        [JsonProperty("references")]
        public List<string> References { get; set; } = new List<string>();

        public override string ToString()
        {
            return $"{Molecule,-4}|{Salt,-10}  " +
                   $"tau(m,ca)={TauMoleculeCa,7:F4}  tau(ca,m)={TauCaMolecule,7:F4}";
        }
    }

    /// <summary>
    /// Wrapper for the molecule_electrolyte_pairs section.
    /// </summary>
    public class MoleculeElectrolyteSection
    {
        /// <summary>Reference temperature for all tau values [K].</summary>
        [JsonProperty("T_ref")]
        public double TRef { get; set; } = 298.15;

        [JsonProperty("pairs")]
        public List<MoleculeElectrolytePair> Pairs { get; set; } = new List<MoleculeElectrolytePair>();
    }

    // ===========================================================================
    // SECTION 6 — equilibrium_constants  (Liu 2025, Pitzer dissociation constants)
    // ===========================================================================

    /// <summary>
    /// One (T, value) point in an equilibrium-constant tabulation.
    /// </summary>
    public class EquilibriumConstantPoint
    {
        [JsonProperty("T")]
        public double T { get; set; }

        [JsonProperty("value")]
        public double Value { get; set; }
    }

    /// <summary>
    /// One species' equilibrium-constant tabulation.
    /// </summary>
    public class EquilibriumConstantEntry
    {
        [JsonProperty("species")]
        public string Species { get; set; } = "";

        [JsonProperty("kind")]
        public string Kind { get; set; } = "";

        [JsonProperty("reaction")]
        public string Reaction { get; set; } = "";

        [JsonProperty("quantity")]
        public string Quantity { get; set; } = "";

        [JsonProperty("points")]
        public List<EquilibriumConstantPoint> Points { get; set; } = new List<EquilibriumConstantPoint>();

        [JsonProperty("references")]
        public List<string> References { get; set; } = new List<string>();

        /// <summary>Linear interpolation at temperature T [K].</summary>
        public double ValueAt(double T)
        {
            // An empty tabulation yields NaN rather than throwing, so the caller decides how to
            // treat a species with no data.
            if (Points.Count == 0)
                return double.NaN;

            // Sorting mirrors InterpolateAt so that the bracketing search below can assume
            // ascending T.
            var sorted = Points.OrderBy(p => p.T).ToList();

            // Outside the tabulated range the value is clamped to the nearest endpoint, not
            // extrapolated.
            if (T <= sorted[0].T)
                return sorted[0].Value;
            if (T >= sorted[sorted.Count - 1].T)
                return sorted[sorted.Count - 1].Value;

            for (int i = 0; i < sorted.Count - 1; i++)
            {
                var lo = sorted[i];
                var hi = sorted[i + 1];
                if (T >= lo.T && T <= hi.T)
                {
                    // Example: points (298.15, 10) and (348.15, 20) at T = 323.15 give f = 0.5 and
                    // a value of 15.
                    double f = (T - lo.T) / (hi.T - lo.T);
                    return lo.Value + f * (hi.Value - lo.Value);
                }
            }

            return sorted[sorted.Count - 1].Value;
        }

        public override string ToString()
        {
            return $"{Species,-6} ({Kind,-12})  {Points.Count} pts   [{Quantity}]";
        }
    }

    public class EquilibriumConstantSection
    {
        [JsonProperty("T_unit")]
        public string TUnit { get; set; } = "K";

        /// <summary>
        /// ValueAt always interpolates linearly in kelvin whatever this field and TUnit hold.
        /// </summary>
        [JsonProperty("interpolation")]
        public string Interpolation { get; set; } = "linear";

        [JsonProperty("constants")]
        public List<EquilibriumConstantEntry> Constants { get; set; } = new List<EquilibriumConstantEntry>();
    }

    // ===========================================================================
    // SECTION 7 — solubility_products  (Liu 2025, solid-phase Ksp)
    // ===========================================================================

    /// <summary>
    /// One solid phase's solubility-product entry.
    /// Liu 2025 reports Ksp at a reference temperature (typically 298.15 K),
    /// without temperature dependence.
    /// </summary>
    public class SolubilityProductEntry
    {
        [JsonProperty("salt")]
        public string Salt { get; set; } = "";

        [JsonProperty("solid")]
        public string Solid { get; set; } = "";

        [JsonProperty("reaction")]
        public string Reaction { get; set; } = "";

        /// <summary>log10(Ksp) at TRef.</summary>
        [JsonProperty("log10_Ksp")]
        public double Log10Ksp { get; set; }

        /// <summary>Hydration number for this solid phase.</summary>
        [JsonProperty("hydration_number")]
        public int HydrationNumber { get; set; }

        [JsonProperty("references")]
        public List<string> References { get; set; } = new List<string>();

        /// <summary>Ksp at TRef in linear units.</summary>
        public double Ksp => Math.Pow(10.0, Log10Ksp);

        public override string ToString()
        {
            return $"{Solid,-14}  log10(Ksp)={Log10Ksp,8:F4}  n(H2O)={HydrationNumber}";
        }
    }

    public class SolubilityProductSection
    {
        /// <summary>
        /// Ksp values are fixed at this temperature; there is no temperature correction for
        /// solubility products.
        /// </summary>
        [JsonProperty("T_ref")]
        public double TRef { get; set; } = 298.15;

        [JsonProperty("salts")]
        public List<SolubilityProductEntry> Salts { get; set; } = new List<SolubilityProductEntry>();
    }

    /// <summary>
    /// Wrapper for the temperature_dependence section.
    /// </summary>
    public class TemperatureDependenceSection
    {
        [JsonProperty("expression")]
        public string Expression { get; set; } = "";

        [JsonProperty("pairs")]
        public List<TemperaturePair> Pairs { get; set; } = new List<TemperaturePair>();
    }

    /// <summary>Root object for the E-NRTL JSON data file (multi-section format).</summary>
    public class ENRTLDatabaseRoot
    {
        /// <summary>
        /// Every section defaults to an empty instance, so a file that omits a section still
        /// deserializes with empty lists instead of nulls, unless the JSON sets it to null
        /// explicitly.
        /// </summary>
        [JsonProperty("metadata")]
        public DatabaseMetadata Metadata { get; set; } = new DatabaseMetadata();

        [JsonProperty("water_electrolyte_pairs")]
        public List<WaterElectrolytePair> WaterElectrolytePairs { get; set; } = new List<WaterElectrolytePair>();

        [JsonProperty("temperature_dependence")]
        public TemperatureDependenceSection TemperatureDependence { get; set; } = new TemperatureDependenceSection();

        [JsonProperty("electrolyte_electrolyte_pairs")]
        public List<ElectrolyteElectrolytePair> ElectrolyteElectrolytePairs { get; set; } = new List<ElectrolyteElectrolytePair>();

        [JsonProperty("tabulated_temperature_dependence")]
        public TabulatedTemperatureSection TabulatedTemperatureDependence { get; set; } = new TabulatedTemperatureSection();

        [JsonProperty("molecule_electrolyte_pairs")]
        public MoleculeElectrolyteSection MoleculeElectrolytePairs { get; set; } = new MoleculeElectrolyteSection();

        [JsonProperty("equilibrium_constants")]
        public EquilibriumConstantSection EquilibriumConstants { get; set; } = new EquilibriumConstantSection();

        [JsonProperty("solubility_products")]
        public SolubilityProductSection SolubilityProducts { get; set; } = new SolubilityProductSection();
    }

    /// <summary>
    /// Result of a tau lookup, including optional temperature correction.
    /// </summary>
    public class TauResult
    {
        /// <summary>
        /// T is the temperature at which the taus were evaluated, in K, and is what ToString
        /// prints.
        /// </summary>
        public double T { get; init; }
        public double TauWaterCa { get; init; }
        public double TauCaWater { get; init; }

        /// <summary>
        /// GWaterCa and GCaWater are carried with the taus, but only GWaterCa appears in ToString.
        /// </summary>
        public double GWaterCa { get; init; }

        public double GCaWater { get; init; }

        public double Alpha { get; init; }
        /// <summary>
        /// ToString labels a result that is not temperature-corrected as the 298 K reference, so
        /// this flag must be set whenever T differs from the reference.
        /// </summary>
        public bool IsTemperatureCorrected { get; init; }
        public string Salt { get; init; } = "";
        public string Source { get; init; } = "";

        public override string ToString()
        {
            return $"{Salt,-10} @ {T:F2} K | tau(w,ca)={TauWaterCa,8:F5}  tau(ca,w)={TauCaWater,8:F5}" +
                   $"  G(w,ca)={GWaterCa,8:F5}  [{(IsTemperatureCorrected ? "T-corr" : "ref 298K")}]";
        }
    }
}
