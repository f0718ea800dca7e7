using System;
using WELNOLIO.UnitOperations.FiredHeater.Enums;

namespace WELNOLIO.UnitOperations.FiredHeater.Models
{
    /// <summary>
    /// Radiant section calculation results
    /// </summary>
    public class RadiantSectionResults
    {
        /// <summary>
        /// Heat absorbed in radiant section (W)
        /// </summary>
        public double DutyAbsorbed { get; set; }

        /// <summary>
        /// Bridgewall (exit) temperature of flue gas (K)
        /// </summary>
        public double BridgewallTemperature { get; set; }

        /// <summary>
        /// Average tube skin temperature (K)
        /// </summary>
        public double AverageTubeSkinTemperature { get; set; }

        /// <summary>
        /// Maximum tube skin temperature (K)
        /// </summary>
        public double MaxTubeSkinTemperature { get; set; }

        /// <summary>
        /// Average heat flux across tube surface (W/m²)
        /// </summary>
        public double AverageHeatFlux { get; set; }

        /// <summary>
        /// Maximum heat flux (W/m²) - typically at burner tip level
        /// </summary>
        public double MaxHeatFlux { get; set; }

        /// <summary>
        /// Estimated gas emissivity
        /// </summary>
        public double GasEmissivity { get; set; }

        /// <summary>
        /// Exchange factor between gas and tube surfaces
        /// </summary>
        public double ExchangeFactor { get; set; }

        /// <summary>
        /// Fraction of total heat duty absorbed in radiant section
        /// </summary>
        public double FractionOfTotalDuty { get; set; }

        /// <summary>
        /// Radiant section efficiency: Q_absorbed / Q_released
        /// </summary>
        public double Efficiency { get; set; }

        /// <summary>
        /// Mean beam length (m)
        /// </summary>
        public double MeanBeamLength { get; set; }
    }

    /// <summary>
    /// Zone-based radiation heat transfer model for the radiant section of a fired heater.
    /// Uses simplified two-zone model: combustion gas zone (high temperature, inner)
    /// and wall/tube zone (lower temperature, outer).
    /// 
    /// Reference: API 560 Radiant section rating methodology.
    /// </summary>
    public static class RadiantSectionModel
    {
        private const double StefanBoltzmann = 5.67e-8;

        /// <summary>
        /// Calculate radiant section heat absorption and temperature profile.
        /// </summary>
        /// <param name="geometry">Radiant section geometry</param>
        /// <param name="combustion">Combustion results</param>
        /// <param name="processFluidTemp">Process fluid temperature in radiant tubes (K)</param>
        /// <param name="wallLossFraction">Fraction of heat lost through radiant walls</param>
        /// <param name="pressure">Furnace pressure (Pa)</param>
        /// <returns>Radiant section results</returns>
        public static RadiantSectionResults Calculate(RadiantSectionGeometry geometry,
            CombustionResults combustion, double processFluidTemp,
            double wallLossFraction = 0.02, double pressure = 101325.0)
        {
            var results = new RadiantSectionResults();

            // Geometry
            double volume = geometry.Length * geometry.Width * geometry.Height;
            // The area counts four walls plus a single L×W end face. It is used only for the mean
            // beam length.
            double surfaceArea = 2 * (geometry.Length * geometry.Height + geometry.Width * geometry.Height) +
                                 geometry.Length * geometry.Width;
            double Lm = FlueGasProperties.MeanBeamLength(volume, surfaceArea);
            results.MeanBeamLength = Lm;

            // Exchange areas
            double Ac = geometry.TubePlaneArea;
            double Aw = geometry.RefractoryArea;
            double As = geometry.TotalTubeSurfaceArea;

            // Effective tube radiation area
            double As_eff = geometry.AlphaFactor * Ac;

            // Total heat released
            double Q_released = combustion.HeatReleased; // positive, W

            // Wall loss (typically 1-3% of firing rate)
            double Q_walls = Q_released * wallLossFraction;

            // Heat available for absorption
            double Q_absorbed_total = Q_released - Q_walls;

            // Energy balance in radiant section:
            // Q_released = Q_absorbed_radiant + Q_bridgewall + Q_walls + Q_convection_to_tubes
            // Simplified: treat convection within radiant section as third mode

            // Get flue gas mole fractions for emissivity calculation
            (double yCO2, double yH2O, double, double, double) xFG =
                combustion.FlueGasMoleFractions;

            // Reference temperature for flue gas sensible heat
            double T_ref = 298.15;
            // Initial guess for tube surface temperature
            double T_tube = processFluidTemp + 50.0;

            // Newton-Raphson iteration
            double T_bridgewall_prev = 1100.0;
            const int maxIter = 200;
            const double tol = 0.05; // K

            // Newton iteration on the bridgewall temperature. The residual is absorbed heat plus
            // flue gas sensible heat above 298.15 K, minus the heat released net of wall loss.
            // T_tube stays fixed at fluid + 50 K throughout.
            for (int iter = 0; iter < maxIter; iter++)
            {
                // Mean flame temperature (between adiabatic and bridgewall)
                double T_mean = (combustion.AdiabaticFlameTemperature + T_bridgewall_prev) / 2.0;

                // Compute gas emissivity
                double epsilon_gas = FlueGasProperties.GasEmissivity(
                    xFG.yCO2, xFG.yH2O, pressure, Lm, T_mean);
                results.GasEmissivity = epsilon_gas;

                // Exchange factor
                double F_etp = FlueGasProperties.ExchangeFactor(
                    epsilon_gas, geometry.TubeEmissivity, As_eff, Aw);
                results.ExchangeFactor = F_etp;

                // Radiation from gas to tubes using exchange factor to account for shielding
                double Q_rad_gas_to_tubes = F_etp * StefanBoltzmann * As_eff *
                    (Math.Pow(T_mean, 4) - Math.Pow(T_tube, 4));

                // Convection from hot gas to tube surfaces
                double h_conv = 11.36; // W/(m2.K) typical for radiant section
                double Q_conv_gas_tubes = h_conv * As * (T_mean - T_tube);

                double Q_radiant_absorbed = Q_rad_gas_to_tubes + Q_conv_gas_tubes;

                // Energy balance to find bridgewall temperature
                double H_flue = CombustionModel.CpFlueGasMean(combustion, T_bridgewall_prev) *
                    combustion.FlueGasTotalMolarFlow * (T_bridgewall_prev - T_ref);

                // Residual: Q_released - Q_radiant_absorbed - Q_sensible_flue - Q_walls - Q_convection = 0
                double residual = Q_radiant_absorbed + H_flue - Q_absorbed_total;

                // Numerical derivative for Newton-Raphson
                double dT = 1.0;
                // The derivative is a forward difference with a 1 K step. The full absorption and
                // enthalpy evaluation is repeated at T + 1.
                double T_mean2 = (combustion.AdiabaticFlameTemperature + (T_bridgewall_prev + dT)) / 2.0;
                double eps2 = FlueGasProperties.GasEmissivity(xFG.yCO2, xFG.yH2O, pressure, Lm, T_mean2);
                double Fetp2 = FlueGasProperties.ExchangeFactor(eps2, geometry.TubeEmissivity, As_eff, Aw);
                double Q_rad2 = Fetp2 * StefanBoltzmann * As_eff *
                    (Math.Pow(T_mean2, 4) - Math.Pow(T_tube, 4));
                double Q_conv2 = h_conv * As * (T_mean2 - T_tube);
                double Q_radiant2 = Q_rad2 + Q_conv2;

                double Cp2 = CombustionModel.CpFlueGasMean(combustion, T_bridgewall_prev + dT);
                double H2 = Cp2 * combustion.FlueGasTotalMolarFlow * (T_bridgewall_prev + dT - T_ref);
                double residual2 = Q_radiant2 + H2 - Q_absorbed_total;

                double deriv = (residual2 - residual) / dT;

                // A near-flat derivative ends the loop and keeps the last estimate.
                if (Math.Abs(deriv) < 1e-10) break;

                double T_new = T_bridgewall_prev - residual / deriv;

                // Limit step size
                T_new = Math.Max(600.0, Math.Min(T_new, combustion.AdiabaticFlameTemperature - 50.0));

                // The step is clamped to [600 K, Tad - 50 K]. Convergence means a change below
                // 0.05 K. If all 200 iterations run out, the last value is used with no flag.
                if (Math.Abs(T_new - T_bridgewall_prev) < tol)
                {
                    T_bridgewall_prev = T_new;
                    break;
                }
                T_bridgewall_prev = T_new;
            }

            double T_bridgewall = T_bridgewall_prev;

            // Compute final radiative exchange at converged temperature
            double T_mean_final = (combustion.AdiabaticFlameTemperature + T_bridgewall) / 2.0;
            // Duty is recomputed at the final temperature, so it matches the reported bridgewall
            // temperature rather than the last in-loop evaluation.
            double eps_final = FlueGasProperties.GasEmissivity(
                xFG.yCO2, xFG.yH2O, pressure, Lm, T_mean_final);

            double F_etp_final = FlueGasProperties.ExchangeFactor(
                eps_final, geometry.TubeEmissivity, As_eff, Aw);

            double Q_rad_abs = F_etp_final * StefanBoltzmann * As_eff *
                (Math.Pow(T_mean_final, 4) - Math.Pow(T_tube, 4));
            // This 11.36 has to match h_conv inside the loop, or the final duty will not match the
            // converged balance.
            double Q_conv_abs = 11.36 * As * (T_mean_final - T_tube);
            double Q_abs_radiant = Q_rad_abs + Q_conv_abs;

            results.BridgewallTemperature = T_bridgewall;
            results.DutyAbsorbed = Q_abs_radiant;
            results.AverageHeatFlux = Q_abs_radiant / As;
            // FractionOfTotalDuty divides by the release net of wall loss, while Efficiency
            // divides by the full release. Example: 10 MW released with 2% loss and 5 MW absorbed
            // gives 0.510 and 0.50.
            results.FractionOfTotalDuty = Q_abs_radiant / Q_absorbed_total;
            results.Efficiency = Q_abs_radiant / Q_released;

            // Tube skin temperature estimation using average heat flux
            double q_total = results.AverageHeatFlux;

            // Tube skin temperature from radiation boundary condition
            double hi_tube = 1500.0; // inside heat transfer coefficient, W/m2.K (typical for high-pressure process gas)
            double Do = geometry.TubeOuterDiameter;
            double Di = geometry.TubeInnerDiameter;
            double kw = geometry.TubeThermalConductivity;

            // Average outer and inner temperature
            double R_in = Do / (Di * hi_tube);
            // Both resistances are referred to the outer tube area. For example, Do = 0.1143, Di =
            // 0.1023 and hi = 1500 give R_in ≈ 7.45e-4, so q = 30000 W/m² adds about 22 K.
            double R_wall = (Do / (2.0 * kw)) * Math.Log(Do / Di);
            // This skin temperature comes from the flux, not from the fixed T_tube used in the
            // loop.
            double T_tube_ave = processFluidTemp + q_total * (R_in + R_wall);

            results.AverageTubeSkinTemperature = T_tube_ave;

            // Peak heat flux is typically at the burner tip level, ~1.5x average
            double peakFactor = 1.5;
            results.MaxHeatFlux = q_total * peakFactor;
            // Since MaxHeatFlux is 1.5 times the average, the maximum skin rise above the fluid is
            // also 1.5 times the average rise.
            results.MaxTubeSkinTemperature = processFluidTemp + results.MaxHeatFlux * (R_in + R_wall);

            return results;
        }
    }
}
