namespace WELNOLIO.UnitOperations.Refining.Reformer
{
    /// <summary>
    /// Operating conditions and product-slate parameters for the
    /// catalytic reformer model.
    /// </summary>
    public class ReformerConfiguration
    {
        /// <summary>Average reactor temperature (K).</summary>
        public double ReactorTemperature { get; set; } = 793.15;

        /// <summary>Reactor pressure (Pa).</summary>
        public double ReactorPressure { get; set; } = 1.5e6;

        /// <summary>Liquid hourly space velocity based on one reactor.</summary>
        public double LHSV { get; set; } = 1.5;

        /// <summary>Total net heater duty per kg of feed to all reactors (J/kg).</summary>
        public double HeaterDutyPerKgFeed { get; set; } = 500000;

        /// <summary>Base severity estimate before feed PNA adjustment (RON).</summary>
        public double BaseSeverityRON { get; set; } = 95.0;

        /// <summary>Target severity of the reformate (RON).</summary>
        public double TargetSeverityRON { get; set; } = 98.0;

        /// <summary>Selectivity-tuning constants for net H2, light ends and reformate (mass fractions).</summary>
        public double BaseH2 { get; set; } = 0.028;
        /// <summary>
        /// The default base fractions sum to 1.0 (0.028 + 0.110 + 0.862), so together they cover
        /// the whole feed mass. Keep that sum when changing any one of them.
        /// </summary>
        public double BaseLightEnds { get; set; } = 0.110;
        public double BaseReformate { get; set; } = 0.862;
        /// <summary>
        /// For example, the 3 RON gap between the default base (95) and target (98) gives 3 ×
        /// 0.0015 = 0.0045 for H2 and 3 × 0.0060 = 0.018 for light ends.
        /// </summary>
        public double H2SensitivityPerRON { get; set; } = 0.0015;
        public double LightEndsSensitivityPerRON { get; set; } = 0.0060;

        /// <summary>If true, applies a feed PNA adjustment to the base mass balance.</summary>
        public bool UseFeedPNA { get; set; } = true;

        /// <summary>Reference feed paraffin mass fraction used in the PNA adjustment.</summary>
        public double RefParaffinMassFrac { get; set; } = 0.45;

        /// <summary>Mass fraction change applied to H2 per unit change in feed paraffin fraction.</summary>
        public double H2PNAFactor { get; set; } = 0.6;

        /// <summary>Mass fraction change applied to light ends per unit change in feed paraffin fraction.</summary>
        public double LightEndsPNAFactor { get; set; } = 0.4;

        // --- Defaults fed into the Product Cut Splitters ---

        public double SFracH2 { get; set; }
        /// <summary>
        /// SFracH2 has no initializer and so defaults to 0. With 0.8 and 0.2, the three sulfur
        /// fractions sum to 1.0.
        /// </summary>
        public double SFracLightEnds { get; set; } = 0.8;
        public double SFracReformate { get; set; } = 0.2;
        /// <summary>
        /// NFracH2 likewise defaults to 0, so the nitrogen fractions are 0 + 0.7 + 0.3 = 1.0.
        /// </summary>
        public double NFracH2 { get; set; }
        public double NFracLightEnds { get; set; } = 0.7;
        public double NFracReformate { get; set; } = 0.3;

        // --- Surrogate molecules used to spike the pseudocomponent products ---

        public string H2Surrogate { get; set; } = "Hydrogen";
        public string LightEndsSurrogate { get; set; } = "Propane";
        public string ReformateSurrogate { get; set; } = "Toluene";
    }
}
