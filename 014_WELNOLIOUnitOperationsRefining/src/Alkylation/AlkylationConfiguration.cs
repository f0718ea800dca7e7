namespace WELNOLIO.UnitOperations.Refining.Alkylation
{
    /// <summary>
    /// Configuration for the stoichiometric alkylation reactor.
    ///
    /// <para>
    /// Models the catalytic alkylation of olefins (typically butenes/propylenes from the FCC
    /// offgas) with isobutane, producing C7-C9 alkylate and a small C4 purge stream.
    /// </para>
    ///
    /// <para>
    /// Reaction: iC4 + olefin → alkylate (C7-C9)
    ///   iC4 + C3=  → iC7 (isoheptane)
    ///   iC4 + C4=  → iC8 (isooctane, the highest-value alkylate)
    ///
    /// Default performance (low-temperature HF catalyst, 10 C):
    /// - 98% olefin conversion
    /// - 1.10 MJ heat release per kg olefin
    /// - 94 RON gasoline blendstock
    /// </para>
    /// </summary>
    public class AlkylationConfiguration
    {
        /// <summary>Reactor outlet operating temperature (K). Default 283.15 K (10 C, low-temp HF).</summary>
        public double OperatingTemperature { get; set; } = 283.15;

        /// <summary>Reactor operating pressure (Pa). Default 700 kPa abs (~101 psia).</summary>
        public double OperatingPressure { get; set; } = 700000.0;

        /// <summary>Olefin conversion fraction (0-1). Default 0.98.</summary>
        public double OlefinConversion { get; set; } = 0.98;

        /// <summary>Isobutane to olefin molar ratio at reactor inlet. Default 8:1.</summary>
        public double IsoButaneToOlefinMolRatio { get; set; } = 8.0;

        /// <summary>Alkylate yield: kg alkylate per kg olefin consumed. Default 1.78.</summary>
        public double AlkylateYieldPerKgOlefin { get; set; } = 1.78;

        /// <summary>Heat of reaction: J per kg olefin consumed. Default 1.10 MJ.</summary>
        public double HeatReleasePerKgOlefin { get; set; } = 1.10e6;

        /// <summary>Reactor outlet alkylate RON (research octane number). Default 94.</summary>
        public double AlkylateRON { get; set; } = 94.0;

        /// <summary>Compound used to model the C7-C9 alkylate blendstock in the outlet stream.</summary>
        public string AlkylateSurrogate { get; set; } = "Isooctane";

        /// <summary>Compound used to model the C4 purge in the outlet stream.</summary>
        public string PurgeSurrogate { get; set; } = "N-butane";
    }
}
