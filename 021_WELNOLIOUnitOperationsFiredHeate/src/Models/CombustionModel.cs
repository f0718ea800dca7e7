/*
 * Burns a fuel gas given as a map of component names to mole fractions. It balances oxygen,
 * products and air for a set excess air, then solves for an adiabatic flame temperature. Calculate
 * walks the composition once and books inert nitrogen, carbon dioxide and water straight into the
 * flue gas. For each combustible name found in the three static tables, it adds that component's
 * oxygen demand, products and heat. Air is then sized from the total oxygen demand, the flue gas
 * is filled into a CombustionResults, and the flame temperature is solved from that finished
 * result. The Cp polynomials and CpFlueGasMean are public so the section models can reuse them.
 */
using System;
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.FiredHeater.Models
{
    /// <summary>
    /// Holds one combustion result. The flue gas fields are molar flows per species, and the
    /// totals, mass flow and fractions are worked out from them on each read.
    /// </summary>
    public class CombustionResults
    {
        public double StoichiometricAirMolarFlow { get; set; }
        public double ActualAirMolarFlow { get; set; }
        public double ActualAirMassFlow { get; set; }
        public double HeatReleased { get; set; }
        public double LHV { get; set; }
        public double LHVMass { get; set; }
        public double FlueGas_CO2 { get; set; }
        public double FlueGas_H2O { get; set; }
        public double FlueGas_N2 { get; set; }
        public double FlueGas_O2 { get; set; }
        public double FlueGas_SO2 { get; set; }
        public double FlueGas_Ar { get; set; }
        public double FlueGasTotalMolarFlow => FlueGas_CO2 + FlueGas_H2O + FlueGas_N2 + FlueGas_O2 + FlueGas_SO2 + FlueGas_Ar;
        /// <summary>
        /// The molar masses are in kg/mol, so a molar flow in mol/s gives a mass flow in kg/s.
        /// </summary>
        public double FlueGasTotalMassFlow => FlueGas_CO2 * 0.04401 + FlueGas_H2O * 0.01802 + FlueGas_N2 * 0.02801 + FlueGas_O2 * 0.032 + FlueGas_SO2 * 0.06406 + FlueGas_Ar * 0.03995;
        /// <summary>
        /// Argon counts in the total but gets no fraction of its own, so with argon present the
        /// five fractions add up to a little under one. A total of zero or less returns all zeros
        /// instead of dividing.
        /// </summary>
        public (double CO2, double H2O, double N2, double O2, double SO2) FlueGasMoleFractions
        {
            get
            {
                var total = FlueGasTotalMolarFlow;
                if (total <= 0) return (0, 0, 0, 0, 0);
                return (FlueGas_CO2 / total, FlueGas_H2O / total, FlueGas_N2 / total, FlueGas_O2 / total, FlueGas_SO2 / total);
            }
        }
        public double AdiabaticFlameTemperature { get; set; }
        public double FlueGasMolarMass => FlueGasTotalMassFlow / FlueGasTotalMolarFlow;
    }

    public static class CombustionModel
    {
        /// <summary>
        /// Heat released per mole of each fuel, in J/mol judging by the size of the values. Keys
        /// must match the composition names exactly, case included.
        /// </summary>
        private static readonly Dictionary<string, double> LHVData = new Dictionary<string, double>
        {
            { "Methane", 802300 }, { "Ethane", 1427800 }, { "Propane", 2043900 },
            { "N-butane", 2657300 }, { "Isobutane", 2649000 }, { "N-pentane", 3272100 },
            { "Isopentane", 3264000 }, { "Hydrogen", 241800 }, { "Carbon monoxide", 283000 },
            { "Hydrogen sulfide", 518000 }, { "Ethylene", 1323100 }, { "Propylene", 1926400 }
        };
        /// <summary>
        /// Moles of O2 needed per mole of fuel for complete combustion; for example, methane needs
        /// 2.
        /// </summary>
        private static readonly Dictionary<string, double> O2Stoich = new Dictionary<string, double>
        {
            { "Methane", 2.0 }, { "Ethane", 3.5 }, { "Propane", 5.0 }, { "N-butane", 6.5 },
            { "Isobutane", 6.5 }, { "N-pentane", 8.0 }, { "Isopentane", 8.0 }, { "Hydrogen", 0.5 },
            { "Carbon monoxide", 0.5 }, { "Hydrogen sulfide", 1.5 }, { "Ethylene", 3.0 }, { "Propylene", 4.5 }
        };
        /// <summary>
        /// Moles of CO2, H2O and SO2 formed per mole of fuel. The H slot counts water molecules,
        /// not hydrogen atoms, so methane gives (1, 2, 0). Every key here must also be in O2Stoich
        /// and LHVData, because Calculate reads all three tables once O2Stoich has the name.
        /// </summary>
        private static readonly Dictionary<string, (double C, double H, double S)> Products = new Dictionary<string, (double, double, double)>
        {
            { "Methane", (1, 2, 0) }, { "Ethane", (2, 3, 0) }, { "Propane", (3, 4, 0) },
            { "N-butane", (4, 5, 0) }, { "Isobutane", (4, 5, 0) }, { "N-pentane", (5, 6, 0) },
            { "Isopentane", (5, 6, 0) }, { "Hydrogen", (0, 1, 0) }, { "Carbon monoxide", (1, 0, 0) },
            { "Hydrogen sulfide", (0, 1, 1) }, { "Ethylene", (2, 2, 0) }, { "Propylene", (3, 3, 0) }
        };

        private const double MW_CH4 = 0.01604, MW_C2H6 = 0.03007, MW_C3H8 = 0.0441, MW_C4H10 = 0.05812;
        private const double MW_C5H12 = 0.07215, MW_H2 = 0.00202, MW_CO = 0.02801, MW_H2S = 0.03408;
        private const double MW_N2 = 0.02801, MW_CO2 = 0.04401, MW_H2O = 0.01802, MW_O2 = 0.032;

        /// <summary>
        /// fuelMolarFlow scales the mole fractions, and excessAir is a fraction, so 0.15 means 15%
        /// more air than stoichiometric. Names that are neither inerts nor table keys add nothing
        /// to the flue gas or the heat, but they still count in the mean molar mass below. A
        /// fuelMolarFlow of zero divides by zero in LHV.
        /// </summary>
        public static CombustionResults Calculate(Dictionary<string, double> fuelComposition, double fuelMolarFlow,
            double excessAir, double airTemperature = 300.15, double fuelTemperature = 300.15)
        {
            var results = new CombustionResults();
            double totalO2 = 0, totalProductsCO2 = 0, totalProductsH2O = 0;
            double totalProductsSO2 = 0, totalLHV = 0;
            double totalN2Fuel = 0, totalCO2Fuel = 0, totalH2OFuel = 0;

            foreach (var kvp in fuelComposition)
            {
                string component = kvp.Key;
                double moleFrac = kvp.Value;
                double molarFlow = moleFrac * fuelMolarFlow;

                // Inerts pass straight into the flue gas and skip the combustion tables.
                if (component == "Nitrogen" || component == "N2") { totalN2Fuel += molarFlow; continue; }
                if (component == "Carbon dioxide" || component == "CO2") { totalCO2Fuel += molarFlow; continue; }
                if (component == "Water" || component == "H2O") { totalH2OFuel += molarFlow; continue; }

                if (O2Stoich.ContainsKey(component))
                {
                    totalO2 += molarFlow * O2Stoich[component];
                    var p = Products[component];
                    totalProductsCO2 += molarFlow * p.C;
                    totalProductsH2O += molarFlow * p.H;
                    totalProductsSO2 += molarFlow * p.S;
                    totalLHV += molarFlow * LHVData[component];
                }
            }

            // Example for 1 mol of pure methane at 15% excess air: the O2 demand is 2,
            // stoichiometric air is 2 / 0.2095 = 9.546, and actual air is 10.978. That leaves 0.3
            // O2 unburnt, with 8.572 N2 and 0.102 Ar.
            double stoichAir = totalO2 / 0.2095;
            double actualAir = stoichAir * (1 + excessAir);
            // Air brings in (1 + excessAir) times the oxygen demand, and the demand itself is
            // burnt, so exactly demand × excessAir is left over.
            double excessO2 = totalO2 * excessAir;
            double airN2 = actualAir * 0.7808;
            double airAr = actualAir * 0.0093;
            // The air moles left after O2, N2 and Ar are booked as water in the flue gas.
            double airOther = actualAir * (1.0 - 0.2095 - 0.7808 - 0.0093);

            results.FlueGas_CO2 = totalProductsCO2 + totalCO2Fuel;
            results.FlueGas_H2O = totalProductsH2O + totalH2OFuel + airOther;
            results.FlueGas_N2 = airN2 + totalN2Fuel;
            results.FlueGas_O2 = excessO2;
            results.FlueGas_SO2 = totalProductsSO2;
            results.FlueGas_Ar = airAr;

            results.StoichiometricAirMolarFlow = stoichAir;
            results.ActualAirMolarFlow = actualAir;
            // 0.02896 kg/mol is the molar mass of air.
            results.ActualAirMassFlow = actualAir * 0.02896;
            results.HeatReleased = totalLHV;
            // Heat per mole of the whole fuel; the inerts count in the denominator.
            results.LHV = totalLHV / fuelMolarFlow;

            // Mean molar mass of the fuel from its mole fractions, so LHVMass is heat per kilogram
            // of fuel. Names not in GetMolarMass fall back to the molar mass of air.
            double avgMW = 0;
            foreach (var kvp in fuelComposition)
                avgMW += kvp.Value * GetMolarMass(kvp.Key);
            results.LHVMass = results.LHV / avgMW;

            // This must run last, because the flame temperature reads the flue gas and air flows
            // set above.
            results.AdiabaticFlameTemperature = CalculateAdiabaticFlameTemperature(results, airTemperature, fuelTemperature);

            return results;
        }

        /// <summary>
        /// Solves for the temperature at which the flue gas sensible enthalpy above 298.15 K equals
        /// the heat released plus the air's sensible heat. It uses Newton steps from 1800 K, taking
        /// the slope as a 1 K forward difference. The fuel's sensible heat is held at zero, so
        /// fuelTemp does not change the result.
        /// </summary>
        private static double CalculateAdiabaticFlameTemperature(CombustionResults combustion, double airTemp, double fuelTemp)
        {
            double Q = combustion.HeatReleased;
            double refTemp = 298.15;
            // At the default 300.15 K the air is only 2 K above the reference, so this term is
            // small next to Q.
            double sensibleAir = combustion.ActualAirMolarFlow * CpAir(airTemp) * (airTemp - refTemp);
            double sensibleFuel = 0;
            double totalInput = Q + sensibleAir + sensibleFuel;

            double T = 1800;
            for (int iter = 0; iter < 100; iter++)
            {
                double H = CalculateFlueGasEnthalpy(combustion, T, refTemp);
                double Hdiff = H - totalInput;

                double dT = 1.0;
                double H2 = CalculateFlueGasEnthalpy(combustion, T + dT, refTemp);
                double cp = (H2 - H) / dT;

                // A flat enthalpy curve, as when there is no flue gas, stops the loop with the
                // current T.
                if (Math.Abs(cp) < 1e-10) break;

                double newT = T - Hdiff / cp;
                // Converged within 0.1 K; this value is returned without the 500–3000 K clamp.
                if (Math.Abs(newT - T) < 0.1)
                {
                    T = newT;
                    break;
                }
                T = newT;
                // Between steps T is kept within 500–3000 K. If 100 steps pass without converging,
                // the last clamped value is returned.
                if (T < 500) T = 500;
                if (T > 3000) T = 3000;
            }
            return T;
        }

        /// <summary>
        /// Each species uses Cp at T itself times the whole span from Tref, not a mean over the
        /// span, so this is a linear estimate of enthalpy.
        /// </summary>
        private static double CalculateFlueGasEnthalpy(CombustionResults c, double T, double Tref)
        {
            double dT = T - Tref;
            return c.FlueGas_CO2 * CpCO2(T) * dT +
                   c.FlueGas_H2O * CpH2O(T) * dT +
                   c.FlueGas_N2 * CpN2(T) * dT +
                   c.FlueGas_O2 * CpO2(T) * dT +
                   c.FlueGas_SO2 * CpSO2(T) * dT +
                   c.FlueGas_Ar * CpAr() * dT;
        }

        /// <summary>
        /// Cubic fits of molar heat capacity in J/(mol·K) against T in kelvin. Argon is held at a
        /// constant value.
        /// </summary>
        public static double CpCO2(double T) => 22.26 + 0.05981 * T - 0.00003501 * T * T + 0.000000007469 * T * T * T;
        public static double CpH2O(double T) => 32.24 + 0.001924 * T + 0.00001055 * T * T - 0.000000003596 * T * T * T;
        public static double CpN2(double T) => 28.90 - 0.001571 * T + 0.000008081 * T * T - 0.000000002873 * T * T * T;
        public static double CpO2(double T) => 25.48 + 0.01520 * T - 0.000007156 * T * T + 0.0000000013120 * T * T * T;
        public static double CpSO2(double T) => 25.78 + 0.05795 * T - 0.00003812 * T * T + 0.000000008612 * T * T * T;
        public static double CpAr() => 20.786;

        public static double CpAir(double T)
        {
            // Weighted by the dry air fractions used in Calculate, which sum to 0.9996, so the
            // small remainder is left out.
            return 0.2095 * CpO2(T) + 0.7808 * CpN2(T) + 0.0093 * CpAr();
        }

        /// <summary>
        /// Mole-fraction mean Cp of the flue gas per mole. Argon has no term, since
        /// FlueGasMoleFractions gives it none. Callers multiply by the total molar flow to get a
        /// heat capacity rate.
        /// </summary>
        public static double CpFlueGasMean(CombustionResults c, double T)
        {
            var (co2, h2o, n2, o2, so2) = c.FlueGasMoleFractions;
            return co2 * CpCO2(T) + h2o * CpH2O(T) + n2 * CpN2(T) + o2 * CpO2(T) + so2 * CpSO2(T);
        }

        /// <summary>
        /// Returns molar mass in kg/mol by exact name, including the inert aliases, so the fuel's
        /// mean molar mass covers every component. Any other name gets 0.02896, the value for air.
        /// </summary>
        private static double GetMolarMass(string componentName)
        {
            switch (componentName)
            {
                case "Methane": return MW_CH4;
                case "Ethane": return MW_C2H6;
                case "Propane": return MW_C3H8;
                case "N-butane": case "Isobutane": return MW_C4H10;
                case "N-pentane": case "Isopentane": return MW_C5H12;
                case "Hydrogen": return MW_H2;
                case "Carbon monoxide": return MW_CO;
                case "Hydrogen sulfide": return MW_H2S;
                case "Nitrogen": case "N2": return MW_N2;
                case "Carbon dioxide": case "CO2": return MW_CO2;
                case "H2O": case "Water": return MW_H2O;
                case "Ethylene": return 0.02805;
                case "Propylene": return 0.04208;
                default: return 0.02896;
            }
        }
    }
}
