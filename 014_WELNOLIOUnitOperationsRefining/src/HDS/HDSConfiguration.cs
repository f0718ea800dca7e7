/*
 * Holds tunable reactor, kinetic and hydrogen-use settings as mutable properties with preset
 * defaults; nothing here checks ranges or keeps related values consistent.
 */
namespace WELNOLIO.UnitOperations.Refining.HDS
{
    public class HDSConfiguration
    {
        public double ReactorTemperature { get; set; } = 623.15;
        public double ReactorPressure { get; set; } = 4e6;
        /// <summary>
        /// Defaults to 90% of ReactorPressure (3.6e6 of 4e6), but the two are set independently, so
        /// changing one never updates the other.
        /// </summary>
        public double H2PartialPressure { get; set; } = 3.6e6;
        public double LHSV { get; set; } = 2.0;
        public double H2ToOilRatio { get; set; } = 300.0;
        public double ReactionOrder { get; set; } = 1.5;
        public double PreExponentialK0 { get; set; } = 1.5e8;
        public double ActivationEnergy { get; set; } = 110000;
        public double H2PressureOrder { get; set; } = 1.0;
        public double MercaptanConversion { get; set; } = 0.99;
        public bool EnableHDN { get; set; } = true;
        /// <summary>
        /// Nitrogen has its own kinetic values, separate from the sulfur ones; by default its
        /// factor is lower and its activation energy higher.
        /// </summary>
        public double NitrogenPreExponentialK0 { get; set; } = 5.0e7;
        public double NitrogenActivationEnergy { get; set; } = 140000;
        public double NitrogenReactionOrder { get; set; } = 1.5;
        public double H2ConsumptionPerSulfur { get; set; } = 2.2;
        public double H2ConsumptionPerNitrogen { get; set; } = 3.5;
        public bool UseFeedPNA { get; set; } = true;
        public double AromaticSaturationFraction { get; set; } = 0.20;
        public double H2PerKgAromaticSaturated { get; set; } = 0.04;
    }
}
