using System;
using System.Collections.Generic;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.CorrosionScaling.Models
{
    // =========================================================================
    //  Speciation Result
    // =========================================================================
    public class SpeciationResult
    {
        /// <summary>Dissolved species and their activities (dimensionless, a = γ·m)</summary>
        public Dictionary<string, double> IonicActivities { get; set; } = new Dictionary<string, double>();

        /// <summary>Dissolved species and their molalities (mol/kg water)</summary>
        public Dictionary<string, double> Molalities { get; set; } = new Dictionary<string, double>();

        /// <summary>Activity coefficients for each species</summary>
        public Dictionary<string, double> ActivityCoefficients { get; set; } = new Dictionary<string, double>();

        /// <summary>Calculated pH (at operating T &amp; P)</summary>
        public double pH { get; set; }

        /// <summary>Ionic strength (mol/kg water)</summary>
        public double IonicStrength { get; set; }

        /// <summary>Operating conditions</summary>
        public double Temperature_K { get; set; }
        /// <summary>
        /// Stored as given. Nothing in Compute uses pressure.
        /// </summary>
        public double Pressure_Pa { get; set; }
        public double WaterMassFraction { get; set; }
    }

    // =========================================================================
    //  Electrolyte Speciation — iterative charge balance with
    //  extended Debye-Huckel activity coefficients
    // =========================================================================
    public static class ElectrolyteSpeciation
    {
        // -----------------------------------------------------------------
        //  Debye-Huckel electrostatics for the water phase
        // -----------------------------------------------------------------

        /// <summary>
        /// Dielectric constant of water at temperature T (K).
        /// </summary>
        public static double WaterDielectricConstant(double T_K)
        {
            // Valid 0–100°C at 1 bar
            double T_C = T_K - 273.15;
            // Exponential fit giving 87.74 at 0°C and falling with temperature.
            return 87.74 * Math.Exp(-0.0046 * T_C);
        }

        /// <summary>
        /// Debye-Huckel A parameter at T (K)
        /// </summary>
        public static double DebyeHuckelA(double T_K)
        {
            double T = T_K;
            // log10 form, as the Davies and extended Debye-Huckel equations below take it: 0.5092 at
            // 298.15 K, rising quadratically with temperature (0.4913 at 0°C, 0.5998 at 100°C).
            return 0.5092 + 0.000846 * (T - 298.15) + 4.85e-6 * Math.Pow(T - 298.15, 2);
        }

        /// <summary>
        /// Debye-Huckel B parameter at T (K), per Å of ion size (0.3281 Å⁻¹ at 25°C)
        /// </summary>
        public static double DebyeHuckelB(double T_K)
        {
            return 0.3281 + 0.0005793 * (T_K - 298.15);
        }

        /// <summary>
        /// Activity coefficient via Davies equation (valid I &lt; 0.5 mol/kg)
        /// log10(gamma_i) = -A * z_i^2 * [I^0.5/(1+I^0.5) - 0.3*I]
        /// </summary>
        public static double DaviesActivityCoefficient(double ionicStrength, double chargeNumber, double T_K)
        {
            double A = DebyeHuckelA(T_K);
            double sqrtI = Math.Sqrt(ionicStrength);
            // Davies form. Compute does not call it; it uses ExtendedDebyeHuckel.
            double logGamma = -A * chargeNumber * chargeNumber *
                              (sqrtI / (1.0 + sqrtI) - 0.3 * ionicStrength);
            return Math.Pow(10.0, logGamma);
        }

        /// <summary>
        /// Extended Debye-Huckel for moderate ionic strengths (up to ~1.0 mol/kg)
        /// log10(gamma_i) = -A * z_i^2 * sqrt(I) / (1 + B*r_i*sqrt(I))
        /// </summary>
        public static double ExtendedDebyeHuckel(double ionicStrength, double charge,
                                                   double ionSize_angstrom, double T_K)
        {
            double A = DebyeHuckelA(T_K);
            double B = DebyeHuckelB(T_K);
            double sqrtI = Math.Sqrt(ionicStrength);
            // A charge of 0 gives logGamma = 0, so neutral or unknown species get gamma = 1.
            double logGamma = -(A * charge * charge * sqrtI) /
                               (1.0 + B * ionSize_angstrom * sqrtI);
            return Math.Pow(10.0, logGamma);
        }

        /// <summary>
        /// Ionic strength from molality × (Z_i)^2
        /// </summary>
        public static double IonicStrength(Dictionary<string, double> molalities)
        {
            double I = 0;
            foreach (var kvp in molalities)
            {
                // Keys missing from IonParameters count as charge 0 and add nothing to I.
                var p = IonParameters.TryGetValue(kvp.Key, out var param) ? param : (charge: 0, size: 0);
                I += kvp.Value * p.charge * p.charge;
            }
            return 0.5 * I;
        }

        // -----------------------------------------------------------------
        //  Ion parameters
        // -----------------------------------------------------------------
        /// <summary>Charge and ion-size parameter (Å) for each species</summary>
        public static readonly Dictionary<string, (double charge, double size)> IonParameters =
            new Dictionary<string, (double, double)>(StringComparer.OrdinalIgnoreCase)
            {
                // Lookups ignore case, so "ca2+" and "Ca2+" map to the same entry.
                ["H+"]    = (charge: +1, size: 9.0),
                ["OH-"]   = (charge: -1, size: 3.5),
                ["Ca2+"]  = (charge: +2, size: 6.0),
                ["Mg2+"]  = (charge: +2, size: 8.0),
                ["Ba2+"]  = (charge: +2, size: 5.0),
                ["Sr2+"]  = (charge: +2, size: 5.0),
                ["Fe2+"]  = (charge: +2, size: 6.0),
                ["Fe3+"]  = (charge: +3, size: 9.0),
                ["Na+"]   = (charge: +1, size: 4.0),
                ["K+"]    = (charge: +1, size: 3.0),
                ["Cl-"]   = (charge: -1, size: 3.0),
                ["SO42-"] = (charge: -2, size: 4.0),
                ["HCO3-"] = (charge: -1, size: 4.0),
                ["CO32-"] = (charge: -2, size: 4.5),
                ["HS-"]   = (charge: -1, size: 3.5),
                ["S2-"]   = (charge: -2, size: 5.0),
                ["NH4+"]  = (charge: +1, size: 2.5),
            };

        // -----------------------------------------------------------------
        //  Water ionization constant
        //  T in K. Returns Kw (dimensionless)
        // -----------------------------------------------------------------
        public static double WaterKw(double T_K)
        {
            double T = T_K;
            // log10 Kw = -4470.99/T + 6.0875 - 0.01706 T (Harned & Owen): pKw 14.00 at 25°C, 13.02 at 60°C.
            double logKw = -4470.99 / T + 6.0875 - 0.01706 * T;
            return Math.Pow(10.0, logKw);
        }

        // -----------------------------------------------------------------
        //  Main speciation calculation — iterative H+ charge balance
        // -----------------------------------------------------------------

        /// <summary>
        /// Calculates equilibrium species distribution for a given dissolved solute composition.
        /// Uses an iterative charge balance with extended Debye-Huckel activity coefficients.
        /// Returns activities, molalities and pH.
        /// </summary>
        public static SpeciationResult Compute(
            double T_K, double P_Pa,
            // Dissolved species molalities (mol/kg)
            double totalCarbonate_molal,   // CO2 + CO3(2-) total
            double totalSulfide_molal,     // H2S + HS- + S(2-)
            double totalSulfate_molal,     // SO4(2-) — conservative tracer
            double Ca_molal,
            double Mg_molal,
            double Ba_molal,
            double Sr_molal,
            double Na_molal,
            double K_molal,
            double Cl_molal,
            double Fe_total_molal,
            double pCO2_bar = 0.0)         // CO2 partial pressure (bar)
        {
            var res = new SpeciationResult
            {
                Temperature_K = T_K,
                Pressure_Pa = P_Pa
            };

            // 1. Dissociation constants
            double Ka1 = Ka1_Carbonic(T_K);   // [H+][HCO3-]/[CO2]
            double Ka2 = Ka2_Carbonic(T_K);   // [H+][CO3--]/[HCO3-]
            double Khs1 = Ka1_Sulfide(T_K);
            double Khs2 = Ka2_Sulfide(T_K);
            double Kw = WaterKw(T_K);

            // 2. Iterative pH solution via charge balance
            double pH = 7.0;
            double I = 0.1;
            // The loop is capped at 100 Newton steps. If it does not converge, the last pH is used
            // without any error.
            for (int iter = 0; iter < 100; iter++)
            {
                double H = Math.Pow(10.0, -pH);
                double OH = Kw / H;

                // Alpha fractions for carbonate system
                double alpha1_H2CO3 = Ka1 * H / (H * H + Ka1 * H + Ka1 * Ka2);
                // Both fractions share the carbonate denominator: the first scales HCO3-, the
                // second CO3(2-).
                double alpha2_HCO3  = (Ka1 * Ka2) / (H * H + Ka1 * H + Ka1 * Ka2);

                // Carbonate species
                double C_HCO3   = totalCarbonate_molal * alpha1_H2CO3;
                // The rest of the carbonate stays as neutral CO2/H2CO3 and carries no charge.
                double C_CO3    = totalCarbonate_molal * alpha2_HCO3;

                // Sulfide system
                double C_HS   = totalSulfide_molal * Khs1 * H / (H * H + Khs1 * H + Khs1 * Khs2);
                // The sulfide fractions use the same form with the H2S constants.
                double C_S2   = totalSulfide_molal * Khs1 * Khs2 / (H * H + Khs1 * H + Khs1 * Khs2);

                // Charge balance (mol/kg water):
                // H + Na + K + 2*(Ca + Mg + Ba + Sr + Fe) = OH + HCO3 + 2*CO3 + Cl + 2*SO4 + HS + 2*S2
                double netCharge =
                    (H + 2*Ca_molal + 2*Mg_molal + 2*Ba_molal + 2*Sr_molal + Na_molal
                     + K_molal + 2*Fe_total_molal
                     - OH - C_HCO3 - 2*C_CO3 - Cl_molal
                     - 2*totalSulfate_molal - C_HS - 2*C_S2);

                // Newton step for pH
                double dCharge_dpH =
                    -2.303*((C_HCO3) + 4*C_CO3 + C_HS + 4*C_S2 + H + OH) ;
                // The Newton step divides by the slope of net charge with respect to pH, so
                // positive net charge raises pH.
                double delta = -netCharge / dCharge_dpH;
                pH += delta;

                // Also update ionic strength for next iteration
                double I_new = IonicStrength(new Dictionary<string, double>
                {
                    ["H+"]    = H,
                    ["OH-"]   = OH,
                    ["Ca2+"]  = Ca_molal,
                    ["Mg2+"]  = Mg_molal,
                    ["Ba2+"]  = Ba_molal,
                    ["Sr2+"]  = Sr_molal,
                    ["Fe2+"]  = Fe_total_molal,
                    ["Na+"]   = Na_molal,
                    ["K+"]    = K_molal,
                    ["Cl-"]   = Cl_molal,
                    ["SO42-"] = totalSulfate_molal,
                    ["HCO3-"] = C_HCO3,
                    ["CO32-"] = C_CO3,
                    ["HS-"]   = C_HS,
                    ["S2-"]   = C_S2
                });

                if (Math.Abs(delta) < 1e-8 && Math.Abs(I_new - I) < 1e-6) break;
                I = I_new;
            }

            // 3. Final species and activity coefficients
            double Hfinal = Math.Pow(10.0, -pH);
            double OHfinal = Kw / Hfinal;

            double C_HCO3f = totalCarbonate_molal * Ka1 * Hfinal /
                             (Hfinal * Hfinal + Ka1 * Hfinal + Ka1 * Ka2);
            double C_CO3f  = totalCarbonate_molal * Ka1 * Ka2 /
                             (Hfinal * Hfinal + Ka1 * Hfinal + Ka1 * Ka2);
            double C_HSf   = totalSulfide_molal * Khs1 * Hfinal /
                             (Hfinal * Hfinal + Khs1 * Hfinal + Khs1 * Khs2);
            double C_S2f   = totalSulfide_molal * Khs1 * Khs2 /
                             (Hfinal * Hfinal + Khs1 * Hfinal + Khs1 * Khs2);

            res.pH = pH;
            res.IonicStrength = I;
            res.Molalities = new Dictionary<string, double>
            {
                ["H+"]    = Hfinal,
                ["OH-"]   = OHfinal,
                ["Ca2+"]  = Ca_molal,
                ["Mg2+"]  = Mg_molal,
                ["Ba2+"]  = Ba_molal,
                ["Sr2+"]  = Sr_molal,
                ["Fe2+"]  = Fe_total_molal,
                ["Na+"]   = Na_molal,
                ["K+"]    = K_molal,
                ["Cl-"]   = Cl_molal,
                ["SO42-"] = totalSulfate_molal,
                ["HCO3-"] = C_HCO3f,
                ["CO32-"] = C_CO3f,
                ["HS-"]   = C_HSf,
                ["S2-"]   = C_S2f,
                // The neutral rest of the carbonate (dissolved CO2), so its total can be rebuilt.
                ["CO2aq"] = totalCarbonate_molal - C_HCO3f - C_CO3f,
                // The neutral rest of the sulfide (dissolved H2S), so its total can be rebuilt.
                ["H2Saq"] = totalSulfide_molal - C_HSf - C_S2f,
            };

            // 4. Activity coefficients via extended Debye-Huckel
            res.ActivityCoefficients = new Dictionary<string, double>();
            res.IonicActivities = new Dictionary<string, double>();

            foreach (var kvp in res.Molalities)
            {
                var p = IonParameters.TryGetValue(kvp.Key, out var param) ? param : (charge: 0, size: 0);
                // Ion size and charge come from IonParameters. Unlisted keys get size 0 and gamma
                // 1.
                double gamma = ExtendedDebyeHuckel(I, Math.Abs(p.charge), p.size, T_K);
                res.ActivityCoefficients[kvp.Key] = gamma;
                res.IonicActivities[kvp.Key] = kvp.Value * gamma;
            }

            return res;
        }

        // -----------------------------------------------------------------
        //  Carbonic acid equilibrium constants (T in K)
        // -----------------------------------------------------------------
        public static double Ka1_Carbonic(double T_K)
        {
            // Linear temperature form
            double logKa1 = -6.35 + 0.033 * (T_K - 298.15) / 10.0;
            // Linear in temperature, rising 0.0033 log units per kelvin.
            return Math.Pow(10.0, logKa1);
        }

        public static double Ka2_Carbonic(double T_K)
        {
            // Harned form: log Ka2 = -10.329 at 25°C, rising to -10.12 at 80°C
            double logKa2 = -10.33 + 0.004 * (T_K - 298.15);
            return Math.Pow(10.0, logKa2);
        }

        // Sulfide system -- log constants
        public static double Ka1_Sulfide(double T_K)
        {
            double logKa1 = -6.99 - 0.006 * (T_K - 298.15);
            return Math.Pow(10.0, logKa1);
        }

        public static double Ka2_Sulfide(double T_K)
        {
            // Decreases 0.033 log units per kelvin. At this magnitude S2- stays negligible at
            // ordinary pH.
            return Math.Pow(10.0, -17.0 - 0.033 * (T_K - 298.15));
        }
    }
}
