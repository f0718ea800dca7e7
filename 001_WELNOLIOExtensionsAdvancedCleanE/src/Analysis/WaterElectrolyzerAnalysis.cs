/*
 * Post-processes a solved water electrolyzer by turning its stack voltage, current, electron flow
 * and outlet stream into production, efficiency, purity, cost and carbon figures. Analyze reads
 * the unit's properties, derives power first, then hydrogen, oxygen and water flows from the
 * electron flow, and then the ratios that depend on them. It writes rounded values into the unit's
 * ExtraProperties under ACE_Elec_ keys and passes the unrounded values to BuildReport for a
 * Markdown report. Finally it raises flowsheet warnings for out-of-range results. Any exception is
 * caught, and its message is stored under ACE_Elec_Error.
 */
using System;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.Extensions.AdvancedCleanEnergies.Analysis
{
    /// <summary>
    /// Advanced analysis engine for the Water Electrolyzer unit operation.
    ///
    /// Provides:
    ///   - H₂ mass flow [kg/h], O₂ mass flow [kg/h], water consumption [kg/h, L/h]
    ///   - Specific energy consumption SEC [kWh/kg H₂]
    ///   - Faradaic efficiency η_F, voltage efficiency η_V, cell efficiency η_LHV / η_HHV
    ///   - Reversible vs thermoneutral voltage breakdown
    ///   - H₂ purity vs ISO 14687 hydrogen quality grades
    ///   - Carbon intensity of produced H₂ [kg CO₂/kg H₂] (grid and renewable emission factors)
    ///   - Levelized Cost of Hydrogen (LCOH) [$/kg H₂] at fixed default prices
    ///   - Mermaid efficiency comparison chart
    ///
    /// Results stored in <c>ExtraProperties["ACE_Elec_*"]</c>.
    /// Full Markdown report in <c>ExtraProperties["ACE_MarkdownReport"]</c>.
    /// </summary>
    public static class WaterElectrolyzerAnalysis
    {
        // Physical constants
        const double FARADAY        = 96485.0;     // C/mol  (Faraday constant)
        /// <summary>
        /// Molar masses turn mol/s into kg/h: multiply by the molar mass and by 3600 s/h.
        /// </summary>
        const double MW_H2          = 0.002016;    // kg/mol
        const double MW_O2          = 0.031998;    // kg/mol
        const double MW_H2O         = 0.018015;    // kg/mol
        const double LHV_H2_kJ_mol  = 241.8;       // kJ/mol  (lower heating value)
        const double HHV_H2_kJ_mol  = 285.8;       // kJ/mol  (higher heating value)
        /// <summary>
        /// Per-mass heating values used for the efficiency ratios: 241.8 kJ/mol divided by 0.002016
        /// kg/mol gives about 119,940 kJ/kg, which is 33.32 kWh/kg.
        /// </summary>
        const double LHV_H2_kWh_kg  = 33.33;       // kWh/kg H₂
        const double HHV_H2_kWh_kg  = 39.41;       // kWh/kg H₂
        /// <summary>
        /// Multiplied by the H₂ molar flow and 3600 to give the normal cubic metres per hour
        /// figure.
        /// </summary>
        const double MOLAR_VOL_NTP  = 0.022414;    // m³/mol (ideal gas at 273 K, 1 atm)

        // ISO 14687 hydrogen purity grades (mole fraction minimum)
        const double ISO_MOBILITY_H2_MIN   = 0.9997;   // Grade D: mobility (99.97%)
        /// <summary>
        /// The grades are tested from highest to lowest, so only the strictest threshold that the
        /// purity meets decides the label.
        /// </summary>
        const double ISO_INDUSTRIAL_H2_MIN = 0.990;     // Grade C: industrial (99.0%)
        /// <summary>
        /// Purities below this but above zero fall into the below-Grade-B label.
        /// </summary>
        const double ISO_STANDARD_H2_MIN   = 0.950;     // Grade B: standard (95.0%)

        // Economic parameters (defaults)
        const double CAPEX_USD_kW         = 800.0;     // Electrolyzer capital cost, $/kW
        /// <summary>
        /// Fixed O&amp;M is charged per kW of power input each year, like the annualized CAPEX.
        /// </summary>
        const double OPEX_USD_kW_yr       = 20.0;      // Fixed O&M, $/kW/yr
        const double LIFETIME_YR          = 20.0;      // Economic lifetime, yr
        /// <summary>
        /// Used with LIFETIME_YR in the capital recovery factor, which is about 0.0802 for 5 % over
        /// 20 years.
        /// </summary>
        const double DISCOUNT_RATE        = 0.05;      // 5 %/yr
        const double ELEC_PRICE_USD_kWh   = 0.05;      // Electricity cost, $/kWh
        const double WATER_PRICE_USD_m3   = 0.002;     // Water cost, $/m³
        /// <summary>
        /// Converts hourly flows and power into annual quantities for the LCOH sums.
        /// </summary>
        const double OPERATING_HOURS_YR   = 8000.0;    // Annual operating hours

        // CO₂ emission factors
        const double CO2_GRID_kg_kWh      = 0.40;      // Average world grid mix, kg CO₂/kWh
        /// <summary>
        /// Both emission factors scale SEC directly, so carbon intensity is proportional to
        /// specific energy consumption.
        /// </summary>
        const double CO2_RENEWABLE_kg_kWh = 0.02;      // Wind/solar avg LCA, kg CO₂/kWh

        // ─────────────────────────────────────────────────────────────────────

        public static void Analyze(WaterElectrolyzer uo)
        {
            // Every calculation and write sits inside this try, so a failure is recorded under
            // ACE_Elec_Error rather than propagated to the caller. Any keys already written before
            // the failure stay in ExtraProperties.
            try
            {
                // Voltage and current must both be positive for the direct power calculation
                // below.
                double V_stack   = uo.Voltage;          // Total stack voltage [V]
                int    N_cells   = uo.NumberOfCells;    // Number of cells in series
                double V_cell    = uo.CellVoltage;      // Operating cell voltage [V]
                double I         = uo.Current;          // Operating current [A]
                double Q_waste   = uo.WasteHeat;        // Waste heat [kW]
                double eta_calc  = uo.Efficiency;       // Calculated efficiency [%]
                // The code halves this value to get H₂ in mol/s, so it is treated as an electron
                // molar flow in mol/s. For example, 0.02 gives 0.01 mol/s H₂.
                double ne        = uo.ElectronTransfer; // Electron transfer

                // The voltage efficiency and the overvoltage are both measured against this value.
                double V_rev = uo.ReversibleVoltage;    // Nernst (reversible) voltage [V/cell]
                double V_tn  = uo.ThermoNeutralVoltage; // Thermoneutral voltage [V/cell]

                // ── Power ─────────────────────────────────────────────────────
                double P_in = (V_stack > 0 && I > 0)
                    ? V_stack * I / 1000.0   // kW
                    : 0.0;

                // If current is not available, estimate from waste heat: P = Q_waste / (1 - eta)
                if (P_in <= 0 && eta_calc > 0 && eta_calc < 100 && Q_waste > 0)
                {
                    // Back-calculates input power from the heat that is not converted. For
                    // example, 1 kW of waste heat at 75 % efficiency gives 1 / 0.25 = 4 kW. The
                    // guard limits this to efficiencies strictly between 0 and 100 to avoid
                    // dividing by zero or getting a negative value.
                    P_in = Q_waste / (1.0 - eta_calc / 100.0);
                }

                // ── H₂ / O₂ / water production ────────────────────────────────
                // n_H2 = ne / 2  [mol/s]
                double n_H2_mol_s  = ne / 2.0;
                // For 0.01 mol/s: 0.01 × 0.002016 × 3600 = 0.0726 kg/h H₂, and 0.8069 Nm³/h from
                // the next line.
                double m_H2_kg_h   = n_H2_mol_s * MW_H2 * 3600.0;
                double m_H2_Nm3_h  = n_H2_mol_s * MOLAR_VOL_NTP * 3600.0;
                double m_H2_kg_day = m_H2_kg_h * 24.0;
                // One O₂ forms per two H₂, so 0.01 mol/s H₂ gives 0.005 × 0.031998 × 3600 = 0.576
                // kg/h O₂.
                double m_O2_kg_h   = n_H2_mol_s / 2.0 * MW_O2 * 3600.0;

                // Water consumed (stoichiometric): n_H2O = n_H2 (1 mol H₂O → 1 mol H₂)
                // Practical: +5% excess
                double m_H2O_kg_h  = n_H2_mol_s * MW_H2O * 3600.0 * 1.05;
                // Both flows scale with the same molar flow, so whenever H₂ is produced this ratio
                // is fixed at 0.018015 × 1.05 / 0.002016 ≈ 9.38 L per kg H₂.
                double L_water_kg  = m_H2_kg_h > 0
                    ? m_H2O_kg_h / m_H2_kg_h * 1.0  // L/h per kg/h H2 (density ≈ 1 kg/L)
                    : 0.0;

                // ── SEC ───────────────────────────────────────────────────────
                double SEC_kWh_kg  = m_H2_kg_h > 0
                    ? P_in / m_H2_kg_h
                    : 0.0;

                // ── Efficiencies ──────────────────────────────────────────────
                // LHV basis (compare to fuel cell round-trip)
                double eta_LHV = SEC_kWh_kg > 0
                    ? (LHV_H2_kWh_kg / SEC_kWh_kg) * 100.0
                    : 0.0;

                // HHV basis
                double eta_HHV = SEC_kWh_kg > 0
                    ? (HHV_H2_kWh_kg / SEC_kWh_kg) * 100.0
                    : 0.0;

                // Faradaic efficiency: η_F = n_H2_actual / n_H2_ideal
                double n_ideal_H2 = (I > 0 && N_cells > 0)
                    ? I * N_cells / (2.0 * FARADAY)
                    : 0.0;
                // The ratio is capped at 100 %. When current or cell count is missing it defaults
                // to 100 rather than 0. For example, 100 A over 10 cells gives 1000 / 192970 =
                // 0.00518 mol/s ideal.
                double eta_F = n_ideal_H2 > 0
                    ? Math.Min(n_H2_mol_s / n_ideal_H2 * 100.0, 100.0)
                    : 100.0;

                // Voltage efficiency η_V = V_rev / V_cell
                double V_cell_per_cell = N_cells > 0 ? V_stack / N_cells : V_cell;
                // If there are no cells the per-cell voltage falls back to the unit's CellVoltage.
                // For example, an 18 V stack with 10 cells at V_rev 1.23 V gives 1.8 − 1.23 = 0.57
                // V overvoltage, which is negative when the cell runs below V_rev.
                double over_voltage    = V_cell_per_cell - V_rev;
                // This is a plain fraction, not a percent, unlike the other efficiencies. The
                // report formats it with P2 and multiplies it by 100 for the chart.
                double eta_V_tn        = V_rev > 0 ? V_rev / V_cell_per_cell : 0.0;

                // ── H₂ purity — ISO 14687 grade ───────────────────────────────
                double H2_purity = 0.0;
                // Errors while reading the outlet stream are swallowed, so purity stays 0 and the
                // grade becomes the N/A label.
                try
                {
                    // Only the first output connector is inspected, and it must lead to a
                    // MaterialStream.
                    var oc = uo.GraphicObject?.OutputConnectors?[0];
                    if (oc?.AttachedConnector?.AttachedTo?.Owner is MaterialStream outStream)
                    {
                        var comps = outStream.Phases[0].Compounds;
                        // The compound key "Hydrogen" is tried first, then "H2". A missing mole
                        // fraction reads as 0.
                        if (comps.ContainsKey("Hydrogen")) H2_purity = comps["Hydrogen"].MoleFraction.GetValueOrDefault();
                        else if (comps.ContainsKey("H2"))  H2_purity = comps["H2"].MoleFraction.GetValueOrDefault();
                    }
                }
                catch { }

                string iso14687_grade;
                // Zero purity means no reading, so it is checked before the thresholds. For
                // example, 0.995 fails 0.9997 but passes 0.990 and is labelled Grade C.
                if (H2_purity <= 0.0)
                    iso14687_grade = "N/A — H₂ outlet stream not connected";
                else if (H2_purity >= ISO_MOBILITY_H2_MIN)
                    iso14687_grade = "Grade D (≥ 99.97%) — Fuel Cell Vehicle grade (ISO 14687-2)";
                else if (H2_purity >= ISO_INDUSTRIAL_H2_MIN)
                    iso14687_grade = "Grade C (≥ 99.0%) — Industrial grade (ISO 14687-1)";
                else if (H2_purity >= ISO_STANDARD_H2_MIN)
                    iso14687_grade = "Grade B (≥ 95.0%) — Standard grade";
                else
                    iso14687_grade = "Below Grade B (< 95.0%) — requires further purification";

                // ── LCOH ──────────────────────────────────────────────────────
                double annuity_factor = DISCOUNT_RATE * Math.Pow(1 + DISCOUNT_RATE, LIFETIME_YR)
                                      / (Math.Pow(1 + DISCOUNT_RATE, LIFETIME_YR) - 1);

                // When power is zero, CAPEX and OPEX are costed on a 1 kW basis so the annual
                // terms are not all zero. The electricity term still uses the real P_in.
                double P_ref = P_in > 0 ? P_in : 1.0; // avoid div by zero

                // With 0.0726 kg/h, a year gives 580.6 kg H₂, the denominator of LCOH.
                double H2_kg_yr      = m_H2_kg_h * OPERATING_HOURS_YR;
                double capex_ann     = CAPEX_USD_kW * annuity_factor * P_ref; // $/yr
                double opex_ann      = OPEX_USD_kW_yr * P_ref;
                // At 4 kW this is 4 × 8000 × 0.05 = 1600 $/yr, far larger than CAPEX at about 64.2
                // × 4 = 257 $/yr.
                double elec_ann      = P_in * OPERATING_HOURS_YR * ELEC_PRICE_USD_kWh;
                // Dividing kg by 1000 converts the water to m³ at 1000 kg/m³ before pricing it.
                double water_ann     = m_H2O_kg_h * OPERATING_HOURS_YR / 1000.0 * WATER_PRICE_USD_m3;
                double total_ann_usd = capex_ann + opex_ann + elec_ann + water_ann;

                // With the 4 kW example the total is about 1937 $/yr, which gives about 3.34 $/kg.
                // LCOH is 0 when no hydrogen is made.
                double LCOH_USD_kgH2 = H2_kg_yr > 0 ? total_ann_usd / H2_kg_yr : 0.0;

                // ── Carbon intensity ──────────────────────────────────────────
                double CI_grid      = SEC_kWh_kg * CO2_GRID_kg_kWh;
                // For SEC 55.1 kWh/kg: grid gives 22.0 and renewable gives 1.10 kg CO₂/kg H₂.
                double CI_renewable = SEC_kWh_kg * CO2_RENEWABLE_kg_kWh;

                // ── Store results ─────────────────────────────────────────────
                var extra = uo.ExtraProperties;

                // Stored values are rounded to differing decimals per quantity, while the report
                // receives the unrounded values.
                extra["ACE_Elec_PowerInput_kW"]   = Math.Round(P_in, 2);
                extra["ACE_Elec_H2_mol_s"]        = Math.Round(n_H2_mol_s, 6);
                extra["ACE_Elec_H2_kg_h"]         = Math.Round(m_H2_kg_h, 4);
                extra["ACE_Elec_H2_kg_day"]       = Math.Round(m_H2_kg_day, 3);
                extra["ACE_Elec_H2_Nm3_h"]        = Math.Round(m_H2_Nm3_h, 3);
                extra["ACE_Elec_O2_kg_h"]         = Math.Round(m_O2_kg_h, 4);
                extra["ACE_Elec_Water_kg_h"]      = Math.Round(m_H2O_kg_h, 3);
                extra["ACE_Elec_WaterPerKgH2_L"]  = Math.Round(L_water_kg, 2);
                extra["ACE_Elec_SEC_kWh_kgH2"]    = Math.Round(SEC_kWh_kg, 2);
                extra["ACE_Elec_Eta_LHV_pct"]     = Math.Round(eta_LHV, 1);
                extra["ACE_Elec_Eta_HHV_pct"]     = Math.Round(eta_HHV, 1);
                extra["ACE_Elec_Eta_Faradaic_pct"]= Math.Round(eta_F, 2);
                extra["ACE_Elec_Eta_Voltage"]      = Math.Round(eta_V_tn, 4);
                extra["ACE_Elec_V_cell_actual"]    = Math.Round(V_cell_per_cell, 4);
                extra["ACE_Elec_V_rev"]            = Math.Round(V_rev, 4);
                extra["ACE_Elec_V_tn"]             = Math.Round(V_tn, 4);
                extra["ACE_Elec_V_overvoltage"]    = Math.Round(over_voltage, 4);
                extra["ACE_Elec_xH2_outlet"]       = Math.Round(H2_purity, 6);
                extra["ACE_Elec_ISO14687_Grade"]   = iso14687_grade;
                extra["ACE_Elec_LCOH_USD_kgH2"]    = Math.Round(LCOH_USD_kgH2, 2);
                extra["ACE_Elec_CI_Grid_kgCO2_kgH2"]      = Math.Round(CI_grid, 3);
                extra["ACE_Elec_CI_Renew_kgCO2_kgH2"]     = Math.Round(CI_renewable, 3);
                // The fixed price and hours behind LCOH are stored with the results so readers can
                // see the assumptions.
                extra["ACE_Elec_ElecPrice_USD_kWh"]        = ELEC_PRICE_USD_kWh;
                extra["ACE_Elec_OperatingHours_yr"]        = OPERATING_HOURS_YR;

                // ── Markdown report ───────────────────────────────────────────
                extra["ACE_MarkdownReport"] = BuildReport(uo,
                    P_in, n_H2_mol_s, m_H2_kg_h, m_H2_kg_day, m_H2_Nm3_h,
                    m_O2_kg_h, m_H2O_kg_h, L_water_kg,
                    SEC_kWh_kg, eta_LHV, eta_HHV, eta_F, eta_V_tn,
                    V_cell_per_cell, V_rev, V_tn, over_voltage,
                    H2_purity, iso14687_grade,
                    LCOH_USD_kgH2, capex_ann, opex_ann, elec_ann, water_ann,
                    CI_grid, CI_renewable);

                // ── WELNOLIO messages ────────────────────────────────────────────
                var fs = uo.GetFlowsheet();
                // Every warning also requires a flowsheet; without one the checks are skipped
                // silently.
                if (SEC_kWh_kg > 70.0 && fs != null)
                    fs.ShowMessage(
                        $"[ACE Electrolyzer] SEC = {SEC_kWh_kg:F1} kWh/kg — unusually high (typical PEM: 47–56 kWh/kg).",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning);

                // The lower bound excludes the zero that marks a missing SEC.
                if (eta_LHV < 50.0 && eta_LHV > 0 && fs != null)
                    fs.ShowMessage(
                        $"[ACE Electrolyzer] LHV efficiency = {eta_LHV:F1}% — below typical range (60–80%).",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning);

                // Zero purity means no stream was read, so it does not trigger the warning. Grade
                // B purities do trigger it.
                if (H2_purity > 0 && H2_purity < ISO_INDUSTRIAL_H2_MIN && fs != null)
                    fs.ShowMessage(
                        $"[ACE Electrolyzer] H₂ purity {H2_purity:P2} is below ISO 14687 industrial grade (99.0%). Consider PSA purification.",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning);

                // With the 0.40 factor this fires once SEC exceeds 25 kWh/kg.
                if (CI_grid > 10.0 && fs != null)
                    fs.ShowMessage(
                        $"[ACE Electrolyzer] Carbon intensity {CI_grid:F1} kgCO₂/kgH₂ exceeds green hydrogen threshold (< 1 kg CO₂/kg H₂).",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning);
            }
            catch (Exception ex)
            {
                // The inner try keeps a failing ExtraProperties access from turning into a second,
                // unhandled exception.
                try { uo.ExtraProperties["ACE_Elec_Error"] = ex.Message; } catch { }
            }
        }

        // ─────────────────────────────────────────────────────────────────────

        static string BuildReport(
            WaterElectrolyzer uo,
            double P_in, double n_H2, double m_H2_h, double m_H2_day, double Nm3_h,
            double m_O2_h, double m_H2O_h, double L_water_kg,
            double SEC, double etaLHV, double etaHHV, double etaF, double etaV,
            double Vcell, double Vrev, double Vtn, double Vover,
            double xH2, string isoGrade,
            double LCOH, double capex_ann, double opex_ann, double elec_ann, double water_ann,
            double CI_grid, double CI_renew)
        {
            // The report is built in fixed section order: inputs, production, efficiency with
            // chart, voltages, quality, carbon, cost, and recommendations.
            var sb = new System.Text.StringBuilder();
            sb.AppendLine("# Water Electrolyzer — Advanced Analysis");
            sb.AppendLine();

            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            // Stack voltage, current, waste heat and efficiency are read directly from the unit,
            // while cell voltage and power come from Analyze.
            sb.AppendLine($"| Stack Voltage | {uo.Voltage:F2} V |");
            sb.AppendLine($"| Number of Cells | {uo.NumberOfCells} |");
            sb.AppendLine($"| Cell Voltage | {Vcell:F4} V |");
            sb.AppendLine($"| Operating Current | {uo.Current:F2} A |");
            sb.AppendLine($"| Power Input | **{P_in:F2} kW** |");
            sb.AppendLine($"| Waste Heat | {uo.WasteHeat:F2} kW |");
            sb.AppendLine($"| WELNOLIO Efficiency | {uo.Efficiency:F1} % |");
            sb.AppendLine();

            sb.AppendLine("## H₂ Production Metrics");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine($"| H₂ molar flow | {n_H2:F6} mol/s |");
            sb.AppendLine($"| **H₂ mass flow** | **{m_H2_h:F4} kg/h** |");
            sb.AppendLine($"| H₂ volumetric flow (NTP) | {Nm3_h:F3} Nm³/h |");
            sb.AppendLine($"| H₂ daily production | {m_H2_day:F2} kg/day |");
            sb.AppendLine($"| O₂ co-production | {m_O2_h:F3} kg/h |");
            sb.AppendLine($"| Water consumed (practical) | {m_H2O_h:F3} kg/h |");
            sb.AppendLine($"| Water per kg H₂ | {L_water_kg:F2} L/kg H₂ |");
            sb.AppendLine();

            sb.AppendLine("## Efficiency Analysis");
            sb.AppendLine();
            sb.AppendLine("| Efficiency Metric | Value | Typical Range |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine($"| **Specific Energy Consumption (SEC)** | **{SEC:F2} kWh/kg H₂** | 47–70 kWh/kg (PEM) |");
            sb.AppendLine($"| **η_LHV** (LHV basis) | **{etaLHV:F1} %** | 60–80 % |");
            sb.AppendLine($"| **η_HHV** (HHV basis) | **{etaHHV:F1} %** | 70–90 % |");
            sb.AppendLine($"| Faradaic efficiency η_F | {etaF:F2} % | 95–100 % |");
            // etaV is a fraction, so P2 shows 0.6833 as 68.33 %. The other efficiencies are
            // already percents and use F formats.
            sb.AppendLine($"| Voltage efficiency η_V | {etaV:P2} | — |");
            sb.AppendLine();
            sb.AppendLine($"LHV H₂ = {LHV_H2_kWh_kg:F2} kWh/kg | HHV H₂ = {HHV_H2_kWh_kg:F2} kWh/kg");
            sb.AppendLine();

            sb.AppendLine("```mermaid");
            sb.AppendLine("xychart-beta");
            sb.AppendLine("  title \"Efficiency Comparison [%]\"");
            sb.AppendLine($"  x-axis [\"η_LHV\", \"η_HHV\", \"η_Faradaic\", \"η_Voltage ×100\"]");
            // Invariant formatting forces a '.' decimal separator; a culture comma would split the
            // bar values. etaV is scaled by 100 to share the percent axis.
            sb.AppendLine(FormattableString.Invariant($"  bar [{etaLHV:F1}, {etaHHV:F1}, {etaF:F1}, {etaV*100:F1}]"));
            sb.AppendLine("```");
            sb.AppendLine();

            sb.AppendLine("## Voltage Breakdown");
            sb.AppendLine();
            sb.AppendLine("| Voltage Component | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine($"| Reversible (Nernst) voltage V_rev | {Vrev:F4} V |");
            sb.AppendLine($"| Thermoneutral voltage V_tn | {Vtn:F4} V |");
            sb.AppendLine($"| Actual cell voltage V_cell | {Vcell:F4} V |");
            sb.AppendLine($"| **Total overvoltage** | **{Vover:F4} V** |");
            sb.AppendLine();
            sb.AppendLine("Overvoltage = V_activation + V_ohmic + V_concentration (lumped).");
            sb.AppendLine("If V_cell > V_tn, excess energy dissipates as heat (exothermic operation).");
            sb.AppendLine("If V_cell < V_tn, external heat is required (endothermic operation).");
            sb.AppendLine();

            sb.AppendLine("## H₂ Quality — ISO 14687");
            sb.AppendLine();
            // The mole-fraction line is written only when a stream purity was read. The grade line
            // follows either way.
            if (xH2 > 0)
            {
                sb.AppendLine($"H₂ mole fraction in outlet stream: **{xH2:P4}**");
                sb.AppendLine();
            }
            sb.AppendLine($"**ISO 14687 grade: {isoGrade}**");
            sb.AppendLine();
            sb.AppendLine("| Grade | Min H₂ Purity | Application |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine("| D (Mobility) | ≥ 99.97 % | Fuel cell vehicles (SAE J2719) |");
            sb.AppendLine("| C (Industrial) | ≥ 99.0 % | Industrial use |");
            sb.AppendLine("| B (Standard) | ≥ 95.0 % | Combustion, blending |");
            sb.AppendLine();

            sb.AppendLine("## Carbon Intensity of H₂");
            sb.AppendLine();
            sb.AppendLine("| Electricity Source | CI [kg CO₂/kg H₂] | H₂ Colour |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine($"| Grid mix (0.40 kg CO₂/kWh) | {CI_grid:F2} | Grey/Blue |");
            sb.AppendLine($"| Renewable (0.02 kg CO₂/kWh) | {CI_renew:F2} | Green |");
            sb.AppendLine("| Green H₂ threshold (EU) | < 1.0 | — |");
            sb.AppendLine();
            // The threshold matches the flowsheet warning in Analyze, so the report note and the
            // message appear together.
            if (CI_grid > 10.0)
                sb.AppendLine("> **Warning:** Grid-powered operation produces high-CI hydrogen. Use renewable electricity to achieve green H₂ status.");
            sb.AppendLine();

            sb.AppendLine("## Levelized Cost of Hydrogen (LCOH)");
            sb.AppendLine();
            sb.AppendLine("| Cost Component | $/yr | Basis |");
            sb.AppendLine("|---|---|---|");
            // The cost basis is shown from the constants and from literal 20 and 5 values.
            sb.AppendLine($"| Annualized CAPEX | {capex_ann:F0} | {CAPEX_USD_kW:F0} $/kW, {20:F0} yr, {5:F0}% |");
            sb.AppendLine($"| OPEX | {opex_ann:F0} | {20:F0} $/kW/yr |");
            sb.AppendLine($"| Electricity | {elec_ann:F0} | {ELEC_PRICE_USD_kWh:F3} $/kWh, {OPERATING_HOURS_YR:F0} h/yr |");
            sb.AppendLine($"| Water | {water_ann:F0} | {WATER_PRICE_USD_m3:F3} $/m³ |");
            // The total is recomputed from the four components, giving the same sum Analyze
            // divided by annual H₂.
            double total_ann = capex_ann + opex_ann + elec_ann + water_ann;
            sb.AppendLine($"| **Total** | **{total_ann:F0}** | |");
            sb.AppendLine($"| **LCOH** | **{LCOH:F2} $/kg H₂** | |");
            sb.AppendLine();
            // The saving is fixed text: 10 kWh/kg × 0.05 $/kWh = 0.50 $/kg, not derived from the
            // current results.
            sb.AppendLine("> Electricity cost is the dominant LCOH driver. Reducing SEC from 60→50 kWh/kg saves ≈ 0.50 $/kg H₂ at 0.05 $/kWh.");
            sb.AppendLine();

            sb.AppendLine("## Recommendations");
            sb.AppendLine();
            // Each recommendation fires independently on its own threshold; the last two lines are
            // always added.
            if (SEC > 60.0)
                sb.AppendLine($"- SEC = {SEC:F1} kWh/kg is above 60 kWh/kg — review stack operating voltage and cell temperature.");
            if (etaF < 98.0)
                sb.AppendLine($"- Faradaic efficiency {etaF:F1}% — check for gas crossover (H₂ permeation through membrane) and parasitic side reactions.");
            if (Vover > 0.5)
                sb.AppendLine($"- Overvoltage {Vover:F3} V/cell is significant — consider optimizing catalyst loading or membrane thickness.");
            sb.AppendLine("- Pair this electrolyzer with a PEM Fuel Cell in the flowsheet to evaluate the complete Power-to-H₂-to-Power round-trip efficiency.");
            sb.AppendLine("- For green H₂ certification (EU, CertifHy), document electricity source and ensure CI < 1 kg CO₂/kg H₂.");
            sb.AppendLine();
            sb.AppendLine("---");
            sb.AppendLine("*Generated by WELNOLIO Advanced Clean Energies Extension*");

            // The returned string is stored by Analyze under ACE_MarkdownReport.
            return sb.ToString();
        }
    }
}
