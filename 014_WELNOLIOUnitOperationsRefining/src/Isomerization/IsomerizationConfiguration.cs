namespace WELNOLIO.UnitOperations.Refining.Isomerization
{
    /// <summary>
    /// Operating conditions and product-slate parameters for the C5/C6 light-naphtha
    /// isomerization model (chlorided-alumina catalyst, once-through).
    /// </summary>
    public class IsomerizationConfiguration
    {
        /// <summary>Reactor temperature (K). 0 or below means the feed temperature.</summary>
        public double ReactorTemperature { get; set; } = 423.15;

        /// <summary>Reactor pressure (Pa). 0 or below means the feed pressure.</summary>
        public double ReactorPressure { get; set; } = 3.0e6;

        /// <summary>Liquid hourly space velocity (1/h).</summary>
        public double LHSV { get; set; } = 2.0;

        /// <summary>Heater duty per kg of feed (J/kg).</summary>
        public double HeaterDutyPerKgFeed { get; set; } = 150000;

        /// <summary>Base mass yields of isomerate and light ends; rescaled to their sum.</summary>
        public double BaseIsomerate { get; set; } = 0.97;
        public double BaseLightEnds { get; set; } = 0.03;

        /// <summary>If true, the isomerate yield is corrected for the feed aromatic content.</summary>
        public bool UseFeedPNA { get; set; } = true;

        /// <summary>Reference feed aromatic mass fraction of the PNA correction.</summary>
        public double RefAromaticMassFrac { get; set; } = 0.02;

        /// <summary>Relative isomerate loss per unit of feed aromatic fraction above the reference.</summary>
        public double IsomerateAromaticPenalty { get; set; } = 2.0;

        /// <summary>Sulfur and nitrogen partition between the products (fractions, rescaled to sum 1).</summary>
        public double SFracIsomerate { get; set; } = 0.9;
        public double SFracLightEnds { get; set; } = 0.1;
        public double NFracIsomerate { get; set; } = 0.9;
        public double NFracLightEnds { get; set; } = 0.1;

        /// <summary>Research octane numbers of the feed and of the isomerate.</summary>
        public double FeedRON { get; set; } = 70.0;
        public double IsomerateRON { get; set; } = 87.0;

        /// <summary>Compounds that carry each product in its outlet stream.</summary>
        public string IsomerateSurrogate { get; set; } = "Isopentane";
        public string LightEndsSurrogate { get; set; } = "Propane";
    }
}
