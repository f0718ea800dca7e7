/*
 * Computes corrosion rates, scaling saturation indices and chemical dosing from the material
 * stream that feeds a unit operation. It publishes the results as ExtraProperties, flowsheet
 * warnings and Markdown reports. The instance path is Calculate: it reads the inlet stream, turns
 * the liquid-phase composition into molalities and the vapour phase into CO₂/H₂S partial
 * pressures, then runs speciation, corrosion, scaling and dosing in that order, storing each
 * result in a property before writing them out. GetReport only renders those stored results, so
 * Calculate must run first. The static path, AnalyzePipeSegmentUO, needs no instance: for each
 * section of a solved Pipe it evaluates every recorded increment at local temperature and
 * pressure, rolls increments up into section maxima and averages, and writes CSA_-prefixed
 * properties and a report onto the pipe. Both paths share ExtractIonicComposition and
 * PartialPressure_bar, and each point analysed uses the inlet ion composition unchanged.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using WELNOLIO.CorrosionScaling.Models;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.Pipe;

namespace WELNOLIO.CorrosionScaling
{
    /// <summary>
    /// Corrosion & Scaling Unit Operation Extension
    /// Calculates corrosion rates (CO₂, H₂S, O₂) and scaling indices (LSI/RSI/SDI
    /// plus per-species SI for barite, gypsum, anhydrite, celestite, calcite, FeS)
    /// from an aqueous material stream and estimates inhibitor dosing.
    ///
    /// Output properties written to UO.ExtraProperties:
    ///   CR_CO2_mmyr, CR_H2S_mmyr, CR_O2_mmyr, CR_Total_mmyr
    ///   pH_Fluid, SSC_Risk, SSC_Severity, Dominant_Mech
    ///   LSI, RSI, SDI, SI_Gypsum, SI_Anhydrite, SI_Barite, SI_Celestite, SI_Siderite, SI_FeS
    ///   CaCO3_Risk, Sulfate_Risk, Precipitating
    ///   CorrInhib_Dose_ppm, CorrInhib_Eff_pct
    ///   Ionic_Strength, ChemCost_USD_day
    /// </summary>
    public class CorrosionScalingUOExtension
    {
        /// <summary>Reference to the WELNOLIO UO instance.</summary>
        public UnitOpBaseClass UnitOp;

        /// <summary>
        /// Used as the bracketed prefix of every message EmitWarnings sends to the flowsheet.
        /// </summary>
        public string ComponentName
            => "Corrosion & Scaling Monitor";

        public string ComponentDescription
            => "Calculates corrosion rates (CO₂, H₂S, O₂) and scaling indices (LSI, RSI, SDI, sulfate SI) " +
               "from an aqueous material stream. Does not modify the stream — operates as a diagnostic passthrough.";

        // ---- Design parameters (user-settable UO properties) ----

        /// <summary>Wall temperature [K] used for surface pH correction. 0 = use fluid temperature.</summary>
        public double WallTemperature_K { get; set; } = 0.0;

        /// <summary>Override pCO₂ [bar]. 0 = compute from stream composition.</summary>
        public double Override_pCO2_bar { get; set; } = 0.0;

        /// <summary>Override pH₂S [kPa]. 0 = compute from stream composition.</summary>
        public double Override_pH2S_kPa { get; set; } = 0.0;

        /// <summary>Dissolved O₂ concentration [ppb]. 0 = assume air-saturated.</summary>
        public double DissolvedO2_ppb { get; set; } = 0.0;

        /// <summary>Pipeline or vessel inner diameter [m].</summary>
        public double InnerDiameter_m { get; set; } = 0.1016; // 4 inch

        /// <summary>Internal surface roughness [m].</summary>
        public double Roughness_m { get; set; } = 4.6e-5;

        /// <summary>Steel grade for stress corrosion cracking assessment.</summary>
        public SteelGrade Material { get; set; } = SteelGrade.CarbonSteel;

        /// <summary>Fluid velocity [m/s] for turbulent mass-transfer calculation.</summary>
        public double FluidVelocity_ms { get; set; } = 1.0;

        /// <summary>Current operating hoop stress [MPa] for SSC assessment.</summary>
        public double WorkingStress_MPa { get; set; } = 200.0;

        /// <summary>Material Brinell hardness [HB] for SSC threshold.</summary>
        public double Hardness_HB { get; set; } = 200.0;

        /// <summary>Dosing pump flow rate for chemical cost estimation [m³/day].</summary>
        public double FluidFlowRate_m3day { get; set; } = 100.0;

        /// <summary>Target maximum corrosion rate [mm/yr] for inhibitor sizing.</summary>
        public double TargetCorrosionRate_mmyr { get; set; } = 0.1;

        /// <summary>Target maximum permissible LSI for scale management.</summary>
        public double TargetLSI { get; set; } = 0.5;

        /// <summary>Chemical unit price [USD/L] for cost estimation.</summary>
        public double ChemCostUSD_per_L { get; set; } = 3.5;

        // ---- Computed outputs (read-only) ----

        /// <summary>Full corrosion result from the last calculation.</summary>
        public CorrosionResult CorrosionResult { get; private set; }

        /// <summary>Full scaling result from the last calculation.</summary>
        public ScalingResult ScalingResult { get; private set; }

        /// <summary>Speciation result with ionic strength and all ion activities.</summary>
        public SpeciationResult SpeciationResult { get; private set; }

        /// <summary>Remaining useful life and integrity assessment.</summary>
        public RemainingLifeResult RemainingLifeResult { get; private set; }

        /// <summary>Inhibitor dosing recommendations.</summary>
        public InhibitorDosingResult InhibitorDosingResult { get; private set; }

        /// <summary>
        /// Runs the analysis for a pipe segment object: discretises along its sections,
        /// evaluates CR / LSI per increment using live thermophysical conditions,
        /// aggregates to section level and writes results back to the pipe UO's ExtraProperties.
        ///
        /// Call after flowsheet solve (e.g. from a solve event or a custom button handler).
        /// All warnings are dispatched via GetFlowsheet().ShowMessage.
        /// </summary>
        /// <param name="pipeuo">The WELNOLIO Pipe unit operation (must have been solved).</param>
        public static void AnalyzePipeSegmentUO(Pipe pipeuo)
        {
            // A pipe with no graphic object or no input connector is skipped silently: nothing is
            // written to ExtraProperties and no warning is shown.
            if (pipeuo?.GraphicObject?.InputConnectors == null ||
                pipeuo.GraphicObject.InputConnectors.Count == 0)
                return;

            // Only the first input connector is read. Whatever object is attached upstream must be
            // a MaterialStream; otherwise the method returns before writing anything.
            var connectorIC = pipeuo.GraphicObject.InputConnectors[0];
            if (connectorIC?.AttachedConnector?.AttachedFrom?.Owner == null) return;
            var rawStream = connectorIC.AttachedConnector.AttachedFrom.Owner as MaterialStream;
            if (rawStream == null) return;

            // Temperature is taken as the stream reports it. Pressure falls back to 101325 Pa when
            // non-positive, because streamP is later the denominator of every increment's pressure
            // ratio, and zero would give infinite or NaN partial pressures.
            double streamT    = rawStream.GetTemperature();
            double streamP    = rawStream.GetPressure();
            if (streamP <= 0) streamP = 101325;
            // The overall composition is only the fallback inside PartialPressure_bar, used when
            // the vapour-phase array comes back null.
            double[] overall  = rawStream.GetOverallComposition();
            // Enumeration order of this compound dictionary is what both helpers use to index the
            // composition arrays, so that order must match the arrays' order.
            var cmpds         = rawStream.Phases[0].Compounds;
            // Dissolved species from the liquid (phase 1): the gas's CO2 is not dissolved.
            var baseIonic     = ExtractIonicComposition(rawStream, cmpds, rawStream.GetPhaseComposition(1));

            // Carbonic / sulfurous partial pressures from inlet (bar)
            double inletPCO2  = PartialPressure_bar(rawStream, cmpds, overall, streamP, "CO2", "Carbon dioxide");
            // Held in bar, like pCO2, and multiplied by 100 at each use to give the kPa that the
            // corrosion model takes; 0.05 bar becomes 5 kPa.
            double inletPH2S  = PartialPressure_bar(rawStream, cmpds, overall, streamP, "H2S", "Hydrogen sulfide");

            // With no profile or no sections the method returns without writing, so CSA_
            // properties from an earlier analysis are left in place.
            var pipeSections = pipeuo.Profile?.Sections;
            if (pipeSections == null || pipeSections.Count == 0) return;

            // One entry per section, in the order the Sections dictionary enumerates; this order
            // decides tie-breaks in the worst-section searches and the row order of the report.
            var allSecResults = new List<PipeSectionAnalysis>();

            foreach (var kv in pipeSections)
            {
                // The dictionary key, not the position in the loop, becomes SectionIndex and so
                // names the per-section properties, such as CSA_Sec3_MaxCR_mmyr.
                int secIdx = kv.Key;
                var section = kv.Value;
                // Section diameter is in metres, as the host keeps it.
                double di_m   = section.DI;
                // Non-positive wall roughness falls back to 4.6e-5 m, the same value as the
                // instance Roughness_m default.
                double rough  = section.PipeWallRugosity > 0 ? section.PipeWallRugosity : 4.6e-5;

                // Receives one IncrementAnalysis per result record, so every section contributes
                // at least one increment to the aggregation.
                var increments = new List<IncrementAnalysis>();

                // A section whose results have not been filled in yet still gets one analysis at
                // inlet T and P. It uses velocity 1.0 m/s, wall temperature equal to fluid
                // temperature, and flow regime "unknown".
                var segResults = section.Results;
                if (segResults == null || segResults.Count == 0)
                {
                    // No incremental data yet — analyse once at inlet conditions
                    increments.Add(AnalyzeIncrement(
                        streamT, streamP, streamP,
                        inletPCO2, inletPH2S * 100, 1.0,
                        streamT, di_m, rough, baseIonic, "unknown"));
                }
                else
                {
                    // Each recorded result is analysed at its initial (upstream) temperature and
                    // pressure, not at its outlet conditions.
                    foreach (var pr in segResults)
                    {
                        // Missing values fall back to inlet conditions, and so does a temperature
                        // below 200 K, which is treated as not meaningful for an aqueous stream. A
                        // non-positive pressure falls back to the inlet pressure.
                        double T   = pr.Temperature_Initial ?? streamT;
                        double P   = pr.Pressure_Initial    ?? streamP;
                        if (T < 200) T = streamT;
                        if (P <= 0)  P = streamP;

                        // Partial pressures are scaled in proportion to local pressure, which
                        // keeps the inlet vapour mole fractions. For example, inlet 50 bar with
                        // pCO₂ 2 bar, at an increment of 40 bar: ratio 0.8, so pCO₂ 1.6 bar; inlet
                        // pH₂S 0.05 bar gives 5 kPa × 0.8 = 4 kPa.
                        double pRatio   = P / streamP;
                        double pCO2_bar = inletPCO2 * pRatio;
                        double pH2S_kPa = (inletPH2S * 100) * pRatio;

                        // Velocity: use liquid phase if available, else vapour
                        double vel = 0.0;
                        // Velocities of 0.01 m/s or less count as absent. Liquid velocity wins
                        // over vapour velocity, and when neither qualifies the increment uses 1.0
                        // m/s.
                        if (pr.LiqVel.HasValue && pr.LiqVel.Value > 0.01) vel = pr.LiqVel.Value;
                        else if (pr.VapVel.HasValue && pr.VapVel.Value > 0.01) vel = pr.VapVel.Value;
                        if (vel <= 0) vel = 1.0; // safe default

                        // Wall temperatures of 200 K or less are treated as unset and replaced by
                        // the fluid temperature.
                        double wallT = pr.Wall_Temperature > 200 ? pr.Wall_Temperature : T;

                        // A null flow regime becomes an empty string, so the section's
                        // worst-regime text is never null.
                        increments.Add(AnalyzeIncrement(
                            T, P, streamP, pCO2_bar, pH2S_kPa,
                            vel, wallT, di_m, rough, baseIonic,
                            pr.FlowRegime ?? ""));
                    }
                }

                // Aggregation happens after all of a section's increments are evaluated, because
                // the section maxima, averages and worst increment need the full list.
                allSecResults.Add(AggregateSectionResults(secIdx, section, di_m, rough, increments));
            }

            // Properties are written before warnings are shown, so the ExtraProperties are
            // complete even when no flowsheet is available for messages.
            WritePipeAnalysisResults(pipeuo, allSecResults);
            EmitPipeWarnings(pipeuo, allSecResults);
        }

        // ---- per-increment compute ----
        private sealed class IncrementAnalysis
        {
            /// <summary>
            /// Keeps each increment's model results together with the conditions that produced
            /// them, so the worst increment can be reported with its own T, P, velocity and regime.
            /// </summary>
            public CorrosionResult Corrosion;
            public ScalingResult   Scaling;
            public double T_K, P_Pa, Velocity_ms;
            public string FlowRegime;
        }

        /// <summary>
        /// Section summary. Each Max field is an independent maximum and may come from a different
        /// increment. The Worst* fields and DominantMechanism all come from the single increment
        /// with the highest total corrosion rate.
        /// </summary>
        private sealed class PipeSectionAnalysis
        {
            public int    SectionIndex;
            public double Length_m, InnerDiameter_m, Roughness_m;
            public int    IncrementCount;
            public double MaxCR_mmyr, AvgCR_mmyr;
            public double MaxCR_CO2,  MaxCR_H2S,  MaxCR_O2;
            public double MaxLSI,     AvgLSI;
            public double MaxSI_Barite, MaxSI_Gypsum, MaxSI_Siderite;
            public double WorstT_K, WorstP_Pa, WorstVelocity_ms;
            /// <summary>
            /// Starts empty rather than null, so the report cells and the CSA_ string properties
            /// are never null.
            /// </summary>
            public string DominantMechanism = "", WorstFlowRegime = "";
            public bool   HasSSCRisk;
            /// <summary>
            /// Initialised so that callers can loop over Warnings even if aggregation returns
            /// early.
            /// </summary>
            public List<string> Warnings = new List<string>();
            public CorrosionResult WorstCorrosion;
            public ScalingResult   WorstScaling;
        }

        /// <summary>
        /// Evaluates one point of the pipe. The ion molalities are the same inlet set at every
        /// increment; only T, P, pCO₂, pH₂S, velocity and wall temperature change. Ions missing
        /// from the dictionary default to 0.0.
        /// </summary>
        private static IncrementAnalysis AnalyzeIncrement(
            double T_K, double P_Pa, double P_inlet,
            double pCO2_bar, double pH2S_kPa, double velocity_ms, double wallT_K,
            double di_m, double rough_m,
            Dictionary<string, double> ionic, string flowRegime)
        {
            var spec = ElectrolyteSpeciation.Compute(T_K, P_Pa,
                ionic.GetValueOrDefault("CT_carbonate", 0.0),
                ionic.GetValueOrDefault("CT_sulfide",   0.0),
                ionic.GetValueOrDefault("SO42-", 0.0),
                ionic.GetValueOrDefault("Ca2+",  0.0),
                ionic.GetValueOrDefault("Mg2+",  0.0),
                ionic.GetValueOrDefault("Ba2+",  0.0),
                ionic.GetValueOrDefault("Sr2+",  0.0),
                ionic.GetValueOrDefault("Na+",   0.0),
                ionic.GetValueOrDefault("K+",    0.0),
                ionic.GetValueOrDefault("Cl-",   0.0),
                ionic.GetValueOrDefault("Fe2+",  0.0),
                pCO2_bar);

            // Diameter is floored at 0.005 m, so a zero or missing section DI still gives the
            // model a finite bore. Material is fixed to carbon steel, and working stress and
            // hardness are not set, because this static method has no access to the instance
            // design properties.
            var equip = new EquipmentParameters
            {
                InnerDiameter_m  = Math.Max(di_m, 0.005),
                Roughness_m      = rough_m,
                Material         = SteelGrade.CarbonSteel,
                WallTemperature_K = wallT_K > 0 ? wallT_K : 0.0
            };

            // Dissolved O₂ is passed as 0.0, since the pipe path has no per-pipe oxygen input.
            var cr  = CorrosionModels.Calculate(spec, velocity_ms, pCO2_bar, pH2S_kPa, 0.0, equip);
            // Scaling indices depend only on the speciation, so velocity and geometry do not
            // affect them.
            var scl = ScalingModels.Calculate(spec);

            return new IncrementAnalysis
            {
                Corrosion   = cr,
                Scaling     = scl,
                T_K         = T_K,
                P_Pa        = P_Pa,
                Velocity_ms = velocity_ms,
                FlowRegime  = flowRegime
            };
        }

        /// <summary>
        /// Reduces a section's increments to one summary: geometry from the section, maxima and
        /// averages per metric, the worst increment's details, and the merged warnings.
        /// </summary>
        private static PipeSectionAnalysis AggregateSectionResults(
            int secIdx, PipeSection section,
            double di_m, double rough_m,
            List<IncrementAnalysis> incs)
        {
            var res = new PipeSectionAnalysis
            {
                SectionIndex   = secIdx,
                Length_m       = section.Comprimento,
                InnerDiameter_m = di_m,
                Roughness_m    = rough_m,
                IncrementCount = incs.Count
            };

            // This guard returns geometry with all rates and indices at zero and the Worst*
            // results null. The only caller always passes at least one increment.
            if (incs.Count == 0) return res;

            // Each maximum and average is taken independently, so MaxCR_CO2 and MaxCR_H2S can come
            // from different increments and need not add up to MaxCR_mmyr.
            res.MaxCR_mmyr = incs.Max(r => r.Corrosion.CR_Total_mmyr);
            res.AvgCR_mmyr = incs.Average(r => r.Corrosion.CR_Total_mmyr);
            res.MaxCR_CO2  = incs.Max(r => r.Corrosion.CR_CO2_mmyr);
            res.MaxCR_H2S  = incs.Max(r => r.Corrosion.CR_H2S_mmyr);
            res.MaxCR_O2   = incs.Max(r => r.Corrosion.CR_O2_mmyr);
            // One increment with SSC risk is enough to flag the whole section.
            res.HasSSCRisk = incs.Any(r => r.Corrosion.SSC_Risk);

            res.MaxLSI = incs.Max(r => r.Scaling.LSI);
            res.AvgLSI = incs.Average(r => r.Scaling.LSI);

            res.MaxSI_Barite   = incs.Max(r => r.Scaling.SI_Barite);
            res.MaxSI_Gypsum   = incs.Max(r => r.Scaling.SI_Gypsum);
            res.MaxSI_Siderite = incs.Max(r => r.Scaling.SI_Siderite);

            // Worst increment = highest total corrosion rate
            var worst = incs.OrderByDescending(r => r.Corrosion.CR_Total_mmyr).First();
            res.WorstCorrosion    = worst.Corrosion;
            res.WorstScaling      = worst.Scaling;
            res.WorstT_K          = worst.T_K;
            res.WorstP_Pa         = worst.P_Pa;
            res.WorstVelocity_ms  = worst.Velocity_ms;
            res.DominantMechanism = worst.Corrosion.DominantMechanism ?? "";
            res.WorstFlowRegime   = worst.FlowRegime ?? "";

            // Corrosion and scaling warnings from all increments are merged, and exact duplicates
            // are dropped. A condition repeated along the section is therefore reported once.
            res.Warnings = incs
                .SelectMany(r => (r.Corrosion.Warnings ?? Enumerable.Empty<string>())
                               .Concat(r.Scaling.Warnings ?? Enumerable.Empty<string>()))
                .Distinct().ToList();

            return res;
        }

        /// <summary>
        /// Writes pipe-level totals, critical-section details and per-section properties, all
        /// prefixed CSA_, then the Markdown report.
        /// </summary>
        private static void WritePipeAnalysisResults(
            Pipe pipeuo, List<PipeSectionAnalysis> sections)
        {
            IDictionary<string, object> ep = pipeuo.ExtraProperties;

            // The count is always written. When it is zero the method stops, so other CSA_ keys
            // keep their earlier values.
            ep["CSA_SectionCount"] = sections.Count;
            if (sections.Count == 0) return;

            // The overall average is the plain mean of section averages, with no weighting by
            // length or increment count. For example, averages of 0.2 mm/yr over 10 increments and
            // 0.4 mm/yr over 1 increment give 0.3.
            double maxCR  = sections.Max(s => s.MaxCR_mmyr);
            double avgCR  = sections.Average(s => s.AvgCR_mmyr);
            double maxLSI = sections.Max(s => s.MaxLSI);
            double maxBa  = sections.Max(s => s.MaxSI_Barite);
            double maxGy  = sections.Max(s => s.MaxSI_Gypsum);
            bool   anySSC = sections.Any(s => s.HasSSCRisk);

            ep["CSA_MaxCR_mmyr"]    = maxCR;
            ep["CSA_AvgCR_mmyr"]    = avgCR;
            ep["CSA_MaxLSI"]        = maxLSI;
            ep["CSA_MaxSI_Barite"]  = maxBa;
            ep["CSA_MaxSI_Gypsum"]  = maxGy;
            // Booleans are stored as 1.0 or 0.0 so that the property stays numeric.
            ep["CSA_HasSSCRisk"]    = anySSC ? 1.0 : 0.0;

            // Most critical section
            var critical = sections.OrderByDescending(s => s.MaxCR_mmyr).First();
            ep["CSA_CriticalSection"]  = critical.SectionIndex;
            ep["CSA_CriticalCR_mmyr"]  = critical.MaxCR_mmyr;
            ep["CSA_CriticalMech"]     = critical.DominantMechanism;
            // Stored in °C and MPa, converted from the worst increment's K and Pa; 333.15 K and
            // 5,000,000 Pa become 60.0 °C and 5.0 MPa.
            ep["CSA_CriticalT_C"]      = critical.WorstT_K - 273.15;
            ep["CSA_CriticalP_MPa"]    = critical.WorstP_Pa / 1e6;

            // Per-section properties
            foreach (var s in sections)
            {
                // Prefix built from the section key, for example "CSA_Sec2", so keys depend on the
                // Sections dictionary keys rather than list positions.
                string p = $"CSA_Sec{s.SectionIndex}";
                ep[$"{p}_MaxCR_mmyr"]   = s.MaxCR_mmyr;
                ep[$"{p}_AvgCR_mmyr"]   = s.AvgCR_mmyr;
                ep[$"{p}_MaxCR_CO2"]    = s.MaxCR_CO2;
                ep[$"{p}_MaxCR_H2S"]    = s.MaxCR_H2S;
                ep[$"{p}_MaxCR_O2"]     = s.MaxCR_O2;
                ep[$"{p}_MaxLSI"]       = s.MaxLSI;
                ep[$"{p}_MaxSI_Barite"] = s.MaxSI_Barite;
                ep[$"{p}_MaxSI_Gypsum"] = s.MaxSI_Gypsum;
                ep[$"{p}_MaxSI_Siderite"]= s.MaxSI_Siderite;
                ep[$"{p}_SSCRisk"]      = s.HasSSCRisk ? 1.0 : 0.0;
                ep[$"{p}_WorstT_C"]     = s.WorstT_K - 273.15;
                ep[$"{p}_WorstP_MPa"]   = s.WorstP_Pa / 1e6;
                ep[$"{p}_WorstVel_ms"]  = s.WorstVelocity_ms;
                ep[$"{p}_Length_m"]     = s.Length_m;
                // Diameter is stored in millimetres; 0.1016 m becomes 101.6.
                ep[$"{p}_DI_mm"]        = s.InnerDiameter_m * 1000.0;
                ep[$"{p}_DominantMech"] = s.DominantMechanism;
                ep[$"{p}_FlowRegime"]   = s.WorstFlowRegime;
                // A section without a worst corrosion result reports pH 0.0.
                ep[$"{p}_pH_worst"]     = s.WorstCorrosion?.pH ?? 0.0;
                ep[$"{p}_Increments"]   = s.IncrementCount;
            }

            // Mark-down report as a single string property
            ep["CSA_MarkdownReport"] = BuildPipeReport(pipeuo, sections);
        }

        /// <summary>
        /// Sends messages to the flowsheet: every section warning, one critical line when the worst
        /// section exceeds 0.5 mm/yr, and one SSC line when any section carries risk.
        /// </summary>
        private static void EmitPipeWarnings(
            Pipe pipeuo, List<PipeSectionAnalysis> sections)
        {
            // Without a flowsheet no messages are shown; the properties written earlier are
            // unaffected.
            var fs = pipeuo.GetFlowsheet();
            if (fs == null) return;

            // The graphic tag labels the messages and falls back to the unit operation name when
            // there is no graphic object.
            string tag = pipeuo.GraphicObject?.Tag ?? pipeuo.Name;

            // Warnings are emitted per section, each prefixed with the tag and section key, so the
            // same text from two sections appears twice.
            foreach (var s in sections)
            foreach (string w in s.Warnings)
                fs.ShowMessage($"[Pipe Analysis — {tag} — Sec.{s.SectionIndex}] {w}",
                    IFlowsheet.MessageType.Warning);

            if (sections.Any())
            {
                var critical = sections.OrderByDescending(s => s.MaxCR_mmyr).First();
                // Uses the same 0.5 mm/yr threshold as the red marker in the reports. A section at
                // exactly 0.5 does not trigger this message.
                if (critical.MaxCR_mmyr > 0.5)
                    fs.ShowMessage(
                        $"[Pipe Analysis — {tag}] ⚠ CRITICAL: " +
                        $"Section {critical.SectionIndex} CR = {critical.MaxCR_mmyr:F3} mm/yr " +
                        $"({critical.DominantMechanism}) at {critical.WorstT_K - 273.15:F1} °C, " +
                        $"{critical.WorstP_Pa / 1e6:F2} MPa.",
                        IFlowsheet.MessageType.Warning);

                // Reported once for the whole pipe, however many sections carry the flag.
                if (sections.Any(s => s.HasSSCRisk))
                    fs.ShowMessage(
                        $"[Pipe Analysis — {tag}] 🔴 SSC RISK detected in one or more sections. " +
                        $"Verify NACE MR0175 material compliance.",
                        IFlowsheet.MessageType.Warning);
            }
        }

        /// <summary>
        /// Renders the pipe analysis as Markdown: a header line, two Mermaid bar charts when there
        /// are several sections, three per-section tables, and the merged warnings.
        /// </summary>
        private static string BuildPipeReport(Pipe pipeuo, List<PipeSectionAnalysis> sections)
        {
            string tag = pipeuo.GraphicObject?.Tag ?? pipeuo.Name;
            var ci     = CultureInfo.InvariantCulture;

            // Max throws on an empty sequence, so an empty list gives 0.0 here.
            double globalMax = sections.Count > 0
                               ? sections.Max(s => s.MaxCR_mmyr) : 0.0;
            bool   anySSC    = sections.Any(s => s.HasSSCRisk);

            // Traffic-light thresholds: corrosion rate above 0.5 is red and above 0.1 orange. LSI
            // above 1.5 is red, above 0.5 orange and below −0.5 blue. SI above 0.5 is red and
            // above 0 orange. For example, a rate of 0.3 is orange and an LSI of −0.8 is blue.
            string CrSt(double rate)    => rate > 0.5 ? "🔴" : rate > 0.1 ? "🟠" : "🟢";
            string LsiSt(double lsi)    => lsi > 1.5 ? "🔴" : lsi > 0.5 ? "🟠" : lsi < -0.5 ? "🔵" : "🟢";
            string SiSt(double si)      => si > 0.5 ? "🔴" : si > 0 ? "🟠" : "🟢";

            var sb = new StringBuilder();
            sb.AppendLine($"# 🛡 Pipe Segment Corrosion & Scaling — {tag}");
            sb.AppendLine();
            sb.Append($"**Sections:** {sections.Count}  |  ");
            sb.Append($"**Increments:** {sections.Sum(s => s.IncrementCount)}  |  ");
            sb.Append($"**Overall max CR:** {CrSt(globalMax)} {globalMax:F3} mm/yr");
            if (anySSC) sb.Append("  |  ⚠ **SSC RISK**");
            sb.AppendLine();
            sb.AppendLine();

            // ---- Mermaid: CR profile across sections ----
            if (sections.Count > 1)
            {
                // Chart values use the invariant culture so the decimal separator is always a dot;
                // a comma decimal would be read as the list separator inside the Mermaid array.
                var secLabels = string.Join(", ", sections.Select(s => $"\"S{s.SectionIndex}\""));
                var crVals    = string.Join(", ", sections.Select(s => s.MaxCR_mmyr.ToString("F3", ci)));
                // The y-axis gets 30% headroom above the highest rate, with a 0.01 floor so the
                // axis never collapses when every rate is zero; a maximum of 0.5 gives 0.65.
                double yMax   = Math.Max(globalMax * 1.3, 0.01);

                sb.AppendLine("## Corrosion Rate Profile");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("    title \"Max Corrosion Rate per Section [mm/yr]\"");
                sb.AppendLine("    x-axis [" + secLabels + "]");
                sb.AppendLine("    y-axis \"CR [mm/yr]\" 0 --> " + yMax.ToString("F3", ci));
                sb.AppendLine("    bar ["  + crVals + "]");
                sb.AppendLine("```");
                sb.AppendLine();

                // LSI profile
                double lsiMin = Math.Min(sections.Min(s => s.MaxLSI) - 0.5, -0.5);
                double lsiMax = Math.Max(sections.Max(s => s.MaxLSI) + 0.5,  0.5);
                var lsiVals   = string.Join(", ", sections.Select(s => s.MaxLSI.ToString("F2", ci)));

                sb.AppendLine("## Scaling Index (LSI) Profile");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("    title \"Max LSI per Section\"");
                sb.AppendLine("    x-axis [" + secLabels + "]");
                sb.AppendLine("    y-axis \"LSI\" " + lsiMin.ToString("F2", ci) + " --> " + lsiMax.ToString("F2", ci));
                sb.AppendLine("    bar ["  + lsiVals + "]");
                sb.AppendLine("```");
                sb.AppendLine();
            }

            // ---- Section summary table ----
            sb.AppendLine("## Section-by-Section Summary");
            sb.AppendLine();
            // The header row and the separator row must keep the same column count as the rows
            // written below, or the Markdown table will not render.
            sb.AppendLine("| Sec. | Length [m] | Dᴵ [mm] | Incr. | Max CR [mm/yr] | Avg CR [mm/yr] | Max LSI | SI Barite | SI Gypsum | Worst T [°C] | Worst P [MPa] | Mechanism | Flow Regime | SSC |");
            sb.AppendLine("|------|-----------|--------|------|--------------|--------------|---------|---------|---------|-----------|------------|-----------|-------------|-----|");
            foreach (var s in sections)
                sb.AppendLine($"| {s.SectionIndex} | {s.Length_m:F1} | {s.InnerDiameter_m*1000:F1} | {s.IncrementCount} | {CrSt(s.MaxCR_mmyr)} **{s.MaxCR_mmyr:F3}** | {s.AvgCR_mmyr:F3} | {LsiSt(s.MaxLSI)} {s.MaxLSI:+0.00;-0.00} | {SiSt(s.MaxSI_Barite)} {s.MaxSI_Barite:+0.000;-0.000} | {SiSt(s.MaxSI_Gypsum)} {s.MaxSI_Gypsum:+0.000;-0.000} | {s.WorstT_K-273.15:F1} | {s.WorstP_Pa/1e6:F2} | {s.DominantMechanism} | {s.WorstFlowRegime} | {(s.HasSSCRisk ? "⚠ YES" : "No")} |");
            sb.AppendLine();

            // ---- CO2 vs H2S CR per section ----
            sb.AppendLine("## Corrosion Rate Breakdown by Mechanism (max per section)");
            sb.AppendLine();
            sb.AppendLine("| Sec. | CR CO₂ [mm/yr] | CR H₂S [mm/yr] | CR O₂ [mm/yr] | Total [mm/yr] | pH | v [m/s] |");
            sb.AppendLine("|------|--------------|--------------|-------------|-------------|-----|--------|");
            foreach (var s in sections)
                sb.AppendLine($"| {s.SectionIndex} | {s.MaxCR_CO2:F3} | {s.MaxCR_H2S:F3} | {s.MaxCR_O2:F4} | {CrSt(s.MaxCR_mmyr)} **{s.MaxCR_mmyr:F3}** | {s.WorstCorrosion?.pH:F2} | {s.WorstVelocity_ms:F2} |");
            sb.AppendLine();

            // ---- Scaling indices ----
            sb.AppendLine("## Scaling Indices (max per section)");
            sb.AppendLine();
            sb.AppendLine("| Sec. | LSI (max) | LSI (avg) | RSI | SI Barite | SI Gypsum | SI Siderite | CaCO₃ Risk | Precipitating |");
            sb.AppendLine("|------|----------|----------|-----|---------|---------|-----------|-----------|--------------|");
            foreach (var s in sections)
            {
                // Precipitating species are taken from the worst-corrosion increment only; an em
                // dash is shown when that list is null or empty.
                var ppt = s.WorstScaling?.PrecipitatingSpecies?.Count > 0
                          ? string.Join(", ", s.WorstScaling.PrecipitatingSpecies) : "—";
                sb.AppendLine($"| {s.SectionIndex} | {LsiSt(s.MaxLSI)} **{s.MaxLSI:+0.00;-0.00}** | {s.AvgLSI:+0.00;-0.00} | {s.WorstScaling?.RSI:F2} | {SiSt(s.MaxSI_Barite)} {s.MaxSI_Barite:+0.000;-0.000} | {SiSt(s.MaxSI_Gypsum)} {s.MaxSI_Gypsum:+0.000;-0.000} | {SiSt(s.MaxSI_Siderite)} {s.MaxSI_Siderite:+0.000;-0.000} | {s.WorstScaling?.CaCO3Risk} | {ppt} |");
            }
            sb.AppendLine();

            // ---- All warnings ----
            var allWarnings = sections
                .SelectMany(s => s.Warnings.Select(w => $"Sec.{s.SectionIndex}: {w}"))
                .Distinct().ToList();
            if (allWarnings.Count > 0)
            {
                sb.AppendLine("## Warnings & Recommendations");
                sb.AppendLine();
                foreach (string w in allWarnings) sb.AppendLine("> ⚠ " + w);
            }
            else
                sb.AppendLine("> ✅ No critical warnings in any section.");

            return sb.ToString();
        }

        // ---- Calculate ----

        public void Calculate(object args = null)
        {
            // This path reads the first input connector's upstream object and casts it directly,
            // without the null and type checks that AnalyzePipeSegmentUO makes; a missing or
            // non-stream connection surfaces as an exception.
            var matObj = UnitOp.GraphicObject.InputConnectors[0].AttachedConnector.AttachedFrom.Owner;
            var stream = (MaterialStream)matObj;

            // Pressure is used as reported, with no fallback for non-positive values.
            double T = stream.GetTemperature();
            double P = stream.GetPressure();

            // Compound mole fractions
            double[] comp = stream.GetOverallComposition();
            // Compound enumeration order must match the composition arrays that the helpers index.
            var compounds = stream.Phases[0].Compounds;

            // Base ionic profile from the liquid (phase 1), mol/kg water: the gas's CO2 is not dissolved
            var ionic = ExtractIonicComposition(stream, compounds, stream.GetPhaseComposition(1));

            // CO2/H2S partial pressures
            double pCO2 = Override_pCO2_bar > 0
                ? Override_pCO2_bar
                : PartialPressure_bar(stream, compounds, comp, P, "CO2", "Carbon dioxide");

            // An override is taken directly in kPa. The computed value comes back in bar and is
            // multiplied by 100: a vapour mole fraction of 0.001 at 50 bar gives 0.05 bar, which
            // is 5 kPa.
            double pH2S_kPa = Override_pH2S_kPa > 0
                ? Override_pH2S_kPa
                : PartialPressure_bar(stream, compounds, comp, P, "H2S", "Hydrogen sulfide") * 100.0; // bar→kPa

            // Electrolyte speciation
            SpeciationResult = ElectrolyteSpeciation.Compute(
                T, P,
                ionic.GetValueOrDefault("CT_carbonate", 0.0),
                ionic.GetValueOrDefault("CT_sulfide", 0.0),
                ionic.GetValueOrDefault("SO42-", 0.0),
                ionic.GetValueOrDefault("Ca2+", 0.0),
                ionic.GetValueOrDefault("Mg2+", 0.0),
                ionic.GetValueOrDefault("Ba2+", 0.0),
                ionic.GetValueOrDefault("Sr2+", 0.0),
                ionic.GetValueOrDefault("Na+", 0.0),
                ionic.GetValueOrDefault("K+", 0.0),
                ionic.GetValueOrDefault("Cl-", 0.0),
                ionic.GetValueOrDefault("Fe2+", 0.0),
                pCO2);

            // Corrosion
            var equip = new EquipmentParameters
            {
                InnerDiameter_m   = InnerDiameter_m,
                Roughness_m       = Roughness_m,
                Material          = Material,
                WallTemperature_K = WallTemperature_K,
                WorkingStress_MPa = WorkingStress_MPa,
                Hardness_HB       = Hardness_HB
            };

            // Corrosion needs the speciation computed just before it, and dosing needs corrosion,
            // scaling and speciation. This order must hold, and so must writing outputs last,
            // because WriteResultsToUO reads all four results.
            CorrosionResult = CorrosionModels.Calculate(
                SpeciationResult, FluidVelocity_ms, pCO2, pH2S_kPa, DissolvedO2_ppb, equip);

            // Scaling
            ScalingResult = ScalingModels.Calculate(SpeciationResult);

            // Inhibitor dosing
            InhibitorDosingResult = InhibitorDosing.Calculate(
                CorrosionResult, ScalingResult, SpeciationResult,
                FluidFlowRate_m3day, TargetCorrosionRate_mmyr, TargetLSI, ChemCostUSD_per_L);

            // Write outputs
            WriteResultsToUO();

            // Warnings
            EmitWarnings();
        }

        // ---- Helper: ionic extraction ----

        private static Dictionary<string, double> ExtractIonicComposition(
            IMaterialStream stream,
            Dictionary<string, ICompound> compounds,
            double[] overallComposition)
        {
            // Keys are compared case-insensitively, so lookups such as "ca2+" still find the Ca2+
            // total.
            var result = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
            // Each fraction is multiplied by the stream's total molar flow to give a per-compound
            // molar flow in mol/s.
            double totalMolarFlow = stream.GetMolarFlow();
            double waterMolarFlow = 0.0;
            // Molar mass of water, used to convert the water molar flow into kilograms of solvent.
            double mw_water = 0.01802; // kg/mol

            // Simple name-to-ion map for common stream compounds
            var ionMap = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                { "Calcium",          "Ca2+" },
                { "Calcium Ion",      "Ca2+" },
                { "Magnesium",        "Mg2+" },
                { "Magnesium Ion",    "Mg2+" },
                { "Barium",           "Ba2+" },
                { "Barium Ion",       "Ba2+" },
                { "Strontium",        "Sr2+" },
                { "Strontium Ion",    "Sr2+" },
                { "Sodium",           "Na+"  },
                { "Sodium Ion",       "Na+"  },
                { "Potassium",        "K+"   },
                { "Potassium Ion",    "K+"   },
                { "Ferrous Ion",      "Fe2+" },
                { "Iron(II)",         "Fe2+" },
                { "Chloride",         "Cl-"  },
                { "Chloride Ion",     "Cl-"  },
                { "Sulfate",          "SO42-"},
                { "Sulfate Ion",      "SO42-"},
                { "Bicarbonate",      "HCO3-"},
                { "Bicarbonate Ion",  "HCO3-"},
                { "Carbonate",        "CO32-"},
                { "Carbonate Ion",    "CO32-"},
                { "Bisulfide",        "HS-"  },
                { "Bisulfide Ion",    "HS-"  },
                { "Carbonic Acid",    "CO2aq"},
                { "CO2",              "CO2aq"},
                { "H2S",              "H2Saq"},
                { "Carbon dioxide",   "CO2aq"},
                { "Hydrogen sulfide", "H2Saq"},
                { "Water",            "__water__" }
            };

            // The index advances together with the compound enumeration, pairing each compound
            // with its entry in the composition array.
            int i = 0;
            foreach (var kv in compounds)
            {
                double fraction  = overallComposition[i];
                double moleQty   = totalMolarFlow * fraction; // mol/s
                string name      = kv.Value.Name;
                string ionKey;

                // Names are matched whole and case-insensitively; compounds not in the map are
                // ignored. This differs from the substring matching in PartialPressure_bar.
                if (ionMap.TryGetValue(name, out ionKey))
                {
                    if (ionKey == "__water__") waterMolarFlow = moleQty;
                    else
                    {
                        // Amounts are added, so several names for the same ion, such as "Calcium"
                        // and "Calcium Ion", sum into one Ca2+ entry.
                        result[ionKey] = result.GetValueOrDefault(ionKey, 0.0) + moleQty;
                    }
                }
                i++;
            }

            // Convert mol/s → mol/kg water
            double waterKg = waterMolarFlow * mw_water;
            // Each amount is divided by the water mass flow: 10 mol/s of water is 0.1802 kg/s, so
            // 0.018 mol/s of Ca2+ becomes about 0.0999 mol/kg. When no compound maps to water the
            // values stay in mol/s.
            if (waterKg > 0)
            {
                // The keys are copied first, so the loop does not enumerate the same dictionary it
                // is writing to.
                var keys = new List<string>(result.Keys);
                foreach (var k in keys)
                    result[k] = result[k] / waterKg;
            }

            // Carbon dioxide / carbonic acid species
            double ct_carb 
              = result.GetValueOrDefault("CO2aq", 0.0)
              + result.GetValueOrDefault("HCO3-", 0.0)
              + result.GetValueOrDefault("CO32-", 0.0);

            // Sulfide species
            double ct_sulf
                = result.GetValueOrDefault("H2Saq", 0.0)
                + result.GetValueOrDefault("HS-",   0.0);

            // Totals are stored beside the individual species under keys that no compound maps to.
            // Speciation receives only the totals for carbonate and sulfide, not the separate
            // species.
            result["CT_carbonate"] = ct_carb;
            result["CT_sulfide"] = ct_sulf;

            return result;
        }

        /// <summary>
        /// Dalton's law: sums the vapour mole fractions of every compound whose name matches and
        /// multiplies by pressure in bar. A summed fraction of 0.04 at 5,000,000 Pa (50 bar) gives
        /// 2 bar.
        /// </summary>
        private static double PartialPressure_bar(
            MaterialStream stream,
            Dictionary<string, ICompound> compounds,
            double[] composition,
            double P_Pa,
            params string[] names)
        {
            double P_bar = P_Pa / 1e5;
            double y     = 0.0;

            // Try to get vapour phase composition if available
            double vFrac = stream.GetPhaseMolarFraction("Vapor");
            // With no vapour phase the partial pressure is 0.0, so an all-liquid stream
            // contributes no CO₂ or H₂S partial pressure unless Calculate's overrides are set.
            if (vFrac <= 0.0) return 0.0;

            // A null vapour composition falls back to the composition array passed in, indexed the
            // same way.
            double[] vapComp = stream.GetPhaseComposition(2); // vapour phase
            int idx = 0;
            foreach (var kv in compounds)
            {
                var comp = kv.Value;
                // Matching is by case-insensitive substring, so every compound whose name contains
                // one of the names given ("CO2" or "Carbon dioxide", likewise H2S) adds to the sum.
                if (names.Any(n =>
                    comp.Name.IndexOf(n, StringComparison.OrdinalIgnoreCase) >= 0))
                {
                    // A compound counts once even if its name matches more than one of the names
                    // given, because Any stops at the first match.
                    y += vapComp != null ? vapComp[idx] : composition[idx];
                }
                idx++;
            }

            return y * P_bar;
        }

        // ---- Output ----

        private void WriteResultsToUO()
        {
            // Nothing is written unless both the corrosion and scaling results exist.
            if (CorrosionResult == null || ScalingResult == null) return;

            IDictionary<string, object> ep = UnitOp.ExtraProperties;

            ep["CR_CO2_mmyr"]    = CorrosionResult.CR_CO2_mmyr;
            ep["CR_H2S_mmyr"]    = CorrosionResult.CR_H2S_mmyr;
            ep["CR_O2_mmyr"]     = CorrosionResult.CR_O2_mmyr;
            ep["CR_Total_mmyr"]  = CorrosionResult.CR_Total_mmyr;
            ep["pH_Fluid"]       = CorrosionResult.pH;
            ep["SSC_Risk"]       = CorrosionResult.SSC_Risk ? 1.0 : 0.0;
            ep["SSC_Severity"]   = CorrosionResult.SSC_SeverityIndex;
            ep["Dominant_Mech"]  = CorrosionResult.DominantMechanism;
            // Enum values are stored as their names; numeric results stay as doubles.
            ep["Risk_Level"]     = CorrosionResult.RiskLevel.ToString();

            ep["LSI"]            = ScalingResult.LSI;
            ep["RSI"]            = ScalingResult.RSI;
            ep["SDI"]            = ScalingResult.SDI;
            ep["SI_Gypsum"]      = ScalingResult.SI_Gypsum;
            ep["SI_Anhydrite"]   = ScalingResult.SI_Anhydrite;
            ep["SI_Barite"]      = ScalingResult.SI_Barite;
            ep["SI_Celestite"]   = ScalingResult.SI_Celestite;
            ep["SI_Siderite"]    = ScalingResult.SI_Siderite;
            ep["SI_FeS"]         = ScalingResult.SI_MackinawiteFeS;
            ep["CaCO3_Risk"]     = ScalingResult.CaCO3Risk.ToString();
            ep["Sulfate_Risk"]   = ScalingResult.SulfateRisk.ToString();
            // Species are joined with "; "; an empty list gives an empty string.
            ep["Precipitating"]  = string.Join("; ", ScalingResult.PrecipitatingSpecies);

            // The dosing result comes from the same Calculate call, which fills it just before
            // this method runs.
            ep["ChemCost_USD_day"] = InhibitorDosingResult.TotalChemicalCost_USDperDay;

            // Only the first recommended corrosion inhibitor is published. When the list is empty,
            // the two dose keys are not written and keep any earlier values.
            var topInhibitor = InhibitorDosingResult.CorrosionInhibitors.FirstOrDefault();
            if (topInhibitor != null)
            {
                ep["CorrInhib_Dose_ppm"]  = topInhibitor.RecommendedDose_ppm;
                ep["CorrInhib_Eff_pct"]   = topInhibitor.ExpectedEfficiency_pct;
            }

            // Ionic strength defaults to 0.0 when there is no speciation result.
            ep["Ionic_Strength"] = SpeciationResult?.IonicStrength ?? 0.0;
        }

        private void EmitWarnings()
        {
            // Corrosion warnings come first, then scaling warnings. Unlike the pipe path,
            // duplicates are not removed.
            var warnings = new List<string>();

            if (CorrosionResult?.Warnings != null) warnings.AddRange(CorrosionResult.Warnings);
            if (ScalingResult?.Warnings   != null) warnings.AddRange(ScalingResult.Warnings);

            // A null graphic tag becomes an empty string in the concatenation, so the prefix still
            // has its brackets.
            foreach (string w in warnings)
                UnitOp.GetFlowsheet().ShowMessage(
                    "[" + ComponentName + " — " + UnitOp.GraphicObject?.Tag + "] " + w,
                    IFlowsheet.MessageType.Warning);
        }

        // ---- Report ----

        public string GetReport(IFlowsheet fs, CultureInfo culture, string numberFormat, string measureSystem)
        {
            // Same traffic-light thresholds as the pipe report, so single-point and pipe reports
            // colour values alike.
            string CrSt(double rate)  => rate > 0.5 ? "🔴" : rate > 0.1 ? "🟠" : "🟢";
            string LsiSt(double lsi)  => lsi > 1.5 ? "🔴" : lsi > 0.5 ? "🟠" : lsi < -0.5 ? "🔵" : "🟢";
            string SiSt(double si)    => si > 0.5 ? "🔴" : si > 0 ? "🟠" : "🟢";
            // Maps each integrity status to its label; any value not listed shows as "Undefined".
            string StatusLabel(IntegrityStatus st) =>
                st == IntegrityStatus.Acceptable       ? "✅ Acceptable" :
                st == IntegrityStatus.ActionRequired   ? "⚠ Action Required" :
                st == IntegrityStatus.ImmediateAttention ? "🔴 Immediate Attention" :
                st == IntegrityStatus.Retired          ? "🔴 RETIRE FROM SERVICE" : "Undefined";

            // Only the corrosion result is checked, because Calculate sets the corrosion and
            // scaling results in the same run.
            if (CorrosionResult == null) return "> No results — run the calculation first.";

            var cr  = CorrosionResult!;
            var sc  = ScalingResult!;
            // May be null; then every remaining-life cell renders empty through the
            // null-conditional access, and the status shows "N/A".
            var rl  = RemainingLifeResult;
            // May be null; then the strategy line and cost cells render empty, and both inhibitor
            // sections fall through to their "not required" lines.
            var id  = InhibitorDosingResult;
            var sb  = new StringBuilder();

            sb.AppendLine($"# 🛡 Corrosion, Scaling & Integrity Monitor — {UnitOp.GraphicObject?.Tag}");
            sb.AppendLine();

            // ---- Corrosion Rates ----
            sb.AppendLine("## 1. Corrosion Rates");
            sb.AppendLine();
            sb.AppendLine("| Mechanism | Rate [mm/yr] |");
            sb.AppendLine("|-----------|-------------|");
            sb.AppendLine($"| CO₂ (de Waard-Milliams 1993) | {cr.CR_CO2_mmyr:F3} |");
            sb.AppendLine($"| H₂S (sour corrosion) | {cr.CR_H2S_mmyr:F3} |");
            sb.AppendLine($"| Dissolved O₂ | {cr.CR_O2_mmyr:F3} |");
            // The total row carries the traffic-light marker and the dominant mechanism named by
            // the corrosion model.
            sb.AppendLine($"| **Total (conservative)** | {CrSt(cr.CR_Total_mmyr)} **{cr.CR_Total_mmyr:F3}** — {cr.DominantMechanism} |");
            sb.AppendLine();
            // Conditions are shown in the units the corrosion result holds them: bar for CO₂, kPa
            // for H₂S, °C for temperature.
            sb.Append($"**pH:** {cr.pH:F2}  |  **pCO₂:** {cr.pCO2_bar:F3} bar  |  **pH₂S:** {cr.pH2S_kPa:F3} kPa  |  **T:** {cr.Temperature_C:F1} °C");
            if (cr.SSC_Risk) sb.Append("  |  ⚠ **SSC RISK**");
            sb.AppendLine();
            sb.AppendLine();

            // ---- Scaling ----
            sb.AppendLine("## 2. Scaling Indices");
            sb.AppendLine();
            sb.AppendLine("| Index | Value | Interpretation |");
            sb.AppendLine("|-------|-------|---------------|");
            // LSI above 0 reads "Scale-forming", otherwise "Corrosive". For RSI, below 6 is
            // scale-forming, 6 up to 7 stable, and 7 or more corrosive; an RSI of 6.5 reads
            // "Stable".
            sb.AppendLine($"| LSI (Langelier) | {LsiSt(sc.LSI)} {sc.LSI:+0.00;-0.00} | {(sc.LSI > 0 ? "Scale-forming" : "Corrosive")} |");
            sb.AppendLine($"| RSI (Ryznar) | {sc.RSI:F2} | {(sc.RSI < 6 ? "Scale-forming" : sc.RSI < 7 ? "Stable" : "Corrosive")} |");
            // The SDI row always shows the same interpretation text, whatever its value.
            sb.AppendLine($"| SDI (Stiff-Davis) | {sc.SDI:+0.00;-0.00} | High salinity |");
            sb.AppendLine($"| SI Barite (BaSO₄) | {SiSt(sc.SI_Barite)} {sc.SI_Barite:+0.000;-0.000} | {(sc.SI_Barite > 0 ? "⚠ Supersaturated" : "Subsaturated")} |");
            sb.AppendLine($"| SI Gypsum (CaSO₄·2H₂O) | {SiSt(sc.SI_Gypsum)} {sc.SI_Gypsum:+0.000;-0.000} | {(sc.SI_Gypsum > 0 ? "⚠ Supersaturated" : "Subsaturated")} |");
            sb.AppendLine($"| SI Siderite (FeCO₃) | {SiSt(sc.SI_Siderite)} {sc.SI_Siderite:+0.000;-0.000} | {(sc.SI_Siderite > 0 ? "⚠ Supersaturated" : "Subsaturated")} |");
            sb.AppendLine();

            // Lists every supersaturated species on one quoted line, or a single all-clear line
            // when there are none.
            if (sc.PrecipitatingSpecies.Count > 0)
                sb.AppendLine("> ⚠ **Precipitating species:** " + string.Join(" | ", sc.PrecipitatingSpecies));
            else
                sb.AppendLine("> ✅ No supersaturated species.");
            sb.AppendLine();

            // ---- Integrity / RUL ----
            sb.AppendLine("## 3. Integrity & Remaining Useful Life (API 570 / API 579)");
            sb.AppendLine();
            sb.AppendLine($"| Parameter | Value |");
            sb.AppendLine($"|-----------|-------|");
            // Every cell uses null-conditional access on the remaining-life result, so a missing
            // result leaves empty cells rather than throwing.
            sb.AppendLine($"| Corrosion rate (model) | {rl?.ModelCorrosionRate_mmyr:F4} mm/yr |");
            // The measured-rate row appears only when a positive measured rate exists.
            if (rl != null && rl.MeasuredCorrosionRate_mmyr > 0)
                sb.AppendLine($"| Corrosion rate (measured) | {rl.MeasuredCorrosionRate_mmyr:F4} mm/yr |");
            sb.AppendLine($"| Design corrosion rate (conservative) | **{rl?.DesignCorrosionRate_mmyr:F4} mm/yr** |");
            sb.AppendLine($"| Estimated current thickness | **{rl?.CurrentThickness_mm:F2} mm** |");
            sb.AppendLine($"| Retirement thickness (t_ret) | {rl?.RetirementThickness_mm:F2} mm |");
            sb.AppendLine($"| Available corrosion allowance | {rl?.AvailableThickness_mm:F2} mm |");
            // Dates use the custom MM/dd/yyyy pattern, in which "/" is replaced by the culture's
            // date separator.
            sb.AppendLine($"| **Remaining Useful Life (RUL)** | **{rl?.RemainingLife_yr:F1} years** (est. retirement: {rl?.EstimatedRetirementDate:MM/dd/yyyy}) |");
            sb.AppendLine($"| Current MAWP | {rl?.MAWP_current_MPa:F2} MPa |");
            sb.AppendLine($"| MAWP at retirement | {rl?.MAWP_retirement_MPa:F2} MPa |");
            sb.AppendLine($"| Next inspection | **{rl?.NextInspectionDate:MM/dd/yyyy}** (interval: {rl?.InspectionInterval_yr:F1} years) |");
            sb.AppendLine($"| Integrity status | {(rl != null ? StatusLabel(rl.Status) : "N/A")} |");
            sb.AppendLine();

            // Integrity warnings and recommendations follow the table as quoted lines, marked ⚠
            // and ℹ respectively.
            if (rl?.Warnings?.Count > 0)
                foreach (string w in rl!.Warnings!) sb.AppendLine("> ⚠ " + w);

            if (rl?.Recommendations?.Count > 0)
                foreach (string r in rl!.Recommendations!) sb.AppendLine("> ℹ " + r);

            sb.AppendLine();

            // ---- Inhibitor Dosing ----
            sb.AppendLine("## 4. Chemical Treatment Plan");
            sb.AppendLine();
            sb.AppendLine("**Primary strategy:** " + id?.PrimaryStrategy);
            sb.AppendLine();

            // A null dosing result or null list makes this comparison false, so the report then
            // states that no corrosion inhibitor is required.
            if (id?.CorrosionInhibitors?.Count > 0)
            {
                sb.AppendLine("### Corrosion Inhibitors");
                sb.AppendLine();
                sb.AppendLine("| Product | Target | Dose | Efficiency | Volume/day | Injection point |");
                sb.AppendLine("|---------|--------|------|-----------|-----------|----------------|");
                foreach (var ci in id.CorrosionInhibitors)
                {
                    sb.AppendLine($"| {ci.Name} | {ci.TargetMechanism} | {ci.RecommendedDose_ppm:F1} ppm | {ci.ExpectedEfficiency_pct:F0}% | {ci.Volume_L_per_day:F2} L/day | {ci.InjectionPoint} |");
                    // Caveats, when present, follow their product's table row as a quoted line,
                    // which ends the table at that point in Markdown.
                    if (!string.IsNullOrEmpty(ci.Caveats)) sb.AppendLine($"> ⚠ {ci.Caveats}");
                }
                sb.AppendLine();
            }
            else
            {
                sb.AppendLine("> ✅ No corrosion inhibitor required.");
                sb.AppendLine();
            }

            // Same null-to-false behaviour as the corrosion inhibitor section: no list shows the
            // "not required" line.
            if (id?.ScaleInhibitors?.Count > 0)
            {
                sb.AppendLine("### Scale Inhibitors");
                sb.AppendLine();
                sb.AppendLine("| Product | Target | Dose | Efficiency | Volume/day | Injection point |");
                sb.AppendLine("|---------|--------|------|-----------|-----------|----------------|");
                foreach (var si in id.ScaleInhibitors)
                {
                    sb.AppendLine($"| {si.Name} | {si.TargetMechanism} | {si.RecommendedDose_ppm:F1} ppm | {si.ExpectedEfficiency_pct:F0}% | {si.Volume_L_per_day:F2} L/day | {si.InjectionPoint} |");
                    if (!string.IsNullOrEmpty(si.Caveats)) sb.AppendLine($"> ⚠ {si.Caveats}");
                }
                sb.AppendLine();
            }
            else
            {
                sb.AppendLine("> ✅ No scale inhibitor required.");
                sb.AppendLine();
            }

            sb.AppendLine("| Estimated total chemical cost | Value |");
            sb.AppendLine("|-------------------------------|-------|");
            sb.AppendLine($"| Per day | **USD {id?.TotalChemicalCost_USDperDay:F2}/day** |");
            // The annual figure is simply the daily cost times 365; USD 10/day shows as USD
            // 3650/year.
            sb.AppendLine($"| Per year | **USD {id?.TotalChemicalCost_USDperDay * 365:F0}/year** |");
            sb.AppendLine();

            // Dosing notes close the report as informational quoted lines.
            if (id?.Notes?.Count > 0)
                foreach (string n in id!.Notes!) sb.AppendLine("> ℹ " + n);

            return sb.ToString();
        }
    }
}
