/*
 * Holds the outcome of one equilibrium solve and prints it as a report. The report covers the
 * global state (convergence, model, T, P, pH, ionic strength), then one table per phase, then the
 * saturation indices. Species are grouped by reading each SpeciesResult's Phase. Phase totals come
 * from PhaseMoles. Print only reads these collections, so it can be called any number of times
 * after the solver fills them.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EquilibriumSolver
{
    public class EquilibriumResult
    {
        public bool Converged { get; set; }
        public double Temperature { get; set; }
        public double Pressure { get; set; }
        /// <summary>
        /// Defaults to NaN so that Print shows a dash when nothing assigned a pH.
        /// </summary>
        public double pH { get; set; } = double.NaN;
        public double IonicStrength { get; set; }
        public ActivityModel ActivityModel { get; set; }

        public Dictionary<string, SpeciesResult> Species { get; } = new();
        public Dictionary<string, double> SaturationIndex { get; } = new();
        /// <summary>
        /// A phase with no entry here prints its total as NaN rather than throwing.
        /// </summary>
        public Dictionary<Phase, double> PhaseMoles { get; } = new();

        public void Print()
        {
            Console.WriteLine("\n══════════════════════════════════════════════════════════");
            Console.WriteLine("  RESULTADO DO EQUILÍBRIO");
            Console.WriteLine($"  Convergido        : {Converged}");
            Console.WriteLine($"  Modelo de atividade: {ActivityModel}");
            Console.WriteLine($"  Temperatura       : {Temperature:F2} K  ({Temperature - 273.15:F2} °C)");
            Console.WriteLine($"  Pressão           : {Pressure:F3} bar");
            Console.WriteLine($"  pH                : {(double.IsNaN(pH) ? "—" : $"{pH:F3}")}");
            Console.WriteLine($"  Força iônica      : {IonicStrength:F5} mol/kg");
            Console.WriteLine();

            // Espécies aquosas
            var aq = Species.Values.Where(s => s.Phase == Phase.Aqueous)
                                   .OrderBy(s => s.Name).ToList();
            // Each phase block, including its header, is skipped when no species of that phase
            // exists.
            if (aq.Any())
            {
                // TryGetValue falls back to NaN, which F6 formatting prints as "NaN".
                double nAq = PhaseMoles.TryGetValue(Phase.Aqueous, out var naq) ? naq : double.NaN;
                Console.WriteLine($"  Fase aquosa  —  {nAq:F6} mol  (base 1 mol de mistura)");
                Console.WriteLine($"  {"Espécie",-16} {"x_i",10} {"m [mol/kg]",14} {"Atividade",14} {"log(γ)",10}");
                Console.WriteLine("  " + new string('─', 66));
                // Molality and activity use E4 scientific notation so trace values such as 1e-7
                // keep significant digits next to major species.
                foreach (var s in aq)
                    Console.WriteLine($"  {s.Name,-16} {s.MoleFraction,10:F6} {s.Molality,14:E4} {s.Activity,14:E4} {s.LogGamma,10:F4}");
            }

            // Espécies gasosas
            var gas = Species.Values.Where(s => s.Phase == Phase.Gas).ToList();
            // Gas and solid rows are not sorted, unlike aqueous rows, so they appear in the
            // dictionary's enumeration order.
            if (gas.Any())
            {
                double nGas = PhaseMoles.TryGetValue(Phase.Gas, out var ng) ? ng : double.NaN;
                // For gas species this table reads Amount as a partial pressure in bar, while
                // Moles fills the separate mol column. Σp is the sum of those Amounts.
                double pSum = gas.Sum(s => s.Amount);
                Console.WriteLine();
                Console.WriteLine($"  Fase gasosa  —  {nGas:F6} mol  (base 1 mol de mistura)  |  Σp = {pSum:F5} bar");
                Console.WriteLine($"  {"Espécie (gás)",-16} {"y_i",10} {"mol",12} {"p [bar]",12}");
                Console.WriteLine("  " + new string('─', 52));
                foreach (var s in gas)
                    Console.WriteLine($"  {s.Name,-16} {s.MoleFraction,10:F6} {s.Moles,12:F6} {s.Amount,12:F5}");
            }

            // Espécies sólidas
            var solids = Species.Values.Where(s => s.Phase == Phase.Solid).ToList();
            if (solids.Any())
            {
                double nSol = PhaseMoles.TryGetValue(Phase.Solid, out var ns) ? ns : double.NaN;
                Console.WriteLine();
                Console.WriteLine($"  Fase sólida  —  {nSol:F6} mol  (base 1 mol de mistura, apenas precipitados)");
                Console.WriteLine($"  {"Espécie (sólido)",-18} {"x_i",10} {"moles",12}  estado"); 
                Console.WriteLine("  " + new string('─', 50));
                // The state column shows "presente" only when the species' Present flag is true;
                // the moles are printed regardless.
                foreach (var s in solids)
                    Console.WriteLine($"  {s.Name,-18} {s.MoleFraction,10:F6} {s.Moles,12:E3}  " +
                        (s.Present ? "presente" : "não precipitado"));
            }

            // Índices de saturação
            if (SaturationIndex.Any())
            {
                Console.WriteLine();
                Console.WriteLine("  Índices de saturação (SI = log(Q/K)):");
                // A ±0.01 band counts as equilibrium. For example, SI = 0.005 prints "(em
                // equilíbrio)", 0.02 prints "(supersaturado)" and −0.5 prints "(subsaturado)".
                // Exactly ±0.01 still counts as equilibrium.
                foreach (var kv in SaturationIndex)
                    Console.WriteLine($"    {kv.Key,-20}: SI = {kv.Value:+0.000;-0.000}  " +
                        (kv.Value > 0.01 ? "(supersaturado)" :
                         kv.Value < -0.01 ? "(subsaturado)" : "(em equilíbrio)"));
            }

            Console.WriteLine("══════════════════════════════════════════════════════════\n");
        }
    }
}
