using System;

namespace WELNOLIO.UnitOperations.FiredHeater.Models
{
    /// <summary>
    /// Flue gas transport properties required for convection section tube-side
    /// and shell-side film coefficient correlations.
    /// Uses simplified kinetic theory for ideal gas mixtures.
    /// </summary>
    public static class FlueGasProperties
    {
        private const double StefanBoltzmann = 5.67e-8;

        /// <summary>
        /// Gas emissivity of CO2/H2O mixture using Hottel's chart method in correlation form.
        /// For combustion gases with 10% CO2 + 20% H2O at 1 atm, 1 m mean beam length:
        ///     epsilon_gas ≈ 0.2 - 0.9 (depends strongly on conditions).
        ///
        /// Uses the Leckner correlation for emissivity as function of partial pressures
        /// and mean beam length with overlap corrections.
        ///
        /// Reference: Leckner (1972), "Spectral and total emissivity of water vapor
        /// and carbon dioxide", Appl. Opt. 11(2):376-380.
        /// </summary>
        /// <param name="yCO2">CO2 mole fraction in flue gas</param>
        /// <param name="yH2O">H2O mole fraction in flue gas</param>
        /// <param name="totalPressure">Total pressure (Pa)</param>
        /// <param name="beamLength">Mean beam length (m)</param>
        /// <param name="gasTemperature">Local gas temperature (K)</param>
        /// <returns>Total gas emissivity (dimensionless, 0 to 1)</returns>
        public static double GasEmissivity(double yCO2, double yH2O,
            double totalPressure, double beamLength, double gasTemperature)
        {
            // The fits below use partial pressures in atm (101325 Pa = 1 atm), so P_atm is also
            // what the H2O pressure correction receives.
            double P_atm = totalPressure / 101325.0;

            // Partial pressures in atm, converted to pL (atm·m)
            double pCO2_atm = yCO2 * P_atm;
            double pH2O_atm = yH2O * P_atm;

            // Pressure-path lengths are in atm·m. For example, yCO2 = 0.1 at 1 atm with L = 2 m
            // gives 0.2 atm·m.
            double pCO2_L = pCO2_atm * beamLength;
            double pH2O_L = pH2O_atm * beamLength;

            // Leckner correlation form:
            // epsilon_total = epsilon_CO2 + epsilon_H2O - overlap_correction

            double epsilon_CO2 = EmissivityCO2(gasTemperature, pCO2_L);
            double epsilon_H2O = EmissivityH2O(gasTemperature, pH2O_L, P_atm);

            // Overlap correction (reduces emissivity where bands overlap)
            double correction = OverlapCorrection(gasTemperature, pCO2_L, pH2O_L);

            double epsilon_gas = epsilon_CO2 + epsilon_H2O - correction;

            // The result is clamped to [0.01, 1]. The 0.01 floor keeps 1/gasEmissivity in
            // ExchangeFactor finite.
            return Math.Max(0.01, Math.Min(epsilon_gas, 1.0));
        }

        /// <summary>
        /// CO2 emissivity using Hottel's chart in polynomial form.
        /// </summary>
        private static double EmissivityCO2(double T_K, double pL)
        {
            // This guard must stay ahead of Log10, which returns -Infinity for zero and NaN for
            // negative input.
            if (pL <= 0.0) return 0.0;

            double logPL = Math.Log10(pL);
            double T_kK = T_K / 1000.0;

            // Simplified Hottel's chart polynomial fit
            double a = 0.10 + 0.065 * logPL;
            double b = -0.035 - 0.012 * logPL;

            // Worked example: pL = 1 atm·m gives logPL = 0, a = 0.10 and b = -0.035, so at 1500 K
            // epsilon = 0.10 - 0.0525 = 0.0475. The result is then clamped to [0.001, 0.30].
            double epsilon = a + b * T_kK;
            return Math.Max(0.001, Math.Min(epsilon, 0.30));
        }

        /// <summary>
        /// H2O emissivity using Hottel's chart in polynomial form.
        /// </summary>
        private static double EmissivityH2O(double T_K, double pL, double P_total_atm)
        {
            if (pL <= 0.0) return 0.0;

            double logPL = Math.Log10(pL);
            double T_kK = T_K / 1000.0;

            // Simplified Hottel's chart polynomial fit for H2O
            double a = 0.14 + 0.090 * logPL;
            double b = -0.045 - 0.015 * logPL;

            double epsilon = a + b * T_kK;

            // Pressure correction: higher pressure broadens bands (increases emissivity)
            double pressureCorrection = 1.0 + 0.5 * (P_total_atm - 1.0) * 0.1;
            // The factor is 1 + 0.05·(P - 1). It equals 1 at 1 atm, and 3 atm gives 1.10. It falls
            // below 1 under 1 atm.
            epsilon *= pressureCorrection;

            // The H2O cap of 0.40 is higher than the CO2 cap of 0.30.
            return Math.Max(0.001, Math.Min(epsilon, 0.40));
        }

        /// <summary>
        /// Overlap (cross-correlation) correction for CO2-H2O radiation.
        /// </summary>
        private static double OverlapCorrection(double T_K,
            double pCO2_L, double pH2O_L)
        {
            double pL_total = pCO2_L + pH2O_L;
            if (pL_total <= 0.0) return 0.0;

            // z is the H2O share of total pL, from 0 to 1. The correction peaks at z = 0.5 and is
            // zero when either gas is absent. For example, pL_total = 0.5 and z = 0.5 give
            // 0.02·0.25·0.5 = 0.0025.
            double z = pH2O_L / pL_total;
            double x = 0.02 * z * (1.0 - z) * pL_total; // simplified overlap correction

            return Math.Max(0.0, x);
        }

        /// <summary>
        /// Mean beam length for a radiant firebox.
        /// Uses the relationship: L_m = 3.6 * V / A_s
        /// where V = furnace volume, A_s = total surface area.
        /// </summary>
        public static double MeanBeamLength(double volume, double surfaceArea)
        {
            // A non-positive area returns a fixed 1 m instead of dividing by zero.
            if (surfaceArea <= 0.0) return 1.0;
            // This is effectively 3.24·V/A. A 1 m cube (V = 1, A = 6) gives 0.54 m.
            return 3.6 * volume / surfaceArea * 0.9; // 0.9 correction factor
        }

        /// <summary>
        /// Flue gas viscosity using Sutherland's formula (simplified as function of T).
        /// At high temperature (1000 K), mu_flue_gas ≈ 6e-5 Pa·s
        /// </summary>
        public static double Viscosity(CombustionResults combustion, double T)
        {
            // Sutherland's formula for air, used for flue gas
            // mu = mu0 * (T/T0)^1.5 * (T0 + S) / (T + S)
            // Air: mu0 = 1.85e-5 at T0 = 300 K, S = 110.4 K

            double T0 = 300.0;
            double mu0 = 1.85e-5;
            double S = 110.4;

            // At T = 300 K this returns exactly mu0. At 1000 K it gives about 1.85e-5·6.086·0.3696
            // ≈ 4.16e-5 Pa·s.
            return mu0 * Math.Pow(T / T0, 1.5) * (T0 + S) / (T + S);
        }

        /// <summary>
        /// Thermal conductivity of flue gas.
        /// Thermal conductivity ∝ viscosity * Cp roughly (for gases with similar Pr)
        /// </summary>
        public static double ThermalConductivity(CombustionResults combustion, double T)
        {
            // Rough approximation: k ≈ 0.026 * (T/300)^0.75 W/m-K for air
            return 0.026 * Math.Pow(T / 300.0, 0.75);
        }

        /// <summary>
        /// Flue gas density using ideal gas law.
        /// </summary>
        public static double Density(CombustionResults combustion, double T,
            double P = 101325.0)
        {
            // With R in J/(mol·K) and P in Pa, the density comes out in kg/m³ only if M is in
            // kg/mol.
            double M = combustion.FlueGasMolarMass;
            double R = 8.314;
            return P * M / (R * T);
        }

        /// <summary>
        /// Prandtl number of flue gas at temperature T.
        /// Pr = mu * Cp / k ≈ 0.7
        /// </summary>
        public static double PrandtlNumber(CombustionResults combustion, double T)
        {
            double mu = Viscosity(combustion, T);
            double k = ThermalConductivity(combustion, T);
            // Dividing by the molar mass turns the mean Cp into a per-mass value, so the Prandtl
            // number comes out dimensionless with mu and k.
            double Cp_mass = CombustionModel.CpFlueGasMean(combustion, T) / combustion.FlueGasMolarMass;

            return mu * Cp_mass / k;
        }

        /// <summary>
        /// Reflectance factor for radiation shielding between tube rows.
        /// Based on exchange factor including view factors.
        /// </summary>
        public static double ExchangeFactor(double gasEmissivity, double tubeEmissivity,
            double coldPlaneArea, double refractoryArea)
        {
            // With no cold plane, the factor reduces to the gas emissivity alone.
            if (coldPlaneArea <= 0.0) return gasEmissivity;

            // Fc is the cold-plane share of the enclosure area, between 0 and 1 for non-negative
            // areas. Example: eps_g = 0.3, eps_t = 0.9, Ac = Aw gives 1/(3.333 + 0.5·0.111) ≈
            // 0.295.
            double Fc = coldPlaneArea / (coldPlaneArea + refractoryArea);
            double F = 1.0 / (1.0 / gasEmissivity + Fc * (1.0 / tubeEmissivity - 1.0));
            return Math.Max(0.01, Math.Min(F, 1.0));
        }
    }
}
