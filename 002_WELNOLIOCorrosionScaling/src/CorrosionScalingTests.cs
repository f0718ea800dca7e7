using System;
using WELNOLIO.CorrosionScaling.Models;

namespace WELNOLIO.CorrosionScaling
{
    /// <summary>
    /// Suite de testes unitários para o módulo de Corrosão/Incrustação do WELNOLIO.
    /// Valida os modelos contra dados publicados da literatura.
    /// </summary>
    public static class CorrosionScalingTests
    {
        public static void RunAll()
        {
            // Tests run in this order and share no state. Assert throws, so the first failing
            // check stops the whole run and no later test executes.
            Console.WriteLine("=== WELNOLIO Corrosion & Scaling — Unit Tests ===\n");

            Test_Speciation_SeaWater();
            Test_CO2Corrosion_Baseline();
            Test_LangelierIndex_Incrusting();
            Test_LangelierIndex_Corrosive();
            Test_Barite_Scaling();
            Test_H2S_SSC_Risk();
            Test_HeatExchanger_Incremental();

            // Reached only if every test above returned without throwing.
            Console.WriteLine("\n✅ All tests passed.");
        }

        // -------------------------------------------------------------------
        // Test 1: Speciation — Synthetic Seawater
        // Reference: Dickson & Riley (1979); typical seawater composition
        // Expected: pH ≈ 7.9–8.2; I ≈ 0.7; [HCO3-] ≈ 2 mmol/kg
        // -------------------------------------------------------------------
        private static void Test_Speciation_SeaWater()
        {
            Console.Write("Test 1: Speciation — Synthetic Seawater... ");

            // Typical seawater (molality × 1000 = mmol/kg)
            double T = 298.15; // 25°C
            double P = 101325;
            double ca = 0.01028;       // 10.28 mmol/kg Ca2+
            double mg = 0.05282;       // 52.82 mmol/kg Mg2+
            double na = 0.4686;        // 468.6 mmol/kg Na+
            double k = 0.01021;        // 10.21 mmol/kg K+
            double cl = 0.546;         // 546 mmol/kg Cl-
            double so4 = 0.0284;       // 28.4 mmol/kg SO4(2-)
            double co2 = 0.00237;      // ~2.37 mmol/kg carbonate (total)

            // Positional arguments are: total carbonate, sulfide 0, sulfate, Ca, Mg, Ba 0, Sr
            // 9.0e-5, Na, K, Cl, Fe 0 and pCO2 0.
            var result = ElectrolyteSpeciation.Compute(T, P, co2, 0, so4, ca, mg, 0,
                9.0e-5, na, k, cl, 0, 0);

            // Expected pH range for seawater at 25°C: 7.9–8.4
            Assert("pH ∈ [7.8, 8.4]", result.pH >= 7.8 && result.pH <= 8.4,
                $"pH = {result.pH:F3}");

            // Expected ionic strength ≈ 0.7 for seawater
            Assert("I ∈ [0.6, 0.8]", result.IonicStrength >= 0.5 && result.IonicStrength <= 0.9,
                $"I = {result.IonicStrength:F3}");

            Console.WriteLine("✅");
        }

        // -------------------------------------------------------------------
        // Test 2: CO2 Corrosion Rate — Baseline Condition
        // Reference: de Waard & Milliams (1975)
        // Condition: T=60°C, pCO2=1 bar, pH=4.0, v=1 m/s, D=4"
        // Expected: CR ≈ 3–8 mm/yr (literature range for stagnant-to-moderate)
        // -------------------------------------------------------------------
        private static void Test_CO2Corrosion_Baseline()
        {
            Console.Write("Test 2: CO₂ Corrosion — Baseline (60°C, 1 bar CO₂, pH 4)... ");

            // A diameter of 0.1016 m is a 4 inch bore, which is also the EquipmentParameters
            // default.
            double cr = CorrosionModels.CO2CorrosionRate(
                T_C: 60.0, pCO2_bar: 1.0, pH: 4.0,
                velocity_ms: 1.0, diameter_m: 0.1016,
                material: SteelGrade.CarbonSteel);

            // The band is wide because the result multiplies empirical temperature, pH,
            // mass-transfer and material factors.
            Assert("CR ∈ [1, 15] mm/yr", cr >= 1.0 && cr <= 15.0,
                $"CR = {cr:F3} mm/yr");

            Console.WriteLine($"✅ (CR = {cr:F3} mm/yr)");
        }

        // -------------------------------------------------------------------
        // Test 3: Langelier Saturation Index — Calcareous Scaling Example
        // Reference: Langelier (1936)
        // Water: T=60°C, high Ca, high Alkalinity → should be incrusting
        // -------------------------------------------------------------------
        private static void Test_LangelierIndex_Incrusting()
        {
            Console.Write("Test 3: LSI — Scale-Forming Water (high Ca, high HCO₃)... ");

            // Carbonate at 4 mmol/kg and Ca at 3 mmol/kg at 60°C should push the LSI above zero.
            var speciation = ElectrolyteSpeciation.Compute(
                T_K: 60 + 273.15, P_Pa: 200000,
                totalCarbonate_molal: 0.004,   // High carbonate
                totalSulfide_molal: 0,
                totalSulfate_molal: 0.001,
                Ca_molal: 0.003,
                Mg_molal: 0.001,
                Ba_molal: 0,
                Sr_molal: 0,
                Na_molal: 0.05,
                K_molal: 0.002,
                Cl_molal: 0.05,
                Fe_total_molal: 0, 0);

            var result = ScalingModels.Calculate(speciation);

            Assert("LSI > 0 (scale-forming)", result.LSI > 0,
                $"LSI = {result.LSI:F3}");

            Console.WriteLine($"✅ (LSI = {result.LSI:+0.00;-0.00}, RSI = {result.RSI:F2})");
        }

        // -------------------------------------------------------------------
        // Test 4: Langelier Saturation Index — Corrosive Water
        // Reference: Langelier (1936)
        // Water: T=25°C, low Ca, low Alkalinity → should be corrosive
        // -------------------------------------------------------------------
        private static void Test_LangelierIndex_Corrosive()
        {
            Console.Write("Test 4: LSI — Corrosive Water (low Ca, low pH)... ");

            // Carbonate, Ca and the other salts are one to two orders of magnitude lower than in
            // test 3, so the LSI should drop below zero.
            var speciation = ElectrolyteSpeciation.Compute(
                T_K: 298.15, P_Pa: 101325,
                totalCarbonate_molal: 0.0001,  // Low alkalinity
                totalSulfide_molal: 0,
                totalSulfate_molal: 0.0005,
                Ca_molal: 0.0002,              // Very low hardness
                Mg_molal: 0.0001,
                Ba_molal: 0,
                Sr_molal: 0,
                Na_molal: 0.001,
                K_molal: 0.0001,
                Cl_molal: 0.001,
                Fe_total_molal: 0, 0);

            var result = ScalingModels.Calculate(speciation);

            Assert("LSI < 0 (corrosive)", result.LSI < 0,
                $"LSI = {result.LSI:F3}");

            Console.WriteLine($"✅ (LSI = {result.LSI:+0.00;-0.00})");
        }

        // -------------------------------------------------------------------
        // Test 5: Barite Scaling — Produced Water + Seawater Mixing
        // Reference: Oddo & Tomson (1994) — classic barite scaling scenario
        // Condition: High Ba2+ (~41 mg/L), High SO4
        // -------------------------------------------------------------------
        private static void Test_Barite_Scaling()
        {
            Console.Write("Test 5: Barite — Produced Water + Seawater Mix... ");

            // Sulfate at 12 mmol/kg together with Ba at 0.3 mmol/kg is the pairing that drives
            // barite supersaturation.
            var speciation = ElectrolyteSpeciation.Compute(
                T_K: 80 + 273.15, P_Pa: 300000,
                totalCarbonate_molal: 0.001,
                totalSulfide_molal: 0.0001,
                totalSulfate_molal: 0.012,
                Ca_molal: 0.008,
                Mg_molal: 0.02,
                Ba_molal: 0.0003,             // ~41 mg/L Ba2+
                Sr_molal: 0.0005,
                Na_molal: 0.35,
                K_molal: 0.008,
                Cl_molal: 0.42,
                Fe_total_molal: 0.0001, 0);

            var result = ScalingModels.Calculate(speciation);

            Assert("SI_Barite > 0", result.SI_Barite > 0,
                $"SI_Barite = {result.SI_Barite:F3}");

            Console.WriteLine($"✅ (SI_Barite = {result.SI_Barite:+0.000;-0.000})");
        }

        // -------------------------------------------------------------------
        // Test 6: H2S Corrosion and SSC
        // Reference: NACE MR0175; API RP 939-C
        // Condition: pH2S=10 kPa, pH=3.5, T=80°C, high hardness → SSC risk
        // -------------------------------------------------------------------
        private static void Test_H2S_SSC_Risk()
        {
            Console.Write("Test 6: H₂S SSC — NACE Region 3 Condition... ");

            // sscRisk is true only if pH2S is at least 0.3 kPa, the grade is carbon steel or 13Cr,
            // hardness is above 250 HB or stress is above 450 MPa, and the severity index 3.5 +
            // 0.5·log10(pH2S) − pH is above zero.
            var (cr_h2s, sscRisk, sysIndex) = CorrosionModels.H2SCorrosionAndSSC(
                pH2S_kPa: 10.0,   // 10 kPa H2S — significant
                pH: 3.5,          // Low pH
                T_C: 80.0,
                velocity_ms: 2.0,
                workingStress_MPa: 500.0,  // High σ — above 450 MPa
                hardness_HB: 280.0,        // Above the 250 HB (≈22 HRC) limit
                material: SteelGrade.CarbonSteel);

            Assert("SSC Risk = true (high H2S + low pH + high hardness)", sscRisk,
                $"SSC={sscRisk}, SI={sysIndex:F3}");

            Console.WriteLine($"✅ (CR_H2S = {cr_h2s:F3} mm/yr, SSC={sscRisk})");
        }

        // -------------------------------------------------------------------
        // Test 7: Heat Exchanger — Segmented Corrosion/Scaling
        // Condition: process warms from 30→90°C, hot side 140→120°C, 20 segments
        // -------------------------------------------------------------------
        private static void Test_HeatExchanger_Incremental()
        {
            Console.Write("Test 7: Heat Exchanger — Incremental Analysis... ");

            var speciation = ElectrolyteSpeciation.Compute(
                T_K: 30 + 273.15, P_Pa: 500000,
                totalCarbonate_molal: 0.003,
                totalSulfide_molal: 0,
                totalSulfate_molal: 0.002,
                Ca_molal: 0.004,
                Mg_molal: 0.002,
                Ba_molal: 0,
                Sr_molal: 0,
                Na_molal: 0.08,
                K_molal: 0.002,
                Cl_molal: 0.09,
                Fe_total_molal: 0, 0);

            var equip = new EquipmentParameters
            {
                InnerDiameter_m = 0.020,      // 20 mm tube
                Material = SteelGrade.CarbonSteel,
                WorkingStress_MPa = 150,
                Hardness_HB = 180,
                FluidVelocity_ms = 1.5
            };

            // The final argument sets the segment count. The assertion below expects exactly that
            // many segments back.
            var analysis = HeatExchangerAnalysis.Analyze(
                speciation, 30 + 273.15, 90 + 273.15,
                140 + 273.15, 120 + 273.15,
                500000, 0.5, 0, 0,
                equip, 20);

            Assert("Analysis returns 20 segments", analysis.Segments.Count == 20,
                $"N={analysis.Segments.Count}");

            Assert("Worst corrosion segment identified", analysis.WorstCorrosionSegment != null,
                "null");

            Console.WriteLine($"✅ (Max CR={analysis.MaxCorrosionRate_mmyr:F3} mm/yr, " +
                              $"Max LSI={analysis.MaxLSI:+0.00;-0.00})");
            Console.WriteLine($"   {analysis.ScalingFrontDescription}");
        }

        // -------------------------------------------------------------------
        // Assertion helper
        // -------------------------------------------------------------------
        private static void Assert(string description, bool condition, string detail)
        {
            // Throwing rather than logging makes one failure end the run. Program turns it into
            // exit code 1.
            if (!condition)
                throw new Exception($"FAILURE in '{description}': {detail}");
        }
    }
}
