namespace WELNOLIO.UnitOperations.Refining.Amine
{
    /// <summary>
    /// Fractions are kept as entered. Calculate clamps a copy on each run and never writes the
    /// clamped value back here.
    /// </summary>
    public class AmineConfiguration
    {
        public double OperatingTemperature { get; set; } = 40.0 + 273.15;
        /// <summary>
        /// In Pa. When not above zero, the acid gas outlet takes the feed pressure instead.
        /// </summary>
        public double OperatingPressure { get; set; } = 600000.0;

        /// <summary>Fraction of H₂S removed to the acid gas stream (0-1).</summary>
        public double H2SRemovalFraction { get; set; } = 0.995;

        /// <summary>Fraction of CO₂ removed (0-1). Below H₂S in selectivity.</summary>
        public double CO2RemovalFraction { get; set; } = 0.30;

        /// <summary>Fraction of every other compound carried over to the acid gas (clamped to 0-0.2).</summary>
        public double HydrocarbonSlipFraction { get; set; } = 0.005;

        /// <summary>Lean amine circulation rate expressed as L/s per mol/s of H₂S removed.
        ///  Used for reporting only.</summary>
        public double AmineCirculationLmolPerMolH2S { get; set; } = 15.0;

        /// <summary>
        /// Matched case-insensitively against the feed's compound keys.
        /// </summary>
        public string H2SCompound { get; set; } = "Hydrogen sulfide";
        public string CO2Compound { get; set; } = "Carbon dioxide";
    }
}
