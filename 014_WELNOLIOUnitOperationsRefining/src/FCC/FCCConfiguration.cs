/*
 * Holds the settings and the output record for a fluid catalytic cracking unit model, and the
 * classes carry no logic. FCCConfiguration gathers operating conditions, base yields, kinetic
 * constants, sulfur and nitrogen splits, and surrogate names. FCCResults records the feed
 * conditions, conversion, five FCCProductResult products, coke, deposited metals and kinetic
 * rates. Coke sits in separate fields of FCCResults rather than in its own product record.
 */
using WELNOLIO.UnitOperations.Refining.Shared;
namespace WELNOLIO.UnitOperations.Refining.FCC
{
    public class FCCConfiguration
    {
        public FCCYieldMethod YieldMethod { get; set; }
        // Operating
        public double ReactorTemperature { get; set; } = 500 + 273.15;
        public double ReactorPressure { get; set; } = 250000.0;
        public double CatalystOilRatio { get; set; } = 7.0;
        public double RiserResidenceTime { get; set; } = 3.0;
        public double TargetConversion { get; set; } = 0.75;

        // Base yields (mass fractions)
        public double BaseDryGas { get; set; } = 0.035;
        public double BaseLPG { get; set; } = 0.18;
        public double BaseGasoline { get; set; } = 0.48;
        public double BaseLCO { get; set; } = 0.12;
        public double BaseSlurry { get; set; } = 0.135;
        public double BaseCoke { get; set; } = 0.05;
        public double CokeFromCCRFactor { get; set; } = 0.8;

        // Feed PNA
        public bool UseFeedPNA { get; set; } = true;
        /// <summary>
        /// The reference paraffin and aromatic defaults total 0.80, which leaves 0.20 of the
        /// reference feed for the remaining class.
        /// </summary>
        public double RefParaffinMassFrac { get; set; } = 0.55;
        public double RefAromaticMassFrac { get; set; } = 0.25;
        public double ConversionPNAFactor { get; set; } = 0.4;
        public double CokeAromaticFactor { get; set; } = 0.6;

        // Weekman-Nace kinetics
        public double WeekmanK0_1 { get; set; } = 25.0;
        public double WeekmanK0_2 { get; set; } = 2.0;
        public double WeekmanK0_3 { get; set; } = 8.0;
        public double WeekmanEa_1 { get; set; } = 57000.0;
        public double WeekmanEa_2 { get; set; } = 75000.0;
        public double WeekmanEa_3 { get; set; } = 60000.0;
        public double WeekmanTref { get; set; } = 773.15;

        // Kinetic lump fractions
        public double KineticDryGasFraction { get; set; } = 0.20;
        public double KineticLPGFraction { get; set; } = 0.55;
        public double KineticCokeFraction { get; set; } = 0.25;
        public double UnconvertedLCOFraction { get; set; } = 0.47;

        // Sulfur partitioning
        public double SFracDryGas { get; set; } = 0.45;
        public double SFracLPG { get; set; } = 0.05;
        public double SFracGasoline { get; set; } = 0.10;
        public double SFracLCO { get; set; } = 0.15;
        public double SFracSlurry { get; set; } = 0.20;
        public double SFracCoke { get; set; } = 0.05;

        // Nitrogen partitioning
        public double NFracDryGas { get; set; } = 0.05;
        public double NFracLPG { get; set; } = 0.02;
        public double NFracGasoline { get; set; } = 0.08;
        public double NFracLCO { get; set; } = 0.25;
        public double NFracSlurry { get; set; } = 0.40;
        public double NFracCoke { get; set; } = 0.20;

        // Energy
        public double CokeCombustionHeat { get; set; } = 32e6;

        // Compound surrogates per product stream
        public string DryGasSurrogate { get; set; } = "Methane";
        public string LPGSurrogate { get; set; } = "Propane";
        public string GasolineSurrogate { get; set; } = "Isooctane";
        public string LCOSurrogate { get; set; } = "n-Hexadecane";
    }

    public class FCCProductResult
    {
        public string Name { get; set; }
        public double MassFlow { get; set; }
        public double MassYield { get; set; }
        public double SulfurWtPct { get; set; }
        public double NitrogenWtPct { get; set; }
    }

    public class FCCResults
    {
        public CutContaminants Inlet { get; set; } = new CutContaminants();
        public double FeedMassFlow { get; set; }
        public double FeedMolarFlow { get; set; }
        public double FeedTemperature { get; set; }
        public double FeedPressure { get; set; }

        // Feed PNA
        public CutPNA FeedPNA { get; set; } = new CutPNA();

        // Products
        public double Conversion { get; set; }
        /// <summary>
        /// Each product starts with its display name already set, so Name is filled before any flow
        /// is assigned.
        /// </summary>
        public FCCProductResult DryGas { get; set; } = new FCCProductResult { Name = "Dry Gas" };
        public FCCProductResult LPG { get; set; } = new FCCProductResult { Name = "LPG" };
        public FCCProductResult Gasoline { get; set; } = new FCCProductResult { Name = "Gasoline" };
        public FCCProductResult LCO { get; set; } = new FCCProductResult { Name = "LCO" };
        public FCCProductResult Slurry { get; set; } = new FCCProductResult { Name = "Slurry" };
        /// <summary>
        /// Coke is tracked through these separate fields rather than an FCCProductResult, so it has
        /// no Name or MassYield entry.
        /// </summary>
        public double CokeMassFlow { get; set; }
        public double CokeSulfurWtPct { get; set; }
        public double CokeNitrogenWtPct { get; set; }
        public double MetalsNiDepositedKgPerS { get; set; }
        public double MetalsVDepositedKgPerS { get; set; }
        public double MetalsFeDepositedKgPerS { get; set; }
        public double MetalsNaDepositedKgPerS { get; set; }
        public double RegeneratorDuty { get; set; }
        public double WeekmanK1 { get; set; }
        public double WeekmanK2 { get; set; }
        public double WeekmanK3 { get; set; }
        public double KineticVGOConversion { get; set; }
        public double KineticGasolineYield { get; set; }
    }
}
