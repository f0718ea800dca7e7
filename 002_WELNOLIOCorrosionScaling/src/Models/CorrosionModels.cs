using System;
using System.Collections.Generic;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.CorrosionScaling.Models
{
    // =========================================================================
    //  Equipment parameters passed to corrosion/scaling calculations
    // =========================================================================
    public class EquipmentParameters
    {
        /// <summary>Inner diameter of pipe / tube (m). Default = 4" pipe.</summary>
        public double InnerDiameter_m { get; set; } = 0.1016;

        /// <summary>Absolute roughness of pipe inner wall (m). Default ≈ commercial steel.</summary>
        public double Roughness_m { get; set; } = 4.6e-5;

        /// <summary>Fluid velocity (m/s).</summary>
        public double? FluidVelocity_ms { get; set; }

        /// <summary>Pipe material for NACE compliance assessment.</summary>
        public SteelGrade Material { get; set; } = SteelGrade.CarbonSteel;

        /// <summary>Working stress for SSC evaluation (MPa). Defaults to 200 MPa.</summary>
        public double WorkingStress_MPa { get; set; } = 200.0;

        /// <summary>Hardness of pipe material (HB). Defaults to 200 HB.</summary>
        public double Hardness_HB { get; set; } = 200.0;

        /// <summary>Wall temperature (K) for rate calculation. Defaults to fluid temperature.</summary>
        public double WallTemperature_K { get; set; } = 0;
    }

    // =========================================================================
    //  Corrosion Rate Results
    // =========================================================================
    public class CorrosionResult
    {
        /// <summary>CO₂ acid corrosion rate (mm/yr) — de Waard-Milliams model.</summary>
        public double CR_CO2_mmyr { get; set; }

        /// <summary>Dissolved O₂ oxygen corrosion rate (mm/yr).</summary>
        public double CR_O2_mmyr { get; set; }

        /// <summary>H₂S sour corrosion rate (mm/yr).</summary>
        public double CR_H2S_mmyr { get; set; }

        /// <summary>Total corrosion rate (sum of all mechanisms, mm/yr).</summary>
        public double CR_Total_mmyr => CR_CO2_mmyr + CR_O2_mmyr + CR_H2S_mmyr;

        /// <summary>NACE-referenced risk level based on CR_Total.</summary>
        public CorrosionRisk RiskLevel { get; set; }

        /// <summary>Whether SSC (Sulfide Stress Cracking) risk is present per NACE MR0175.</summary>
        public bool SSC_Risk { get; set; }

        /// <summary>SSC severity index: 3.5 + 0.5·log10(pH2S) − pH; negative = safe.</summary>
        public double SSC_SeverityIndex { get; set; }

        /// <summary>Local pH at operating temperature (for correlation).</summary>
        public double pH { get; set; }

        /// <summary>Partial pressure of CO₂ (bar).</summary>
        public double pCO2_bar { get; set; }

        /// <summary>Partial pressure of H₂S (kPa).</summary>
        public double pH2S_kPa { get; set; }

        /// <summary>Temperature used for calculation (°C).</summary>
        public double Temperature_C { get; set; }

        /// <summary>Velocity (m/s).</summary>
        public double Velocity_ms { get; set; }

        /// <summary>Dominant corrosion mechanism identified.</summary>
        public string DominantMechanism { get; set; } = "";

        /// <summary>List of warnings generated during calculation (e.g., out of correlation range).</summary>
        public List<string> Warnings { get; set; } = new List<string>();
    }

    // =========================================================================
    //  Corrosion Rate Calculations
    // =========================================================================
    public static class CorrosionModels
    {
        // -----------------------------------------------------------------
        //  CO2 Sweet Corrosion — de Waard type model
        //
        //  pCO2 in bar. Returns CR_CO2 in mm/yr.
        // -----------------------------------------------------------------

        public static double CO2CorrosionRate(
            double T_C,             // temperature (°C)
            double pCO2_bar,        // partial pressure of CO2 (bar)
            double pH,              // operating pH (field pH)
            double velocity_ms,     // pipe velocity (m/s)
            double diameter_m,      // pipe inner diameter (m)
            SteelGrade material = SteelGrade.CarbonSteel)
        {
            // Zero or negative pCO2 returns 0 before Log10, which would otherwise give −∞ or NaN.
            if (pCO2_bar <= 0) return 0.0;

            double T_K = T_C + 273.15;

            // De Waard base rate (mm/yr)
            // logCR = 5.8 - 1710/T(K) + 0.67*log(pCO2_bar)
            double logBase = 5.8 - 1710.0 / T_K + 0.67 * Math.Log10(pCO2_bar);
            // Example at 60°C and 1 bar: T = 333.15 K, 1710/333.15 = 5.133, logBase = 5.8 −
            // 5.133 = 0.667, so CR_base ≈ 4.6 mm/yr before the factors.
            double CR_base = Math.Pow(10.0, logBase);

            // Temperature factor (peak corrosion at ~60°C per de Waard)
            double f_T = TemperatureFactor_CO2(T_C);

            // Reference pH at which f_pH = 1
            double pH_ref = ReferencepH_CO2(T_C, pCO2_bar);
            // pH factor: each 1 unit of pH above reference ≈ 1/2 reduction
            double f_pH = Math.Pow(10.0, 0.317 * (pH_ref - pH));
            // The cap is reached when pH sits about 3.15 units below pH_ref (10^(0.317·3.15) ≈
            // 10). More acidic water gets no further increase.
            f_pH = Math.Min(f_pH, 10.0); // Cap at physically reasonable limit

            // Mass transfer / velocity factor
            double f_v = MassTransferFactor(T_C, velocity_ms, diameter_m, pCO2_bar, CR_base * f_T * f_pH);

            // Material condition factor (protective film)
            double f_mat = MaterialFactor(material);

            // The factors multiply, so any factor of zero (titanium in MaterialFactor) forces the
            // rate to zero.
            double rate = CR_base * f_T * f_pH * f_v * f_mat;

            // Rate is never negative
            return Math.Max(0, rate);
        }

        // Temperature factor for CO2 corrosion — de Waard model
        // Peak rate ~60-70°C; decreases above as protective FeCO3 film forms
        private static double TemperatureFactor_CO2(double T_C)
        {
            if (T_C < 20) return 1.0;
            // Both branches return 1.0, so every temperature below 60°C gives a factor of 1.
            if (T_C < 60) return 1.0;
            if (T_C < 80) return 0.8;    // Beginning of protective film formation
            if (T_C < 100) return 0.6;
            if (T_C < 120) return 0.3;
            // 120°C and above stays at 0.15. The factor never rises again at higher temperature.
            return 0.15;
        }

        // Reference pH at which CO2 corrosion factor is unity
        private static double ReferencepH_CO2(double T_C, double pCO2_bar)
        {
            double T_K = T_C + 273.15;
            double H2CO3 = DissolvedCO2(T_K, pCO2_bar);
            double Ka1 = ElectrolyteSpeciation.Ka1_Carbonic(T_K);
            // Half the sum of pKa1-type terms: the pH of a CO2-only solution at this pCO2, with
            // H2CO3 from a Henry constant of 0.034 at 25°C.
            return -0.5 * (Math.Log10(Ka1) + Math.Log10(H2CO3));
        }

        // Dissolved CO2 (mol/L): Henry's law with 0.034 mol/(L bar) at 25°C
        private static double DissolvedCO2(double T_K, double pCO2_bar) =>
            0.034 * Math.Exp(2400.0 * (1.0 / T_K - 1.0 / 298.15)) * pCO2_bar;

        // Mass transfer / velocity correction (simplified)
        private static double MassTransferFactor(double T_C, double velocity_ms,
                                                   double diameter_m, double pCO2_bar, double Vr_mmyr)
        {
            // Zero or negative velocity returns 1.0 (no mass-transfer limit).
            if (velocity_ms <= 0) return 1.0;

            double T_K = T_C + 273.15;

            // Kinematic viscosity of water (m²/s)
            double nu = KinematicViscosityWater(T_K);

            // Hydrogen ion diffusivity in water (m²/s)
            double D_H = 1.74e-9 * Math.Exp(-2119.0 * (1.0 / T_K - 1.0 / 298.15));

            // Reynolds number
            double Re = velocity_ms * diameter_m / nu;

            // Schmidt number (dimensionless)
            double Sc = nu / D_H;

            // Sherwood number for pipe flow
            double Sh;
            // Re at or below 4000 falls into the laminar form, so transitional flow uses the
            // laminar correlation.
            if (Re > 4000)
            {
                // Turbulent: Sh = 0.023 * Re^0.8 * Sc^(1/3)  (Colburn)
                Sh = 0.023 * Math.Pow(Re, 0.8) * Math.Pow(Sc, 0.33);
            }
            else
            {
                // Laminar: Sh = 0.664 * Re^0.5 * Sc^(1/3)  (Polhausen)
                Sh = 0.664 * Math.Pow(Re, 0.5) * Math.Pow(Sc, 0.33);
            }

            // Mass transfer coefficient (m/s)
            double k_D = Sh * D_H / diameter_m;

            // Mass-transfer limit Vm (mm/yr): dissolved CO2 (mol/m³) carried to the wall at k_D, one Fe
            // per CO2 (55.845 g/mol, 7870 kg/m³).
            double C_CO2 = 1000.0 * DissolvedCO2(T_K, pCO2_bar);
            double Vm = k_D * C_CO2 * 0.055845 / 7870.0 * 3.1536e10;

            // de Waard-Lotz: 1/V = 1/Vr + 1/Vm, so V = Vr · Vm/(Vr + Vm).
            return Vm / (Vr_mmyr + Vm);
        }

        // Material correction factor for CO₂
        // 13Cr steels form more protective Cr-oxide films; Duplex even more so
        private static double MaterialFactor(SteelGrade grade)
        {
            // This factor is also applied to the O2 and H2S rates, not only CO2.
            switch (grade)
            {
                case SteelGrade.CarbonSteel: return 1.0;
                case SteelGrade.LowAlloy13Cr: return 0.05;
                case SteelGrade.Duplex2205: return 0.01;
                case SteelGrade.Inconel625: return 0.001;
                // A factor of 0 makes every mechanism rate exactly zero for this grade.
                case SteelGrade.TitaniumGr2: return 0.0;     // Effectively immune to CO2
                default: return 1.0;
            }
        }

        // -----------------------------------------------------------------
        //  O2 Corrosion Rate — Mass-transfer limited model
        //  Cathodic reaction: O2 + 2H2O + 4e- → 4OH-
        // -----------------------------------------------------------------

        public static double O2CorrosionRate(
            double O2_ppb,          // Dissolved oxygen concentration (ppb)
            double T_C,             // Temperature (°C)
            double velocity_ms,     // Pipe velocity (m/s)
            double Cl_molal = 0.0,
            SteelGrade material = SteelGrade.CarbonSteel)
        {
            // Zero or negative O2 returns 0, so O2 is optional in Calculate.
            if (O2_ppb <= 0) return 0.0;

            double T_K = T_C + 273.15;

            // O2 molality (mol/kg ≈ mol/L for dilute solutions)
            double O2_mol_kg = O2_ppb * 1e-6 / 32.0;  // ppb → g/kg → mol/kg (M_O2 = 32)

            // Mass transfer coefficient for O2 diffusion (simplified)
            double nu = KinematicViscosityWater(T_K);
            // Diffusivity is referenced to 2.1e-9 m²/s at 25°C and rises with temperature.
            double D_O2 = 2.1e-9 * Math.Exp(-1600.0 * (1.0 / T_K - 1.0 / 298.15)); // m²/s

            // The length scale is fixed at 0.1 m here and does not follow
            // EquipmentParameters.InnerDiameter_m.
            double Re = velocity_ms * 0.1 / nu;   // Assume 4" pipe
            double Sc = nu / D_O2;
            // Math.Max(Re, 1) keeps Pow on a positive base. Sh = 2 is the value used when velocity
            // is not positive.
            double Sh = velocity_ms > 0 ?
                0.023 * Math.Pow(Math.Max(Re, 1), 0.8) * Math.Pow(Sc, 0.33) :
                2.0;   // Minimum Sh for stagnant flow

            // This uses the same fixed 0.1 m length as Re above.
            double k_L = Sh * D_O2 / 0.1;        // m/s, 4" pipe assumption

            // Limiting cathodic current density: i = 4·F·k_L·C_O2, with C_O2 in mol/m³
            double i_lim = 4.0 * 96485.0 * k_L * O2_mol_kg * 1000.0;

            // Temperature correction
            double f_T = Math.Exp(0.04 * (T_C - 25.0));

            // Chloride correction
            double f_Cl = 1.0 + 0.5 * Math.Log10(1.0 + Cl_molal / 0.1);

            // Current density converted to penetration rate (mm/yr): Fe → Fe²⁺, 1 A/m² ≈ 1.16 mm/yr
            double final_CR = i_lim * 1.16 * f_T * f_Cl * MaterialFactor(material);
            // f_Cl example: Cl = 0 gives 1.0, and Cl = 0.9 mol/kg gives 1 + 0.5·log10(10) = 1.5.
            return Math.Max(0, final_CR);
        }

        // -----------------------------------------------------------------
        //  H2S Sour Corrosion Rate
        //  Lower than CO2 at equal partial pressure due to protective FeS film
        // -----------------------------------------------------------------

        public static (double cr_mmyr, bool sscRisk, double sscIndex) H2SCorrosionAndSSC(
            double pH2S_kPa,        // partial pressure H2S (kPa)
            double pH,              // operating pH
            double T_C,             // temperature (°C)
            double velocity_ms,     // velocity (m/s)
            double workingStress_MPa,
            double hardness_HB,
            SteelGrade material = SteelGrade.CarbonSteel)
        {
            // At or below 0 kPa there is no rate and no SSC. The index is −∞ so it never reads as
            // positive.
            if (pH2S_kPa <= 0) return (0, false, double.NegativeInfinity);

            double T_K = T_C + 273.15;

            // Base rate with protective sulfide film
            double logBase = 0.1 * Math.Pow(pH2S_kPa, 0.36) * Math.Exp(-3200.0 * (1.0 / T_K - 1.0 / 298.15));

            // Velocity correction
            double f_v = 1.0 + 0.15 * Math.Pow(velocity_ms, 1.2);

            // pH correction: more acidic pH → higher H2S corrosion
            double f_pH = Math.Pow(10.0, 0.5 * (5.0 - Math.Max(pH, 3.0)));  // Reference pH 5

            // pH is floored at 3 in f_pH. pH 5 gives 1, and pH 3 or lower gives 10.
            double CR_H2S = logBase * f_v * f_pH * MaterialFactor(material);

            // SSC assessment — NACE MR0175 (Sulfide Stress Cracking)
            // Risk considered from pH2S ≥ 0.3 kPa
            // Key risk factors: high pH2S, low pH, high hardness, high stress
            bool sscRisk = pH2S_kPa >= 0.3;
            // −∞ is kept when pH2S is below 0.3 kPa, marking that the index was not evaluated.
            double sscSI = double.NegativeInfinity;

            if (sscRisk)
            {
                // Severity index: SI = 3.5 + 0.5*log10(pH2S) - pH   (pH2S in kPa)
                double logPH2S = Math.Log10(pH2S_kPa);
                // Example: pH2S 10 kPa at pH 4.5 gives 3.5 + 0.5 − 4.5 = −0.5, which is not
                // positive.
                sscSI = 3.5 + 0.5 * logPH2S - pH;

                // SSC susceptible if SI > 0 and (hardness > 250 HB or stress > 450 MPa)
                bool inSensitiveClass = (material == SteelGrade.CarbonSteel ||
                                        material == SteelGrade.LowAlloy13Cr);
                bool highHardness = hardness_HB > 250;  // ≈ 22 HRC
                bool highStress = workingStress_MPa > 450;

                // All four conditions must hold. Grades other than carbon steel and 13Cr never
                // flag SSC here.
                sscRisk = sscRisk && inSensitiveClass && (highHardness || highStress) && sscSI > 0;
            }

            // The index is returned even when sscRisk ends up false, so callers can see how close
            // it was.
            return (Math.Max(0, CR_H2S), sscRisk, sscSI);
        }

        // -----------------------------------------------------------------
        //  Comprehensive Corrosion Rate — combines all mechanisms
        //  (CO2 + O2 + H2S are additive to total steel loss)
        // -----------------------------------------------------------------

        public static CorrosionResult Calculate(
            SpeciationResult spec,
            double velocity_ms,
            double pCO2_bar,
            double pH2S_kPa,
            double O2_ppb,
            EquipmentParameters equip)
        {
            // Temperature_C in the result records the fluid temperature. The rate models below use
            // T_wall.
            double T_C = spec.Temperature_K - 273.15;
            // Prefer wall temperature passed via EquipmentParameters
            double T_wall = equip.WallTemperature_K > 0 ? equip.WallTemperature_K - 273.15 : T_C;

            var result = new CorrosionResult
            {
                pH = spec.pH,
                pCO2_bar = pCO2_bar,
                pH2S_kPa = pH2S_kPa,
                Temperature_C = T_C,
                Velocity_ms = velocity_ms
            };

            // CO2 corrosion
            result.CR_CO2_mmyr = CO2CorrosionRate(
                T_wall, pCO2_bar, spec.pH,
                velocity_ms, equip.InnerDiameter_m, equip.Material);

            // O2 corrosion (if present)
            double Cl = spec.Molalities.GetValueOrDefault("Cl-", 0);
            // Chloride comes from the speciation molalities. If the key is absent it defaults to
            // 0, giving f_Cl = 1.
            result.CR_O2_mmyr = O2CorrosionRate(O2_ppb, T_wall, velocity_ms, Cl, equip.Material);

            // H2S corrosion + SSC
            var h2sResult = H2SCorrosionAndSSC(pH2S_kPa, spec.pH, T_wall,
                velocity_ms, equip.WorkingStress_MPa, equip.Hardness_HB, equip.Material);
            double cr_h2s = h2sResult.cr_mmyr;
            bool sscRisk = h2sResult.sscRisk;
            double sysIndex = h2sResult.sscIndex;

            result.CR_H2S_mmyr = cr_h2s;
            result.SSC_Risk = sscRisk;
            // These are stored apart from the rate, because SSC affects warnings but not CR_Total
            // or RiskLevel.
            result.SSC_SeverityIndex = sysIndex;

            // Dominant mechanism
            result.DominantMechanism = DominantMechanism(
                result.CR_CO2_mmyr, result.CR_O2_mmyr, result.CR_H2S_mmyr);

            // NACE risk classification
            result.RiskLevel = ClassifyRisk(result.CR_Total_mmyr);

            // Warnings
            GenerateWarnings(result, spec, equip);

            // Warnings are appended to the result's own list, so each Calculate call starts from
            // an empty list.
            return result;
        }

        private static string DominantMechanism(double cr_CO2, double cr_O2, double cr_H2S)
        {
            // Exact equality is safe here because max is one of the three inputs. Ties resolve to
            // CO2, then O2. All zeros report CO2.
            double max = Math.Max(cr_CO2, Math.Max(cr_O2, cr_H2S));
            if (max == cr_CO2) return "CO\u2082 (acid corrosion)";
            if (max == cr_O2) return "Dissolved O\u2082";
            return "H\u2082S (sour corrosion)";
        }

        private static CorrosionRisk ClassifyRisk(double CR_total_mmyr)
        {
            // Bands in mm/yr: below 0.025 Negligible, below 0.10 Low, below 0.25 Moderate, below
            // 1.0 High, otherwise Severe.
            if (CR_total_mmyr < 0.025) return CorrosionRisk.Negligible;
            if (CR_total_mmyr < 0.10) return CorrosionRisk.Low;
            if (CR_total_mmyr < 0.25) return CorrosionRisk.Moderate;
            if (CR_total_mmyr < 1.0) return CorrosionRisk.High;
            return CorrosionRisk.Severe;
        }

        private static void GenerateWarnings(CorrosionResult result, SpeciationResult spec,
                                              EquipmentParameters equip)
        {
            // The threshold matches the start of the High band in ClassifyRisk.
            if (result.CR_Total_mmyr > 0.25)
                result.Warnings.Add($"⚠ High corrosion rate: {result.CR_Total_mmyr:F3} mm/yr. " +
                                    "Consider corrosion inhibitor or material upgrade.");

            if (result.SSC_Risk)
                result.Warnings.Add("🔴 SSC RISK (Sulfide Stress Cracking) — NACE MR0175 Region 3. " +
                                    "Verify hardness and material specification for sour service.");

            // The warning triggers below pH 4 although its text cites pH 3.
            if (spec.pH < 4.0)
                result.Warnings.Add("⚠ Very low pH: all models have reduced validity below pH 3.");

            if (spec.IonicStrength > 1.5)
                result.Warnings.Add("⚠ High ionic strength (I > 1.5 mol/kg): consider full Pitzer model for greater accuracy.");

            if (result.pCO2_bar > 10.0)
                result.Warnings.Add("⚠ pCO₂ > 10 bar: de Waard model may underestimate the rate. Consider NORSOK M-506 or ECcorr.");

            // The erosion warning is raised only for carbon steel, whatever the velocity for other
            // grades.
            if (result.Velocity_Ms() > 5.0 && equip.Material == SteelGrade.CarbonSteel)
                result.Warnings.Add("⚠ High velocity: erosion-corrosion risk. Check velocity limit for the selected material.");
        }

        // Kinematic viscosity of water as a function of T (K) — correlation
        public static double KinematicViscosityWater(double T_K)
        {
            // ν [m²/s]
            double T_C = T_K - 273.15;
            // Example at 25°C: denominator 1 + 0.8425 + 0.138 ≈ 1.98, so ν ≈ 8.99e-7 m²/s.
            return 1.78e-3 / (1 + 0.0337 * T_C + 2.21e-4 * T_C * T_C) / 1e3;
        }
    }
}
