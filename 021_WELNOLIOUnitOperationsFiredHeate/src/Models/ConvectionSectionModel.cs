/*
 * Rates the shield rows and the bare or finned convection bank that cool the flue gas after the
 * radiant section. CalculateShield turns a gas temperature into a radiant plus convective duty and
 * an outlet temperature. Calculate iterates on the gas outlet temperature. Each pass takes gas
 * properties at the mean gas temperature and builds a crossflow Nusselt number, fin efficiency and
 * overall coefficient. It then turns an LMTD into a duty, which sets the next outlet guess. Both
 * methods take the flue gas flow and Cp from the same CombustionResults.
 */
using System;
using WELNOLIO.UnitOperations.FiredHeater.Enums;

namespace WELNOLIO.UnitOperations.FiredHeater.Models
{
    /// <summary>
    /// The process outlet temperature stored here is the value passed in, not one solved for.
    /// </summary>
    public class ConvectionSectionResults
    {
        public double DutyAbsorbed { get; set; }
        public double FlueGasOutletTemperature { get; set; }
        public double ProcessFluidOutletTemperature { get; set; }
        public double OverallHeatTransferCoefficient { get; set; }
        public double ExternalHeatTransferCoefficient { get; set; }
        public double LMTD { get; set; }
        public double FinEfficiency { get; set; }
        public double ReynoldsNumber { get; set; }
    }

    public class ShieldSectionResults
    {
        public double DutyAbsorbed { get; set; }
        public double GasOutletTemperature { get; set; }
    }

    public static class ConvectionSectionModel
    {
        public static ShieldSectionResults CalculateShield(
            ShieldSectionGeometry shield,
            CombustionResults combustion,
            double bridgewallTemperature,
            double processFluidTemp,
            double pressure = 101325)
        {
            var results = new ShieldSectionResults();

            // A disabled shield absorbs nothing and passes on the bridgewall temperature
            // unchanged.
            if (!shield.Enabled)
            {
                results.DutyAbsorbed = 0;
                results.GasOutletTemperature = bridgewallTemperature;
                return results;
            }

            double sigma = 5.67e-8;
            double Tg = bridgewallTemperature;
            // The tube surface is taken as 40 K hotter than the process fluid.
            double Tp = processFluidTemp + 40;

            double tubeSurfaceArea = shield.TubeSurfaceArea;

            var fg = combustion.FlueGasMoleFractions;
            // A fixed 1 m beam length is used for the gas emissivity.
            double L = 1.0;
            double emissivity = FlueGasProperties.GasEmissivity(fg.CO2, fg.H2O, pressure, L, Tg);
            // Radiation uses the fourth-power difference scaled by RadiantFraction. Convection
            // uses a fixed 25 W/(m²·K); with the default 43.09 m², Tg 1100 K and Tp 640 K, that
            // gives 25 × 43.09 × 460 ≈ 495 kW.
            double radiantDuty = shield.RadiantFraction * emissivity * sigma * tubeSurfaceArea * (Math.Pow(Tg, 4) - Math.Pow(Tp, 4));
            double convectiveDuty = 25.0 * tubeSurfaceArea * (Tg - Tp);

            results.DutyAbsorbed = radiantDuty + convectiveDuty;

            double cpGas = CombustionModel.CpFlueGasMean(combustion, Tg);
            // The gas cools by duty / (molar flow × molar Cp at the inlet gas temperature).
            double gasTempDrop = results.DutyAbsorbed / (combustion.FlueGasTotalMolarFlow * cpGas);
            results.GasOutletTemperature = Tg - gasTempDrop;

            return results;
        }

        /// <summary>
        /// Both process temperatures are inputs. The gas outlet is solved so that it matches the
        /// duty the LMTD gives from them. h_internal is the inside film coefficient in W/(m²·K) and
        /// is referred to the outer surface below.
        /// </summary>
        public static ConvectionSectionResults Calculate(
            ConvectionSectionGeometry geometry,
            CombustionResults combustion,
            double gasInletTemp,
            double processFluidInletTemp,
            double processFluidOutletTemp,
            double processFluidCp,
            double processFluidMassFlow,
            double h_internal = 1500,
            double pressure = 101325)
        {
            var results = new ConvectionSectionResults();
            double Tg_in = gasInletTemp;
            double Tg_avg = 0;
            double Tg_out_guess = gasInletTemp;

            double tubeOD = geometry.TubeOuterDiameter;
            int tubesPerRow = geometry.TubesPerRow;
            double effectiveLen = geometry.TubeEffectiveLength;

            // Free flow area for the gas: the duct width not blocked by one row of tube diameters
            // (or fin tips), times the tube length; for finned tubes the fin metal is also taken
            // out. It is floored at 0.1 m² so the velocity stays finite.
            double gapAvailable;
            if (geometry.FinType == FinType.Bare)
            {
                gapAvailable = (geometry.DuctWidth - tubesPerRow * tubeOD) * effectiveLen;
            }
            else
            {
                double finTipDiameter = tubeOD + 2 * geometry.FinHeight;
                double finMetalArea = geometry.FinDensity * geometry.FinThickness * geometry.FinHeight;
                gapAvailable = (geometry.DuctWidth - tubesPerRow * finTipDiameter) * effectiveLen - tubesPerRow * finMetalArea * effectiveLen; // approximate
            }
            gapAvailable = Math.Max(gapAvailable, 0.1);

            // On the first pass the outlet guess equals the inlet, so the mean temperature starts
            // at the inlet.
            for (int iter = 0; iter < 100; iter++)
            {
                Tg_avg = (Tg_in + Tg_out_guess) / 2;

                double Rho_gas = FlueGasProperties.Density(combustion, Tg_avg, pressure);
                double Mu_gas = FlueGasProperties.Viscosity(combustion, Tg_avg);
                double k_gas = FlueGasProperties.ThermalConductivity(combustion, Tg_avg);
                double Pr_gas = FlueGasProperties.PrandtlNumber(combustion, Tg_avg);

                // Velocity through the free area, then a Reynolds number based on the tube outer
                // diameter.
                double gasVelocity = combustion.FlueGasTotalMassFlow / gapAvailable / Rho_gas;
                double Re = Rho_gas * gasVelocity * tubeOD / Mu_gas;
                results.ReynoldsNumber = Re;

                double Nu = CalculateNusselt(Re, Pr_gas, geometry.NumberOfRows, geometry.Arrangement);
                double h_ext = Nu * k_gas / tubeOD;

                double etaFin = 1.0;
                if (geometry.FinType != FinType.Bare)
                {
                    etaFin = CalculateFinEfficiency(geometry, h_ext);
                }
                results.FinEfficiency = etaFin;

                double A_eff = geometry.EffectiveSurfaceArea;
                double A_bare = geometry.BareTubeSurfaceArea;
                double A_for_LMTD;
                if (geometry.FinType == FinType.Bare)
                {
                    A_for_LMTD = A_bare;
                }
                else
                {
                    // Finned area is discounted by fin efficiency, while bare tubes use their full
                    // outer area.
                    A_for_LMTD = A_eff * etaFin; // effective design surface
                }

                double Di = geometry.TubeInnerDiameter;
                double k_tube = geometry.TubeThermalConductivity;
                double R_gas_film = 1.0 / h_ext;
                // Wall and inside film resistances are referred to the outer diameter:
                // Do/(2k)·ln(Do/Di) and Do/(Di·h_internal). Fouling is a fixed 0.0002 m²·K/W.
                double R_tube_wall = tubeOD / (2 * k_tube) * Math.Log(tubeOD / Di);
                double R_process_film = tubeOD / (Di * h_internal);
                double R_fouling = 0.0002;
                double R_total = R_gas_film + R_tube_wall + R_process_film + R_fouling;
                double U = 1.0 / R_total;

                results.OverallHeatTransferCoefficient = U;
                results.ExternalHeatTransferCoefficient = h_ext;

                // Counterflow ends: gas inlet against process outlet, and gas outlet guess against
                // process inlet. Example: 700−400 = 300 and 500−350 = 150 give (300−150)/ln 2 ≈
                // 216 K.
                double dT1 = gasInletTemp - processFluidOutletTemp;
                double dT2 = Tg_out_guess - processFluidInletTemp;
                double LMTD;
                // Ends within 1 K of each other take the arithmetic mean, since the log form would
                // give 0/0. If either end is zero or negative the log is undefined, so half the
                // larger difference is used.
                if (Math.Abs(dT1 - dT2) < 1.0)
                    LMTD = (dT1 + dT2) / 2.0;
                else if (dT1 <= 0 || dT2 <= 0)
                    LMTD = Math.Max(dT1, dT2) / 2.0;
                else
                    LMTD = (dT1 - dT2) / Math.Log(dT1 / dT2);

                results.LMTD = LMTD;

                double Q = U * A_for_LMTD * LMTD;

                double cpGas = CombustionModel.CpFlueGasMean(combustion, Tg_avg);
                // Gas energy balance giving the outlet temperature that this duty implies.
                double Tg_out_new = gasInletTemp - Q / (combustion.FlueGasTotalMolarFlow * cpGas);

                // The loop stops once the outlet moves less than 0.1 K. Otherwise the guess moves
                // only 30% toward the new value, to damp swings between passes. After 100 passes
                // the last Q and damped guess stand.
                if (Math.Abs(Tg_out_new - Tg_out_guess) < 0.1)
                {
                    Tg_out_guess = Tg_out_new;
                    results.DutyAbsorbed = Q;
                    break;
                }
                Tg_out_guess = Tg_out_guess * 0.7 + Tg_out_new * 0.3;
                results.DutyAbsorbed = Q;
            }

            results.FlueGasOutletTemperature = Tg_out_guess;
            results.ProcessFluidOutletTemperature = processFluidOutletTemp;

            return results;
        }

        /// <summary>
        /// Crossflow tube bank correlation Nu = C·F·Re^m·Pr^0.36, with C and m chosen by Reynolds
        /// band and arrangement. For example, a staggered bank at Re 5000 takes C 0.35 and m 0.63.
        /// </summary>
        private static double CalculateNusselt(double Re, double Pr, int numberOfRows, TubeArrangement arrangement)
        {
            double C, m;
            if (Re < 500.0)
            {
                C = (arrangement == TubeArrangement.Inline) ? 0.90 : 1.04;
                m = 0.40;
            }
            else if (Re < 1000.0)
            {
                C = (arrangement == TubeArrangement.Inline) ? 0.52 : 0.71;
                m = 0.50;
            }
            else if (Re < 200000.0)
            {
                C = (arrangement == TubeArrangement.Inline) ? 0.27 : 0.35;
                m = 0.63;
            }
            else
            {
                C = (arrangement == TubeArrangement.Inline) ? 0.033 : 0.031;
                m = 0.80;
            }

            double rowCorrection = 1.0;
            // Row counts not in the table take the factor of the next smaller count in it, so the
            // default of 6 rows gives 0.92.
            if (numberOfRows < 20)
            {
                // A row count of zero or less also falls through to the numberOfRows < 7 branch
                // and takes 0.92. Banks of 20 or more rows keep 1.0.
                rowCorrection = numberOfRows == 1 ? 0.64 : numberOfRows == 2 ? 0.76 :
                                numberOfRows == 3 ? 0.84 : numberOfRows == 4 ? 0.89 :
                                numberOfRows == 5 ? 0.92 : numberOfRows == 7 ? 0.95 :
                                numberOfRows == 10 ? 0.97 : numberOfRows == 13 ? 0.98 : numberOfRows == 16 ? 0.99 :
                                numberOfRows < 7 ? 0.92 : numberOfRows < 10 ? 0.95 : numberOfRows < 13 ? 0.97 : numberOfRows < 16 ? 0.98 : 0.99;
            }

            double Nu = C * rowCorrection * Math.Pow(Re, m) * Math.Pow(Pr, 0.36);
            // Floored at 3.66 so that a very low flow never gives a near-zero coefficient.
            Nu = Math.Max(Nu, 3.66);
            return Nu;
        }

        /// <summary>
        /// Fin efficiency tanh(φ)/φ, where φ is m = √(2h/(k·t)) times the tube radius times a
        /// radius-ratio correction. With the default fins (radii 0.05715 and 0.08215 m, k 35, t
        /// 0.001) and h 50: m ≈ 53.5, correction ≈ 0.493, φ ≈ 1.51 and efficiency ≈ 0.60.
        /// </summary>
        private static double CalculateFinEfficiency(ConvectionSectionGeometry geometry, double h_external)
        {
            double r_tube = geometry.TubeOuterDiameter / 2;
            double r_fin = r_tube + geometry.FinHeight;
            double k_fin = geometry.FinThermalConductivity;
            double t_fin = geometry.FinThickness;

            double m = Math.Sqrt(2 * h_external / (k_fin * t_fin));
            double finLengthCorr = (r_fin / r_tube - 1) * (1 + 0.35 * Math.Log(r_fin / r_tube));
            double phi = m * r_tube * finLengthCorr;

            double eff = Math.Tanh(phi) / phi;
            // Clamped to the range 0.1–1.0.
            return Math.Max(0.1, Math.Min(eff, 1.0));
        }
    }
}
