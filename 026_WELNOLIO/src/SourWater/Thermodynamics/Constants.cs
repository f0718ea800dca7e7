/*
 * Holds fixed reference data for sour-water chemistry: the gas constant, the 298.15 K reference
 * temperature, equilibrium constants at that temperature for water, H2S, NH3, CO2 and HCN, and
 * further per-species parameters. Only Ka_NH4 is derived, as Kw_25 / Kb_NH3 = 1.01e-14 / 1.80e-5 ≈
 * 5.61e-10, so changing either input changes it at compile time.
 */
namespace SourWater.Thermodynamics
{
    public static class Constants
    {
        public const double R = 8.314;
        public const double T_REF = 298.15;

        public const double Kw_25 = 1.01e-14;

        public const double Ka1_H2S = 1.02e-7;
        public const double Ka2_H2S = 1.30e-14;

        public const double Kb_NH3 = 1.80e-5;
        public const double Ka_NH4 = Kw_25 / Kb_NH3;

        public const double Ka1_CO2 = 4.30e-7;
        public const double Ka2_CO2 = 4.70e-11;

        public const double Ka_HCN = 6.20e-10;

        public const double dH_Ka1_H2S = 22100.0;   // NBS tables (Wagman et al. 1982)
        public const double dH_Ka2_H2S = -16000.0;
        public const double dH_Kb_NH3 = 3600.0;     // NBS tables (Wagman et al. 1982)
        public const double dH_Ka1_CO2 = 4100.0;
        public const double dH_Ka2_CO2 = 14900.0;
        public const double dH_Ka_HCN = 12100.0;
        public const double dH_Kw = 55800.0;

        public const double H25_H2S = 1013.0;
        public const double H25_NH3 = 1.76;
        public const double H25_CO2 = 2980.0;
        public const double H25_HCN = 8.40;

        public const double CH_H2S = 2100.0;
        public const double CH_NH3 = 4100.0;
        public const double CH_CO2 = 2400.0;
        public const double CH_HCN = 3300.0;
    }
}
