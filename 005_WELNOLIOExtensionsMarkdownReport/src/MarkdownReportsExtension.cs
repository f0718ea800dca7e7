/*
 * Turns a solved unit operation into a Markdown report and stores the text in the operation's
 * extra properties under "MarkdownReport". Run checks support status, reads the flowsheet's
 * selected unit system and hands both to GenerateReport, which picks a report builder by the
 * operation's runtime type. Each builder writes the same layout: a heading, an optional italic
 * description, the inlet stream block, a parameter table, a result table and the outlet stream
 * block. Shared helpers find attached streams, convert SI values into display units, format
 * numbers with the invariant culture, build table rows, and produce Mermaid line charts with
 * downsampled stage labels.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.Reactors;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.Extensions.MarkdownReports
{
    public partial class MarkdownReportsExtension : IUnitOperationExtension
    {
        /// <summary>
        /// N4 gives four decimals with group separators, so 1234.5 prints as "1,234.5000" before
        /// the unit text is appended.
        /// </summary>
        const string _nf = "N4";
        /// <summary>
        /// F2 has no group separators, so chart values stay a single token when they are joined
        /// with ", " into a Mermaid array.
        /// </summary>
        const string _cf = "F2";
        const int _maxChartPts = 30;
        /// <summary>
        /// Invariant culture keeps a dot as the decimal mark and a comma as the group mark,
        /// whatever the host machine's locale.
        /// </summary>
        static readonly CultureInfo _ci = CultureInfo.InvariantCulture;

        /// <summary>
        /// Returns a fresh extension object each time, because the extension holds no per-operation
        /// state.
        /// </summary>
        public IUnitOperationExtension NewInstance() => new MarkdownReportsExtension();

        public void ReleaseResources() { }

        /// <summary>
        /// Entry point: builds the report for the given operation and writes it into that
        /// operation's extra properties, replacing any earlier report under the same key.
        /// </summary>
        public void Run(IUnitOperation UnitOperation)
        {
            // No report is produced when the support status check fails; the exception stops Run
            // before anything is written.
            if (!WELNOLIO.Support.Initialization.GetSupportStatus())
                throw new Exception("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");

            // The cast to UnitOpBaseClass is needed to reach the flowsheet and ExtraProperties,
            // which the interface does not expose.
            var uobj = (UnitOpBaseClass)UnitOperation;
            // Every converted value in the report uses this unit system, so changing the
            // flowsheet's units changes the next report's numbers and labels.
            IUnitsOfMeasure su =  uobj.GetFlowsheet().FlowsheetOptions.SelectedUnitSystem;
            string md = GenerateReport(UnitOperation, su);
            ((IDictionary<string, object>)uobj.ExtraProperties)["MarkdownReport"] = md;
        }

        // ========================================================
        //  Dispatcher
        // ========================================================

        private string GenerateReport(IUnitOperation uo, IUnitsOfMeasure su)
        {
            // The first case that matches the runtime type wins, so a derived type must appear
            // above any base type it shares a case list with.
            switch (uo)
            {
                case Compressor c:                  return CompressorReport(c, su);
                case Expander e:                    return ExpanderReport(e, su);
                case Pump p:                        return PumpReport(p, su);
                case Heater h:                      return HeaterReport(h, su);
                case Cooler c:                      return CoolerReport(c, su);
                case HeatExchanger hx:              return HeatExchangerReport(hx, su);
                case Mixer mx:                      return MixerReport(mx, su);
                case Splitter sp:                   return SplitterReport(sp, su);
                case Valve vl:                      return ValveReport(vl, su);
                case Vessel vs:                     return VesselReport(vs, su);
                case WELNOLIO.UnitOperations.UnitOperations.Pipe pp:                   return PipeReport(pp, su);
                case ComponentSeparator cs:         return ComponentSeparatorReport(cs, su);
                // Both column types go through ColumnReport, so their reports share one layout.
                case DistillationColumn dc:         return ColumnReport(dc, su);
                case AbsorptionColumn ac:           return ColumnReport(ac, su);
                case Reactor_Conversion rconv:      return ReactorConversionReport(rconv, su);
                case Reactor_Equilibrium requil:    return ReactorEquilibriumReport(requil, su);
                case Reactor_Gibbs rg:              return ReactorGibbsReport(rg, su);
                case Reactor_CSTR rc:               return ReactorCSTRReport(rc, su);
                case Reactor_PFR rp:                return ReactorPFRReport(rp, su);
                case Reactor_ReaktoroGibbs rr:       return ReactorReaktoroGibbsReport(rr, su);
                default:
                    // Fallback for unlisted types: only a heading with the graphic tag and a note,
                    // with no stream or result data.
                    return $"# {((UnitOpBaseClass)uo).GraphicObject.Tag}\n\nNo detailed report available for this unit operation type.\n";
            }
        }

        // ========================================================
        //  Stream helpers
        // ========================================================

        private static MaterialStream GetInlet(UnitOpBaseClass uo, int index)
        {
            // Any failure, such as a connector index past the end, an unattached connector, a
            // missing flowsheet key or a non-material stream, ends in null. StreamBlock renders
            // that as "Not connected".
            try
            {
                // Inlet connectors point back to the stream feeding this unit, so the stream name
                // comes from AttachedFrom.
                var cp = uo.GraphicObject.InputConnectors[index];
                if (cp.IsAttached)
                    return (MaterialStream)uo.FlowSheet.SimulationObjects[cp.AttachedConnector.AttachedFrom.Name];
            }
            catch { }
            return null;
        }

        /// <summary>
        /// Mirror of GetInlet for outputs; here the downstream object is found through AttachedTo.
        /// </summary>
        private static MaterialStream GetOutlet(UnitOpBaseClass uo, int index)
        {
            try
            {
                // The index picks the outlet port; the shown builders all ask for port 0.
                var cp = uo.GraphicObject.OutputConnectors[index];
                if (cp.IsAttached)
                    return (MaterialStream)uo.FlowSheet.SimulationObjects[cp.AttachedConnector.AttachedTo.Name];
            }
            catch { }
            return null;
        }

        // ========================================================
        //  Unit conversion helpers
        // ========================================================

        private static string F(double siVal, string unitStr) =>
            Converter.ConvertFromSI(unitStr, siVal).ToString(_nf, _ci) + " " + unitStr;

        /// <summary>
        /// A null value prints as "N/A" rather than a number, so the row stays in the table even
        /// when the solver left the value unset.
        /// </summary>
        private static string F(double? siVal, string unitStr) =>
            siVal.HasValue ? F(siVal.Value, unitStr) : "N/A";

        /// <summary>
        /// Plain number with no unit conversion, for dimensionless values such as coefficients,
        /// ratios and fractions.
        /// </summary>
        private static string N(double val) => val.ToString(_nf, _ci);

        private static string N(double? val) => val.HasValue ? N(val.Value) : "N/A";

        // ========================================================
        //  Markdown table row
        // ========================================================

        private static string Row(string label, string value) =>
            $"| {label} | {value} |";

        // ========================================================
        //  Stream report block
        // ========================================================

        private static string StreamBlock(string title, MaterialStream s, IUnitsOfMeasure su)
        {
            // A missing stream still gets its section heading, so the report layout stays the same
            // when a port is unconnected.
            if (s == null)
                return $"## {title}\n\n_Not connected._\n\n";

            // Guard: stream must be calculated (Phases must contain Overall and Vapor)
            if (s.Phases == null || !s.Phases.ContainsKey(0) || !s.Phases.ContainsKey(2))
                return $"## {title}\n\n_Stream `{s.GraphicObject.Tag}` has no phase data (not yet calculated)._\n\n";

            // Overall  = id 0, Vapor = id 2
            var overall = s.Phases[0].Properties;
            // Only overall and vapor are read; the vapor fraction comes from the vapor phase's
            // molar fraction, not from the overall phase.
            var vapor = s.Phases[2].Properties;

            // If the vapor phase has no property object, or its fraction is null, the fraction is
            // shown as 0.
            double mv = vapor?.molarfraction ?? 0;

            var sb = new StringBuilder();
            sb.AppendLine($"## {title}");
            sb.AppendLine();
            sb.AppendLine($"**Tag:** `{s.GraphicObject.Tag}`");
            sb.AppendLine();
            sb.AppendLine("| Property | Value |");
            sb.AppendLine("|----------|-------|");
            // Each `?? 0` makes an unset property print as zero in display units rather than
            // "N/A"; a conversion with an offset, such as temperature, may then show a nonzero
            // value for it.
            sb.AppendLine(Row("Temperature", F(overall.temperature ?? 0, su.temperature)));
            sb.AppendLine(Row("Pressure", F(overall.pressure ?? 0, su.pressure)));
            sb.AppendLine(Row("Mass Flow", F(overall.massflow ?? 0, su.massflow)));
            sb.AppendLine(Row("Molar Flow", F(overall.molarflow ?? 0, su.molarflow)));
            sb.AppendLine(Row("Volumetric Flow", F(overall.volumetric_flow ?? 0, su.volumetricFlow)));
            sb.AppendLine(Row("Vapor Mole Fraction", N(mv)));
            sb.AppendLine(Row("Specific Enthalpy", F(overall.enthalpy ?? 0, su.enthalpy)));
            sb.AppendLine();
            return sb.ToString();
        }

        // ========================================================
        //  Mermaid xychart-beta chart
        // ========================================================

        private static string MermaidLineChart(
            string title,
            string[] xLabels,
            string yAxisLabel,
            params (string name, double[] values)[] series)
        {
            // Returns an empty string when there is nothing to plot, so callers can append the
            // result without checking it first.
            if (series == null || series.Length == 0) return string.Empty;

            // NaN and infinite values are left out of the axis range so they cannot set the y
            // limits.
            var all = series.SelectMany(s => s.values).Where(v => !double.IsNaN(v) && !double.IsInfinity(v)).ToArray();
            if (all.Length == 0) return string.Empty;

            // The y axis is widened by 5% of the data span on each side. Values from 10 to 20 give
            // a pad of 0.5 and an axis of 9.50 --> 20.50.
            double min = all.Min(), max = all.Max();
            double pad = Math.Abs(max - min) * 0.05;
            // A flat series would give a zero span; this pad keeps the axis open. All values at 5
            // give a pad of 0.250001 and an axis of 4.75 --> 5.25.
            if (pad == 0) pad = Math.Abs(max) * 0.05 + 1e-6;
            double yMin = min - pad, yMax = max + pad;

            var sb = new StringBuilder();
            sb.AppendLine("```mermaid");
            sb.AppendLine("xychart-beta");
            sb.AppendLine($"    title \"{title}\"");
            // Labels are joined as given, so their count should match each series' value count.
            sb.AppendLine($"    x-axis [{string.Join(", ", xLabels)}]");
            sb.AppendLine($"    y-axis \"{yAxisLabel}\" {yMin.ToString(_cf, _ci)} --> {yMax.ToString(_cf, _ci)}");
            foreach (var (name, values) in series)
            {
                // Each series becomes one line with the same number formatting as the axis limits.
                sb.AppendLine($"    line \"{name}\" [{string.Join(", ", values.Select(v => v.ToString(_cf, _ci)))}]");
            }
            sb.AppendLine("```");
            sb.AppendLine();
            return sb.ToString();
        }

        // ========================================================
        //  Downsample a profile array to at most maxPts evenly-spaced points
        // ========================================================

        private static double[] Downsample(double[] src, int maxPts)
        {
            // Short enough arrays come back as the same instance, not a copy.
            if (src.Length <= maxPts) return src;
            var result = new double[maxPts];
            // The step spreads the picks so the first and last points are always kept. With 100
            // points and maxPts 30 the step is 99/29 ≈ 3.414, so i=1 takes index 3 and i=29 takes
            // index 99. maxPts must be at least 2 when downsampling happens, or the step divides
            // by zero.
            double step = (double)(src.Length - 1) / (maxPts - 1);
            for (int i = 0; i < maxPts; i++)
                result[i] = src[(int)Math.Round(i * step)];
            return result;
        }

        // Build stage label strings "1","2",…,"n"
        private static string[] StageLabels(int n) =>
            Enumerable.Range(1, n).Select(i => i.ToString()).ToArray();

        // ========================================================
        //  COMPRESSOR
        // ========================================================

        private string CompressorReport(Compressor c, IUnitsOfMeasure su)
        {
            // Compressor report: inlet block, solver settings, results, outlet block, all in one
            // builder.
            var sb = new StringBuilder();
            sb.AppendLine($"# Compressor: {c.GraphicObject.Tag}");
            // The leading newline leaves a blank line after the heading, so the italic description
            // forms its own paragraph.
            if (!string.IsNullOrWhiteSpace(c.ComponentDescription))
                sb.AppendLine($"\n_{c.ComponentDescription}_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(c, 0), su));

            sb.AppendLine("## Calculation Parameters");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Calculation Mode", c.CalcMode.ToString()));
            sb.AppendLine(Row("Process Path", c.ProcessPath.ToString()));
            // Format strings inside the interpolation use the current thread culture, not _ci, so
            // the decimal mark here can follow the machine's locale.
            sb.AppendLine(Row("Adiabatic Efficiency", $"{c.AdiabaticEfficiency:N2} %"));
            sb.AppendLine(Row("Polytropic Efficiency", $"{c.PolytropicEfficiency:N2} %"));
            sb.AppendLine();

            sb.AppendLine("## Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Outlet Temperature", F(c.OutletTemperature, su.temperature)));
            sb.AppendLine(Row("Outlet Pressure", F(c.POut, su.pressure)));
            sb.AppendLine(Row("Temperature Change", F(c.DeltaT, su.deltaT)));
            sb.AppendLine(Row("Pressure Increase", F(c.DeltaP, su.deltaP)));
            // DeltaQ is reported as the shaft power, in heat-flow units.
            sb.AppendLine(Row("Power Required", F(c.DeltaQ, su.heatflow)));
            sb.AppendLine(Row("Adiabatic Head", F(c.AdiabaticHead, su.distance)));
            sb.AppendLine(Row("Polytropic Head", F(c.PolytropicHead, su.distance)));
            sb.AppendLine(Row("Adiabatic Coefficient", N(c.AdiabaticCoefficient)));
            sb.AppendLine(Row("Polytropic Coefficient", N(c.PolytropicCoefficient)));
            // The ratio row is dropped when the value is NaN, so the table holds only computed
            // ratios.
            if (!double.IsNaN(c.PressureRatio))
                sb.AppendLine(Row("Pressure Ratio", N(c.PressureRatio)));
            sb.AppendLine();

            sb.Append(StreamBlock("Outlet Stream", GetOutlet(c, 0), su));
            return sb.ToString();
        }

        // ========================================================
        //  EXPANDER (TURBINE)
        // ========================================================

        private string ExpanderReport(Expander e, IUnitsOfMeasure su)
        {
            // Same structure and fields as the compressor report. Only the labels change: DeltaP
            // reads as a pressure drop and DeltaQ as power generated.
            var sb = new StringBuilder();
            sb.AppendLine($"# Expander (Turbine): {e.GraphicObject.Tag}");
            if (!string.IsNullOrWhiteSpace(e.ComponentDescription))
                sb.AppendLine($"\n_{e.ComponentDescription}_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(e, 0), su));

            sb.AppendLine("## Calculation Parameters");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Calculation Mode", e.CalcMode.ToString()));
            sb.AppendLine(Row("Process Path", e.ProcessPath.ToString()));
            sb.AppendLine(Row("Adiabatic Efficiency", $"{e.AdiabaticEfficiency:N2} %"));
            sb.AppendLine(Row("Polytropic Efficiency", $"{e.PolytropicEfficiency:N2} %"));
            sb.AppendLine();

            sb.AppendLine("## Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Outlet Temperature", F(e.OutletTemperature, su.temperature)));
            sb.AppendLine(Row("Outlet Pressure", F(e.POut, su.pressure)));
            sb.AppendLine(Row("Temperature Change", F(e.DeltaT, su.deltaT)));
            sb.AppendLine(Row("Pressure Drop", F(e.DeltaP, su.deltaP)));
            sb.AppendLine(Row("Power Generated", F(e.DeltaQ, su.heatflow)));
            sb.AppendLine(Row("Adiabatic Head", F(e.AdiabaticHead, su.distance)));
            sb.AppendLine(Row("Polytropic Head", F(e.PolytropicHead, su.distance)));
            sb.AppendLine(Row("Adiabatic Coefficient", N(e.AdiabaticCoefficient)));
            sb.AppendLine(Row("Polytropic Coefficient", N(e.PolytropicCoefficient)));
            // As with the compressor, a NaN pressure ratio leaves its row out.
            if (!double.IsNaN(e.PressureRatio))
                sb.AppendLine(Row("Pressure Ratio", N(e.PressureRatio)));
            sb.AppendLine();

            sb.Append(StreamBlock("Outlet Stream", GetOutlet(e, 0), su));
            return sb.ToString();
        }

        // ========================================================
        //  PUMP
        // ========================================================

        private string PumpReport(Pump p, IUnitsOfMeasure su)
        {
            // Pump report: like the compressor but with one efficiency, no head or coefficient
            // rows, and an optional NPSH row.
            var sb = new StringBuilder();
            sb.AppendLine($"# Pump: {p.GraphicObject.Tag}");
            if (!string.IsNullOrWhiteSpace(p.ComponentDescription))
                sb.AppendLine($"\n_{p.ComponentDescription}_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(p, 0), su));

            sb.AppendLine("## Calculation Parameters");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Calculation Mode", p.CalcMode.ToString()));
            sb.AppendLine(Row("Efficiency", $"{p.Efficiency:N2} %"));
            sb.AppendLine();

            sb.AppendLine("## Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Outlet Temperature", F(p.OutletTemperature, su.temperature)));
            // The outlet pressure property is named Pout on the pump, not POut as on the
            // compressor and expander.
            sb.AppendLine(Row("Outlet Pressure", F(p.Pout, su.pressure)));
            sb.AppendLine(Row("Temperature Change", F(p.DeltaT, su.deltaT)));
            sb.AppendLine(Row("Pressure Increase", F(p.DeltaP, su.deltaP)));
            sb.AppendLine(Row("Power Required", F(p.DeltaQ, su.heatflow)));
            // GetValueOrDefault turns null into 0, which passes the NaN check. A null NPSH
            // therefore still gets a row that reads "N/A", and only a NaN value removes the row.
            if (!double.IsNaN(p.NPSH.GetValueOrDefault()))
                sb.AppendLine(Row("NPSH", F(p.NPSH, su.distance)));
            sb.AppendLine();

            sb.Append(StreamBlock("Outlet Stream", GetOutlet(p, 0), su));
            return sb.ToString();
        }

        // ========================================================
        //  HEATER
        // ========================================================

        private string HeaterReport(Heater h, IUnitsOfMeasure su)
        {
            // Heater report: the parameter table holds efficiency and pressure drop, and results
            // add the outlet vapor fraction.
            var sb = new StringBuilder();
            sb.AppendLine($"# Heater: {h.GraphicObject.Tag}");
            if (!string.IsNullOrWhiteSpace(h.ComponentDescription))
                sb.AppendLine($"\n_{h.ComponentDescription}_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(h, 0), su));

            sb.AppendLine("## Calculation Parameters");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Calculation Mode", h.CalcMode.ToString()));
            // Efficiency goes through N, so it uses the invariant culture with four decimals,
            // unlike the N2 interpolation used for the rotating equipment.
            sb.AppendLine(Row("Efficiency", N(h.Eficiencia) + " %"));
            // Nullable results are forced to 0 with `?? 0` before conversion, so unset values
            // print as converted zeros instead of "N/A".
            sb.AppendLine(Row("Pressure Drop", F(h.DeltaP ?? 0, su.deltaP)));
            sb.AppendLine();

            sb.AppendLine("## Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Outlet Temperature", F(h.OutletTemperature ?? 0, su.temperature)));
            sb.AppendLine(Row("Temperature Change", F(h.DeltaT ?? 0, su.deltaT)));
            sb.AppendLine(Row("Heat Added", F(h.DeltaQ ?? 0, su.heatflow)));
            // Vapor fraction keeps its nullable form, so a missing value shows "N/A" here while
            // the rows above show zero.
            sb.AppendLine(Row("Outlet Vapor Fraction", N(h.OutletVaporFraction)));
            sb.AppendLine();

            sb.Append(StreamBlock("Outlet Stream", GetOutlet(h, 0), su));
            return sb.ToString();
        }

        // ========================================================
        //  COOLER
        // ========================================================

        private string CoolerReport(Cooler c, IUnitsOfMeasure su)
        {
            // Cooler report matches the heater line for line; only the heading and the "Heat
            // Removed" label differ.
            var sb = new StringBuilder();
            sb.AppendLine($"# Cooler: {c.GraphicObject.Tag}");
            if (!string.IsNullOrWhiteSpace(c.ComponentDescription))
                sb.AppendLine($"\n_{c.ComponentDescription}_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(c, 0), su));

            sb.AppendLine("## Calculation Parameters");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Calculation Mode", c.CalcMode.ToString()));
            sb.AppendLine(Row("Efficiency", N(c.Eficiencia) + " %"));
            sb.AppendLine(Row("Pressure Drop", F(c.DeltaP ?? 0, su.deltaP)));
            sb.AppendLine();

            sb.AppendLine("## Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            // Same `?? 0` rule as the heater: an unset outlet temperature, temperature change or
            // duty shows as a converted zero.
            sb.AppendLine(Row("Outlet Temperature", F(c.OutletTemperature ?? 0, su.temperature)));
            sb.AppendLine(Row("Temperature Change", F(c.DeltaT ?? 0, su.deltaT)));
            sb.AppendLine(Row("Heat Removed", F(c.DeltaQ ?? 0, su.heatflow)));
            sb.AppendLine(Row("Outlet Vapor Fraction", N(c.OutletVaporFraction)));
            sb.AppendLine();

            // The outlet block comes last, so the reader sees the inlet conditions, the settings
            // and the results before the product stream.
            sb.Append(StreamBlock("Outlet Stream", GetOutlet(c, 0), su));
            return sb.ToString();
        }
    }
}
