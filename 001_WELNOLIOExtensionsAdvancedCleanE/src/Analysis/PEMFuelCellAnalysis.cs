/*
 * Turns the finished results of a PEM fuel cell unit operation into derived performance figures,
 * which it stores in the unit's ExtraProperties along with a Markdown report. Analyze reads the
 * last points of the P, Ph, V and EFF output series and the N and A inputs. It then works out
 * hydrogen use from the current, reads the inlet composition through the first input connector,
 * and computes efficiencies, a mass balance, power density, purity checks and, if an electrolyzer
 * is present, round-trip efficiency. Lookup helpers return 0 for missing keys, so absent data
 * shows up as zeros; any other exception is stored under ACE_FC_Error.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary;

namespace WELNOLIO.Extensions.AdvancedCleanEnergies.Analysis
{
    /// <summary>
    /// Advanced PEM Fuel Cell Analysis.
    /// OutputParameters keys read: P, Ph, V, EFF
    /// InputParameters  keys read: N, A
    /// Attached H₂ stream is discovered via GraphicObject.InputConnectors[0].
    /// Electrochemical constants: F=96485, MW_H₂=0.002016 kg/mol.
    /// </summary>
    public static class PEMFuelCellAnalysis
    {
        /// <summary>
        /// Used in Faraday's law: each H₂ molecule releases two electrons, so the divisor is 2F.
        /// </summary>
        private const double FARADAY = 96485.0;   // C/mol
        private const double MW_H2 = 0.002016;    // kg/mol
        private const double MW_O2 = 0.031998;    // kg/mol
        private const double MW_H2O = 0.018015;    // kg/mol
        /// <summary>
        /// kJ/mol multiplied by mol/s gives kJ/s, which is kW, the same unit as P_el and P_heat in
        /// the efficiency ratios.
        /// </summary>
        private const double LHV_H2_kJ_mol = 241.8;     // kJ/mol
        private const double HHV_H2_kJ_mol = 285.8;     // kJ/mol
        private const double LHV_H2_kWh_kg = 33.33;      // kWh/kg
        /// <summary>
        /// Purity limit as a mole fraction, compared directly with xH2; the CO and H₂S limits below
        /// are compared with fractions scaled by 1e6.
        /// </summary>
        private const double ISO_H2_MIN_MOL_FRAC = 0.9999;    // 99.99%
        private const double CO_MAX_UMOL_MOL = 0.2;       // µmol/mol
        private const double H2S_MAX_UMOL_MOL = 0.004;     // µmol/mol

        public static void Analyze(PEMFuelCellUnitOpBase uo)
        {
            try
            {
                var outP = uo.OutputParameters;
                var inP = uo.InputParameters;

                // ── Calculated outputs from Calculate() ──────────────────────────────
                double P_Wt = GetLastY(outP, "P");   // total electrical power in W
                double Ph_W = GetLastY(outP, "Ph"); // heat dissipated in W
                double V_op = GetLastY(outP, "V");   // cell voltage in V
                double eta = GetLastY(outP, "EFF"); // overall stack efficiency (fraction)
                // Current comes from the x-axis of the power series, not from a separate
                // parameter; if P has no x-values GetLastX returns 0, which makes n_H2_consumed 0
                // and sends every efficiency below to its fallback.
                double I_cell = GetLastX(outP, "P");   // operating current in A (last x-value)

                double P_el = P_Wt / 1000.0;  // → kW
                double P_heat = Ph_W / 1000.0;  // → kW

                // ── User inputs ───────────────────────────────────────────────────────
                int N_cells = (int)GetInputValue(inP, "N");
                double A_cm2 = GetInputValue(inP, "A");
                // Nonpositive inputs are replaced by 1 cell and 50 cm², so the divisions in the
                // power density below never see zero.
                if (N_cells <= 0) N_cells = 1;
                if (A_cm2 <= 0) A_cm2 = 50.0;

                // ── H₂ consumed from Faraday's law: n_H2 = I × N / (2F) ─────────────
                double n_H2_consumed = I_cell > 0 ? I_cell * N_cells / (2.0 * FARADAY) : 0; // mol/s

                // ── Find attached H₂ stream by scanning flowsheet connections ────────
                double n_H2_inlet = 0;
                double xH2 = 0;
                double xCO_ppm = 0;
                double xH2S_ppm = 0;
                try
                {
                    // The stream is reached by following the first input connector back to the
                    // object that owns the other end; if that owner is not a MaterialStream the
                    // cast gives null and the four values stay at 0.
                    var inConn = uo.GraphicObject?.InputConnectors?[0];
                    var inStream = inConn?.AttachedConnector?.AttachedFrom?.Owner
                        as WELNOLIO.Thermodynamics.Streams.MaterialStream;
                    if (inStream != null)
                    {
                        // Inlet H₂ flow is total molar flow times the H₂ mole fraction of the
                        // first phase, e.g. 0.01 mol/s at 0.9999 gives 0.009999 mol/s.
                        double F = inStream.GetMolarFlow();
                        var comp = inStream.Phases[0].Compounds;
                        xH2 = GetCompoundFraction(comp, "Hydrogen", "H2");
                        xCO_ppm = GetCompoundFraction(comp, "Carbon Monoxide", "CO") * 1e6;
                        xH2S_ppm = GetCompoundFraction(comp, "Hydrogen Sulfide", "H2S") * 1e6;
                        n_H2_inlet = F * xH2;
                    }
                }
                catch { }

                // Fuel Utilisation Uf = H₂ consumed / H₂ supplied (0–1)
                double Uf = n_H2_inlet > 0 ? Math.Min(n_H2_consumed / n_H2_inlet, 1.0) : 0;

                // ── Electrical efficiency ─────────────────────────────────────────────
                double P_H2_LHV = n_H2_consumed * LHV_H2_kJ_mol;
                double P_H2_HHV = n_H2_consumed * HHV_H2_kJ_mol;

                // Example: P_el = 0.5 kW against 0.005182 × 241.8 ≈ 1.253 kW gives ≈ 39.9 %. With
                // no H₂ consumption the LHV value falls back to the reported EFF fraction × 100,
                // while the HHV and CHP values become 0.
                double eta_el_LHV = P_H2_LHV > 0 ? (P_el / P_H2_LHV) * 100.0 : eta * 100.0;
                double eta_el_HHV = P_H2_HHV > 0 ? (P_el / P_H2_HHV) * 100.0 : 0;
                double eta_CHP_LHV = P_H2_LHV > 0 ? ((P_el + P_heat) / P_H2_LHV) * 100.0 : 0;
                double eta_CHP_HHV = P_H2_HHV > 0 ? ((P_el + P_heat) / P_H2_HHV) * 100.0 : 0;
                // Ratio of heat to electrical power, e.g. 0.6 kW / 0.5 kW = 1.2; 0 when there is
                // no electrical output.
                double HPR = P_el > 0 ? P_heat / P_el : 0;

                // ── Mass balance: H₂O produced ────────────────────────────────────────
                // H2 + 0.5 O2 → H2O: 1 mol H2 → 1 mol H2O
                double m_H2O = n_H2_consumed * MW_H2O * 3600.0; // kg/h
                // Half a mole of O₂ per mole of H₂: 0.002591 × 0.031998 × 3600 ≈ 0.298 kg/h.
                double m_O2 = (n_H2_consumed / 2.0) * MW_O2 * 3600.0; // kg/h

                // ── Power density (mW/cm²) ────────────────────────────────────────────
                double powerDensity = (N_cells > 0 && A_cm2 > 0) ? P_Wt * 1000.0 / (N_cells * A_cm2) : 0;
                // Peak is the largest value in the whole P series, so it can exceed the operating
                // power taken from the last point.
                double P_peak = GetPeakPower(outP, "P");  // from I-V series

                // ── ISO 14687-2 H₂ quality check ─────────────────────────────────────
                bool isoPass = xH2 <= 0 || xH2 >= ISO_H2_MIN_MOL_FRAC;
                bool coPass = xCO_ppm <= CO_MAX_UMOL_MOL;
                bool h2sPass = xH2S_ppm <= H2S_MAX_UMOL_MOL;
                // Three outcomes: N/A when no H₂ fraction was read, PASS when all three checks
                // hold, otherwise FAIL followed by only the failed items, because the Where drops
                // the null entries.
                string isoComp = xH2 <= 0 ? "N/A — H₂ inlet stream not connected" :
                                 (isoPass && coPass && h2sPass) ?
                                 "PASS — meets ISO 14687-2 / SAE J2719 fuel cell grade" :
                                 "FAIL — check: " + string.Join(", ", new[]
                                 {
                                     !isoPass ? $"H₂ purity {xH2:P2} < 99.99%" : null,
                                     !coPass  ? $"CO {xCO_ppm:F2} µmol/mol > 0.2 ppm" : null,
                                     !h2sPass ? $"H₂S {xH2S_ppm:F4} µmol/mol > 0.004 ppm" : null
                                 }.Where(s => s != null));

                // ── Round-trip efficiency (P2H2P) from electrolyzer in flowsheet ──────
                double RTE = 0;
                try
                {
                    // Stops at the first WaterElectrolyzer found in the flowsheet's object
                    // collection; with several electrolyzers, the collection's enumeration order
                    // decides which one is used.
                    foreach (var kv in uo.GetFlowsheet().SimulationObjects.Values)
                    {
                        if (kv is WaterElectrolyzer we)
                        {
                            // Efficiency is read as a percentage. Example: 70 % electrolysis and
                            // 45 % fuel cell (LHV) give RTE = 0.70 × 0.45 × 100 = 31.5 %.
                            double eta_elec = we.Efficiency / 100.0; // percent→fraction
                            double eta_fc = eta_el_LHV / 100.0;
                            RTE = eta_elec * eta_fc * 100.0;
                            break;
                        }
                    }
                }
                catch { }

                // ── Write results ─────────────────────────────────────────────────────
                var extra = uo.ExtraProperties;
                extra["ACE_FC_P_el_kW"] = Math.Round(P_el, 3);
                extra["ACE_FC_P_heat_kW"] = Math.Round(P_heat, 3);
                extra["ACE_FC_V_op"] = Math.Round(V_op, 4);
                extra["ACE_FC_I_op"] = Math.Round(I_cell, 4);
                extra["ACE_FC_N_cells"] = N_cells;
                extra["ACE_FC_ActiveArea_cm2"] = A_cm2;
                extra["ACE_FC_n_H2_consumed_mol_s"] = Math.Round(n_H2_consumed, 8);
                extra["ACE_FC_n_H2_inlet_mol_s"] = Math.Round(n_H2_inlet, 8);
                extra["ACE_FC_FuelUtilization"] = Math.Round(Uf, 4);
                extra["ACE_FC_Eta_el_LHV_pct"] = Math.Round(eta_el_LHV, 2);
                extra["ACE_FC_Eta_el_HHV_pct"] = Math.Round(eta_el_HHV, 2);
                extra["ACE_FC_Eta_CHP_LHV_pct"] = Math.Round(eta_CHP_LHV, 2);
                extra["ACE_FC_Eta_CHP_HHV_pct"] = Math.Round(eta_CHP_HHV, 2);
                extra["ACE_FC_HeatToPowerRatio"] = Math.Round(HPR, 3);
                extra["ACE_FC_H2O_kg_h"] = Math.Round(m_H2O, 4);
                extra["ACE_FC_O2_consumed_kg_h"] = Math.Round(m_O2, 4);
                extra["ACE_FC_PowerDensity_mW_cm2"] = Math.Round(powerDensity, 2);
                extra["ACE_FC_P_peak_kW"] = Math.Round(P_peak, 3);
                extra["ACE_FC_xH2_inlet"] = Math.Round(xH2, 6);
                extra["ACE_FC_CO_ppm_inlet"] = Math.Round(xCO_ppm, 4);
                extra["ACE_FC_H2S_ppm_inlet"] = Math.Round(xH2S_ppm, 6);
                extra["ACE_FC_ISO14687_Compliance"] = isoComp;
                // Written only when an electrolyzer produced a positive RTE; otherwise this key is
                // not set during this run.
                if (RTE > 0) extra["ACE_FC_RoundTripEff_pct"] = Math.Round(RTE, 2);
                // The report receives the unrounded values, so its figures may differ in the last
                // digits from the rounded properties above.
                extra["ACE_MarkdownReport"] = BuildReport(uo, P_el, P_heat, V_op, I_cell,
                    N_cells, A_cm2, n_H2_consumed, n_H2_inlet, Uf,
                    eta_el_LHV, eta_el_HHV, eta_CHP_LHV, eta_CHP_HHV,
                    HPR, m_H2O, m_O2, powerDensity, P_peak,
                    xH2, xCO_ppm, xH2S_ppm, isoComp, RTE, outP);

                // ── Flowsheet warnings ────────────────────────────────────────────────
                var fs = uo.GetFlowsheet();
                // The lower bound leaves out 0, which covers both the no-consumption fallback with
                // EFF = 0 and a zero power output.
                if (eta_el_LHV < 40 && eta_el_LHV > 0)
                    fs?.ShowMessage($"[ACE FC] Electrical efficiency (LHV) = {eta_el_LHV:F1}% — below typical PEM range (40–60%).",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
                // Uf = 0 means no inlet stream was found, so the low-utilisation warning is given
                // only when Uf is positive.
                if (Uf > 0 && Uf < 0.70)
                    fs?.ShowMessage($"[ACE FC] Fuel utilisation Uf = {Uf:P0} — low H₂ utilisation. Consider recirculating unused H₂.",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
                // Checked against xH2 > 0 because isoPass is true when no stream was found.
                if (xH2 > 0 && !isoPass)
                    fs?.ShowMessage($"[ACE FC] H₂ purity {xH2:P2} does not meet ISO 14687-2 (≥ 99.99%). Risk of catalyst poisoning.",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
                if (xCO_ppm > CO_MAX_UMOL_MOL)
                    fs?.ShowMessage($"[ACE FC] CO contamination {xCO_ppm:F2} µmol/mol exceeds 0.2 ppm ISO 14687-2 limit — Pt catalyst will be poisoned.",
                        WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
            }
            catch (Exception ex)
            {
                // The error is stored in its own try so that a failing ExtraProperties access
                // cannot escape Analyze.
                try { uo.ExtraProperties["ACE_FC_Error"] = ex.Message; } catch { }
            }
        }

        // ── Helpers ───────────────────────────────────────────────────────────────

        private static double GetLastY(Dictionary<string, PEMFuelCellModelParameter> dict, string key)
        {
            // Missing dictionary or key gives 0. A parameter with a nonempty Y series gives its
            // last point; otherwise its scalar Value is used.
            if (dict == null || !dict.ContainsKey(key)) return 0;
            var p = dict[key];
            if (p.ValuesY != null && p.ValuesY.Count > 0) return p.ValuesY.Last();
            return p.Value;
        }

        private static double GetLastX(Dictionary<string, PEMFuelCellModelParameter> dict, string key)
        {
            // Unlike GetLastY, this has no scalar fallback: without X values the result is 0.
            if (dict == null || !dict.ContainsKey(key)) return 0;
            var p = dict[key];
            if (p.ValuesX != null && p.ValuesX.Count > 0) return p.ValuesX.Last();
            return 0;
        }

        private static double GetInputValue(Dictionary<string, PEMFuelCellModelParameter> dict, string key)
        {
            // Missing input parameters read as 0, which the caller then replaces with its
            // defaults.
            return dict != null && dict.ContainsKey(key) ? dict[key].Value : 0;
        }

        /// <summary>Peak power = max of P.ValuesY (I-V curve) in W → return in kW.</summary>
        private static double GetPeakPower(Dictionary<string, PEMFuelCellModelParameter> dict, string key)
        {
            if (dict == null || !dict.ContainsKey(key)) return 0;
            var p = dict[key];
            // Divided by 1000, so the result is in kW while the series is in W. With no series the
            // scalar Value is converted in the same way.
            if (p.ValuesY != null && p.ValuesY.Count > 0) return p.ValuesY.Max() / 1000.0;
            return p.Value / 1000.0;
        }

        private static double GetCompoundFraction(IDictionary<string, WELNOLIO.Interfaces.ICompound> comp,
            string name1, string name2)
        {
            // Tries the first name, then the second; an unset MoleFraction counts as 0, as does a
            // compound found under neither name.
            if (comp.TryGetValue(name1, out var c)) return c.MoleFraction.GetValueOrDefault();
            if (comp.TryGetValue(name2, out var c2)) return c2.MoleFraction.GetValueOrDefault();
            return 0;
        }

        // ── Markdown report ───────────────────────────────────────────────────────
        private static string BuildReport(PEMFuelCellUnitOpBase uo,
            double P_el, double P_heat, double V_op, double I_op,
            int N_cells, double A_cm2,
            double n_H2_consumed, double n_H2_inlet, double Uf,
            double etaElLHV, double etaElHHV, double etaCHPLHV, double etaCHPHHV,
            double HPR, double m_H2O, double m_O2,
            double powerDensity, double P_peak,
            double xH2, double xCO_ppm, double xH2S_ppm,
            string isoComp, double RTE,
            Dictionary<string, PEMFuelCellModelParameter> outP)
        {
            // Builds the report as Markdown sections in a fixed order: summary, efficiency,
            // utilisation, mass balance, power density, the optional curve, fuel quality, optional
            // RTE, heat recovery and recommendations.
            var sb = new StringBuilder();
            sb.AppendLine("# PEM Fuel Cell — Advanced Analysis");
            sb.AppendLine();

            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine($"| Model | {uo.ComponentName} |");
            sb.AppendLine($"| Number of Cells | {N_cells} |");
            sb.AppendLine($"| Active Area per Cell | {A_cm2:F1} cm² |");
            sb.AppendLine($"| Operating Current | {I_op:F2} A |");
            sb.AppendLine($"| Operating Voltage | {V_op:F4} V/cell |");
            sb.AppendLine($"| **Electrical Power Output** | **{P_el:F3} kW** |");
            sb.AppendLine($"| Thermal Power (waste heat) | {P_heat:F3} kW |");
            sb.AppendLine();

            sb.AppendLine("## Efficiency Analysis");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value | Typical Range |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine($"| H₂ consumed | {n_H2_consumed * 1000.0:F4} mmol/s | |");
            sb.AppendLine($"| H₂ chemical power (LHV) | {n_H2_consumed * LHV_H2_kJ_mol:F2} kW | |");
            sb.AppendLine($"| **η_el (LHV basis)** | **{etaElLHV:F2} %** | 40–60 % |");
            sb.AppendLine($"| **η_el (HHV basis)** | **{etaElHHV:F2} %** | 35–55 % |");
            sb.AppendLine($"| **η_CHP (LHV basis)** | **{etaCHPLHV:F2} %** | 75–90 % |");
            sb.AppendLine($"| **η_CHP (HHV basis)** | **{etaCHPHHV:F2} %** | |");
            sb.AppendLine($"| Heat-to-Power Ratio | {HPR:F3} | |");
            sb.AppendLine();

            sb.AppendLine("```mermaid");
            sb.AppendLine("xychart-beta");
            sb.AppendLine("  title \"Efficiency Metrics [%]\"");
            sb.AppendLine("  x-axis [\"η_el LHV\", \"η_el HHV\", \"η_CHP LHV\", \"η_CHP HHV\"]");
            // Formatted with the invariant culture so the numbers keep '.' as decimal separator; a
            // comma decimal would break the comma-separated bar list.
            sb.AppendLine(FormattableString.Invariant($"  bar [{etaElLHV:F1}, {etaElHHV:F1}, {etaCHPLHV:F1}, {etaCHPHHV:F1}]"));
            sb.AppendLine("```");
            sb.AppendLine();

            sb.AppendLine("## Fuel Utilisation");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|---|---|");
            // The inlet row appears only when a stream was found, since the inlet flow is
            // otherwise 0.
            if (n_H2_inlet > 0) sb.AppendLine($"| H₂ inlet flow | {n_H2_inlet * 1000.0:F4} mmol/s |");
            sb.AppendLine($"| H₂ consumed | {n_H2_consumed * 1000.0:F4} mmol/s |");
            sb.AppendLine($"| **Fuel Utilisation Uf** | **{Uf:P1}** |");
            sb.AppendLine();
            // No note is written when Uf is 0 or between 0.7 and 0.9 inclusive.
            if (Uf < 0.7 && Uf > 0)
                sb.AppendLine("> Low Uf — consider anode exhaust recirculation loop to recover unused H₂.");
            else if (Uf > 0.9)
                sb.AppendLine("> High Uf — risk of fuel starvation at anode. Monitor local current distribution.");
            sb.AppendLine();

            sb.AppendLine("## Mass Balance");
            sb.AppendLine();
            sb.AppendLine("| Stream | Flow |");
            sb.AppendLine("|---|---|");
            // mol/s × kg/mol × 3600 s/h × 1000 g/kg. Example: 0.005182 × 0.002016 × 3.6e6 ≈ 37.6
            // g/h.
            sb.AppendLine($"| H₂ consumed | {n_H2_consumed * MW_H2 * 3.6e6:F3} g/h |");
            sb.AppendLine($"| O₂ consumed | {m_O2 * 1000.0:F3} g/h |");
            sb.AppendLine($"| **H₂O produced** | **{m_H2O * 1000.0:F3} g/h** |");
            sb.AppendLine();

            sb.AppendLine("## Power Density & Stack Performance");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value | Typical Range |");
            sb.AppendLine("|---|---|---|");
            sb.AppendLine($"| **Power Density** | **{powerDensity:F2} mW/cm²** | 300–1000 mW/cm² (PEM) |");
            sb.AppendLine($"| Peak Power (I-V curve) | {P_peak:F3} kW | |");
            // Operating power as a percentage of the curve's maximum, e.g. 0.5 / 0.8 kW gives 62.5
            // %; 0 when there is no peak.
            sb.AppendLine($"| Operating vs. Peak Power | {(P_peak > 0 ? P_el / P_peak * 100 : 0):F1} % | |");
            sb.AppendLine();

            if (outP != null && outP.ContainsKey("V"))
            {
                var vSeries = outP["V"].ValuesY;
                if (vSeries?.Count > 1 && outP.ContainsKey("P"))
                {
                    var pSeries = outP["P"].ValuesY;
                    if (pSeries?.Count > 1)
                    {
                        var V = vSeries;
                        var P = pSeries;
                        var x = outP["P"].ValuesX; // Current (A)
                        // Uses the shortest of the V, P and current series so that every index
                        // below is valid in all three; without current values n is 0 and no chart
                        // is drawn.
                        int n = Math.Min(V.Count, Math.Min(P.Count, x?.Count ?? 0));
                        if (n > 2)
                        {
                            sb.AppendLine("### I-V / I-P Polarisation Curve");
                            sb.AppendLine();
                            sb.AppendLine("```mermaid");
                            sb.AppendLine("xychart-beta");
                            sb.AppendLine("  title \"Voltage vs. Current (I-V Curve) [V]\"");
                            // Thins the series to about eight points. Example: n = 20 gives step 2
                            // and indices 0, 2, …, 18, so ten points are plotted.
                            int step = Math.Max(1, n / 8);
                            var xl = new List<string>();
                            var vl = new List<string>();
                            for (int i = 0; i < n; i += step)
                            {
                                double current = x != null ? x[i] : i;
                                xl.Add($"\"{current:F0}A\"");
                                // Invariant culture here for the same reason as the bar values;
                                // the x labels use F0, so they contain no decimal separator.
                                vl.Add(V[i].ToString("F2", System.Globalization.CultureInfo.InvariantCulture));
                            }
                            sb.AppendLine("  x-axis [" + string.Join(", ", xl) + "]");
                            sb.AppendLine("  line [" + string.Join(", ", vl) + "]");
                            sb.AppendLine("```");
                            sb.AppendLine();
                        }
                    }
                }
            }

            sb.AppendLine("## H₂ Fuel Quality — ISO 14687-2 / SAE J2719");
            sb.AppendLine();
            // The contaminant table appears only when an H₂ fraction was read; the overall
            // compliance line below is always written.
            if (xH2 > 0)
            {
                sb.AppendLine("| Contaminant | Inlet Value | ISO Limit | Status |");
                sb.AppendLine("|---|---|---|---|");
                sb.AppendLine($"| H₂ purity | {xH2:P4} | ≥ 99.99 % | {(xH2 >= ISO_H2_MIN_MOL_FRAC ? "✓ PASS" : "✗ FAIL")} |");
                sb.AppendLine($"| CO | {xCO_ppm:F3} µmol/mol | ≤ 0.2 ppm | {(xCO_ppm <= CO_MAX_UMOL_MOL ? "✓ PASS" : "✗ FAIL")} |");
                sb.AppendLine($"| H₂S | {xH2S_ppm:F4} µmol/mol | ≤ 0.004 ppm | {(xH2S_ppm <= H2S_MAX_UMOL_MOL ? "✓ PASS" : "✗ FAIL")} |");
                sb.AppendLine();
            }
            sb.AppendLine($"**Overall compliance: {isoComp}**");
            sb.AppendLine();

            if (RTE > 0)
            {
                sb.AppendLine("## Power-to-H₂-to-Power Round-Trip Efficiency");
                sb.AppendLine();
                sb.AppendLine("A Water Electrolyzer was detected in the flowsheet.");
                sb.AppendLine();
                sb.AppendLine("| Stage | Efficiency |");
                sb.AppendLine("|---|---|");
                // The electrolyzer's own efficiency value is not printed here; only η_FC and the
                // product RTE appear.
                sb.AppendLine($"| Electrolysis (η_elec) | see ACE_Elec analysis |");
                sb.AppendLine($"| Fuel Cell electrical (η_FC, LHV) | {etaElLHV:F1} % |");
                sb.AppendLine($"| **Round-Trip Efficiency (RTE)** | **{RTE:F1} %** |");
                sb.AppendLine();
                sb.AppendLine("> RTE = η_electrolyzer × η_FC. Typical PEM-to-PEM RTE: 35–50 %.");
                sb.AppendLine();
            }

            sb.AppendLine("## Heat Recovery");
            sb.AppendLine();
            sb.AppendLine($"Waste heat available: **{P_heat:F2} kW** at typical stack temperature 60–80°C.");
            sb.AppendLine();
            sb.AppendLine("| Recovery Option | Notes |");
            sb.AppendLine("|---|---|");
            sb.AppendLine("| Building heating (low-T) | Direct use — good match to stack T |");
            sb.AppendLine("| Hot water generation | Via plate HX; 45–65°C supply |");
            // Cooling estimate is waste heat times the stated COP, e.g. 2 kW heat gives 1.40 kW
            // cooling.
            sb.AppendLine($"| Absorption chiller (COP~0.7) | {P_heat * 0.7:F2} kW cooling |");
            sb.AppendLine("| Industrial drying (< 80°C) | Suitable for low-temperature drying |");
            sb.AppendLine();

            sb.AppendLine("## Recommendations");
            sb.AppendLine();
            // Unlike the flowsheet warning, this has no lower bound, so an efficiency of 0 also
            // produces the recommendation.
            if (etaElLHV < 40) sb.AppendLine($"- Electrical efficiency {etaElLHV:F1}% (LHV) is low — evaluate current density operating point; moving to lower current may improve voltage efficiency.");
            if (Uf < 0.7 && Uf > 0) sb.AppendLine($"- Fuel utilisation {Uf:P0}: implement anode H₂ recirculation to improve system efficiency.");
            // Zero power density (no power output) is excluded, so the recommendation appears only
            // for a positive value under 300.
            if (powerDensity > 0 && powerDensity < 300) sb.AppendLine($"- Power density {powerDensity:F0} mW/cm² is below typical range — consider increasing operating temperature or upgrading MEA.");
            if (xCO_ppm > CO_MAX_UMOL_MOL) sb.AppendLine("- CO contamination exceeds limit — add preferential oxidation (PROX) or Pd-membrane purification upstream.");
            // These two recommendations are written on every run, whatever the results.
            sb.AppendLine("- Recover waste heat with a plate heat exchanger to maximise CHP efficiency above 80%.");
            sb.AppendLine("- Monitor stack health via electrochemical impedance spectroscopy (EIS) for membrane degradation.");
            sb.AppendLine();
            sb.AppendLine("---");
            sb.AppendLine("*Generated by WELNOLIO Advanced Clean Energies Extension*");
            return sb.ToString();
        }
    }
}
