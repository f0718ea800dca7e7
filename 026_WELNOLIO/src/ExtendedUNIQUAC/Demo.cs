//
//  Demo.cs
//  Extended UNIQUAC Model — Thomsen (1997) Implementation
//
//  Demonstration for NaCl(aq) at several temperatures and molalities.
//
using System;

namespace ExtendedUNIQUAC;

/// <summary>
/// Demonstrates the Extended UNIQUAC model for NaCl(aq).
/// </summary>
public static class Demo
{
    /// <summary>
    /// Example 1: Dilute NaCl(aq) at 298.15 K.
    /// Expected γ± ≈ 0.69 (Robinson & Stokes, 1959).
    /// </summary>
    public static void Run()
    {
        Console.WriteLine("=======================================================");
        Console.WriteLine("  Extended UNIQUAC Model — Thomsen (1997)");
        Console.WriteLine("=======================================================\n");

        var model = Thomsen1997Parameters.Build();

        // ---- NaCl(aq) — 0.5 mol/kg ----------------------------------
        Console.WriteLine("--- Example 1: Dilute NaCl(aq) at 298.15 K ---");
        RunNaClExample(model, T: 298.15, molality: 0.5);

        // ---- NaCl(aq) — concentrated ---------------------------------
        Console.WriteLine("\n--- Example 2: Concentrated NaCl(aq) at 333.15 K ---");
        RunNaClExample(model, T: 333.15, molality: 2.0);

        // ---- Temperature sweep: γ± vs T -----------------------------
        Console.WriteLine("\n--- Example 3: Mean ionic activity coeff of NaCl vs T (m=1 mol/kg) ---");
        TemperatureSweep(model);
    }

    private static (double[] x, int iW, int iNa, int iCl) NaClMolefractions(ExtendedUNIQUACModel model, double molality)
    {
        // Moles of water in 1 kg at 18.015 g/mol, so the added salt moles equal the molality.
        const double nWater = 55.50929780738274; // 1 kg water in mol
        double nNa   = molality;
        double nCl   = molality;
        double nTot  = nWater + nNa + nCl;
        var x = new double[model.Species.Count];
        // These indices depend on the species order that Thomsen1997Parameters.Build produces (W =
        // 0, Na = 2, Cl = 5).
        int iW = 0, iNa = 2, iCl = 5;
        x[iW]  = nWater / nTot;
        x[iNa] = nNa / nTot;
        x[iCl] = nCl / nTot;
        return (x, iW, iNa, iCl);
    }

    private static void RunNaClExample(ExtendedUNIQUACModel model, double T, double molality = 0.5)
    {
        var (x, iW, iNa, iCl) = NaClMolefractions(model, molality);

        ActivityCoefficients acts = model.Calculate(x, T);

        Console.WriteLine(acts);

        // Mean ionic activity coefficient: γ± = √(γ+ · γ−) for 1:1 electrolyte, on the molality
        // scale (the rational γ± times the water mole fraction)
        double gammaPM = Math.Sqrt(acts.Gamma(iNa) * acts.Gamma(iCl)) * x[iW];
        Console.WriteLine($"  Mean ionic activity coefficient γ± = {gammaPM:F4}");
    }

    private static void TemperatureSweep(ExtendedUNIQUACModel model)
    {
        const double m = 1.0;
        var (x, iW, iNa, iCl) = NaClMolefractions(model, m);

        Console.WriteLine($"  {"T (K)",8} {"T (°C)",8} {"γ±",10}");
        Console.WriteLine("  " + new string('-', 30));
        // Eleven points from 0 °C to 100 °C; composition stays fixed because molality does not
        // depend on T.
        for (double T = 273.15; T <= 373.15; T += 10.0)
        {
            var acts   = model.Calculate(x, T);
            double gamma = Math.Sqrt(acts.Gamma(iNa) * acts.Gamma(iCl)) * x[iW];
            Console.WriteLine($"  {T,8:F2} {T - 273.15,8:F1} {gamma,10:F4}");
        }
    }
}
