/*
 * Writes one equilibrium result as a fixed-width console report: a summary block, then species,
 * equilibrium constants and Henry constants, each section framed by 56-character rules. A loading
 * curve is printed separately as a two-column table.
 */
using System;
using System.Collections.Generic;

namespace AmineGasEquilibrium
{
    /// <summary>
    /// Helper to print results formatted for the console.
    /// </summary>
    public static class ResultPrinter
    {
        public static void Print(EquilibriumResult r, string header = "")
        {
            string line = new string('─', 56);
            // A non-empty header gets its own rule above it. Without a header, only the single
            // rule below is printed.
            if (!string.IsNullOrEmpty(header))
            {
                Console.WriteLine(line);
                Console.WriteLine("  " + header);
            }
            Console.WriteLine(line);

            // {0,-30} left-aligns the label in 30 characters and {1,10:F4} right-aligns the value
            // in 10 characters with four decimals, so the numbers line up in one column.
            Console.WriteLine("  {0,-30} {1,10:F4}  mol/mol", "CO2 Loading", r.AlphaCO2);
            Console.WriteLine("  {0,-30} {1,10:F4}  mol/mol", "H2S Loading", r.AlphaH2S);
            Console.WriteLine("  {0,-30} {1,10:F4}  mol/mol", "Total loading", r.TotalLoading);
            Console.WriteLine("  {0,-30} {1,10:F3}", "pH", r.pH);
            // A NaN selectivity prints as a dash instead of "NaN".
            Console.WriteLine("  {0,-30} {1,10}", "H2S/CO2 Selectivity", double.IsNaN(r.Selectivity) ? "—" : r.Selectivity.ToString("F3"));
            Console.WriteLine("  {0,-30} {1,10}", "Regime", r.OperatingRegime);
            Console.WriteLine("  {0,-30} {1,10:F3}  mol/L", "Total amine conc.", r.TotalAmine_molL);

            Console.WriteLine(line);
            Console.WriteLine("  SPECIES AT EQUILIBRIUM (mol/L)");
            Console.WriteLine(line);
            // Concentrations use scientific notation (E4) so that values differing by many orders
            // of magnitude stay readable in a 14-character column.
            foreach (var s in r.Species)
                Console.WriteLine("    {0,-20} {1,14:E4}", s.Key, s.Value);

            Console.WriteLine(line);
            Console.WriteLine("  EQUILIBRIUM CONSTANTS");
            Console.WriteLine(line);
            foreach (var k in r.EquilibriumConstants)
                Console.WriteLine("    {0,-30} {1,14:E4}", k.Key, k.Value);

            Console.WriteLine(line);
            Console.WriteLine("  HENRY CONSTANTS");
            Console.WriteLine(line);
            foreach (var k in r.HenryConstants)
                Console.WriteLine("    {0,-30} {1,14:F4}", k.Key, k.Value);
            Console.WriteLine(line);
        }

        public static void PrintCurve(List<(double, double)> curve, string title = "Equilibrium curve")
        {
            Console.WriteLine("\n  " + title);
            Console.WriteLine("  {0,14}  {1,18}", "Pressure (bar)", "Loading (mol/mol)");
            Console.WriteLine(new string('─', 38));
            // Each tuple is deconstructed with the first item as pressure and the second as
            // loading, which matches the order EquilibriumCurve adds them.
            foreach (var (pressure, loading) in curve)
                Console.WriteLine("  {0,14:F4}  {1,18:F4}", pressure, loading);
        }
    }
}
