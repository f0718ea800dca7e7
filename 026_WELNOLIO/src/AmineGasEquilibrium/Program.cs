/*
 * Runs three single-point equilibrium cases on one shared calculator and prints each, then builds
 * a pressure grid and prints the CO2 loading curve for the first case's conditions.
 */
using System;
using System.Collections.Generic;

namespace AmineGasEquilibrium
{
    class Program
    {
        static void Main()
        {
            var calc = new AmineEquilibriumCalculator();

            // CASO 1: MEA 30 wt% + CO2
            var r1 = calc.Calculate(
                temperatureC: 40.0,
                amine: AmineType.MEA,
                amineWeightPercent: 30.0,
                partialPressureCO2_bar: 0.10,
                partialPressureH2S_bar: 0.0,
                gasType: AcidGasType.CO2);
            ResultPrinter.Print(r1, "CASO 1 — MEA 30wt% | CO2 | T=40°C | pCO2=0.10 bar");

            // CASO 2: MDEA 50 wt% + CO2/H2S (selectivity)
            var r2 = calc.Calculate(
                temperatureC: 50.0,
                amine: AmineType.MDEA,
                amineWeightPercent: 50.0,
                partialPressureCO2_bar: 0.05,
                partialPressureH2S_bar: 0.10,
                gasType: AcidGasType.Both);
            ResultPrinter.Print(r2, "CASO 2 — MDEA 50wt% | CO2+H2S | T=50°C (seletividade)");

            // CASO 3: DEA 35 wt% + H2S
            var r3 = calc.Calculate(
                temperatureC: 60.0,
                amine: AmineType.DEA,
                amineWeightPercent: 35.0,
                partialPressureCO2_bar: 0.0,
                partialPressureH2S_bar: 0.20,
                gasType: AcidGasType.H2S);
            ResultPrinter.Print(r3, "CASO 3 — DEA 35wt% | H2S | T=60°C | pH2S=0.20 bar");

            // Equilibrium curve for CASO 1
            var pressurePoints = new List<double>();
            // The step depends on p before it is added: 0.01 below 0.1 bar, 0.05 below 1 bar, then
            // 0.1, so the grid runs 0.001, 0.011 … 0.091, 0.101, 0.151 … 0.951, 1.001, 1.101 and
            // on up to about 2.901. Rounding to four decimals removes the drift that repeated
            // floating-point addition builds up.
            for (double p = 0.001; p <= 3.0; p += (p < 0.1 ? 0.01 : p < 1.0 ? 0.05 : 0.1))
                pressurePoints.Add(Math.Round(p, 4));

            // With gasType CO2 each grid pressure goes to CO2 alone, H2S is set to zero, and the
            // loading column is AlphaCO2.
            var curve = calc.EquilibriumCurve(
                temperatureC: 40.0,
                amine: AmineType.MEA,
                amineWeightPercent: 30.0,
                gasType: AcidGasType.CO2,
                pressurePoints: pressurePoints);

            ResultPrinter.PrintCurve(curve, "Equilibrium curve — MEA 30wt% | CO2 | T=40°C");

            Console.WriteLine("\n  Press any key to exit...");
            // Keeps the console window open until a key is pressed.
            Console.ReadKey();
        }
    }
}
