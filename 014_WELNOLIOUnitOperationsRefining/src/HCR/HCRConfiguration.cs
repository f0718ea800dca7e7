using System.Linq;

namespace WELNOLIO.UnitOperations.Refining.HCR
{
    /// <summary>
    /// All user-adjustable settings for the HCR model.
    /// </summary>
    public class HCRConfiguration
    {
        // ---------------------------------------------------------------
        // REACTOR OPERATING CONDITIONS
        // ---------------------------------------------------------------

        /// <summary>Reactor operating temperature (K).</summary>
        public double ReactorTemperature { get; set; } = 683.15;   // 683 K

        /// <summary>Reactor operating pressure (Pa).</summary>
        public double ReactorPressure { get; set; } = 150.0e4 * 10.0;   // 150 bar → Pa

        /// <summary>Liquid Hourly Space Velocity (h⁻¹).</summary>
        public double LHSV { get; set; } = 1.0;

        /// <summary>Target feed conversion (0–1).</summary>
        public double TargetConversion { get; set; } = 0.75;

        // ---------------------------------------------------------------
        // PRODUCT YIELD FRACTIONS
        // ---------------------------------------------------------------

        /// <summary>Total mass yield of light ends (C1–C4) relative to feed mass.</summary>
        public double BaseLightEnds { get; set; } = 0.05;

        /// <summary>Total mass yield of Naphtha cut.</summary>
        public double BaseNaphtha { get; set; } = 0.18;

        /// <summary>Total mass yield of Kerosene cut.</summary>
        public double BaseKerosene { get; set; } = 0.20;

        /// <summary>Total mass yield of Diesel cut.</summary>
        public double BaseDiesel { get; set; } = 0.32;

        /// <summary>Mass yield of unconverted oil (UCO).</summary>
        public double BaseUCO { get; set; } = 0.25;

        // ---------------------------------------------------------------
        // HYDROGEN CONSUMPTION
        // ---------------------------------------------------------------

        /// <summary>
        /// Hydrogen consumed per unit mass of hydrocarbon (kg H₂/kg).
        /// </summary>
        public double H2ConsumptionPerKgFeed { get; set; } = 0.025;

        /// <summary>
        /// When true, the feed PNA is used instead of the fixed Ref* values below.
        /// </summary>
        public bool UseFeedPNA { get; set; } = true;

        /// <summary>
        /// Reference P content of feedstock (mass fraction on a 0-1 basis).
        /// Typical vacuum gas oil: 50-60% paraffins
        /// </summary>
        public double RefParaffinMassFrac { get; set; } = 0.55;  // default 55%

        /// <summary>
        /// Reference A content of feedstock (mass fraction on a 0-1 basis).
        /// Typical VGO: 15-25% aromatics
        /// </summary>
        public double RefAromaticMassFrac { get; set; } = 0.20;  // default 20%

        /// <summary>
        /// Factor to calculate Conversion from paraffin content  (mass fraction) difference.
        /// </summary>
        public double ConversionPNAFactor { get; set; } = 0.25;

        /// <summary>
        /// Hydrogen multiplier for aromatics relative to paraffins.
        /// Aromatic saturation requires more H₂ than paraffin cracking (kgH2/kgA).
        /// Typical: 0.8 means 1% aromatics need 0.8% H₂ for saturation.
        /// </summary>
        public double H2AromaticFactor { get; set; } = 0.8;
    /// <summary>
    /// Exothermic heat per unit conversion (J/kg conv).
    /// </summary>
    public double HeatOfReactionPerKgConv { get; set; } = -2500000.0;

        // ---------------------------------------------------------------
        // CONTAMINANT REMOVAL FRACTIONS
        // ---------------------------------------------------------------

        /// <summary>Fraction of sulfur removed across reactor (0–1).</summary>
        public double SulfurRemovalFraction { get; set; } = 0.99;

        /// <summary>Fraction of nitrogen removed across reactor (0–1).</summary>
        public double NitrogenRemovalFraction { get; set; } = 0.90;

        // ---------------------------------------------------------------
        // PER-CUT CONTAMINANT SPLIT — S and N only
        // Fractions represent how the remaining (hydrotreated) S and N
        // distribute across product cuts.  They should sum to ~1.0.
        // ---------------------------------------------------------------

        public double SFracLightEnds { get; set; } = 0.05;
        /// <summary>
        /// The default S split sums to 1.00 (0.05 + 0.10 + 0.15 + 0.30 + 0.40). Nothing here
        /// enforces that sum, so a change to one fraction should be balanced by another.
        /// </summary>
        public double SFracNaphtha   { get; set; } = 0.10;
        public double SFracKerosene  { get; set; } = 0.15;
        public double SFracDiesel    { get; set; } = 0.30;
        /// <summary>
        /// For example, at SulfurRemovalFraction 0.99, 1% of inlet sulfur remains, and UCO gets
        /// 0.40 of it, which is 0.4% of inlet sulfur.
        /// </summary>
        public double SFracUCO       { get; set; } = 0.40;

        /// <summary>
        /// The default N split also sums to 1.00 (0.02 + 0.08 + 0.15 + 0.30 + 0.45) and puts more
        /// of its share on UCO than the sulfur split does.
        /// </summary>
        public double NFracLightEnds { get; set; } = 0.02;
        public double NFracNaphtha   { get; set; } = 0.08;
        public double NFracKerosene  { get; set; } = 0.15;
        public double NFracDiesel    { get; set; } = 0.30;
        /// <summary>
        /// For example, at NitrogenRemovalFraction 0.90, 10% of inlet nitrogen remains, and UCO
        /// gets 0.45 of it, which is 4.5% of inlet nitrogen.
        /// </summary>
        public double NFracUCO       { get; set; } = 0.45;

        // ---------------------------------------------------------------
        // CHEMICAL SURROGATE COMPOUNDS
        // ---------------------------------------------------------------

        public string LightEndsSurrogate { get; set; } = "Propane";
        /// <summary>
        /// Each surrogate is a single pure compound, given by name, that stands in for a whole cut.
        /// </summary>
        public string NaphthaSurrogate   { get; set; } = "Isooctane";
        public string KeroseneSurrogate  { get; set; } = "n-Dodecane";
        public string DieselSurrogate    { get; set; } = "n-Hexadecane";
    }
}
