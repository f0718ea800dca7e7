/*
 * Holds the outcome of one adsorber calculation and turns it into a fixed-width text report.
 * ComponentLoadingResult carries per-component loadings and flows, and CycleStepResult carries one
 * step of a cycle. AdsorberResults gathers both lists plus stream totals and separation figures.
 * PSACycleModel.Calculate appends to ComponentResults and CycleSteps and sets PurgeMolarFlow on
 * the instance it is given, so reusing one instance across calculations makes entries pile up.
 * GenerateReport only reads the properties and converts SI units for display.
 */
using System.Collections.Generic;
using System.Text;

namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    /// <summary>Per-component loading result.</summary>
    public class ComponentLoadingResult
    {
        public string ComponentName      { get; set; }
        public double LoadingAdsorption  { get; set; }   // mol/kg at adsorption conditions
        public double LoadingDesorption  { get; set; }   // mol/kg at desorption conditions
        /// <summary>
        /// Not clamped: if LoadingDesorption exceeds LoadingAdsorption the result is negative, e.g.
        /// 0.8 − 1.0 = −0.2 mol/kg. PSACycleModel clamps its own working capacity at zero, so
        /// AdsorbedMolarFlow can be 0 while this shows a negative value.
        /// </summary>
        public double WorkingCapacity    { get => LoadingAdsorption - LoadingDesorption; }
        /// <summary>
        /// The working capacity taken up per unit time (PSACycleModel: per cycle over the cycle time).
        /// </summary>
        public double AdsorbedMolarFlow   { get; set; }   // mol/s adsorbed
        public double RaffinateMolarFlow  { get; set; }   // mol/s in raffinate
        public double DesorbateMolarFlow  { get; set; }   // mol/s in desorbate
    }

    /// <summary>Named PSA cycle step with duration and end conditions.</summary>
    public class CycleStepResult
    {
        public string StepName           { get; set; }
        public double Duration           { get; set; }  // s
        public double EndPressure        { get; set; }  // Pa
        public double MolesExchanged     { get; set; }  // mol
        /// <summary>
        /// Keyed by component name, with mole fractions as values. PSACycleModel assigns one entry
        /// per component through the indexer, so a duplicate name overwrites the earlier fraction.
        /// </summary>
        public Dictionary<string, double> Composition { get; set; } = new Dictionary<string, double>();
    }

    /// <summary>Aggregated results of a single calculation step.</summary>
    public class AdsorberResults
    {
        /// <summary>
        /// Entries are kept in the order the caller adds them, and GenerateReport prints them in
        /// that order.
        /// </summary>
        public List<ComponentLoadingResult> ComponentResults { get; set; } = new List<ComponentLoadingResult>();

        public double AdsorptionTemperature  { get; set; }  // K
        public double AdsorptionPressure     { get; set; }  // Pa
        public double DesorptionTemperature  { get; set; }  // K
        public double DesorptionPressure     { get; set; }  // Pa

        public double FeedMolarFlow          { get; set; }  // mol/s
        public double RaffinateMolarFlow     { get; set; }
        public double DesorbateMolarFlow     { get; set; }

        /// <summary>
        /// The recovery and purity figures are stored as fractions; the report multiplies them by
        /// 100, so 0.85 prints as 85.00 %.
        /// </summary>
        public double KeyComponentRecovery   { get; set; }  // fraction 0-1
        public double KeyComponentPurityDesorbate  { get; set; }  // mol fraction
        public double KeyComponentPurityRaffinate  { get; set; }  // mol fraction
        public string KeyComponentName       { get; set; } = "";

        public double PurgeMolarFlow         { get; set; }  // mol/s

        /// <summary>
        /// The report divides by 1000 to show kW, so 2500 W prints as 2.50 kW.
        /// </summary>
        public double HeatOfAdsorption       { get; set; }  // W (exothermic = positive)
        public double PressureDrop           { get; set; }  // Pa

        public List<CycleStepResult> CycleSteps { get; set; } = new List<CycleStepResult>();

        /// <summary>Formatted text report for display in the unit's result panel.</summary>
        public string GenerateReport()
        {
            var sb = new StringBuilder();
            sb.AppendLine("══════════════════════════════════════════════════════");
            sb.AppendLine("     ZEOLITE ADSORBER – CALCULATION REPORT");
            sb.AppendLine("══════════════════════════════════════════════════════");
            sb.AppendLine();
            // Temperatures are stored in K and pressures in Pa: 298.15 K prints as 25.0 °C and
            // 20000 Pa as 0.200 bar.
            sb.AppendLine($"  Adsorption  T = {AdsorptionTemperature - 273.15:F1} °C   " +
                          $"P = {AdsorptionPressure / 1e5:F3} bar");
            sb.AppendLine($"  Desorption  T = {DesorptionTemperature - 273.15:F1} °C   " +
                          $"P = {DesorptionPressure / 1e5:F3} bar");
            sb.AppendLine();
            sb.AppendLine("── Per-Component Loading ──────────────────────────────");
            sb.AppendLine($"  {"Component",-20} {"q_ads",8} {"q_des",8} {"Δq",8} {"F_ads",10}");
            sb.AppendLine($"  {"",-20} {"mol/kg",8} {"mol/kg",8} {"mol/kg",8} {"mmol/s",10}");
            // The 58 dashes match the row width: 20 for the name, three 8-wide loading columns,
            // one 10-wide flow column and four separating spaces.
            sb.AppendLine("  " + new string('-', 58));
            foreach (var cr in ComponentResults)
            {
                sb.AppendLine($"  {cr.ComponentName,-20} " +
                              $"{cr.LoadingAdsorption,8:F4} " +
                              $"{cr.LoadingDesorption,8:F4} " +
                              $"{cr.WorkingCapacity,8:F4} " +
                              $"{cr.AdsorbedMolarFlow * 1000.0,10:F4}");
            }
            sb.AppendLine();
            sb.AppendLine("── Stream Summary ─────────────────────────────────────");
            sb.AppendLine($"  Feed molar flow     : {FeedMolarFlow * 1000.0:F3} mmol/s");
            sb.AppendLine($"  Raffinate molar flow: {RaffinateMolarFlow * 1000.0:F3} mmol/s");
            sb.AppendLine($"  Desorbate molar flow: {DesorbateMolarFlow * 1000.0:F3} mmol/s");
            sb.AppendLine();
            sb.AppendLine("── Separation Performance ─────────────────────────────");
            sb.AppendLine($"  Key component       : {KeyComponentName}");
            sb.AppendLine($"  Recovery (desorbate): {KeyComponentRecovery * 100.0:F2} %");
            sb.AppendLine($"  Purity  (desorbate) : {KeyComponentPurityDesorbate * 100.0:F2} mol%");
            sb.AppendLine($"  Purity  (raffinate) : {KeyComponentPurityRaffinate * 100.0:F2} mol%");
            sb.AppendLine();
            sb.AppendLine($"  Heat of adsorption  : {HeatOfAdsorption / 1000.0:F2} kW  (exothermic > 0)");
            // The line is left out when the value is zero or negative, so a pressure drop that was
            // never set prints nothing.
            if (PressureDrop > 0)
                sb.AppendLine($"  Bed pressure drop   : {PressureDrop / 1000.0:F3} kPa  (Ergun eq.)");

            // The cycle section appears only when steps were recorded. Each step prints its end
            // pressure in bar and its exchanged moles in mmol.
            if (CycleSteps.Count > 0)
            {
                sb.AppendLine();
                sb.AppendLine("── PSA Cycle Steps ────────────────────────────────────");
                foreach (var cs in CycleSteps)
                    sb.AppendLine($"  {cs.StepName,-18}  dt={cs.Duration:F1} s   " +
                                  $"P_end={cs.EndPressure / 1e5:F3} bar   " +
                                  $"n_exch={cs.MolesExchanged * 1000.0:F3} mmol");
            }
            sb.AppendLine();
            sb.AppendLine("══════════════════════════════════════════════════════");
            return sb.ToString();
        }
    }
}
