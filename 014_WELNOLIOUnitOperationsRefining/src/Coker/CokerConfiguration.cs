/*
 * Holds settings for a coker model: heater and drum conditions, coefficients for coke, gas and
 * naphtha yields, sulfur and nitrogen split fractions for six products, and surrogate component
 * names. It is a plain property bag with public setters and no checks, so any value, even a
 * negative or out-of-range one, is kept as given.
 */
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.UnitOperations.Refining.Coker
{
    public class CokerConfiguration
    {
        public double HeaterOutletTemperature { get; set; } = 768.15;

        public double DrumPressure { get; set; } = 400000.0;

        public double HeaterDutyPerKgFeed { get; set; } = 150000.0;

        public double CokeFromCCRFactor { get; set; } = 1.6;

        public double GasBase { get; set; } = 7.8;

        public double GasCCRSlope { get; set; } = 0.144;

        public double NaphthaBase { get; set; } = 11.29;

        public double NaphthaCCRSlope { get; set; } = 0.343;

        public double DryGasOfTotalGas { get; set; } = 0.4;

        public double LGOofGasOil { get; set; } = 0.55;

        public double FallbackCCR { get; set; } = 18.0;

        public bool UseFeedPNA { get; set; } = true;

        public double RefAromaticMassFrac { get; set; } = 0.4;

        public double RefParaffinMassFrac { get; set; } = 0.3;

        public double CokeAromaticFactor { get; set; } = 0.5;

        public double GasParaffinFactor { get; set; } = 0.4;

        /// <summary>
        /// The six SFrac defaults total exactly 1.00 (0.08 + 0.05 + 0.08 + 0.18 + 0.30 + 0.31), but
        /// nothing here keeps that total when one of them is changed.
        /// </summary>
        public double SFracDryGas { get; set; } = 0.08;

        public double SFracLPG { get; set; } = 0.05;

        public double SFracNaphtha { get; set; } = 0.08;

        public double SFracLGO { get; set; } = 0.18;

        public double SFracHGO { get; set; } = 0.30;

        public double SFracCoke { get; set; } = 0.31;

        /// <summary>
        /// The six NFrac defaults also total 1.00 (0.02 + 0.01 + 0.05 + 0.12 + 0.25 + 0.55), and
        /// coke takes the largest share.
        /// </summary>
        public double NFracDryGas { get; set; } = 0.02;

        public double NFracLPG { get; set; } = 0.01;

        public double NFracNaphtha { get; set; } = 0.05;

        public double NFracLGO { get; set; } = 0.12;

        public double NFracHGO { get; set; } = 0.25;

        public double NFracCoke { get; set; } = 0.55;

        /// <summary>
        /// Surrogate names are free strings, and nothing here checks that they name a known
        /// component.
        /// </summary>
        public string DryGasSurrogate { get; set; } = "Methane";

        public string LPGSurrogate { get; set; } = "Propane";

        public string NaphthaSurrogate { get; set; } = "Isooctane";

        public string LGOSurrogate { get; set; } = "n-Dodecane";
    }
}
