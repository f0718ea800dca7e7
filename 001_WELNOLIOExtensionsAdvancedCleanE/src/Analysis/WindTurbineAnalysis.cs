/*
 * Reads one wind turbine unit's operating values, derives aerodynamic, wind resource, energy and
 * cost figures from them, and writes each figure under a fixed key in the unit's ExtraProperties,
 * together with a Markdown report. Analyze does all the computing in one pass. Whether the
 * equipment subtype text contains "Off" sets the shear exponent, CAPEX and OPEX, and the energy
 * loop reuses the capped Cp and the current output found earlier. BuildReport only formats the
 * values handed to it, plus a few read back from the unit and the class constants. Warnings go to
 * the owning flowsheet when one is found, and exceptions are caught and recorded as a message
 * under an error key.
 */
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses.ExtensionMethods;
using WELNOLIO.SharedClasses.Flowsheet;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using System.Linq;

namespace WELNOLIO.Extensions.AdvancedCleanEnergies.Analysis
{
    /// <summary>
    /// Advanced equipment-specific analysis for wind turbines.
    /// Calculates Power Coefficient (Cp), specific power, wind shear extrapolation,
    /// estimated annual energy production (AEP), capacity factor, and LCOE.
    /// Output stored in ExtraProperties for Mermaid diagram rendering.
    /// </summary>
    public static class WindTurbineAnalysis
    {
        // Wind physics constants
        private const double CP_BETZ          = 16.0 / 27.0;  // Betz limit = 0.5926
        private const double CAPEX_ONSHORE_USD_kW = 1200.0;   // USD/kW rated, onshore reference
        private const double CAPEX_OFFSHORE_USD_kW = 2800.0;  // USD/kW rated, offshore reference
        private const double OPEX_ONSHORE_USD_kW_yr  = 25.0;
        private const double OPEX_OFFSHORE_USD_kW_yr = 60.0;
        /// <summary>
        /// These two values feed the capital recovery factor that turns CAPEX into a yearly cost
        /// for LCOE, and the report prints them.
        /// </summary>
        private const double LIFETIME_YR      = 20.0;
        private const double DISCOUNT_RATE    = 0.05;
        private const double CO2_GRID_kg_kWh  = 0.82;         // kg CO2/kWh avoided vs coal

        // Wind shear (Hellmann law) — assume 10 m reference, hub at 100 m
        private const double ALPHA_ONSHORE    = 0.143;
        private const double ALPHA_OFFSHORE   = 0.11;
        /// <summary>
        /// Both heights are fixed: the measured speed is treated as taken at H_REF_m and scaled to
        /// H_HUB_m, whatever the turbine's real hub height.
        /// </summary>
        private const double H_REF_m          = 10.0;
        private const double H_HUB_m          = 100.0;

        // Weibull distribution parameters (Rayleigh: k=2)
        private const double V_CUT_IN_ms      = 3.0;
        private const double V_CUT_OUT_ms     = 25.0;

        /// <summary>
        /// Computes and stores every wind figure for uo and returns nothing. Callers read the
        /// ACE_Wind_* keys, or ACE_Wind_Error, from ExtraProperties to learn the outcome.
        /// </summary>
        public static void Analyze(WindTurbine uo)
        {
            try
            {
                double v_ms      = uo.ActualWindSpeed;    // m/s
                double rho       = uo.AirDensity;         // kg/m³
                double A         = uo.DiskArea;           // m²
                double eta       = uo.Efficiency;         // %
                int    N         = uo.NumberOfTurbines;
                double P_kW      = uo.GeneratedPower;     // kW
                double P_max_kW  = uo.MaximumTheoreticalPower; // kW (Betz)

                // Non-positive density falls back to 1.225 kg/m³, the standard sea-level value.
                // The 0.1 m/s floor keeps v_ms nonzero, because it is later a divisor in the shear
                // factor and the mean of the Rayleigh density.
                if (rho <= 0) rho = 1.225;
                if (v_ms < 0.1) v_ms = 0.1;

                // ── Power Coefficient (Cp) ──────────────────────────────────────
                // P_kinetic_available = 0.5 * rho * A * v³ (total, all turbines)
                double P_kinetic_kW = 0.5 * rho * A * v_ms * v_ms * v_ms * N / 1000.0;

                // Cp = P_generated / P_available
                double Cp = (P_kinetic_kW > 0) ? P_kW / P_kinetic_kW : eta / 100.0;
                // The figures use Cp clamped to 16/27; the Betz check below tests the unclamped
                // value. For example, rho 1.225, A 5027 m², v 10 m/s and N 1 give about 3079
                // kW available. With 1500 kW generated, Cp is about 0.487, which is 82% of Betz.
                double CpUncapped = Cp;
                Cp = Math.Min(Cp, CP_BETZ); // cap at Betz

                // Because Cp was capped, this percentage cannot exceed 100; Cp 0.487 gives about
                // 82.2. Specific power next divides by the swept area of all rotors, e.g. 1500 kW
                // over 5027 m² is about 298 W/m².
                double CpBetzPct = (Cp / CP_BETZ) * 100.0;

                // Specific power: generated power per unit swept area of all rotors (W/m²)
                double specPower = (A * N > 0) ? (P_kW * 1000.0) / (A * N) : 0.0;

                // Per-turbine generated power
                double Ptk_single = (N > 0) ? P_kW / N : P_kW;

                // ── Wind shear & hub height extrapolation (Hellmann) ─────────────
                // Determine equipment subtype for shear exponent
                string equipType = "";
                // A missing property or a failing lookup leaves equipType empty, and an empty
                // subtype counts as onshore.
                try { equipType = uo.GetPropertyValue("Equipment Subtype", null)?.ToString() ?? ""; } catch { }
                // Any subtype containing "Off", in any letter case and anywhere in the text,
                // selects the offshore exponent, CAPEX and OPEX.
                bool isOffshore = equipType.IndexOf("Off", StringComparison.OrdinalIgnoreCase) >= 0;

                double alpha = isOffshore ? ALPHA_OFFSHORE : ALPHA_ONSHORE;
                // Onshore, (100/10)^0.143 ≈ 1.39, so 10 m/s becomes about 13.9 m/s; offshore the
                // factor is about 1.29. The hub speed is only reported: the energy integration
                // below still uses v_ms.
                double v_hub = v_ms * Math.Pow(H_HUB_m / H_REF_m, alpha);
                // Because v_ms was floored at 0.1, this never divides by zero, and the result
                // depends only on alpha, not on the speed.
                double shearFactor = v_hub / v_ms;

                // CAPEX / OPEX by context
                double CAPEX_kW = isOffshore ? CAPEX_OFFSHORE_USD_kW : CAPEX_ONSHORE_USD_kW;
                double OPEX_kW_yr = isOffshore ? OPEX_OFFSHORE_USD_kW_yr : OPEX_ONSHORE_USD_kW_yr;

                // ── Annual Energy Production (AEP) ──────────────────────────────
                // Weibull k=2 (Rayleigh): f(v) = (π/2)(v/v_mean²) exp(-π/4 (v/v_mean)²)
                // Mean wind speed from current operating wind speed
                double v_mean = v_ms;

                // Numerical integration over wind speed bins
                double AEP_kWh_yr = 0.0;
                // The energy is a Riemann sum in 0.1 m/s bins starting at cut-in. The loop runs
                // one step past cut-out so rounding in the accumulated vi does not drop the last
                // bin, and a bin above cut-out adds nothing.
                double dv = 0.1; // m/s integration step

                for (double vi = V_CUT_IN_ms; vi <= V_CUT_OUT_ms + dv; vi += dv)
                {
                    if (v_mean <= 0) break;
                    // This is the Rayleigh density with mean v_mean. With v_mean 10 m/s at vi 10
                    // m/s, it is (π/2)(10/100)·exp(−π/4) ≈ 0.157 × 0.456 ≈ 0.0716 per m/s.
                    double pdf = (Math.PI / 2.0) * vi / (v_mean * v_mean)
                                 * Math.Exp(-Math.PI / 4.0 * (vi / v_mean) * (vi / v_mean));

                    // Power available at this wind speed (kinetic, with Cp)
                    double P_vi = 0.5 * rho * A * vi * vi * vi * Cp * N / 1000.0;

                    // Cap at rated power
                    P_vi = Math.Min(P_vi, Ptk_single * N);

                    // Above cut-out: turbine shuts down
                    if (vi > V_CUT_OUT_ms) P_vi = 0.0;

                    // Each bin adds power times its probability mass pdf·dv, so the sum is the
                    // mean power in kW. P_vi applies the capped Cp at every speed and is clipped
                    // at Ptk_single·N, which equals P_kW, so the current generated power acts as
                    // the rated output.
                    AEP_kWh_yr += P_vi * pdf * dv;
                }

                // Multiplying the mean power in kW by 8760 hours gives kWh per year.
                AEP_kWh_yr *= 8760.0; // hours per year

                // The capacity factor divides by the same P_kW used as the power cap, and zero
                // output gives 0 instead of a division by zero.
                double CF = (P_kW > 0) ? (AEP_kWh_yr / (P_kW * 8760.0)) : 0.0;
                // Converts kWh × 0.82 kg/kWh to tonnes, so 5,000,000 kWh gives 4100 t.
                double CO2_avoided_t_yr = AEP_kWh_yr * CO2_GRID_kg_kWh / 1000.0;

                // LCOE = (CAPEX_annualized + OPEX) / AEP
                double CRF = DISCOUNT_RATE * Math.Pow(1 + DISCOUNT_RATE, LIFETIME_YR)
                           / (Math.Pow(1 + DISCOUNT_RATE, LIFETIME_YR) - 1);
                // At 5 % over 20 years, 1.05^20 ≈ 2.653, so CRF ≈ 0.0802. The onshore yearly cost
                // is then 1200 × 0.0802 + 25 ≈ 121.3 USD per kW of generated power.
                double annualCost_USD = (CAPEX_kW * CRF + OPEX_kW_yr) * P_kW;
                // Result is in USD per kWh, and it is 0 when no energy is produced.
                double LCOE = AEP_kWh_yr > 0 ? annualCost_USD / AEP_kWh_yr : 0.0;

                // Wake/spacing recommendation for large arrays
                double D_m = (A > 0) ? 2.0 * Math.Sqrt(A / Math.PI) : 0.0;
                // D is the diameter of one rotor from its disc area: A 5027 m² gives D =
                // 2√(5027/π) ≈ 80 m and a spacing of 560 m.
                double wakeSpacing_m = 7.0 * D_m; // 7D standard stagger

                // ── Store ExtraProperties ────────────────────────────────────────
                var ep = (IDictionary<string, object>)uo.ExtraProperties;
                // Keys are overwritten on every run, and values are rounded only for storage. The
                // report receives the unrounded values, and v_mean is stored as is.
                ep["ACE_Wind_Cp"]                  = Math.Round(Cp, 4);
                ep["ACE_Wind_Cp_BetzPct"]           = Math.Round(CpBetzPct, 1);
                ep["ACE_Wind_Cp_Betz"]              = Math.Round(CP_BETZ, 4);
                ep["ACE_Wind_P_Kinetic_kW"]         = Math.Round(P_kinetic_kW, 2);
                ep["ACE_Wind_SpecificPower_Wm2"]    = Math.Round(specPower, 1);
                ep["ACE_Wind_P_perTurbine_kW"]      = Math.Round(Ptk_single, 2);
                ep["ACE_Wind_RotorDiameter_m"]      = Math.Round(D_m, 1);
                ep["ACE_Wind_WakeSpacing_7D_m"]     = Math.Round(wakeSpacing_m, 0);
                ep["ACE_Wind_ShearFactor_10to100m"] = Math.Round(shearFactor, 3);
                ep["ACE_Wind_v_hub100m_ms"]         = Math.Round(v_hub, 2);
                ep["ACE_Wind_v_mean_assumed_ms"]    = v_mean;
                ep["ACE_Wind_AEP_kWh_yr"]           = Math.Round(AEP_kWh_yr, 0);
                ep["ACE_Wind_CapacityFactor"]       = Math.Round(CF, 4);
                ep["ACE_Wind_CO2Avoided_t_yr"]      = Math.Round(CO2_avoided_t_yr, 1);
                ep["ACE_Wind_LCOE_USD_kWh"]         = Math.Round(LCOE, 4);
                ep["ACE_Wind_CAPEX_USD_kW"]         = CAPEX_kW;
                ep["ACE_Wind_EquipType"]            = equipType;
                // The report is built after all figures are stored, so an exception inside
                // BuildReport still leaves the numeric keys written.
                ep["ACE_MarkdownReport"] = BuildReport(uo, v_ms, rho, A, N, Cp, CpBetzPct,
                    P_kinetic_kW, specPower, D_m, shearFactor, v_hub, alpha, v_mean,
                    AEP_kWh_yr, CF, CO2_avoided_t_yr, LCOE, CAPEX_kW, OPEX_kW_yr,
                    wakeSpacing_m, equipType, isOffshore);

                // ── Validation warnings ─────────────────────────────────────────
                var fs = uo.GetFlowsheet();
                // This tests the value before capping, because the stored Cp can never exceed the
                // limit. No message is sent when the unit has no flowsheet.
                if (CpUncapped > CP_BETZ && fs != null)
                    fs.ShowMessage($"[ACE Wind] Cp = {CpUncapped:F4} exceeds Betz limit — check turbine parameters.", IFlowsheet.MessageType.Warning, "");
                // The report's recommendation list uses the same 60 % test, so the warning and the
                // recommendation appear together.
                if (CpBetzPct < OPEX_OFFSHORE_USD_kW_yr && fs != null) // reuse 60 as a rough threshold
                    fs.ShowMessage($"[ACE Wind] Cp is only {CpBetzPct:F0}% of Betz limit. Consider turbine upgrade.", IFlowsheet.MessageType.Warning, "");
                // The 400 W/m² threshold is shared with the report's recommendations. It raises
                // only an information message.
                if (specPower > 400 && fs != null)
                    fs.ShowMessage($"[ACE Wind] High specific power ({specPower:F0} W/m²) — rotor may be undersized.", IFlowsheet.MessageType.Information, "");
            }
            catch (Exception ex)
            {
                // Stores only the exception message, and the inner catch swallows a second
                // failure, e.g. when ExtraProperties itself cannot be reached. Keys written before
                // the exception stay, and nothing here removes an error key left by an earlier
                // run.
                try
                {
                    var ep = (IDictionary<string, object>)uo.ExtraProperties;
                    ep["ACE_Wind_Error"] = ex.Message;
                }
                catch { }
            }
        }

        /// <summary>
        /// Formats the Markdown report from the values Analyze computed, rereading GeneratedPower
        /// and Efficiency from uo and the class constants directly. It changes no state and returns
        /// the text.
        /// </summary>
        private static string BuildReport(WindTurbine uo, double v_ms, double rho, double A, int N,
            double Cp, double CpBetzPct, double P_kinetic, double specPower, double D_m,
            double shearFactor, double v_hub, double alpha, double v_mean,
            double AEP, double CF, double CO2, double LCOE, double CAPEX_kW, double OPEX_kW_yr,
            double wakeSpacing, string equipType, bool isOffshore)
        {
            var sb = new System.Text.StringBuilder();
            double P_kW = uo.GeneratedPower;

            sb.AppendLine("# Wind Turbine — Advanced Analysis");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine("| Equipment Type | " + (string.IsNullOrEmpty(equipType) ? "Generic" : equipType) + " |");
            sb.AppendLine($"| Number of Turbines | {N} |");
            sb.AppendLine($"| Rotor Diameter | {D_m:F1} m |");
            sb.AppendLine($"| Disk Area | {A:F1} m² |");
            sb.AppendLine($"| Wind Speed (operating) | **{v_ms:F2} m/s** |");
            sb.AppendLine($"| Air Density | {rho:F4} kg/m³ |");
            sb.AppendLine($"| Turbine Efficiency | {uo.Efficiency:F1} % |");
            sb.AppendLine($"| Generated Power | **{P_kW:F2} kW** |");
            sb.AppendLine();

            sb.AppendLine("## Aerodynamic Performance");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine($"| Kinetic Power Available | {P_kinetic:F2} kW |");
            sb.AppendLine($"| Betz Limit (Cp_max) | {CP_BETZ:F4} |");
            sb.AppendLine($"| **Power Coefficient Cp** | **{Cp:F4}** |");
            sb.AppendLine($"| Cp / Cp_Betz | **{CpBetzPct:F1} %** of Betz limit |");
            sb.AppendLine($"| Specific Power | {specPower:F1} W/m² |");
            // Math.Max makes a turbine count of zero or less divide by 1, giving the same
            // per-turbine figure Analyze stores in that case.
            sb.AppendLine($"| Power per Turbine | {P_kW / Math.Max(N,1):F2} kW |");
            sb.AppendLine();
            sb.AppendLine("```mermaid");
            sb.AppendLine("xychart-beta");
            sb.AppendLine("  title \"Power Coefficient vs Betz Limit\"");
            sb.AppendLine($"  x-axis [\"Cp (actual)\", \"Cp_Betz (limit)\"]");
            // Invariant formatting keeps a dot as the decimal separator inside the chart data, so
            // a culture's comma cannot split the bar list. The table rows use the current culture.
            sb.AppendLine(FormattableString.Invariant($"  bar [{Cp:F4}, {CP_BETZ:F4}]"));
            sb.AppendLine("```");
            sb.AppendLine();

            sb.AppendLine("## Wind Shear & Hub Height");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine($"| Hellmann Exponent α | {alpha:F3} ({(isOffshore ? "offshore" : "onshore")}) |");
            sb.AppendLine($"| Reference Height | {H_REF_m:F0} m |");
            sb.AppendLine($"| Assumed Hub Height | {H_HUB_m:F0} m |");
            sb.AppendLine($"| Wind Speed at Hub (extrapolated) | {v_hub:F2} m/s |");
            sb.AppendLine($"| Shear Factor (v_hub / v_ref) | {shearFactor:F3} |");
            sb.AppendLine();
            sb.AppendLine("Formula: `v_hub = v_ref × (H_hub / H_ref)^α` (power law).");
            sb.AppendLine();

            sb.AppendLine("## Annual Energy (Rayleigh / Weibull k=2)");
            sb.AppendLine();
            sb.AppendLine($"The wind speed distribution is modelled as Rayleigh (Weibull k = 2) with mean v_mean = **{v_mean:F1} m/s**.");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value | Note |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine($"| Cut-in speed | {V_CUT_IN_ms:F0} m/s | assumed |");
            sb.AppendLine($"| Cut-out speed | {V_CUT_OUT_ms:F0} m/s | assumed |");
            // Dividing by 1e6 converts kWh to GWh, so 5,000,000 kWh shows as 5.000.
            sb.AppendLine($"| **Annual Energy Production (AEP)** | **{AEP / 1e6:F3} GWh/yr** | Rayleigh integration |");
            // The P1 format multiplies by 100, so a factor of 0.3 shows as 30.0 %.
            sb.AppendLine($"| **Capacity Factor** | **{CF:P1}** | AEP / (P_rated × 8760 h) |");
            sb.AppendLine($"| **CO₂ Avoided** | **{CO2:F0} t CO₂/yr** | vs. 0.82 kg CO₂/kWh coal |");
            sb.AppendLine();

            sb.AppendLine("## Layout & Wake");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine($"| Recommended wake spacing (7×D) | {wakeSpacing:F0} m |");
            sb.AppendLine("| Wake loss (typical, 7D row spacing) | 5 – 10 % |");
            sb.AppendLine("| Turbulence Intensity threshold | < 18 % (IEC 61400-1 Class A) |");
            sb.AppendLine();

            sb.AppendLine("## Economics");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value | Assumptions |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine($"| CAPEX | {CAPEX_kW:F0} $/kW | {(isOffshore ? "Offshore" : "Onshore")} reference |");
            sb.AppendLine($"| OPEX | {OPEX_kW_yr:F0} $/kW/yr | |");
            sb.AppendLine($"| Lifetime | {LIFETIME_YR:F0} yr | |");
            sb.AppendLine($"| Discount Rate | {DISCOUNT_RATE * 100:F0} % | |");
            sb.AppendLine($"| **LCOE** | **{LCOE:F4} $/kWh** | ({LCOE * H_HUB_m:F2} ¢/kWh) |");
            sb.AppendLine();

            sb.AppendLine("## Recommendations");
            sb.AppendLine();
            // These thresholds match the flowsheet warnings in Analyze, so the report and the
            // messages agree for the same run.
            if (CpBetzPct < OPEX_OFFSHORE_USD_kW_yr)
                sb.AppendLine($"- Cp is only {CpBetzPct:F0}% of Betz limit. Evaluate turbine aerodynamic design or blade pitch setting.");
            if (specPower > 400)
                sb.AppendLine($"- Specific power > 400 W/m²: rotor swept area may be undersized. Larger rotor improves low-wind capture.");
            sb.AppendLine($"- AEP calculation assumes current wind speed equals the annual mean. Use long-term wind records for bankable yield.");
            sb.AppendLine($"- Apply wake loss model (e.g., Jensen / Gaussian) for multi-turbine array layout.");
            sb.AppendLine($"- Check IEC 61400-1 wind class suitability for site turbulence intensity.");
            sb.AppendLine();
            sb.AppendLine("---");
            sb.AppendLine("*Generated by WELNOLIO Advanced Clean Energies Extension*");

            return sb.ToString();
        }
    }
}
