namespace WELNOLIO.CorrosionScaling.Models
{
    /// <summary>
    /// Members are declared in rising order of severity.
    /// </summary>
    public enum CorrosionRisk
    {
        Negligible,
        Low,
        Moderate,
        High,
        Severe
    }
    /// <summary>
    /// Declaration order is not LSI order. ClassifyCaCO3Risk returns Dissolving below -1.0 and None
    /// from -1.0 up to -0.5, but Dissolving has the higher numeric value.
    /// </summary>
    public enum ScalingRisk
    {
        None,
        Dissolving,
        Stable,
        Tendency,
        High,
        Severe
    }
    
    public enum IntegrityStatus { Acceptable, ActionRequired, ImmediateAttention, Retired }
    
    /// <summary>
    /// The grouping comments only sort the members. They carry no numeric values.
    /// </summary>
    public enum InhibitorType
    {
        // Film-forming
        FilmForming_Amine,
        FilmForming_Phosphate,
        // Cathodic / anodic
        Cathodic_ZincSalt,
        AnodicAnodic_Chromate,
        // Scale / threshold
        Threshold_HEDP,
        Threshold_ATMP,
        Threshold_DTPMP,
        Threshold_Polyacrylate,
        // Crystal modifier
        CrystalModifier_Sulfonated,
        // pH adjustment
        pH_Adjustment_Caustic,
        pH_Adjustment_CO2,
        // Acid
        AcidTreatment_HCl
    }
    
    /// <summary>Pipeline material grade</summary>
    public enum SteelGrade
    {
        CarbonSteel,       // X52, X65 — standard pipeline
        LowAlloy13Cr,      // 13Cr — corrosion resistant
        Duplex2205,        // High CRA
        Inconel625,        // Nickel-based
        TitaniumGr2
    }
}
