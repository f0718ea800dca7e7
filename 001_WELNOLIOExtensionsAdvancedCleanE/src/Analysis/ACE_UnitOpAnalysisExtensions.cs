/*
 * Computes engineering and economic estimates for hydroelectric turbine and solar panel unit
 * operations from their already-solved properties. Each Analyze reads the inputs, derives
 * intermediate values and writes rounded results under ACE_-prefixed keys in the unit's
 * ExtraProperties. It then builds a Markdown report from the unrounded values, stores it under
 * ACE_MarkdownReport, and posts flowsheet messages when thresholds are crossed. An exception stops
 * the rest of the run and records its message under an error key instead. The two classes share no
 * state, and each holds its own fixed cost, lifetime and emission constants.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Text;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.Extensions.AdvancedCleanEnergies.Analysis
{
    // ===========================================================================
    // HYDROELECTRIC TURBINE ANALYSIS
    // ===========================================================================
    public static class HydroelectricAnalysis
    {
        /// <summary>
        /// Standard gravity in m/s² and water density in kg/m³, used both for the flow
        /// back-calculation and for the ideal power.
        /// </summary>
        private const double G          = 9.80665;
        private const double RHO_WATER  = 1000.0;
        /// <summary>
        /// Cost constants are per kW of generated power; together with lifetime and discount rate
        /// they set the LCOE below.
        /// </summary>
        private const double CAPEX_USD_kW = 2000.0;
        private const double OPEX_USD_kW_yr = 30.0;
        private const double LIFETIME_YR = 40.0;
        private const double DISCOUNT_RATE = 0.05;
        private const double CO2_GRID_kg_kWh = 0.82;  // kg CO2 avoided per kWh vs coal grid

        public static void Analyze(HydroelectricTurbine uo)
        {
            try
            {
                double eta   = uo.Efficiency;
                double h_s   = uo.StaticHead;
                // TotalHead is taken as the net head only when it is positive; otherwise static
                // head is used, so a zero total head falls back instead of zeroing every
                // head-based result.
                double h_net = uo.TotalHead > 0 ? uo.TotalHead : h_s;
                double P     = uo.GeneratedPower;
                double v1    = uo.InletVelocity;
                double v2    = uo.OutletVelocity;

                // Efficiency is held as a percentage, so 90 becomes 0.9.
                double eta_frac = eta / 100.0;

                // --- Volumetric flow rate from the inlet stream, else from generated power ---
                // P [kW] × 1000 = eta × rho × g × Q × h_net
                double Q_m3s = 0.0;
                // Reads the mass flow of the stream on the first input connector and divides it by
                // water density to get volume flow. A missing connector, an owner that is not a
                // material stream, or any exception leaves Q at zero, so the power-based fallback
                // below applies.
                try
                {
                    var inletCp = uo.GraphicObject?.InputConnectors?[0];
                    var inletMs = inletCp?.AttachedConnector?.AttachedFrom?.Owner
                               as WELNOLIO.Thermodynamics.Streams.MaterialStream;
                    if (inletMs != null)
                    {
                        double mdot_kg = inletMs.GetMassFlow();
                        Q_m3s = mdot_kg / RHO_WATER;
                    }
                }
                catch { }

                // Inverts P·1000 = eta·rho·g·Q·h with P in kW: P = 1000, eta = 0.9 and h = 100
                // give Q = 1e6 / 882598.5 ≈ 1.133 m³/s. When Q comes from this path, the Cp
                // computed below equals eta_frac exactly; only a measured inlet flow makes Cp an
                // independent check. If head or efficiency is not positive, Q stays zero and Cp
                // falls back to eta_frac.
                if (Q_m3s <= 0 && h_net > 0 && eta_frac > 0)
                    Q_m3s = (P * RHO_WATER) / (eta_frac * RHO_WATER * G * h_net);

                // --- Ideal power before losses ---
                double P_ideal_kW = (RHO_WATER * G * Q_m3s * h_net) / 1000.0;

                // --- Power coefficient Cp = P_mech / (rho * Q * g * H) ---
                double Cp = P_ideal_kW > 0 ? (P / P_ideal_kW) : eta_frac;

                // --- Turbine classification by net head ---
                string turbineType;
                // Head alone picks the type and the band: above 300 m Pelton, above 50 m Francis,
                // above 10 m Kaplan, and bulb otherwise. Each boundary is exclusive, so exactly 50
                // m is classed Kaplan, and the last two branches share one band.
                string turbineNote;
                double sigma_low, sigma_high;

                if (h_net > 300)
                {
                    turbineType = "Pelton (impulse)";
                    turbineNote = "High head — impulse turbine recommended. Check needle valve and jet design.";
                    sigma_low  = 0.02;
                    sigma_high = 0.40;
                }
                else if (h_net > 50)
                {
                    turbineType = "Francis (mixed-flow)";
                    turbineNote = "Medium head — Francis turbine recommended. Runner design optimised for this head range.";
                    sigma_low  = 0.40;
                    sigma_high = 2.00;
                }
                else if (h_net > 10)
                {
                    turbineType = "Kaplan (axial-flow)";
                    turbineNote = "Low head — Kaplan or propeller turbine recommended. Consider adjustable runner blades.";
                    sigma_low  = 2.00;
                    sigma_high = 5.00;
                }
                else
                {
                    turbineType = "Run-of-river / bulb";
                    turbineNote = "Very low head — bulb turbine or tidal-type runner. Requires large runner diameter.";
                    sigma_low  = 2.00;
                    sigma_high = 5.00;
                }

                // --- Cavitation risk ---
                string cavRisk;
                // Cavitation uses its own threshold of 200 m, so heads between 200 and 300 m get
                // the free-jet low-risk text while being classified as Francis.
                if (h_net > 200)       cavRisk = "Low — high-head Pelton operates in free jet; no runner immersion.";
                else if (h_net > 50)   cavRisk = "Moderate — Francis runners are susceptible at off-design flow. Ensure adequate σ margin.";
                else                   cavRisk = "Higher — Kaplan/bulb turbines need careful setting height (H_s) to avoid cavitation.";

                // --- Erosion risk from runner velocity ---
                double v_runner = Math.Sqrt(2 * G * h_net);  // m/s, reference peripheral velocity
                // The reference velocity is the free-jet speed sqrt(2·g·h), so h = 100 gives about
                // 44.3 m/s and lands in the high band. A negative head gives NaN, which fails
                // every comparison and reads as Low.
                string erosionRisk;
                if (v_runner > 40)      erosionRisk = "High — abrasive wear accelerated above 40 m/s. Inspect hard-metal coatings annually.";
                else if (v_runner > 20) erosionRisk = "Moderate — monitor runner and guide-vane surfaces for erosion grooves.";
                else                    erosionRisk = "Low — routine inspection schedule sufficient.";

                // --- Annual energy production ---
                double CF = 0.50;  // conservative default 50% capacity factor for annual energy estimate
                // Fixed 50 % capacity factor over 8760 hours: 1000 kW gives 4,380,000 kWh/yr and,
                // at 0.82 kg/kWh, about 3591.6 t CO2/yr.
                double AEP_kWh_yr = P * CF * 8760.0;
                double CO2_avoided_t_yr = (AEP_kWh_yr * CO2_GRID_kg_kWh) / 1000.0;

                // --- LCOE (Levelised Cost of Energy) ---
                double crf = DISCOUNT_RATE * Math.Pow(1 + DISCOUNT_RATE, LIFETIME_YR) /
                             (Math.Pow(1 + DISCOUNT_RATE, LIFETIME_YR) - 1);
                // The capital recovery factor above is about 0.0583 at 5 % over 40 years, so each
                // kW costs about 2000·0.0583 + 30 ≈ 146.6 $/yr. Cost and energy both scale with P,
                // so the LCOE is about 146.6 / 4380 ≈ 0.0335 $/kWh for any positive P.
                double P_kW = P;   // assumes P in kW
                double annualCost_usd = (CAPEX_USD_kW * crf + OPEX_USD_kW_yr) * P_kW;
                // Zero or negative power gives non-positive energy, and the LCOE is then reported
                // as 0.
                double lcoe = AEP_kWh_yr > 0
                    ? annualCost_usd / AEP_kWh_yr
                    : 0.0;

                // --- Write results ---
                var ep = (IDictionary<string, object>)uo.ExtraProperties;
                // The cast lets results be written by key name; a failed cast is caught by the
                // outer handler before any key is written.
                ep["ACE_Hydro_PowerCoefficient"]    = Math.Round(Cp, 4);
                ep["ACE_Hydro_IdealPower_kW"]       = Math.Round(P_ideal_kW, 2);
                ep["ACE_Hydro_FlowRate_m3s"]        = Math.Round(Q_m3s, 4);
                ep["ACE_Hydro_RunnerVelocity_ms"]   = Math.Round(v_runner, 2);
                ep["ACE_Hydro_TurbineType"]         = turbineType;
                // These keys hold the fixed band bounds chosen by head, not a computed specific
                // speed.
                ep["ACE_Hydro_SpecificSpeed_DimLow"]  = sigma_low;
                ep["ACE_Hydro_SpecificSpeed_DimHigh"] = sigma_high;
                ep["ACE_Hydro_CavitationRisk"]      = cavRisk;
                ep["ACE_Hydro_ErosionRisk"]         = erosionRisk;
                ep["ACE_Hydro_CF_Assumed"]          = CF;
                ep["ACE_Hydro_AEP_kWh_yr"]          = Math.Round(AEP_kWh_yr, 0);
                ep["ACE_Hydro_CO2Avoided_t_yr"]     = Math.Round(CO2_avoided_t_yr, 1);
                ep["ACE_Hydro_LCOE_USD_kWh"]        = Math.Round(lcoe, 4);
                ep["ACE_Hydro_CAPEX_USD_kW"]        = CAPEX_USD_kW;
                ep["ACE_Hydro_Lifetime_yr"]         = LIFETIME_YR;

                // ACE_MarkdownReport is a shared key, so the last analysis run on this unit
                // replaces any earlier report.
                ep["ACE_MarkdownReport"] = BuildReport(uo, Q_m3s, P_ideal_kW, Cp,
                    turbineType, turbineNote, sigma_low, sigma_high,
                    cavRisk, erosionRisk, v_runner, CF, AEP_kWh_yr,
                    CO2_avoided_t_yr, lcoe);

                // Status messages
                var fs = uo.GetFlowsheet();
                // A Cp of zero or below is excluded, so a failed flow or power derivation raises
                // no warning. Messages are skipped when there is no flowsheet.
                if (Cp < 0.70 && Cp > 0 && fs != null)
                    fs.ShowMessage(
                        $"[ACE Hydro] Power coefficient Cp = {Cp:F3} — efficiency below 70%. Review turbine selection.",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError);

                // Matches the Francis classification band exactly, including a head of exactly 300
                // m.
                if (h_net > 50 && h_net <= 300 && fs != null)
                    fs.ShowMessage(
                        "[ACE Hydro] Francis turbine range — verify installation σ to prevent cavitation.",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Information);
            }
            catch (Exception ex)
            {
                // Writing the error must not throw in turn, so a failure here is swallowed and
                // Analyze never propagates an exception.
                try { ((IDictionary<string, object>)uo.ExtraProperties)["ACE_Hydro_Error"] = ex.Message; } catch { }
            }
        }

        /// <summary>
        /// Rereads head and power from the unit using the same TotalHead-else-StaticHead rule as
        /// Analyze, so the report agrees with the stored keys. Ns_low and Ns_high are the band
        /// bounds chosen from head.
        /// </summary>
        private static string BuildReport(HydroelectricTurbine uo,
            double Q_m3s, double P_ideal_kW, double Cp,
            string turbineType, string turbineNote,
            double Ns_low, double Ns_high, string cavRisk, string erosionRisk,
            double v_runner, double CF, double AEP, double CO2, double LCOE)
        {
            var sb = new StringBuilder();
            double h = uo.TotalHead > 0 ? uo.TotalHead : uo.StaticHead;
            double P = uo.GeneratedPower;

            sb.AppendLine("# Hydroelectric Turbine — Advanced Analysis");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine($"| Net Head | **{h:F1} m** |");
            sb.AppendLine($"| Flow Rate | **{Q_m3s:F3} m³/s** |");
            sb.AppendLine($"| Generated Power | **{P:F1} kW** |");
            sb.AppendLine($"| Ideal (100% eff.) Power | {P_ideal_kW:F1} kW |");
            sb.AppendLine($"| Power Coefficient Cp | **{Cp:F4}** |");
            sb.AppendLine($"| Efficiency | {uo.Efficiency:F1} % |");
            sb.AppendLine($"| Runner Reference Velocity | {v_runner:F1} m/s |");
            sb.AppendLine();

            sb.AppendLine("## Turbine Classification");
            sb.AppendLine();
            sb.AppendLine("**Recommended type:** " + turbineType);
            sb.AppendLine();
            sb.AppendLine("> " + turbineNote);
            sb.AppendLine();
            sb.AppendLine("| Dimensionless Specific Speed Ns | Turbine Type |");
            sb.AppendLine("|---|---|");
            // A fixed reference table; the highlighted row after it shows the band chosen for this
            // head.
            sb.AppendLine("| 0.02 – 0.40 | Pelton (impulse) |");
            sb.AppendLine("| 0.40 – 2.00 | Francis (mixed-flow) |");
            sb.AppendLine("| 2.00 – 5.00 | Kaplan / Propeller |");
            sb.AppendLine($"| **{Ns_low:F2} – {Ns_high:F2}** | **→ This turbine** |");
            sb.AppendLine();

            sb.AppendLine("## Cavitation Assessment");
            sb.AppendLine();
            sb.AppendLine("**Risk level:** " + cavRisk);
            sb.AppendLine();
            sb.AppendLine("Thoma's cavitation number σ = (H_barometric − H_vapor − H_setting) / H_net. "
                + "Ensure σ_plant > σ_critical for the selected specific speed. Consult IEC 60193 for test-stand σ values.");
            sb.AppendLine();

            sb.AppendLine("## Sediment Erosion");
            sb.AppendLine();
            sb.AppendLine($"**Runner reference velocity:** {v_runner:F1} m/s");
            sb.AppendLine();
            sb.AppendLine("**Risk assessment:** " + erosionRisk);
            sb.AppendLine();

            sb.AppendLine("## Energy & Economics");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value | Assumptions |");
            sb.AppendLine("|---|---|---|");
            // CF is scaled by 100 for display, and AEP is divided by 1e6 to show GWh.
            sb.AppendLine($"| Capacity Factor | {CF * 100:F0} % | Industry default for large hydro |");
            sb.AppendLine($"| Annual Energy Production | **{AEP / 1e6:F3} GWh/yr** | P × CF × 8760 h |");
            sb.AppendLine($"| CO₂ Avoided | **{CO2:F0} t CO₂/yr** | vs. 0.82 kg CO₂/kWh coal baseline |");
            sb.AppendLine($"| CAPEX | {CAPEX_USD_kW:F0} $/kW | Large hydro reference |");
            sb.AppendLine($"| Plant Lifetime | {LIFETIME_YR:F0} yr | |");
            sb.AppendLine($"| Discount Rate | {DISCOUNT_RATE * 100:F0} % | |");
            sb.AppendLine($"| **LCOE** | **{LCOE:F4} $/kWh** | ({LCOE * 100:F2} ¢/kWh) |");
            sb.AppendLine();

            sb.AppendLine("## Recommendations");
            sb.AppendLine();
            // Unlike the flowsheet warning, this line also appears for a Cp of zero or below. The
            // 30 m/s trigger is separate from the 20 and 40 m/s erosion bands.
            if (Cp < 0.70)  sb.AppendLine($"- **Low power coefficient (Cp = {Cp:F3})**: consider re-selecting turbine type or reviewing runner geometry.");
            if (h > 50 && h <= 300) sb.AppendLine("- Perform cavitation analysis: calculate plant σ and compare with IEC 60193 σ_critical curves.");
            if (v_runner > 30) sb.AppendLine("- High runner velocity: specify stellite overlays or ceramic coatings on runner buckets/vanes.");
            sb.AppendLine("- Validate Q using field measurements (ultrasonic transit-time or Gibson method per IEC 41).");
            // This text states the 50 % figure literally, so it must be updated whenever CF in
            // Analyze changes.
            sb.AppendLine("- Annual energy estimate uses a default CF = 50 %. Replace with measured flow-duration curve for accuracy.");
            sb.AppendLine();
            sb.AppendLine("---");
            sb.AppendLine("*Generated by WELNOLIO Advanced Clean Energies Extension*");
            return sb.ToString();
        }
    }

    // ===========================================================================
    // SOLAR PANEL ANALYSIS
    // ===========================================================================
    public static class SolarPanelAnalysis
    {
        /// <summary>
        /// Per-technology constants: nominal operating cell temperature, the fractional power
        /// change per °C (negative), and a reference efficiency.
        /// </summary>
        private struct PanelTech
        {
            public double NOCT_C;
            public double Alpha_T_per_C;
            public double Eta_ref;
        }

        /// <summary>
        /// Keyed by the unit's Equipment Subtype text using case-sensitive matching. The first
        /// entry is the fallback for an absent or unmatched subtype.
        /// </summary>
        private static readonly System.Collections.Generic.Dictionary<string, PanelTech>
            TechParams = new System.Collections.Generic.Dictionary<string, PanelTech>()
        {
            { "", new PanelTech         { NOCT_C=45, Alpha_T_per_C=-0.004,  Eta_ref=0.17 } },
            { "Monocrystalline", new PanelTech { NOCT_C=45, Alpha_T_per_C=-0.004,  Eta_ref=0.20 } },
            { "Polycrystalline", new PanelTech { NOCT_C=47, Alpha_T_per_C=-0.0045, Eta_ref=0.17 } },
            { "Thin Film",       new PanelTech { NOCT_C=43, Alpha_T_per_C=-0.0025, Eta_ref=0.13 } },
        };

        /// <summary>
        /// Economic constants per kW of STC nameplate power, used in the LCOE below.
        /// </summary>
        private const double CAPEX_USD_kW   = 900.0;
        private const double OPEX_USD_kW_yr = 15.0;
        private const double LIFETIME_YR    = 25.0;
        private const double DISCOUNT_RATE  = 0.05;
        private const double CO2_GRID_kg_kWh = 0.82;
        private const double SYSTEM_LOSS_FRACTION = 0.14; // wiring + mismatch + inverter

        public static void Analyze(SolarPanel uo)
        {
            try
            {
                // Irradiance is read in kW/m², and the W/m² form feeds the NOCT formula.
                double G_kWm2   = uo.ActualSolarIrradiation_kW_m2;
                double G_Wm2    = G_kWm2 * 1000.0;
                double area     = uo.PanelArea;   // area per panel (m²)
                double eta_ref  = uo.PanelEfficiency / 100.0;
                int    nPanels  = uo.NumberOfPanels;
                double P_total  = uo.GeneratedPower;

                string tech = "";
                // A null value or any exception while reading the subtype leaves tech empty, which
                // selects the fallback parameters.
                try { tech = uo.GetPropertyValue("Equipment Subtype", null)?.ToString() ?? ""; }
                catch { }
                // An unrecognised subtype still has its own text stored in ACE_Solar_Technology,
                // while the generic parameters are used.
                if (!TechParams.TryGetValue(tech, out var tp))
                    tp = TechParams[""];

                // --- STC nameplate power (kW) — reference condition: 1 kW/m², 25°C ---
                double P_stc_kW = 1.0 * area * nPanels * eta_ref;

                // --- Cell temperature via NOCT model ---
                // T_cell = T_amb + (NOCT - 20) / 800 × G_Wm2
                // T_amb is not available; use 25°C as STC reference ambient
                double T_amb = 25.0;
                // Taking STC as 1 kW/m², ten 2 m² panels at 20 % give P_stc = 4 kW. For NOCT 45 at
                // 800 W/m², the cell temperature is 25 + 25/800·800 = 50 °C.
                double T_cell = T_amb + (tp.NOCT_C - 20.0) / 800.0 * G_Wm2;

                // --- Temperature derating factor ---
                // eta_T = 1 + alpha_T × (T_cell - T_stc)  (alpha_T is negative, T_stc = 25°C)
                double derating = 1.0 + tp.Alpha_T_per_C * (T_cell - 25.0);
                // The floor of 0.5 keeps extreme irradiance from driving power to zero or below.
                // For the 50 °C cell with alpha −0.004, derating is 1 − 0.004·25 = 0.9.
                derating = Math.Max(derating, 0.5);

                // --- Irradiance ratio G_actual / G_STC ---
                double G_ratio = G_Wm2 / 1000.0;

                // --- Temperature-corrected power (at actual G and actual T_cell) ---
                double P_Tcorrected_kW = P_stc_kW * G_ratio * derating;

                // --- System power after losses ---
                double P_system_kW = P_Tcorrected_kW * (1.0 - SYSTEM_LOSS_FRACTION);

                // --- Performance Ratio ---
                double P_irr_corrected_kW = P_stc_kW * G_ratio;
                // PR compares the host-reported power with irradiance-corrected nameplate power
                // and ignores temperature and system losses. At 800 W/m² the 4 kW array gives 3.2
                // kW, so a reported 2.8 kW yields PR 0.875. Zero irradiance, area or panel count
                // gives PR 0.
                double PR = P_irr_corrected_kW > 0
                    ? P_total / P_irr_corrected_kW
                    : 0.0;

                // --- Annual energy production ---
                // Use PSH = 5 h/day as a conservative global default (User should override with site data)
                double PSH = 5.0;
                // Energy uses system power at the current irradiance, not STC power, over a fixed
                // 5 peak-sun hours. The example's 3.2·0.9·0.86 = 2.4768 kW gives about 4520
                // kWh/yr, a specific yield of about 1130 kWh/kWp.
                double AEP_kWh = P_system_kW * PSH * 365.0;

                // --- Specific yield ---
                double specYield = P_stc_kW > 0
                    ? AEP_kWh / P_stc_kW   // kWh / kWp
                    : 0.0;

                // --- CO2 avoided ---
                double CO2_t = (AEP_kWh * CO2_GRID_kg_kWh) / 1000.0;

                // --- Soiling & degradation (25-year) ---
                double soiling_pct    = 0.03;    // 3% annual soiling loss
                // The 25-year figure is a fixed 88 % of STC power. The soiling fraction feeds only
                // the stored keys and the report text, not AEP.
                double P_25yr = P_stc_kW * 0.88;

                // --- LCOE ---
                double crf = DISCOUNT_RATE * Math.Pow(1 + DISCOUNT_RATE, LIFETIME_YR) /
                             (Math.Pow(1 + DISCOUNT_RATE, LIFETIME_YR) - 1);
                // Cost scales with STC power, while energy scales with system power at the current
                // irradiance, so this LCOE moves with the irradiance snapshot. At 5 % over 25
                // years crf ≈ 0.0710, so the example costs about 315 $/yr and gives about 0.0698
                // $/kWh.
                double annualCost = (CAPEX_USD_kW * crf + OPEX_USD_kW_yr) * P_stc_kW;
                double lcoe = AEP_kWh > 0 ? annualCost / AEP_kWh : 0.0;

                // --- Write results ---
                var ep = (IDictionary<string, object>)uo.ExtraProperties;
                // The values are rounded for storage, while the report receives the unrounded
                // figures.
                ep["ACE_Solar_Technology"]           = tech;
                ep["ACE_Solar_NOCT_C"]               = tp.NOCT_C;
                ep["ACE_Solar_AlphaT_per_C"]         = tp.Alpha_T_per_C;
                ep["ACE_Solar_TcellNOCT_C"]          = Math.Round(T_cell, 1);
                ep["ACE_Solar_DeratingFactor"]       = Math.Round(derating, 4);
                ep["ACE_Solar_P_STC_kW"]             = Math.Round(P_stc_kW, 2);
                ep["ACE_Solar_P_Tcorrected_kW"]      = Math.Round(P_Tcorrected_kW, 2);
                ep["ACE_Solar_P_System_kW"]          = Math.Round(P_system_kW, 2);
                ep["ACE_Solar_SystemLossFrac"]       = SYSTEM_LOSS_FRACTION;
                ep["ACE_Solar_PerformanceRatio"]     = Math.Round(PR, 4);
                ep["ACE_Solar_PSH_daily_h"]          = PSH;
                ep["ACE_Solar_AEP_kWh_yr"]           = Math.Round(AEP_kWh, 0);
                ep["ACE_Solar_SpecificYield_kWh_kWp"] = Math.Round(specYield, 0);
                ep["ACE_Solar_CO2Avoided_t_yr"]      = Math.Round(CO2_t, 1);
                ep["ACE_Solar_LCOE_USD_kWh"]         = Math.Round(lcoe, 4);
                ep["ACE_Solar_SoilingLoss_pct"]      = soiling_pct * 100;
                ep["ACE_Solar_P_year25_kW"]          = Math.Round(P_25yr, 2);
                ep["ACE_Solar_T_amb_assumed_C"]      = T_amb;

                // Replaces any report written to this shared key by an earlier analysis of the
                // same unit.
                ep["ACE_MarkdownReport"] = BuildReport(uo, tech, tp, G_kWm2, T_cell, derating,
                    P_stc_kW, P_Tcorrected_kW, P_system_kW,
                    PR, PSH, AEP_kWh, specYield, CO2_t, lcoe, soiling_pct, P_25yr, T_amb);

                // Status messages
                var fs = uo.GetFlowsheet();
                // A PR of zero is excluded, so missing irradiance or size data raises no warning.
                if (PR < 0.75 && PR > 0 && fs != null)
                    fs.ShowMessage(
                        $"[ACE Solar] Performance Ratio PR = {PR:P1} — below typical 75–85 % range. Check losses.",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError);

                // With the fixed 25 °C ambient, NOCT 45 panels reach 65 °C only above 1280 W/m².
                if (T_cell > 65 && fs != null)
                    fs.ShowMessage(
                        $"[ACE Solar] Cell temperature {T_cell:F0}°C is high — significant power derating expected.",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError);
            }
            catch (Exception ex)
            {
                // Writing the error is wrapped too, so Analyze never lets an exception escape.
                try { ((IDictionary<string, object>)uo.ExtraProperties)["ACE_Solar_Error"] = ex.Message; } catch { }
            }
        }

        /// <summary>
        /// Formats the report from values Analyze has already computed, rereading only panel count,
        /// area, efficiency and generated power from the unit.
        /// </summary>
        private static string BuildReport(SolarPanel uo, string tech, PanelTech tp,
            double G_kWm2, double T_cell_C, double derating,
            double P_stc, double P_Tcorr, double P_system,
            double PR, double PSH, double AEP, double specYield, double CO2,
            double LCOE, double soiling, double P_yr25, double T_amb)
        {
            var sb = new StringBuilder();
            sb.AppendLine("# Solar Panel — Advanced Analysis");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            // An empty subtype is shown as Generic.
            sb.AppendLine($"| Technology | {(string.IsNullOrEmpty(tech)?"Generic" : tech)} |");
            sb.AppendLine($"| Panels | {uo.NumberOfPanels} × {uo.PanelArea:F1} m² |");
            sb.AppendLine($"| Irradiance (actual) | {G_kWm2:F3} kW/m² ({G_kWm2*1000:F0} W/m²) |");
            sb.AppendLine($"| Panel Efficiency (STC) | {uo.PanelEfficiency:F1} % |");
            sb.AppendLine($"| WELNOLIO Generated Power | **{uo.GeneratedPower:F2} kW** |");
            sb.AppendLine();

            sb.AppendLine("## NOCT Thermal Model");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine($"| NOCT (Nominal Operating Cell Temp.) | {tp.NOCT_C:F0} °C |");
            sb.AppendLine($"| Assumed Ambient Temperature | {T_amb:F0} °C |");
            sb.AppendLine($"| **Operating Cell Temperature** | **{T_cell_C:F1} °C** |");
            sb.AppendLine($"| Temperature Coefficient α_T | {tp.Alpha_T_per_C*100:F2} %/°C |");
            sb.AppendLine($"| **Temperature Derating Factor** | **{derating:F4}** ({(1-derating)*100:F1}% loss) |");
            sb.AppendLine();
            sb.AppendLine("Formula: `T_cell = T_amb + (NOCT − 20°C) / 800 W/m² × G_actual`");
            sb.AppendLine("Reference: IEC 61215 NOCT test conditions.");
            sb.AppendLine();

            sb.AppendLine("## Power Budget");
            sb.AppendLine();
            sb.AppendLine("| Power Stage | Value | Note |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine($"| P_STC (1000 W/m², 25°C) | {P_stc:F2} kW | Reference nameplate |");
            // Recomputed as P_stc times irradiance in kW/m², which equals P_stc·G_ratio in
            // Analyze.
            sb.AppendLine($"| P_irradiance-corrected | {P_stc*G_kWm2:F2} kW | G_actual / G_STC |");
            sb.AppendLine($"| P_temperature-corrected | {P_Tcorr:F2} kW | After α_T derating |");
            sb.AppendLine($"| P_system (after BOS losses) | {P_system:F2} kW | −{SYSTEM_LOSS_FRACTION*100:F0}% wiring/mismatch/inverter |");
            sb.AppendLine($"| **Performance Ratio (PR)** | **{PR:P1}** | P_gen / P_STC_at_G |");
            sb.AppendLine();

            sb.AppendLine("```mermaid");
            sb.AppendLine("xychart-beta");
            sb.AppendLine("  title \"Power Budget Breakdown [kW]\"");
            sb.AppendLine("  x-axis [\"P_STC\", \"P_irr-corrected\", \"P_T-corrected\", \"P_system\"]");
            // Invariant formatting keeps a decimal point in every culture, so the comma-separated
            // chart values stay separable; the table rows use the current culture.
            sb.AppendLine(FormattableString.Invariant($"  bar [{P_stc:F1}, {P_stc*G_kWm2:F1}, {P_Tcorr:F1}, {P_system:F1}]"));
            sb.AppendLine("```");
            sb.AppendLine();

            sb.AppendLine("## Energy & Economics");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value | Assumptions |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine($"| Peak Sun Hours / day | {PSH:F1} h | Global average |");
            sb.AppendLine($"| **Annual Energy Production** | **{AEP/1e3:F1} MWh/yr** | P_system × PSH × 365 |");
            sb.AppendLine($"| Specific Yield | {specYield:F0} kWh/kWp/yr | |");
            sb.AppendLine($"| CO₂ Avoided | **{CO2:F1} t/yr** | vs. 0.82 kg CO₂/kWh coal |");
            // The climate and cleaning note is fixed text, whatever value is passed.
            sb.AppendLine($"| Soiling Loss (assumed) | {soiling*100:F0} % | Dry climate, monthly cleaning |");
            sb.AppendLine($"| Power after 25 yr degradation | {P_yr25:F1} kW | ~0.5%/yr degradation |");
            sb.AppendLine($"| CAPEX | {CAPEX_USD_kW:F0} $/kW | Utility-scale PV |");
            sb.AppendLine($"| Lifetime | {LIFETIME_YR:F0} yr | |");
            sb.AppendLine($"| **LCOE** | **{LCOE:F4} $/kWh** | ({LCOE*100:F2} ¢/kWh) |");
            sb.AppendLine();

            sb.AppendLine("## Recommendations");
            sb.AppendLine();
            if (T_cell_C > 65) sb.AppendLine($"- Cell temperature {T_cell_C:F0}°C is high — consider rear-ventilation mounting or bifacial panels.");
            // Unlike the flowsheet warning, this line also appears when PR is zero.
            if (PR < 0.75) sb.AppendLine("- Performance Ratio below 75% — audit inverter losses, string mismatch and soiling levels.");
            // The 5 h figure is written literally here, so it must be updated whenever PSH in
            // Analyze changes.
            sb.AppendLine("- Annual energy estimate uses PSH = 5 h/day. Replace with site-specific irradiation data (PVGIS/NASA SSE).");
            sb.AppendLine("- Apply soiling factor (2–5%) and annual degradation (0.5%/yr) in P50/P90 energy yield models.");
            sb.AppendLine("- Consider bifacial gain (5–15%) if installation allows rear-surface irradiance.");
            sb.AppendLine();
            sb.AppendLine("---");
            sb.AppendLine("*Generated by WELNOLIO Advanced Clean Energies Extension*");
            return sb.ToString();
        }
    }
}
