/*
 * Builds a Markdown process datasheet for a simulated unit operation and stores it on that
 * operation. Run reads the flowsheet's selected unit system, and GenerateReport checks the support
 * status and then picks one of four report builders by the operation's runtime type; the result
 * goes into the operation's extra properties under "MarkdownReport". Each builder appends sections
 * to a StringBuilder in a fixed order: inlet streams, then configuration and geometry tables,
 * results, charts and outlet streams, and the fired heater and both adsorbers stop before their
 * results when Results is null. SI values go through the shared helpers F, N and P, profile arrays
 * are thinned by Downsample and drawn as Mermaid xychart blocks, and the heat exchanger report
 * also embeds a hand-built SVG schematic.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Globalization;
using WELNOLIO.Interfaces;

using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.SharedClasses.SystemsOfUnits;

using WELNOLIO.UnitOperations.FiredHeater.Models;
using WELNOLIO.UnitOperations.FiredHeater.Enums;
using WELNOLIO.UnitOperations.CopperBedMercuryAdsorber;
using WELNOLIO.UnitOperations.ZeoliteAdsorber;
using WELNOLIO.UnitOperations.AdvancedHeatExchanger;

namespace WELNOLIO.Extensions.ProcessDatasheets
{
    public class ProcessDatasheetsExtension : IUnitOperationExtension
    {
        /// <summary>
        /// Name, Description, Author and Website are settable metadata handed to the host; none of
        /// them is read by the report code.
        /// </summary>
        public string Name { get; set; } = "Markdown Reports for Premium Ops";

        public string Description { get; set; } = "Generates markdown reports for Advanced Heat Exchanger, Fired Heater, Zeolite Adsorber and Copper Bed Adsorber";

        public string Author { get; set; } = "Alex Sample";

        public string Website { get; set; } = "https://plugins.example";

        /// <summary>
        /// Invariant culture for the output of N, F and P and for chart numbers, so the decimal
        /// separator is '.' whatever the machine locale.
        /// </summary>
        private static readonly CultureInfo _ci = CultureInfo.InvariantCulture;

        /// <summary>
        /// "N4" gives four decimals with group separators, e.g. 12345.67891 becomes "12,345.6789".
        /// </summary>
        private const string _nf  = "N4";
        /// <summary>
        /// Two-decimal format used by P for percentages.
        /// </summary>
        private const string _nf2 = "N2";
        private const string _cf  = "N2";   // composition (percent) format
        /// <summary>
        /// Upper bound on the number of points per chart series; longer profiles are thinned by
        /// Downsample before charting, and the fired-heater profile thins its index list to the
        /// same bound.
        /// </summary>
        private const int    _maxChartPts = 30;

        /// <summary>
        /// Hooks LoadAssembly into the app domain's resolve event, so referenced DLLs can be found
        /// in the directories it probes when normal binding fails. Every construction, including
        /// each one made through NewInstance, adds one more subscription of the same static
        /// handler.
        /// </summary>
        public ProcessDatasheetsExtension()
        {
            AppDomain.CurrentDomain.AssemblyResolve += LoadAssembly;
        }

        /// <summary>
        /// Hands the host a separate instance; instances share no report state, since all report
        /// code works only from its arguments.
        /// </summary>
        public IUnitOperationExtension NewInstance()
        {
            return new ProcessDatasheetsExtension();
        }

        /// <summary>
        /// There is nothing to release: the class holds no open resources, and the resolve-event
        /// subscription stays in place.
        /// </summary>
        public void ReleaseResources()
        {
        }

        /// <summary>
        /// Produces the datasheet and stores it in the operation's ExtraProperties under
        /// "MarkdownReport", replacing any earlier report. An exception from GenerateReport, such
        /// as a failed support check, propagates to the caller and nothing is stored.
        /// </summary>
        public void Run(IUnitOperation UnitOperation)
        {
            // The cast requires the operation to derive from UnitOpBaseClass, which supplies
            // GetFlowsheet and ExtraProperties; any other implementation throws
            // InvalidCastException here.
            var uo = (UnitOpBaseClass)UnitOperation;
            // The report uses whichever unit system is selected in the flowsheet options at the
            // moment of the call; changing it later leaves the stored text in the old units until
            // Run is called again.
            var su = uo.GetFlowsheet().FlowsheetOptions.SelectedUnitSystem;
            var markdown = GenerateReport(UnitOperation, su);
            ((System.Collections.Generic.IDictionary<string, object>)uo.ExtraProperties)["MarkdownReport"] = markdown;
        }

        /// <summary>
        /// Resolves an assembly that the runtime could not bind. It probes, in order, the directory
        /// of this extension's assembly, the entry assembly's directory, that directory's "unitops"
        /// subfolder and the current working directory. The first existing file is loaded.
        /// Returning null tells the runtime that this handler could not supply the assembly.
        /// </summary>
        private static Assembly LoadAssembly(object sender, ResolveEventArgs args)
        {
            var assemblyDirectories = new System.Collections.Generic.List<string>
            {
                Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location),
                Path.GetDirectoryName(Assembly.GetEntryAssembly().Location),
                Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "unitops"),
                Directory.GetCurrentDirectory()
            };

            foreach (var dir in assemblyDirectories)
            {
                // Only the simple name is used: a full display name carrying version, culture and
                // key token probes just "<simple name>.dll", and those attributes are not compared
                // against the file found.
                var filePath = Path.Combine(dir, new AssemblyName(args.Name).Name + ".dll");
                if (File.Exists(filePath))
                    return Assembly.LoadFrom(filePath);
            }
            return null;
        }

        /// <summary>
        /// Checks the support status and then selects a builder by runtime type. Both checks throw
        /// a plain Exception with a user-facing message, and Run lets it propagate.
        /// </summary>
        private string GenerateReport(IUnitOperation uo, IUnitsOfMeasure su)
        {
            // The support check runs on every call before the type switch, so an operation of an
            // unsupported type also throws when it fails.
            if (!WELNOLIO.Support.Initialization.GetSupportStatus())
                throw new Exception("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");

            // An access level below 2 is rejected even when the support status check passed; level
            // 2 or above continues.
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
                throw new Exception("You need a higher level WELNOLIO Patreon subscription to run this component. Go to https://plugins.example to upgrade your membership and try again.");

            // Type patterns are tested top to bottom, and a subclass of a listed type also matches
            // its case. Any unmatched operation still gets a short Markdown note headed by its
            // tag.
            switch (uo)
            {
                case AdvancedHeatExchanger ahx:
                    return AdvancedHeatExchangerReport(ahx, su);
                case FiredHeaterUnitOperation fh:
                    return FiredHeaterReport(fh, su);
                case ZeoliteAdsorberUnitOperation za:
                    return ZeoliteAdsorberReport(za, su);
                case CopperBedMercuryAdsorberUnitOperation cb:
                    return CopperBedReport(cb, su);
                default:
                    // The fallback casts to UnitOpBaseClass to reach the tag; Run has already made
                    // the same cast, so it holds here.
                    return "# " + ((UnitOpBaseClass)uo).GraphicObject.Tag + "\n\nNo process datasheet available for this unit operation type.\n";
            }
        }

        #region Stream helpers

        /// <summary>
        /// Follows the input connector at the given index back to the attached object, which is
        /// looked up by name in the flowsheet's simulation-object table. An unattached port returns
        /// null directly. Any exception also yields null: an index past the end, a missing key, or
        /// an object that is not a MaterialStream. StreamBlock renders null as "Not connected."
        /// </summary>
        private static MaterialStream GetInlet(ISimulationObject uo, int index)
        {
            try
            {
                var cp = uo.GraphicObject.InputConnectors[index];
                if (cp.IsAttached)
                    return (MaterialStream)uo.GetFlowsheet().SimulationObjects[cp.AttachedConnector.AttachedFrom.Name];
            }
            catch { }
            return null;
        }

        /// <summary>
        /// Mirror of GetInlet for output connectors: the downstream object is found through
        /// AttachedTo instead of AttachedFrom. Each report decides which index stands for which
        /// stream.
        /// </summary>
        private static MaterialStream GetOutlet(ISimulationObject uo, int index)
        {
            try
            {
                var cp = uo.GraphicObject.OutputConnectors[index];
                if (cp.IsAttached)
                    return (MaterialStream)uo.GetFlowsheet().SimulationObjects[cp.AttachedConnector.AttachedTo.Name];
            }
            catch { }
            return null;
        }

        #endregion Stream helpers

        #region Value format helpers

        /// <summary>Format SI value → selected unit string, with unit label.</summary>
        private static string F(double siVal, string unitStr)
        {
            // Conversion happens before formatting, so the four decimals apply to the displayed
            // unit and not to the SI value.
            var v = Converter.ConvertFromSI(unitStr, siVal);
            return v.ToString(_nf, _ci) + " " + unitStr;
        }

        /// <summary>Nullable SI value version of F.</summary>
        private static string F(double? siVal, string unitStr)
        {
            // A missing value shows as "N/A", while zero is still formatted as a number, so 0.0
            // and null read differently in the table.
            if (siVal == null) return "N/A";
            return F(siVal.Value, unitStr);
        }

        /// <summary>Raw double with standard format, no unit.</summary>
        private static string N(double val)
        {
            // No unit conversion happens here; this is used for dimensionless values such as
            // emissivities, tolerances and fractions shown as plain numbers.
            return val.ToString(_nf, _ci);
        }

        /// <summary>Raw nullable double.</summary>
        private static string N(double? val)
        {
            if (val == null) return "N/A";
            return N(val.Value);
        }

        /// <summary>Percentage format: multiply by 100 and append " %".</summary>
        private static string P(double fraction)
        {
            // Expects a fraction, not a percent: 0.853 gives "85.30 %", while a value already in
            // percent such as 85.3 would print as "8,530.00 %".
            return (fraction * 100.0).ToString(_nf2, _ci) + " %";
        }

        /// <summary>Two-column property table row.</summary>
        private static string Row(string label, string value)
        {
            // Produces one Markdown table row with no escaping; callers write the header and
            // separator lines themselves before the first Row.
            return "| " + label + " | " + value + " |";
        }

        /// <summary>Shared helper: formats a stream as a ## section with a property table.</summary>
        private static string StreamBlock(string title, MaterialStream s, IUnitsOfMeasure su)
        {
            // A null stream, from an unconnected or unresolvable port, gets a placeholder section
            // instead of a table.
            if (s == null) return "## " + title + "\n\n_Not connected._\n\n";
            // Phases 0 and 2 must both exist before any property is read; a stream lacking either
            // gets a note naming its tag instead of the table.
            if (s.Phases == null
             || !s.Phases.ContainsKey(0)
             || !s.Phases.ContainsKey(2))
                return "## " + title + "\n\n_Stream `" + s.GraphicObject.Tag + "` has no phase data (not yet calculated)._\n\n";

            // Phase 0 supplies every row except the vapor fraction, which is phase 2's molar
            // fraction; a null phase-2 property set or a null fraction reads as 0.
            var props  = s.Phases[0].Properties;
            var vapor  = s.Phases[2].Properties;
            double vf  = vapor?.molarfraction ?? 0.0;

            var sb = new StringBuilder();
            sb.AppendLine("## " + title);
            sb.AppendLine();
            sb.AppendLine("**Tag:** `" + s.GraphicObject.Tag + "`");
            sb.AppendLine();
            sb.AppendLine("| Property | Value |");
            sb.AppendLine("|----------|-------|");
            // Each nullable property falls back to 0 before conversion, so an unset value shows as
            // the converted zero of the unit rather than N/A; for temperature that is absolute
            // zero in the selected unit.
            sb.AppendLine(Row("Temperature",      F(props.temperature    ?? 0, su.temperature)));
            sb.AppendLine(Row("Pressure",         F(props.pressure       ?? 0, su.pressure)));
            sb.AppendLine(Row("Mass Flow",        F(props.massflow       ?? 0, su.massflow)));
            sb.AppendLine(Row("Molar Flow",       F(props.molarflow      ?? 0, su.molarflow)));
            sb.AppendLine(Row("Volumetric Flow",  F(props.volumetric_flow ?? 0, su.volumetricFlow)));
            // Vapor fraction is shown as a plain N4 number, not as a percentage.
            sb.AppendLine(Row("Vapor Mole Fraction", N(vf)));
            sb.AppendLine(Row("Specific Enthalpy", F(props.enthalpy ?? 0, su.enthalpy)));
            sb.AppendLine();
            return sb.ToString();
        }

        #endregion Value format helpers

        #region Mermaid chart helpers

        /// <summary>
        /// Generates a Mermaid "xychart-beta" fenced block for one or more named
        /// data series that all share the same X-axis labels.
        /// Y-axis min and max are padded by 5 % of the data range.
        /// </summary>
        private static string MermaidLineChart(
            string title,
            string[] xLabels,
            string yAxisLabel,
            params (string name, double[] values)[] series)
        {
            // Without series there is nothing to draw, and the empty string adds nothing to the
            // report.
            if (series == null || series.Length == 0) return string.Empty;

            // Value range across all series (excluding NaN/Infinity)
            var allVals = series.SelectMany(s => s.values)
                                .Where(v => !double.IsNaN(v) && !double.IsInfinity(v))
                                .ToArray();
            // If every value is NaN or infinite, no y-range can be computed and no chart is
            // emitted.
            if (allVals.Length == 0) return string.Empty;

            // Minimum and maximum are taken over all series together, so every line shares one
            // y-axis.
            double lo = allVals.Min();
            double hi = allVals.Max();
            // The axis extends 5 % of the data span past both ends, e.g. values from 20 to 80 give
            // pad 3 and an axis from 17.00 to 83.00.
            double pad = Math.Abs(hi - lo) * 0.05;
            // A flat series has zero span, so the pad falls back to 5 % of the top value plus
            // 1e-6, which keeps the two bounds apart; values all at 50 give 47.50 to 52.50.
            if (pad == 0.0) pad = Math.Abs(hi) * 0.05 + 1e-6;

            var sb = new StringBuilder();
            sb.AppendLine("```mermaid");
            sb.AppendLine("xychart-beta");
            sb.AppendLine("    title \"" + title + "\"");
            // X labels are joined exactly as given. The fired-heater report wraps its labels in
            // double quotes before passing them, while StageLabels supplies bare integers.
            sb.AppendLine("    x-axis [" + string.Join(", ", xLabels) + "]");
            // Axis bounds and points are printed with the invariant culture so the decimal
            // separator is always '.', which Mermaid needs, and in fixed-point: thousands
            // separators would split a number in Mermaid's comma-separated list.
            sb.AppendLine("    y-axis \"" + yAxisLabel + "\" " + (lo - pad).ToString("F2", _ci) + " --> " + (hi + pad).ToString("F2", _ci));
            // Each series becomes one line element. Every caller here passes series with as many
            // values as there are x labels, because both profiles are trimmed and downsampled to
            // the same length.
            foreach (var (name, values) in series)
                sb.AppendLine("    line \"" + name + "\" [" + string.Join(", ", values.Select(v => v.ToString("F2", _ci))) + "]");
            sb.AppendLine("```");
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Downsamples a double[] to at most <paramref name="maxPts"/> points
        /// by selecting evenly-spaced indices (always includes first and last).
        /// </summary>
        private static double[] Downsample(double[] src, int maxPts)
        {
            // An array already within the limit is returned as the same instance, not copied; the
            // callers here only read it or project it into new arrays.
            if (src.Length <= maxPts) return src;
            var out_ = new double[maxPts];
            // The step spreads maxPts picks over indices 0..Length−1, e.g. 100 values and 30
            // points give step 99/29 ≈ 3.414 and indices 0, 3, 7, 10, … 99.
            double step = (double)(src.Length - 1) / (maxPts - 1);
            for (int i = 0; i < maxPts; i++)
                out_[i] = src[(int)Math.Round(i * step)];
            return out_;
        }

        /// <summary>Builds a string[] of integer stage labels "1".."n".</summary>
        private static string[] StageLabels(int n)
        {
            // Labels start at 1, so after downsampling label k marks the k-th retained point, not
            // the k-th point of the original profile.
            return Enumerable.Range(1, n).Select(i => i.ToString()).ToArray();
        }

        #endregion Mermaid chart helpers

        #region AdvancedHeatExchanger

        // ---------------------------------------------------------------
        // SVG schematic for Advanced Heat Exchanger
        // Draws shell, heads, segmental baffles with cut, nozzle stubs,
        // flow arrows and temperature labels.
        // ---------------------------------------------------------------
        private static string AdvancedHeatExchangerSchematicSVG(
            AdvancedHeatExchanger ahx, IUnitsOfMeasure su)
        {
            // Diameters on the drawing come straight from this geometry object and are printed as
            // mm; only tube length and the summary figures go through the unit system.
            var geo = ahx.STProperties;
            // Any flow-direction value whose name contains "Counter", ignoring case, is drawn
            // counter-current; every other value is drawn co-current, and this swaps the cold
            // nozzles' in and out roles further down.
            bool counter = ahx.FlowDir.ToString().IndexOf("Counter", System.StringComparison.OrdinalIgnoreCase) >= 0;

            // Stream temps for labels
            var hotIn  = GetInlet(ahx, 0);
            var coldIn = GetInlet(ahx, 1);
            // A missing inlet stream or a null temperature becomes NaN, which FmtT shows as a
            // dash. Inlet 0 is taken as hot and inlet 1 as cold.
            double tHotIn  = hotIn  != null ? hotIn.Phases[0].Properties.temperature ?? double.NaN : double.NaN;
            double tColdIn = coldIn != null ? coldIn.Phases[0].Properties.temperature ?? double.NaN : double.NaN;

            // NaN and exactly 0.0 are both shown as an em dash. The non-breaking space keeps the
            // number and its unit together in SVG text.
            string FmtT(double siT) =>
                double.IsNaN(siT) || siT == 0.0 ? "—" :
                Converter.ConvertFromSI(su.temperature, siT).ToString(_nf, _ci) + "\u00A0" + su.temperature;

            // Nozzle diameters are printed whole in mm, e.g. 154.1 becomes "154 mm".
            string NozzleLabel(double di) => $"{di:N0}\u00A0mm";

            // A blank TEMA type leaves the box's first text line empty instead of printing a bare
            // "TEMA".
            string temaLabel = string.IsNullOrWhiteSpace(geo.Shell_TEMA_Type) ? "" : "TEMA\u00A0" + geo.Shell_TEMA_Type;

            // Number of baffles from tube length and central spacing (default 5)
            int baffleCount = 5;
            // The count is tube length over central spacing, rounded, minus one, and at least 1:
            // length 6 with spacing 0.5 gives round(12) − 1 = 11. Non-positive inputs keep the
            // default of 5.
            if (geo.Shell_BaffleSpacing > 0.0 && geo.Tube_Length > 0.0)
                baffleCount = Math.Max(1, (int)Math.Round(geo.Tube_Length / geo.Shell_BaffleSpacing) - 1);
            // Only the drawing is capped. The label in the geometry box still shows baffleCount,
            // so 19 computed baffles appear as 12 lines labelled "19 baffles".
            int drawnBaffles = Math.Min(12, baffleCount); // the drawing shows at most 12

            // ---- Build SVG string ----
            var s = new System.Text.StringBuilder();

            // The canvas is a fixed 840×410, and every coordinate below is hard-coded against it;
            // the shell body spans x 185–575 and y 145–263.
            s.AppendLine($"<svg xmlns=\"http://www.w3.org/2000/svg\" viewBox=\"0 0 840 410\" " +
                         $"width=\"840\" height=\"410\" font-family=\"Arial,sans-serif\">");

            // Arrow markers
            s.AppendLine("  <defs>");
            // Red arrowhead for the hot stream, with blue for the cold defined next; refX 5 puts
            // the tip on the line's end point. Both ids are referenced by marker-end further down.
            s.AppendLine("    <marker id=\"ahR\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\">" +
                         "<polygon points=\"0 0,6 2,0 4\" fill=\"#b03020\"/></marker>");
            s.AppendLine("    <marker id=\"ahB\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\">" +
                         "<polygon points=\"0 0,6 2,0 4\" fill=\"#1a6fa0\"/></marker>");
            s.AppendLine("  </defs>");

            // Centerline
            const int cy = 204;
            // cy = 204 is the shell's vertical midline, halfway between 145 and 263; the heads,
            // the hot arrows and the channel divider are all drawn on it.
            s.AppendLine($"  <line x1=\"75\" y1=\"{cy}\" x2=\"820\" y2=\"{cy}\" " +
                         $"stroke=\"#9aacba\" stroke-width=\"1\" stroke-dasharray=\"14,4,2,4\"/>");

            // Stationary head
            s.AppendLine("  <path d=\"M 185,145 " +
                         "C 163,145 127,188 127,204 " +
                         "C 127,220 163,263 185,263 Z\" " +
                         "fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");

            // Shell body
            s.AppendLine("  <rect x=\"185\" y=\"145\" width=\"390\" height=\"118\" " +
                         "fill=\"#eef2f7\" stroke=\"#3c5068\" stroke-width=\"2\"/>");

            // Faint horizontal tube guides inside the shell
            foreach (int gy in new[] { 10, 24, 38, 52, 66, 80, 94, 108 })
            {
                // Guard that stops a guide from being drawn below the shell's bottom edge at 145 +
                // 118; the offsets must stay under the 118 px shell height.
                if (gy >= 118) break;
                // The guides span x 187–573, two pixels inside the shell's 185 and 575 edges.
                s.AppendLine($"  <line x1=\"{187}\" y1=\"{145 + gy}\" x2=\"{573}\" y2=\"{145 + gy}\" " +
                             "stroke=\"#9ab0bf\" stroke-width=\"1\" stroke-dasharray=\"7,4\"/>");
            }

            // Segmental baffles with cut, alternating top and bottom
            int cutPx = (int)(118.0 * geo.Shell_BaffleCut / 100.0);
            // The cut percent is scaled onto the 118 px shell height and truncated, e.g. 25 %
            // gives 29 px; anything under 1 px, including a zero cut, still leaves a 1 px gap.
            if (cutPx < 1) cutPx = 1;

            for (int i = 0; i < drawnBaffles; i++)
            {
                // Baffles are spaced evenly between the shell ends using integer division; with 11
                // baffles the first is at 185 + 390/12 = 217 and the last at 185 + 4290/12 = 542.
                int bx = 185 + ((i + 1) * 390) / (drawnBaffles + 1);
                // Even-indexed baffles leave the gap at the top and odd-indexed ones at the
                // bottom, so the openings alternate along the shell.
                if (i % 2 == 0)
                {
                    // Open gap at TOP
                    s.AppendLine($"  <line x1=\"{bx}\" y1=\"{145 + cutPx}\" x2=\"{bx}\" y2=\"{145 + 118}\" " +
                                 "stroke=\"#4d6e87\" stroke-width=\"2.5\"/>");
                }
                else
                {
                    // Open gap at BOTTOM
                    s.AppendLine($"  <line x1=\"{bx}\" y1=\"{145}\" x2=\"{bx}\" y2=\"{145 + 118 - cutPx}\" " +
                                 "stroke=\"#4d6e87\" stroke-width=\"2.5\"/>");
                }
            }

            // Channel
            s.AppendLine("  <rect x=\"575\" y=\"145\" width=\"62\" height=\"118\" " +
                         "fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
            // Divider line across the channel at cy.
            s.AppendLine($"  <line x1=\"575\" y1=\"{cy}\" x2=\"637\" y2=\"{cy}\" stroke=\"#3c5068\" stroke-width=\"1.8\"/>");

            // Channel head
            s.AppendLine("  <path d=\"M 637,145 " +
                         "C 659,145 695,188 695,204 " +
                         "C 695,220 659,263 637,263 Z\" " +
                         "fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");


            // Nozzle stubs with flange and size label
            void Nozzle(int nx, int ny, int dir, string fill, string label)
            {
                // dir < 0 places the 36 px collar above the attachment point, ending at ny, and
                // any other value places it below, starting at ny. The flange then caps the far
                // end of the collar with 7 px.
                int baseY = dir < 0 ? ny - 36 : ny;
                // Pipe collar
                s.AppendLine($"  <rect x=\"{nx - 12}\" y=\"{baseY}\" width=\"24\" height=\"36\" " +
                             $"fill=\"{fill}\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                // Flange
                int flangeY = dir < 0 ? baseY - 7 : baseY + 36;
                // The flange is 34 px wide, 5 px wider than the 24 px collar on each side, and
                // centred on nx.
                s.AppendLine($"  <rect x=\"{nx - 12 - 5}\" y=\"{flangeY}\" width=\"34\" height=\"7\" " +
                             "fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");

                // Label on the pipe stub
                if (!string.IsNullOrEmpty(label))
                {
                    // The text baseline sits at the collar's middle (18 px) plus 4 px, so 8 px
                    // text lands roughly centred in the collar.
                    int labelY = baseY + 18 + 4;
                    s.AppendLine($"  <text x=\"{nx}\" y=\"{labelY}\" text-anchor=\"middle\" " +
                                 $"fill=\"#2d4a5e\" font-size=\"8\" font-weight=\"bold\">{label}</text>");
                }
            }
            // The shell nozzles sit on the top edge at x 280 and 470. The tube-side inlet is on
            // top of the channel and the tube-side outlet on its bottom edge, both at x 606.
            Nozzle(280, 145, -1, "#d8e4ec", NozzleLabel(geo.Nozzle_ShellIn_Di));
            Nozzle(470, 145, -1, "#d8e4ec", NozzleLabel(geo.Nozzle_ShellOut_Di));
            Nozzle(606, 145, -1, "#d8e4ec", NozzleLabel(geo.Nozzle_TubeIn_Di));
            Nozzle(606, 263, 1,  "#d8e4ec", NozzleLabel(geo.Nozzle_TubeOut_Di));

            // Hot-side flow arrows + T labels outside the vessel
            s.AppendLine($"  <line x1=\"20\" y1=\"{cy}\" x2=\"125\" y2=\"{cy}\" stroke=\"#b03020\" stroke-width=\"3\" marker-end=\"url(#ahR)\"/>");
            // The hot stream is always drawn entering at the left head and leaving at the right
            // head along cy, whichever side it physically flows on.
            s.AppendLine($"  <line x1=\"697\" y1=\"{cy}\" x2=\"820\" y2=\"{cy}\" stroke=\"#b03020\" stroke-width=\"3\" marker-end=\"url(#ahR)\"/>");
            s.AppendLine($"  <text x=\"20\" y=\"{cy - 16}\" fill=\"#8b1a0a\" font-size=\"11\" font-weight=\"bold\">Hot In</text>");
            s.AppendLine($"  <text x=\"20\" y=\"{cy - 4}\"  fill=\"#8b1a0a\" font-size=\"10\">{FmtT(tHotIn)}</text>");
            s.AppendLine($"  <text x=\"820\" y=\"{cy - 16}\" text-anchor=\"end\" fill=\"#8b1a0a\" font-size=\"11\" font-weight=\"bold\">Hot Out</text>");
            // Outlet temperatures come from the exchanger's computed properties, not from outlet
            // streams, so these labels are filled even when no outlet is connected.
            s.AppendLine($"  <text x=\"820\" y=\"{cy - 4}\"  text-anchor=\"end\" fill=\"#8b1a0a\" font-size=\"10\">{FmtT(ahx.HotSideOutletTemperature)}</text>");

            // Counter-current sends the cold stream in through the right shell nozzle at 470 and
            // out at 280, against the left-to-right hot arrows; co-current uses the reverse pair.
            int coldIn_x  = counter ? 470 : 280;
            int coldOut_x = counter ? 280 : 470;
            // The arrows end at y 102, the top of the shell nozzle flanges (collar 109–145, flange
            // 102–109), and reach 32 px up to y 70.
            int coldArrowY = cy - 102;  // placed above the nozzles
            // The inlet arrow points down toward its nozzle and the outlet arrow, further on,
            // points up away from it. Each name sits 36 px and each temperature 24 px above the
            // arrow end.
            s.AppendLine($"  <line x1=\"{coldIn_x}\" y1=\"{coldArrowY - 32}\" x2=\"{coldIn_x}\" y2=\"{coldArrowY}\" stroke=\"#1a6fa0\" stroke-width=\"3\" marker-end=\"url(#ahB)\"/>");
            s.AppendLine($"  <text x=\"{coldIn_x}\" y=\"{coldArrowY - 36}\" text-anchor=\"middle\" fill=\"#0d4f78\" font-size=\"11\" font-weight=\"bold\">Cold In</text>");
            s.AppendLine($"  <text x=\"{coldIn_x}\" y=\"{coldArrowY - 24}\" text-anchor=\"middle\" fill=\"#0d4f78\" font-size=\"10\">{FmtT(tColdIn)}</text>");
            s.AppendLine($"  <line x1=\"{coldOut_x}\" y1=\"{coldArrowY}\" x2=\"{coldOut_x}\" y2=\"{coldArrowY - 32}\" stroke=\"#1a6fa0\" stroke-width=\"3\" marker-end=\"url(#ahB)\"/>");
            s.AppendLine($"  <text x=\"{coldOut_x}\" y=\"{coldArrowY - 36}\" text-anchor=\"middle\" fill=\"#0d4f78\" font-size=\"11\" font-weight=\"bold\">Cold Out</text>");
            s.AppendLine($"  <text x=\"{coldOut_x}\" y=\"{coldArrowY - 24}\" text-anchor=\"middle\" fill=\"#0d4f78\" font-size=\"10\">{FmtT(ahx.ColdSideOutletTemperature)}</text>");

            // Dimension line L above the cold-side arrows
            int dimY = coldArrowY - 46;
            // The dimension line spans only the shell body, x 185–575, at y 56 with short end
            // ticks; its length text converts through the selected distance unit.
            s.AppendLine($"  <line x1=\"185\" y1=\"{dimY}\" x2=\"575\" y2=\"{dimY}\" stroke=\"#7a92a4\" stroke-width=\"1\"/>");
            s.AppendLine($"  <line x1=\"185\"  y1=\"{dimY - 4}\" x2=\"185\"  y2=\"{dimY + 4}\" stroke=\"#7a92a4\" stroke-width=\"1\"/>");
            s.AppendLine($"  <line x1=\"575\" y1=\"{dimY - 4}\" x2=\"575\" y2=\"{dimY + 4}\" stroke=\"#7a92a4\" stroke-width=\"1\"/>");
            s.AppendLine($"  <text x=\"{380}\" y=\"{dimY-5}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">L\u00A0=\u00A0{F(geo.Tube_Length, su.distance)}</text>");

            // TEMA type + shell geometry box
            int rcx = 380;
            int rbw = 200;
            int rby = 184;
            int rbh = 46;
            // The box is 200 px wide, centred at x 380 and spanning y 184–230, over the middle of
            // the shell; its 80 % white fill keeps the three text lines readable over the guides
            // and baffles.
            s.AppendLine($"  <rect x=\"{rcx - rbw / 2}\" y=\"{rby}\" " +
                         $"width=\"{rbw}\" height=\"{rbh}\" fill=\"white\" fill-opacity=\"0.80\" rx=\"4\"/>");
            s.AppendLine($"  <text x=\"{rcx}\" y=\"{200}\" text-anchor=\"middle\" " +
                         $"fill=\"#4d6e87\" font-size=\"11\" font-weight=\"bold\">{temaLabel}</text>");
            s.AppendLine($"  <text x=\"{rcx}\" y=\"{214}\" text-anchor=\"middle\" " +
                         $"fill=\"#607d8b\" font-size=\"10\">ID\u00A0{geo.Shell_Di:N0}\u00A0mm</text>");
            // Shell diameter and baffle cut are printed whole with N0, so a 25.4 % cut shows as 25
            // %.
            s.AppendLine($"  <text x=\"{rcx}\" y=\"{227}\" text-anchor=\"middle\" " +
                         $"fill=\"#607d8b\" font-size=\"10\" font-style=\"italic\">" +
                         $"{baffleCount}\u00A0baffles\u00A0·\u00A0{geo.Shell_BaffleCut:N0}\u00A0% cut</text>");

            // Tube count and passes in the channel
            s.AppendLine($"  <text x=\"{606}\" y=\"{198}\" text-anchor=\"middle\" " +
                         $"fill=\"#4d6e87\" font-size=\"8\">{geo.Tube_NumberPerShell}\u00A0tubes</text>");
            s.AppendLine($"  <text x=\"{606}\" y=\"{210}\" text-anchor=\"middle\" " +
                         $"fill=\"#4d6e87\" font-size=\"8\">{geo.Tube_PassesPerShell}\u00A0pass</text>");

            // Section names along bottom
            const int botY = cy + 116;
            // The section names share y = cy + 116 = 320, below the tube-outlet nozzle flange,
            // which ends at 306.
            s.AppendLine($"  <text x=\"{155}\" y=\"{botY}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">Stationary Head</text>");
            s.AppendLine($"  <text x=\"{380}\"    y=\"{botY}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">Shell</text>");
            s.AppendLine($"  <text x=\"{606}\" y=\"{botY}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">Channel</text>");
            s.AppendLine($"  <text x=\"{665}\"    y=\"{botY}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">Front Head</text>");

            // Summary line as SVG text
            int tableY = botY + 24;
            // The bar separates the four summary figures on one SVG text line. SVG text does not
            // wrap, so the line's width grows with the formatted numbers and units.
            string sep = "│";
            // Duty is divided by 1000 before F; every heat-flow value passed to su.heatflow in
            // this file gets the same scaling, and a new heat-flow row should follow it.
            string s0 = "Area: " + F(ahx.Area, su.area)
                     + "  " + sep + "  U: " + F(ahx.OverallCoefficientCalc, su.heat_transf_coeff)
                     + "  " + sep + "  Duty: " + F(ahx.Q / 1000.0, su.heatflow)
                     + "  " + sep + "  LMTD: " + F(ahx.LMTD, su.deltaT);
            // Centred at x 420, the canvas midpoint, at y 344; the flow-arrangement line follows
            // 18 px lower at 362, inside the 410 px height.
            s.AppendLine($"  <text x=\"420\" y=\"{tableY}\" text-anchor=\"middle\" fill=\"#333\" font-size=\"11\">{s0}</text>");

            string flow = counter ? "Counter-Current" : "Co-Current";
            s.AppendLine($"  <text x=\"420\" y=\"{tableY + 18}\" text-anchor=\"middle\" " +
                         $"fill=\"#607d8b\" font-size=\"10\" font-style=\"italic\">Flow arrangement: {flow}</text>");

            s.AppendLine("</svg>");
            return s.ToString();
        }

        /// <summary>
        /// Builds the exchanger datasheet in a fixed order: title, schematic, both inlets,
        /// configuration, shell, tube and nozzle tables, thermal results split by side, vibration
        /// warnings, temperature and vapor-fraction charts, then both outlets. Ports 0 and 1 are
        /// taken as the hot and cold sides, matching the schematic.
        /// </summary>
        private string AdvancedHeatExchangerReport(AdvancedHeatExchanger ahx, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            var geo = ahx.STProperties;

            sb.AppendLine("# Process Datasheet — Advanced Shell-and-Tube Heat Exchanger");
            sb.AppendLine("## " + ahx.GraphicObject.Tag);
            // A description, when present, is written as an italic line after a blank line; a
            // blank description adds nothing.
            if (!string.IsNullOrWhiteSpace(ahx.ComponentDescription))
                sb.AppendLine("\n_" + ahx.ComponentDescription + "_");
            sb.AppendLine();
            sb.AppendLine("## Schematic");
            sb.AppendLine();
            // The SVG is inserted as raw markup, so the section shows a drawing only where the
            // Markdown viewer renders inline SVG.
            sb.AppendLine(AdvancedHeatExchangerSchematicSVG(ahx, su));

            sb.Append(StreamBlock("Hot Side — Inlet",  GetInlet(ahx, 0), su));
            sb.Append(StreamBlock("Cold Side — Inlet", GetInlet(ahx, 1), su));

            // ---- Configuration ----
            sb.AppendLine("## Configuration");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Calculation Mode",      ahx.CalculationMode.ToString()));
            sb.AppendLine(Row("Flow Direction",        ahx.FlowDir.ToString()));
            sb.AppendLine(Row("Number of Increments",  ahx.NumberOfIncrements.ToString()));
            sb.AppendLine(Row("Max Iterations",        ahx.MaxIterations.ToString()));
            sb.AppendLine(Row("Convergence Tolerance", N(ahx.Tolerance)));
            // Specification rows appear only for the nullable settings that hold a value; unset
            // ones are left out instead of showing N/A.
            if (ahx.OverallCoefficient.HasValue)
                sb.AppendLine(Row("Specified U (overall)",       F(ahx.OverallCoefficient.Value,   su.heat_transf_coeff)));
            if (ahx.HotSideOutletTemperatureSpec.HasValue)
                sb.AppendLine(Row("Hot Side Outlet T (spec)",    F(ahx.HotSideOutletTemperatureSpec.Value,  su.temperature)));
            if (ahx.ColdSideOutletTemperatureSpec.HasValue)
                sb.AppendLine(Row("Cold Side Outlet T (spec)",   F(ahx.ColdSideOutletTemperatureSpec.Value, su.temperature)));
            if (ahx.MaxShellPressureDrop.HasValue)
                sb.AppendLine(Row("Max Shell ΔP (spec)",         F(ahx.MaxShellPressureDrop.Value, su.deltaP)));
            if (ahx.MaxTubePressureDrop.HasValue)
                sb.AppendLine(Row("Max Tube ΔP (spec)",          F(ahx.MaxTubePressureDrop.Value,  su.deltaP)));
            sb.AppendLine();

            // ---- Shell Geometry ----
            sb.AppendLine("## Shell Geometry");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("TEMA Type",                   geo.Shell_TEMA_Type));
            // Dimensions labelled mm are printed as stored, without the unit system; only lengths
            // such as baffle spacing and tube length go through F.
            sb.AppendLine(Row("Shell Inside Diameter",       string.Format("{0:N1} mm", geo.Shell_Di)));
            sb.AppendLine(Row("Shell Passes",                geo.Shell_NumberOfPasses.ToString()));
            sb.AppendLine(Row("Shells in Series",            geo.Shell_NumberOfShellsInSeries.ToString()));
            sb.AppendLine(Row("Baffle Type",                 BaffleTypeName(geo.Shell_BaffleType)));
            // Orientation code 0 reads as Horizontal and any other value as Vertical; the
            // fluid-side rows below use the same 0-or-other split, with 0 meaning Hot.
            sb.AppendLine(Row("Baffle Orientation",          geo.Shell_BaffleOrientation == 0 ? "Horizontal" : "Vertical"));
            sb.AppendLine(Row("Baffle Cut",                  string.Format("{0:N1} %", geo.Shell_BaffleCut)));
            sb.AppendLine(Row("Central Baffle Spacing",      F(geo.Shell_BaffleSpacing, su.distance)));
            // The inlet and outlet baffle spacings appear only when positive; zero or negative
            // values leave the row out.
            if (geo.Shell_BaffleSpacingIn > 0)
                sb.AppendLine(Row("Inlet Baffle Spacing",    F(geo.Shell_BaffleSpacingIn, su.distance)));
            if (geo.Shell_BaffleSpacingOut > 0)
                sb.AppendLine(Row("Outlet Baffle Spacing",   F(geo.Shell_BaffleSpacingOut, su.distance)));
            sb.AppendLine(Row("Sealing Strip Pairs",         geo.Shell_SealingStrips.ToString()));
            sb.AppendLine(Row("Shell-Baffle Clearance",      string.Format("{0:N2} mm", geo.Shell_BaffleDiametralClearance)));
            sb.AppendLine(Row("Shell-Side Fluid",            geo.Shell_Fluid == 0 ? "Hot" : "Cold"));
            sb.AppendLine(Row("Shell-Side Fouling Factor",   string.Format("{0:E2} m²·K/W", geo.Shell_Fouling)));
            sb.AppendLine();

            // ---- Tube Geometry ----
            sb.AppendLine("## Tube Geometry");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Tube Outside Diameter",    string.Format("{0:N2} mm", geo.Tube_De)));
            sb.AppendLine(Row("Tube Inside Diameter",     string.Format("{0:N2} mm", geo.Tube_Di)));
            // Wall thickness is half the diameter difference, e.g. 25.40 mm OD and 21.18 mm ID
            // give 2.11 mm.
            sb.AppendLine(Row("Tube Wall Thickness",      string.Format("{0:N2} mm", (geo.Tube_De - geo.Tube_Di) / 2.0)));
            sb.AppendLine(Row("Tube Length",              F(geo.Tube_Length, su.distance)));
            sb.AppendLine(Row("Number of Tubes",          geo.Tube_NumberPerShell.ToString()));
            sb.AppendLine(Row("Tube Passes per Shell",    geo.Tube_PassesPerShell.ToString()));
            sb.AppendLine(Row("Tube Pitch",               string.Format("{0:N2} mm", geo.Tube_Pitch)));
            sb.AppendLine(Row("Tube Pitch Ratio (Pt/do)", string.Format("{0:N3}", geo.TubePitchRatio)));
            sb.AppendLine(Row("Tube Layout",              geo.Tube_Layout.ToString()));
            sb.AppendLine(Row("Tube Wall Conductivity",   string.Format("{0:N2} W/(m·K)", geo.Tube_ThermalConductivity)));
            sb.AppendLine(Row("Tube Roughness",           string.Format("{0:N3} mm", geo.Tube_Roughness)));
            sb.AppendLine(Row("Tube-Baffle Clearance",    string.Format("{0:N2} mm", geo.Tube_BaffleClearance)));
            sb.AppendLine(Row("Tube-Side Fluid",          geo.Tube_Fluid == 0 ? "Hot" : "Cold"));
            sb.AppendLine(Row("Tube-Side Fouling Factor", string.Format("{0:E2} m²·K/W", geo.Tube_Fouling)));
            sb.AppendLine();

            // ---- Nozzles ----
            sb.AppendLine("## Nozzles");
            sb.AppendLine();
            sb.AppendLine("| Nozzle | ID |");
            sb.AppendLine("|--------|----|");
            sb.AppendLine(Row("Shell-Side Inlet",  string.Format("{0:N1} mm", geo.Nozzle_ShellIn_Di)));
            sb.AppendLine(Row("Shell-Side Outlet", string.Format("{0:N1} mm", geo.Nozzle_ShellOut_Di)));
            sb.AppendLine(Row("Tube-Side Inlet",   string.Format("{0:N1} mm", geo.Nozzle_TubeIn_Di)));
            sb.AppendLine(Row("Tube-Side Outlet",  string.Format("{0:N1} mm", geo.Nozzle_TubeOut_Di)));
            sb.AppendLine();

            // ---- Thermal Results ----
            sb.AppendLine("## Thermal Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Duty (Q)",                    F(ahx.Q / 1000.0, su.heatflow)));
            sb.AppendLine(Row("LMTD",                        F(ahx.LMTD, su.deltaT)));
            sb.AppendLine(Row("LMTD Correction Factor (F)",  N(ahx.LMTD_F)));
            sb.AppendLine(Row("Heat Transfer Area",          F(ahx.Area, su.area)));
            sb.AppendLine(Row("Overall U (calculated)",      F(ahx.OverallCoefficientCalc, su.heat_transf_coeff)));
            // ThermalEfficiency goes through P, so it is treated as a fraction: 0.9 prints as
            // 90.00 %.
            sb.AppendLine(Row("Thermal Efficiency",          P(ahx.ThermalEfficiency)));
            sb.AppendLine(Row("Overall Fouling Factor",      string.Format("{0:E3} m²·K/W", ahx.OverallFoulingFactor)));
            sb.AppendLine();
            sb.AppendLine("### Hot Side");
            sb.AppendLine();
            sb.AppendLine("| Property | Value |");
            sb.AppendLine("|----------|-------|");
            sb.AppendLine(Row("Outlet Temperature",    F(ahx.HotSideOutletTemperature,  su.temperature)));
            // Each side takes the values of the side it flows on, as Shell_Fluid says (0: hot on the shell).
            bool shellHot = geo.Shell_Fluid == 0;
            sb.AppendLine(Row("Pressure Drop",         F(shellHot ? ahx.ShellSidePressureDrop : ahx.TubeSidePressureDrop, su.deltaP)));
            sb.AppendLine(Row("Film Coefficient",      F(shellHot ? ahx.ShellSideCoefficient : ahx.TubeSideCoefficient, su.heat_transf_coeff)));
            sb.AppendLine();
            sb.AppendLine("### Cold Side");
            sb.AppendLine();
            sb.AppendLine("| Property | Value |");
            sb.AppendLine("|----------|-------|");
            sb.AppendLine(Row("Outlet Temperature",    F(ahx.ColdSideOutletTemperature, su.temperature)));
            sb.AppendLine(Row("Pressure Drop",         F(shellHot ? ahx.TubeSidePressureDrop : ahx.ShellSidePressureDrop, su.deltaP)));
            sb.AppendLine(Row("Film Coefficient",      F(shellHot ? ahx.TubeSideCoefficient : ahx.ShellSideCoefficient, su.heat_transf_coeff)));
            sb.AppendLine();

            // ---- Warnings ----
            if (ahx.VibrationWarnings != null && ahx.VibrationWarnings.Count > 0)
            {
                // The section is written only for a non-null, non-empty warning list, with each
                // warning as one bullet.
                sb.AppendLine("## Vibration Analysis Warnings");
                sb.AppendLine();
                foreach (var w in ahx.VibrationWarnings)
                    sb.AppendLine("- ⚠ " + w);
                sb.AppendLine();
            }

            // ---- Temperature profile chart ----
            var tpHot  = ahx.TemperatureProfileHot;
            var tpCold = ahx.TemperatureProfileCold;
            // Both profiles need at least two points; otherwise the whole section, heading
            // included, is skipped.
            if (tpHot != null && tpCold != null && tpHot.Length > 1 && tpCold.Length > 1)
            {
                // The longer profile is cut to the shorter one's length. With equal lengths,
                // Downsample picks the same indices from each, so the two series stay aligned
                // point for point.
                int n = Math.Min(tpHot.Length, tpCold.Length);
                // Downsampling works on the SI values and conversion comes after, so the points
                // chosen do not depend on the unit system.
                var tH = Downsample(tpHot.Take(n).ToArray(), _maxChartPts)
                            .Select(v => Converter.ConvertFromSI(su.temperature, v)).ToArray();
                var tC = Downsample(tpCold.Take(n).ToArray(), _maxChartPts)
                            .Select(v => Converter.ConvertFromSI(su.temperature, v)).ToArray();
                var tLabels = StageLabels(tH.Length);

                sb.AppendLine("## Temperature Profile");
                sb.AppendLine();
                sb.Append(MermaidLineChart(
                    "Temperature Profile — " + ahx.GraphicObject.Tag,
                    tLabels,
                    "T [" + su.temperature + "]",
                    ("Hot Side",  tH),
                    ("Cold Side", tC)));
            }

            // ---- Vapor fraction profile chart ----
            var vfHot  = ahx.VaporFractionProfileHot;
            var vfCold = ahx.VaporFractionProfileCold;
            // Vapor fractions are dimensionless, so unlike the temperatures they are charted
            // without conversion; the same trimming and downsampling keeps both sides aligned.
            if (vfHot != null && vfCold != null && vfHot.Length > 1 && vfCold.Length > 1)
            {
                int n = Math.Min(vfHot.Length, vfCold.Length);
                var vH = Downsample(vfHot.Take(n).ToArray(), _maxChartPts);
                var vC = Downsample(vfCold.Take(n).ToArray(), _maxChartPts);
                var vLabels = StageLabels(vH.Length);

                sb.AppendLine("## Vapor Fraction Profile");
                sb.AppendLine();
                sb.Append(MermaidLineChart(
                    "Vapor Fraction Profile — " + ahx.GraphicObject.Tag,
                    vLabels,
                    "Vapor Mole Fraction [–]",
                    ("Hot Side",  vH),
                    ("Cold Side", vC)));
            }

            // ---- Streams summary ----
            sb.Append(StreamBlock("Hot Side — Outlet",  GetOutlet(ahx, 0), su));
            // Outlet 0 is the hot side and outlet 1 the cold side, the same pairing as the inlets.
            sb.Append(StreamBlock("Cold Side — Outlet", GetOutlet(ahx, 1), su));

            return sb.ToString();
        }

        /// <summary>
        /// Maps the baffle-type code to a name; codes outside 0–2 are shown as the bare number.
        /// </summary>
        private static string BaffleTypeName(int t)
        {
            switch (t)
            {
                case 0: return "Single-Segmental";
                case 1: return "Double-Segmental";
                case 2: return "No-Tubes-in-Window";
                default: return t.ToString();
            }
        }

        #endregion AdvancedHeatExchanger

        #region FiredHeater

        /// <summary>
        /// Builds the fired-heater datasheet: process inlet at index 0 and fuel at 1, configuration
        /// and section geometry from Config, then results from Results. Configuration tables are
        /// always written. When Results is null the report ends after the stack table, with no
        /// results, chart or outlet streams. Within the results, each subsection is skipped when
        /// its own object is null.
        /// </summary>
        private string FiredHeaterReport(FiredHeaterUnitOperation fh, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            var cfg = fh.Config;
            var r   = fh.Results;

            sb.AppendLine("# Process Datasheet — Fired Heater");
            sb.AppendLine("## " + fh.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(fh.ComponentDescription))
                sb.AppendLine("\n_" + fh.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Process — Inlet", GetInlet(fh, 0), su));
            sb.Append(StreamBlock("Fuel — Inlet",    GetInlet(fh, 1), su));

            // ---- Furnace Configuration ----
            sb.AppendLine("## Furnace Configuration");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Furnace Type",          cfg.FurnaceType.ToString()));
            sb.AppendLine(Row("Draft Type",            cfg.DraftType.ToString()));
            sb.AppendLine(Row("Specification Mode",    cfg.SpecMode.ToString()));
            sb.AppendLine(Row("Excess Air",            P(cfg.ExcessAir)));
            sb.AppendLine(Row("Wall Heat Loss",        P(cfg.WallHeatLossFraction)));
            // Only the outlet-temperature and duty modes add a specification row; any other mode
            // adds none.
            switch (cfg.SpecMode)
            {
                case FurnaceSpecMode.OutletTemperature:
                    sb.AppendLine(Row("Specified Outlet T",  F(fh.SpecifiedOutletTemperature, su.temperature)));
                    break;
                case FurnaceSpecMode.Duty:
                    sb.AppendLine(Row("Specified Duty",      F(fh.SpecifiedDuty / 1000.0, su.heatflow)));
                    break;
            }
            sb.AppendLine(Row("Internal HTC",          F(fh.InternalHeatTransferCoefficient, su.heat_transf_coeff)));
            sb.AppendLine();

            // ---- Radiant Section ----
            var rs = cfg.RadiantSection;
            sb.AppendLine("## Radiant Section Geometry");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Chamber Length",          F(rs.Length, su.distance)));
            sb.AppendLine(Row("Chamber Width",           F(rs.Width, su.distance)));
            sb.AppendLine(Row("Chamber Height",          F(rs.Height, su.distance)));
            sb.AppendLine(Row("Number of Tubes",         rs.NumberOfTubes.ToString()));
            sb.AppendLine(Row("Number of Passes",        rs.NumberOfPasses.ToString()));
            // Tube dimensions here are in metres, multiplied by 1000 for a fixed mm display, e.g.
            // 0.1143 becomes 114.3 mm; they bypass the selected unit system.
            sb.AppendLine(Row("Tube OD",                 string.Format("{0:N1} mm", rs.TubeOuterDiameter * 1000.0)));
            sb.AppendLine(Row("Tube Wall Thickness",     string.Format("{0:N1} mm", rs.TubeWallThickness * 1000.0)));
            sb.AppendLine(Row("Tube Effective Length",   F(rs.TubeEffectiveLength, su.distance)));
            sb.AppendLine(Row("Tube Pitch",              string.Format("{0:N1} mm", rs.TubePitch * 1000.0)));
            sb.AppendLine(Row("Tube-Wall Distance",      string.Format("{0:N1} mm", rs.TubeToWallDistance * 1000.0)));
            sb.AppendLine(Row("Tube Conductivity",       string.Format("{0:N1} W/(m·K)", rs.TubeThermalConductivity)));
            sb.AppendLine(Row("Tube Emissivity",         N(rs.TubeEmissivity)));
            sb.AppendLine(Row("Refractory Emissivity",   N(rs.RefractoryEmissivity)));
            sb.AppendLine(Row("Alpha Factor",            N(rs.AlphaFactor)));
            sb.AppendLine(Row("Total Tube Area",         F(rs.TotalTubeSurfaceArea, su.area)));
            sb.AppendLine();

            // ---- Convection Section ----
            var cs = cfg.ConvectionSection;
            sb.AppendLine("## Convection Section Geometry");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Number of Tubes",         cs.NumberOfTubes.ToString()));
            sb.AppendLine(Row("Number of Rows",          cs.NumberOfRows.ToString()));
            sb.AppendLine(Row("Tubes per Row",           cs.TubesPerRow.ToString()));
            sb.AppendLine(Row("Number of Passes",        cs.NumberOfPasses.ToString()));
            sb.AppendLine(Row("Tube OD",                 string.Format("{0:N1} mm", cs.TubeOuterDiameter * 1000.0)));
            sb.AppendLine(Row("Tube Wall Thickness",     string.Format("{0:N1} mm", cs.TubeWallThickness * 1000.0)));
            sb.AppendLine(Row("Tube Effective Length",   F(cs.TubeEffectiveLength, su.distance)));
            sb.AppendLine(Row("Transverse Pitch",        string.Format("{0:N1} mm", cs.TransversePitch * 1000.0)));
            sb.AppendLine(Row("Longitudinal Pitch",      string.Format("{0:N1} mm", cs.LongitudinalPitch * 1000.0)));
            sb.AppendLine(Row("Tube Arrangement",        cs.Arrangement.ToString()));
            sb.AppendLine(Row("Fin Type",                cs.FinType.ToString()));
            // Fin rows appear only for a non-bare fin type; for bare tubes the duct and area rows
            // follow the fin type directly.
            if (cs.FinType != FinType.Bare)
            {
                sb.AppendLine(Row("Fin Height",          string.Format("{0:N1} mm", cs.FinHeight * 1000.0)));
                sb.AppendLine(Row("Fin Thickness",       string.Format("{0:N2} mm", cs.FinThickness * 1000.0)));
                sb.AppendLine(Row("Fin Density",         string.Format("{0:N0} fins/m", cs.FinDensity)));
                sb.AppendLine(Row("Fin Conductivity",    string.Format("{0:N1} W/(m·K)", cs.FinThermalConductivity)));
            }
            sb.AppendLine(Row("Duct Width",              F(cs.DuctWidth, su.distance)));
            sb.AppendLine(Row("Duct Height",             F(cs.DuctHeight, su.distance)));
            sb.AppendLine(Row("Bare Tube Area",          F(cs.BareTubeSurfaceArea, su.area)));
            sb.AppendLine(Row("Effective Surface Area",  F(cs.EffectiveSurfaceArea, su.area)));
            sb.AppendLine();

            // ---- Shield Section (if enabled) ----
            if (cfg.ShieldSection.Enabled)
            {
                // The shield geometry table is written only when the configuration enables it; the
                // shield results section below is gated separately, on its own results object.
                var ss = cfg.ShieldSection;
                sb.AppendLine("## Shield Section Geometry");
                sb.AppendLine();
                sb.AppendLine("| Parameter | Value |");
                sb.AppendLine("|-----------|-------|");
                sb.AppendLine(Row("Number of Rows",          ss.NumberOfRows.ToString()));
                sb.AppendLine(Row("Number of Tubes",         ss.NumberOfTubes.ToString()));
                sb.AppendLine(Row("Tube OD",                 string.Format("{0:N1} mm", ss.TubeOuterDiameter * 1000.0)));
                sb.AppendLine(Row("Tube Effective Length",   F(ss.TubeEffectiveLength, su.distance)));
                sb.AppendLine(Row("Radiant Fraction",        P(ss.RadiantFraction)));
                sb.AppendLine(Row("Tube Surface Area",       F(ss.TubeSurfaceArea, su.area)));
                sb.AppendLine();
            }

            // ---- Stack ----
            var stack = cfg.Stack;
            sb.AppendLine("## Stack Configuration");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Stack Height",            F(stack.Height, su.distance)));
            sb.AppendLine(Row("Stack Inner Diameter",    F(stack.InnerDiameter, su.distance)));
            sb.AppendLine(Row("Ambient Temperature",     F(stack.AmbientTemperature, su.temperature)));
            sb.AppendLine(Row("Ambient Pressure",        F(stack.AmbientPressure, su.pressure)));
            // Relative humidity goes through P, so it is held as a fraction: 0.6 prints as 60.00
            // %.
            sb.AppendLine(Row("Relative Humidity",       P(stack.AmbientRelativeHumidity)));
            sb.AppendLine();

            // ---- Results (only if calculated) ----
            if (r == null)
            {
                sb.AppendLine("_Results not available — unit operation has not been calculated yet._");
                return sb.ToString();
            }

            sb.AppendLine("## Overall Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Total Duty Absorbed",           F(r.TotalDutyAbsorbed / 1000.0, su.heatflow)));
            sb.AppendLine(Row("Total Heat Released",           F(r.TotalHeatReleased / 1000.0, su.heatflow)));
            sb.AppendLine(Row("Thermal Efficiency",            P(r.ThermalEfficiency)));
            // Fuel consumption converts through the mass-flow unit, so the stored value is taken
            // as an SI mass flow.
            sb.AppendLine(Row("Fuel Consumption",              F(r.FuelConsumption, su.massflow)));
            sb.AppendLine(Row("Process Outlet Temperature",    F(r.ProcessOutletTemperature, su.temperature)));
            sb.AppendLine(Row("Flue Gas Outlet Temperature",   F(r.FlueGasOutletTemperature, su.temperature)));
            sb.AppendLine();

            // ---- Combustion ----
            if (r.Combustion != null)
            {
                var comb = r.Combustion;
                // The flue-gas composition is a five-value tuple taken apart in the order CO2,
                // H2O, N2, O2, SO2; reordering these names would mislabel the rows.
                var (xCO2, xH2O, xN2, xO2, xSO2) = comb.FlueGasMoleFractions;
                sb.AppendLine("## Combustion");
                sb.AppendLine();
                sb.AppendLine("| Property | Value |");
                sb.AppendLine("|----------|-------|");
                // LHV values are rescaled by hand, the molar one by 1000 to kJ/mol and the mass
                // one by 1e6 to MJ/kg, and are not tied to the selected unit system.
                sb.AppendLine(Row("Fuel LHV (molar)",             string.Format("{0:N2} kJ/mol", comb.LHV / 1000.0)));
                sb.AppendLine(Row("Fuel LHV (mass)",              string.Format("{0:N3} MJ/kg",  comb.LHVMass / 1e6)));
                sb.AppendLine(Row("Stoichiometric Air Flow",      string.Format("{0:N4} mol/s",  comb.StoichiometricAirMolarFlow)));
                sb.AppendLine(Row("Actual Air Flow",              F(comb.ActualAirMassFlow, su.massflow)));
                sb.AppendLine(Row("Heat Released (LHV basis)",    F(comb.HeatReleased / 1000.0, su.heatflow)));
                sb.AppendLine(Row("Adiabatic Flame Temperature",  F(comb.AdiabaticFlameTemperature, su.temperature)));
                sb.AppendLine(Row("Flue Gas Total Flow",          F(comb.FlueGasTotalMassFlow, su.massflow)));
                sb.AppendLine(Row("Flue Gas — CO₂",              string.Format("{0:N2} mol%", xCO2 * 100.0)));
                sb.AppendLine(Row("Flue Gas — H₂O",              string.Format("{0:N2} mol%", xH2O * 100.0)));
                sb.AppendLine(Row("Flue Gas — N₂",               string.Format("{0:N2} mol%", xN2 * 100.0)));
                sb.AppendLine(Row("Flue Gas — O₂ (excess)",      string.Format("{0:N2} mol%", xO2 * 100.0)));
                // SO₂ gets four decimals instead of two, so a fraction of 0.000012 still shows as
                // 0.0012 mol%.
                sb.AppendLine(Row("Flue Gas — SO₂",              string.Format("{0:N4} mol%", xSO2 * 100.0)));
                sb.AppendLine();
            }

            // ---- Radiant Section Results ----
            if (r.RadiantSection != null)
            {
                var rsr = r.RadiantSection;
                sb.AppendLine("## Radiant Section Results");
                sb.AppendLine();
                sb.AppendLine("| Property | Value |");
                sb.AppendLine("|----------|-------|");
                sb.AppendLine(Row("Duty Absorbed",               F(rsr.DutyAbsorbed / 1000.0, su.heatflow)));
                sb.AppendLine(Row("Fraction of Total Duty",      P(rsr.FractionOfTotalDuty)));
                sb.AppendLine(Row("Bridgewall Temperature",      F(rsr.BridgewallTemperature, su.temperature)));
                // Heat fluxes are divided by 1000 and labelled kW/m² directly instead of being
                // converted through the unit system.
                sb.AppendLine(Row("Average Heat Flux",           string.Format("{0:N2} kW/m²", rsr.AverageHeatFlux / 1000.0)));
                sb.AppendLine(Row("Maximum Heat Flux",           string.Format("{0:N2} kW/m²", rsr.MaxHeatFlux / 1000.0)));
                sb.AppendLine(Row("Avg Tube Skin Temperature",   F(rsr.AverageTubeSkinTemperature, su.temperature)));
                sb.AppendLine(Row("Max Tube Skin Temperature",   F(rsr.MaxTubeSkinTemperature, su.temperature)));
                sb.AppendLine(Row("Gas Emissivity",              N(rsr.GasEmissivity)));
                sb.AppendLine(Row("Exchange Factor",             N(rsr.ExchangeFactor)));
                sb.AppendLine(Row("Mean Beam Length",            F(rsr.MeanBeamLength, su.distance)));
                sb.AppendLine();
            }

            // ---- Shield Section Results ----
            if (r.ShieldSection != null)
            {
                var ssr = r.ShieldSection;
                sb.AppendLine("## Shield Section Results");
                sb.AppendLine();
                sb.AppendLine("| Property | Value |");
                sb.AppendLine("|----------|-------|");
                sb.AppendLine(Row("Duty Absorbed",            F(ssr.DutyAbsorbed / 1000.0, su.heatflow)));
                sb.AppendLine(Row("Gas Outlet Temperature",   F(ssr.GasOutletTemperature, su.temperature)));
                sb.AppendLine();
            }

            // ---- Convection Section Results ----
            if (r.ConvectionSection != null)
            {
                var csr = r.ConvectionSection;
                sb.AppendLine("## Convection Section Results");
                sb.AppendLine();
                sb.AppendLine("| Property | Value |");
                sb.AppendLine("|----------|-------|");
                sb.AppendLine(Row("Duty Absorbed",               F(csr.DutyAbsorbed / 1000.0, su.heatflow)));
                sb.AppendLine(Row("Flue Gas Outlet Temperature", F(csr.FlueGasOutletTemperature, su.temperature)));
                sb.AppendLine(Row("Process Fluid Outlet Temperature", F(csr.ProcessFluidOutletTemperature, su.temperature)));
                sb.AppendLine(Row("Overall U",                   F(csr.OverallHeatTransferCoefficient, su.heat_transf_coeff)));
                sb.AppendLine(Row("External h (gas side)",       F(csr.ExternalHeatTransferCoefficient, su.heat_transf_coeff)));
                sb.AppendLine(Row("LMTD",                        F(csr.LMTD, su.deltaT)));
                sb.AppendLine(Row("Flue Gas Reynolds Number",    string.Format("{0:N0}", csr.ReynoldsNumber)));
                // Fin efficiency is listed only when it is below 1.0; a value of 1 or more leaves
                // the row out.
                if (csr.FinEfficiency < 1.0)
                    sb.AppendLine(Row("Fin Efficiency",          P(csr.FinEfficiency)));
                sb.AppendLine();
            }

            // ---- Draft and Emissions ----
            if (r.DraftAndEmissions != null)
            {
                var dr = r.DraftAndEmissions;
                sb.AppendLine("## Stack — Draft and Emissions");
                sb.AppendLine();
                sb.AppendLine("| Property | Value |");
                sb.AppendLine("|----------|-------|");
                sb.AppendLine(Row("Thermal Efficiency",          P(dr.ThermalEfficiency)));
                sb.AppendLine(Row("Stack Loss",                  P(dr.StackLoss)));
                sb.AppendLine(Row("Wall Loss",                   P(dr.WallLoss)));
                sb.AppendLine(Row("Stack Exit Temperature",      F(dr.StackExitTemperature, su.temperature)));
                // This table uses fixed units. CO₂ is multiplied by 3600 for kg/h, and SO₂ and NOₓ
                // by 3600 and 1000 for g/h, so those sources are kg per second.
                sb.AppendLine(Row("Available Draft",             string.Format("{0:N2} Pa", dr.AvailableDraft)));
                sb.AppendLine(Row("Net Draft",                   string.Format("{0:N2} Pa", dr.NetDraft)));
                sb.AppendLine(Row("Stack Velocity",              string.Format("{0:N2} m/s",  dr.StackVelocity)));
                sb.AppendLine(Row("CO₂ Mass Flow",               string.Format("{0:N2} kg/h", dr.CO2MassFlow * 3600.0)));
                sb.AppendLine(Row("SO₂ Mass Flow",               string.Format("{0:N2} g/h",  dr.SO2MassFlow * 3600.0 * 1000.0)));
                sb.AppendLine(Row("NOₓ Concentration",           string.Format("{0:N1} mg/Nm³", dr.NOxConcentration)));
                sb.AppendLine(Row("NOₓ Mass Flow",               string.Format("{0:N2} g/h",  dr.NOxMassFlow * 3600.0 * 1000.0)));
                sb.AppendLine();
            }

            // ---- Temperature Profile chart ----
            if (r.TemperatureProfile != null && r.TemperatureProfile.Count > 1)
            {
                // Temperature profile stores (label, processT_SI, gasT_SI) tuples
                var tpLabels = r.TemperatureProfile.Select(p => "\"" + p.Item1 + "\"").ToArray();
                // Process and gas temperatures are converted to the display unit up front, in the
                // same order as the labels, so index i in all three arrays refers to the same
                // profile point.
                var tpProc   = r.TemperatureProfile.Select(p => Converter.ConvertFromSI(su.temperature, p.Item2)).ToArray();
                var tpGas    = r.TemperatureProfile.Select(p => Converter.ConvertFromSI(su.temperature, p.Item3)).ToArray();

                // Downsample if too many points
                if (tpLabels.Length > _maxChartPts)
                {
                    // Thins the index list 0..n−1 instead of each array, then maps the chosen
                    // indices back, which keeps labels and both series aligned. For example, 45
                    // points give step 44/29 ≈ 1.517 and indices 0, 2, 3, 5, … 44.
                    var idxArr = Downsample(Enumerable.Range(0, tpLabels.Length).Select(i => (double)i).ToArray(), _maxChartPts);
                    tpLabels = idxArr.Select(i => tpLabels[(int)i]).ToArray();
                    tpProc   = idxArr.Select(i => tpProc[(int)i]).ToArray();
                    tpGas    = idxArr.Select(i => tpGas[(int)i]).ToArray();
                }

                sb.AppendLine("## Temperature Profile");
                sb.AppendLine();
                sb.Append(MermaidLineChart(
                    "Temperature Profile — " + fh.GraphicObject.Tag,
                    tpLabels,
                    "T [" + su.temperature + "]",
                    ("Process Fluid", tpProc),
                    ("Flue Gas",      tpGas)));
            }

            // ---- Streams ----
            sb.Append(StreamBlock("Process — Outlet", GetOutlet(fh, 0), su));
            // Outlet 0 is the process outlet and outlet 1 the flue gas.
            sb.Append(StreamBlock("Flue Gas — Outlet", GetOutlet(fh, 1), su));

            return sb.ToString();
        }

        #endregion FiredHeater

        #region ZeoliteAdsorber

        /// <summary>
        /// Builds the zeolite adsorber datasheet from Config and Results: the feed inlet, operating
        /// configuration, PSA parameters in PSA mode, bed geometry and an isotherm table, then
        /// results. A null Results ends the report after the configuration tables, leaving out
        /// operating conditions, loadings, performance, cycle steps and both outlets.
        /// </summary>
        private string ZeoliteAdsorberReport(ZeoliteAdsorberUnitOperation za, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            var cfg = za.Config;
            var r   = za.Results;

            sb.AppendLine("# Process Datasheet — Zeolite Adsorber");
            sb.AppendLine("## " + za.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(za.ComponentDescription))
                sb.AppendLine("\n_" + za.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Feed — Inlet", GetInlet(za, 0), su));

            // ---- Configuration ----
            sb.AppendLine("## Operating Configuration");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Operation Mode",                   cfg.OperationMode.ToString()));
            sb.AppendLine(Row("Isotherm Model",                   cfg.IsothermModel.ToString()));
            sb.AppendLine(Row("Zeolite Preset",                   cfg.Preset.ToString()));
            sb.AppendLine(Row("Regeneration Mode",                cfg.RegenerationMode.ToString()));
            sb.AppendLine(Row("Use Inlet Temperature",            cfg.UseInletTemperature ? "Yes" : "No"));
            // Adsorption temperature is shown as a setting only when the inlet temperature is not
            // used.
            if (!cfg.UseInletTemperature)
                sb.AppendLine(Row("Adsorption Temperature",       F(cfg.AdsorptionTemperature, su.temperature)));
            sb.AppendLine(Row("Desorption Pressure",              F(cfg.DesorptionPressure, su.pressure)));
            sb.AppendLine(Row("Desorption Temperature",           F(cfg.DesorptionTemperature, su.temperature)));
            sb.AppendLine();

            // PSA cycle time and fractions are shown only in PSA mode; the fractions go through P,
            // so they are held as fractions, not percents.
            if (cfg.OperationMode == OperationMode.PSACycle)
            {
                sb.AppendLine("## PSA Cycle Parameters");
                sb.AppendLine();
                sb.AppendLine("| Parameter | Value |");
                sb.AppendLine("|-----------|-------|");
                sb.AppendLine(Row("Total Cycle Time",             string.Format("{0:N1} s", cfg.CycleTime)));
                sb.AppendLine(Row("Purge Fraction",               P(cfg.PurgeFraction)));
                sb.AppendLine(Row("Pressurisation Time Fraction", P(cfg.PressurisationTimeFraction)));
                sb.AppendLine();
            }

            // ---- Bed Geometry ----
            var bed = cfg.Bed;
            sb.AppendLine("## Bed Geometry");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Number of Beds",             bed.NumberOfBeds.ToString()));
            sb.AppendLine(Row("Adsorbent Mass (total)",     F(bed.AdsorbentMass, su.mass)));
            sb.AppendLine(Row("Bulk Density",               string.Format("{0:N1} kg/m³", bed.BulkDensity)));
            sb.AppendLine(Row("Void Fraction",              N(bed.VoidFraction)));
            sb.AppendLine(Row("Bed Volume",                 string.Format("{0:N3} m³", bed.BedVolume)));
            // Optional dimensions print only when positive; a positive particle diameter also
            // brings in the sphericity row.
            if (bed.VesselDiameter > 0)
                sb.AppendLine(Row("Vessel Diameter",        F(bed.VesselDiameter, su.distance)));
            if (bed.BedLength > 0)
                sb.AppendLine(Row("Bed Length",             F(bed.BedLength, su.distance)));
            if (bed.ParticleDiameter > 0)
            {
                sb.AppendLine(Row("Particle Diameter",      string.Format("{0:N2} mm", bed.ParticleDiameter * 1000.0)));
                sb.AppendLine(Row("Particle Sphericity",    N(bed.ParticleSphericity)));
            }
            sb.AppendLine();

            // ---- Isotherm parameters ----
            if (cfg.ComponentData != null && cfg.ComponentData.Count > 0)
            {
                // The table layout follows the selected isotherm model, and a model without a case
                // here writes the heading with no table. Enthalpies are divided by 1000 for
                // kJ/mol, and b₀ and KF use exponent format.
                sb.AppendLine("## Isotherm Parameters");
                sb.AppendLine();
                switch (cfg.IsothermModel)
                {
                    case IsothermModel.Langmuir:
                        sb.AppendLine("| Component | qSat₁ [mol/kg] | b₀₁ [Pa⁻¹] | ΔH₁ [kJ/mol] |");
                        sb.AppendLine("|-----------|--------------|------------|--------------|");
                        foreach (var cd in cfg.ComponentData)
                            sb.AppendLine(string.Format("| {0} | {1:N4} | {2:E2} | {3:N2} |",
                                cd.ComponentName, cd.qSat1, cd.b0_1, cd.dH1 / 1000.0));
                        break;
                    // The dual-site table repeats the three Langmuir parameters for each site,
                    // with three decimals for capacities and one for enthalpies.
                    case IsothermModel.DualSiteLangmuir:
                        sb.AppendLine("| Component | qSat₁ | b₀₁ | ΔH₁ | qSat₂ | b₀₂ | ΔH₂ |");
                        sb.AppendLine("|-----------|-------|-----|-----|-------|-----|-----|");
                        foreach (var cd in cfg.ComponentData)
                            sb.AppendLine(string.Format("| {0} | {1:N3} | {2:E2} | {3:N1} | {4:N3} | {5:E2} | {6:N1} |",
                                cd.ComponentName, cd.qSat1, cd.b0_1, cd.dH1 / 1000.0,
                                cd.qSat2, cd.b0_2, cd.dH2 / 1000.0));
                        break;
                    case IsothermModel.Freundlich:
                        sb.AppendLine("| Component | KF | nF |");
                        sb.AppendLine("|-----------|----|----|");
                        foreach (var cd in cfg.ComponentData)
                            sb.AppendLine(string.Format("| {0} | {1:E3} | {2:N3} |",
                                cd.ComponentName, cd.KF, cd.nF));
                        break;
                }
                sb.AppendLine();
            }

            if (r == null)
            {
                sb.AppendLine("_Results not available — unit operation has not been calculated yet._");
                return sb.ToString();
            }

            // ---- Operating conditions ----
            sb.AppendLine("## Operating Conditions");
            sb.AppendLine();
            sb.AppendLine("| Condition | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Adsorption Temperature",  F(r.AdsorptionTemperature, su.temperature)));
            sb.AppendLine(Row("Adsorption Pressure",     F(r.AdsorptionPressure, su.pressure)));
            sb.AppendLine(Row("Desorption Temperature",  F(r.DesorptionTemperature, su.temperature)));
            sb.AppendLine(Row("Desorption Pressure",     F(r.DesorptionPressure, su.pressure)));
            sb.AppendLine();

            // ---- Per-component loading ----
            if (r.ComponentResults != null && r.ComponentResults.Count > 0)
            {
                sb.AppendLine("## Per-Component Loading");
                sb.AppendLine();
                // Δq is printed from the result's own working-capacity value, not recomputed from
                // q_ads − q_des; adsorbed flow is multiplied by 1000 for mmol/s.
                sb.AppendLine("| Component | q_ads [mol/kg] | q_des [mol/kg] | Δq [mol/kg] | F_ads [mmol/s] |");
                sb.AppendLine("|-----------|---------------|----------------|-------------|----------------|");
                foreach (var cr in r.ComponentResults)
                    sb.AppendLine(string.Format("| {0} | {1:N4} | {2:N4} | ", cr.ComponentName, cr.LoadingAdsorption, cr.LoadingDesorption) +
                                  string.Format("{0:N4} | {1:N4} |", cr.WorkingCapacity, cr.AdsorbedMolarFlow * 1000.0));
                sb.AppendLine();
            }

            // ---- Streams ----
            sb.AppendLine("## Stream Summary");
            sb.AppendLine();
            sb.AppendLine("| Stream | Molar Flow |");
            sb.AppendLine("|--------|-----------|");
            sb.AppendLine(Row("Feed",       F(r.FeedMolarFlow, su.molarflow)));
            sb.AppendLine(Row("Raffinate",  F(r.RaffinateMolarFlow, su.molarflow)));
            sb.AppendLine(Row("Desorbate",  F(r.DesorbateMolarFlow, su.molarflow)));
            sb.AppendLine();

            // ---- Performance ----
            sb.AppendLine("## Separation Performance");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value |");
            sb.AppendLine("|--------|-------|");
            // The key-component name row is skipped when blank, but recovery and both purities are
            // always printed, as fractions through P.
            if (!string.IsNullOrWhiteSpace(r.KeyComponentName))
                sb.AppendLine(Row("Key Component",           r.KeyComponentName));
            sb.AppendLine(Row("Key Component Recovery",      P(r.KeyComponentRecovery)));
            sb.AppendLine(Row("Desorbate Purity (key comp.)",P(r.KeyComponentPurityDesorbate)));
            sb.AppendLine(Row("Raffinate Purity (key comp.)",P(r.KeyComponentPurityRaffinate)));
            sb.AppendLine(Row("Heat of Adsorption",          F(r.HeatOfAdsorption / 1000.0, su.heatflow)));
            // The Ergun pressure-drop row appears only for a positive drop.
            if (r.PressureDrop > 0)
                sb.AppendLine(Row("Bed Pressure Drop (Ergun)", F(r.PressureDrop, su.deltaP)));
            sb.AppendLine();

            // ---- Cycle steps (PSA) ----
            if (r.CycleSteps != null && r.CycleSteps.Count > 0)
            {
                sb.AppendLine("## PSA Cycle Steps");
                sb.AppendLine();
                sb.AppendLine("| Step | Duration [s] | End Pressure | Moles Exchanged [mmol] |");
                sb.AppendLine("|------|-------------|-------------|------------------------|");
                // Each step converts its end pressure inline and puts the unit label in the same
                // cell; duration stays in seconds, and moles exchanged are scaled by 1000 to mmol.
                foreach (var cs in r.CycleSteps)
                    sb.AppendLine(string.Format("| {0} | {1:N1} | ", cs.StepName, cs.Duration) +
                                  string.Format("{0:N4} {1} | ", Converter.ConvertFromSI(su.pressure, cs.EndPressure), su.pressure) +
                                  string.Format("{0:N4} |", cs.MolesExchanged * 1000.0));
                sb.AppendLine();
                // The purge flow row follows the steps table after a blank line and is written
                // only when cycle steps exist.
                sb.AppendLine(Row("Purge Molar Flow", F(r.PurgeMolarFlow, su.molarflow)));
                sb.AppendLine();
            }

            // ---- Streams ----
            sb.Append(StreamBlock("Raffinate — Outlet",  GetOutlet(za, 0), su));
            // Outlet 0 is the raffinate and outlet 1 the desorbate.
            sb.Append(StreamBlock("Desorbate — Outlet",  GetOutlet(za, 1), su));

            return sb.ToString();
        }

        #endregion ZeoliteAdsorber

        #region CopperBedMercuryAdsorber

        /// <summary>
        /// Builds the copper-bed mercury adsorber datasheet: the feed inlet, sorbent configuration,
        /// parameters of the chosen model and bed geometry. When Results is not null it adds
        /// operating conditions, concentrations, removal, bed lifetime, the breakthrough analysis
        /// and the treated-gas outlet. One inlet and one outlet are read, both at index 0.
        /// </summary>
        private string CopperBedReport(CopperBedMercuryAdsorberUnitOperation cb, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            var cfg = cb.Config;
            var r   = cb.Results;

            sb.AppendLine("# Process Datasheet — Copper Bed Mercury Adsorber");
            sb.AppendLine("## " + cb.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(cb.ComponentDescription))
                sb.AppendLine("\n_" + cb.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Feed — Inlet", GetInlet(cb, 0), su));

            // ---- Configuration ----
            sb.AppendLine("## Sorbent Configuration");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Operation Mode",                     cfg.OperationMode.ToString()));
            sb.AppendLine(Row("Sorbent Preset",                     cfg.SorbentPreset.ToString()));
            sb.AppendLine(Row("Mercury Compound Name",              cfg.HgCompoundName));
            sb.AppendLine(Row("Use Stream Hg Concentration",        cfg.UseStreamHgConcentration ? "Yes" : "No"));
            // The specified inlet concentration is listed only when the stream's own Hg
            // concentration is not used.
            if (!cfg.UseStreamHgConcentration)
                sb.AppendLine(Row("Specified Inlet Hg",             string.Format("{0:N2} µg/Nm³", cfg.InletHgConcentrationNm3)));
            sb.AppendLine(Row("Breakthrough Concentration",         string.Format("{0:N4} µg/Nm³", cfg.BreakthroughConcentrationNm3)));
            sb.AppendLine(Row("Use Inlet Temperature",              cfg.UseInletTemperature ? "Yes" : "No"));
            if (!cfg.UseInletTemperature)
                sb.AppendLine(Row("Operating Temperature",          F(cfg.OperatingTemperature, su.temperature)));
            sb.AppendLine();

            // Capacity-based model parameters
            if (cfg.OperationMode == CopperBedOperationMode.CapacityBased)
            {
                // The capacity-based and Wheeler-Jonas sections are each tied to their own mode
                // value, so at most one is written; any other mode writes neither.
                sb.AppendLine("## Capacity-Based Model Parameters");
                sb.AppendLine();
                sb.AppendLine("| Parameter | Value |");
                sb.AppendLine("|-----------|-------|");
                sb.AppendLine(Row("Max Hg Capacity", string.Format("{0:N2} mg Hg/g sorbent", cfg.MaxHgCapacity)));
                sb.AppendLine();
            }

            // Wheeler-Jonas model parameters
            if (cfg.OperationMode == CopperBedOperationMode.WheelerJonas)
            {
                sb.AppendLine("## Wheeler-Jonas Model Parameters");
                sb.AppendLine();
                sb.AppendLine("| Parameter | Value |");
                sb.AppendLine("|-----------|-------|");
                sb.AppendLine(Row("Isotherm Model",        cfg.IsothermModel.ToString()));
                // Only Langmuir and Freundlich add isotherm rows; the mass-transfer coefficient
                // and bed age follow whatever the isotherm model.
                switch (cfg.IsothermModel)
                {
                    case HgIsothermModel.Langmuir:
                        sb.AppendLine(Row("qSat (Langmuir)",  string.Format("{0:N4} mol Hg/kg sorbent", cfg.qSat)));
                        sb.AppendLine(Row("b₀ (Langmuir)",    string.Format("{0:E2} Pa⁻¹", cfg.b0)));
                        sb.AppendLine(Row("ΔH (chemisorption)", string.Format("{0:N1} kJ/mol", cfg.dH / 1000.0)));
                        break;
                    case HgIsothermModel.Freundlich:
                        sb.AppendLine(Row("KF (Freundlich)",  string.Format("{0:E3} mol/(kg·Pa^(1/n))", cfg.K_F)));
                        sb.AppendLine(Row("nF (Freundlich)",  string.Format("{0:N3}", cfg.n_F)));
                        break;
                }
                sb.AppendLine(Row("Mass-Transfer Coefficient (k_v)", string.Format("{0:E3} s⁻¹", cfg.k_v)));
                sb.AppendLine(Row("Current Bed Age",          string.Format("{0:N2} h", cfg.BedAgeHours)));
                sb.AppendLine();
            }

            // ---- Bed Geometry ----
            var bed = cfg.Bed;
            sb.AppendLine("## Bed Geometry");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Sorbent Mass",       F(bed.SorbentMass, su.mass)));
            sb.AppendLine(Row("Bulk Density",       string.Format("{0:N1} kg/m³", bed.BulkDensity)));
            sb.AppendLine(Row("Void Fraction",      N(bed.VoidFraction)));
            sb.AppendLine(Row("Bed Volume",         string.Format("{0:N3} m³", bed.BedVolume)));
            if (bed.VesselDiameter > 0)
                sb.AppendLine(Row("Vessel Diameter", F(bed.VesselDiameter, su.distance)));
            if (bed.BedLength > 0)
                sb.AppendLine(Row("Bed Length",      F(bed.BedLength, su.distance)));
            if (bed.ParticleDiameter > 0)
            {
                sb.AppendLine(Row("Particle Diameter", string.Format("{0:N2} mm", bed.ParticleDiameter * 1000.0)));
                sb.AppendLine(Row("Sphericity",       N(bed.ParticleSphericity)));
            }
            sb.AppendLine();

            if (r == null)
            {
                sb.AppendLine("_Results not available — unit operation has not been calculated yet._");
                return sb.ToString();
            }

            // ---- Operating conditions ----
            sb.AppendLine("## Operating Conditions");
            sb.AppendLine();
            sb.AppendLine("| Condition | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Temperature",          F(r.Temperature, su.temperature)));
            sb.AppendLine(Row("Pressure",             F(r.Pressure, su.pressure)));
            sb.AppendLine(Row("Feed Molar Flow",      F(r.FeedMolarFlow, su.molarflow)));
            sb.AppendLine(Row("Actual Volumetric Flow", F(r.ActualVolumetricFlow, su.volumetricFlow)));
            // Standard volumetric flow is printed in Nm³/h straight from the result, outside the
            // unit system.
            sb.AppendLine(Row("Standard Vol. Flow",   string.Format("{0:N2} Nm³/h", r.StandardVolumetricFlowNm3h)));
            sb.AppendLine();

            // ---- Concentrations ----
            sb.AppendLine("## Mercury Concentrations");
            sb.AppendLine();
            sb.AppendLine("| Property | Actual [µg/m³] | Normal [µg/Nm³] |");
            sb.AppendLine("|----------|---------------|----------------|");
            // Each concentration row holds the actual and normal-condition values side by side, in
            // the header's column order.
            sb.AppendLine(string.Format("| Inlet Hg  | {0:N4} | {1:N4} |", r.InletHgConcentration, r.InletHgConcentrationNm3));
            sb.AppendLine(string.Format("| Outlet Hg | {0:N4} | {1:N4} |", r.OutletHgConcentration, r.OutletHgConcentrationNm3));
            sb.AppendLine();

            // ---- Removal ----
            sb.AppendLine("## Removal Performance");
            sb.AppendLine();
            sb.AppendLine("| Metric | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Hg Removal Efficiency",    P(r.HgRemovalEfficiency)));
            sb.AppendLine(Row("Hg Removed (mass flow)",   string.Format("{0:N4} µg/s", r.HgRemovedMassFlow)));
            // Molar removal is scaled by 1e9 to nmol/s, so the stored value is taken as mol/s; the
            // mass flow is printed as stored with a µg/s label.
            sb.AppendLine(Row("Hg Removed (molar)",       string.Format("{0:N4} nmol/s", r.HgRemovedMolarFlow * 1e9)));
            sb.AppendLine();

            // ---- Sorbent Bed State ----
            sb.AppendLine("## Sorbent State & Bed Lifetime");
            sb.AppendLine();
            sb.AppendLine("| Property | Value |");
            sb.AppendLine("|----------|-------|");
            sb.AppendLine(Row("Equilibrium Hg Capacity",  string.Format("{0:N4} mg Hg/g sorbent", r.EquilibriumCapacity)));
            // Total capacity is shown in grams (kg × 1000) and in kilograms, e.g. 0.0125 kg prints
            // as "12.50 g Hg  (0.0125 kg Hg)".
            sb.AppendLine(Row("Total Bed Capacity",       string.Format("{0:N2} g Hg  ({1:N4} kg Hg)", r.TotalBedCapacityKg * 1000.0, r.TotalBedCapacityKg)));
            // Hours come from BedLifetimeSeconds / 3600, while days come from the separate
            // BedLifetimeDays result.
            sb.AppendLine(Row("Bed Lifetime",             string.Format("{0:N1} days  ({1:N1} h)", r.BedLifetimeDays, r.BedLifetimeSeconds / 3600.0)));
            // The saturation and pressure-drop rows print only for positive values.
            if (r.BedSaturationFraction > 0)
                sb.AppendLine(Row("Bed Saturation",       P(r.BedSaturationFraction)));
            if (r.PressureDrop > 0)
                sb.AppendLine(Row("Bed Pressure Drop (Ergun)",  F(r.PressureDrop, su.deltaP)));
            sb.AppendLine();

            // ---- Wheeler-Jonas breakthrough results ----
            if (r.StoichiometricBreakthroughTime > 0)
            {
                // The breakthrough section is gated on a positive stoichiometric time, not on the
                // operation mode; times are converted from seconds using 86400 s per day and 3600
                // s per hour.
                sb.AppendLine("## Wheeler-Jonas Breakthrough Analysis");
                sb.AppendLine();
                sb.AppendLine("| Property | Value |");
                sb.AppendLine("|----------|-------|");
                sb.AppendLine(Row("Stoichiometric Breakthrough Time",   string.Format("{0:N2} days  ({1:N2} h)", r.StoichiometricBreakthroughTime / 86400.0, r.StoichiometricBreakthroughTime / 3600.0)));
                sb.AppendLine(Row("Mass-Transfer Correction (Δt)",      string.Format("{0:N2} h  ({1:N0} s)", r.MassTransferCorrection / 3600.0, r.MassTransferCorrection)));
                // The predicted breakthrough time is the same BedLifetimeSeconds shown in the
                // lifetime table, here expressed in days.
                sb.AppendLine(Row("Predicted Breakthrough Time (t_b)",  string.Format("{0:N2} days", r.BedLifetimeSeconds / 86400.0)));
                sb.AppendLine();
            }

            // ---- Outlet stream ----
            sb.Append(StreamBlock("Treated Gas — Outlet", GetOutlet(cb, 0), su));

            return sb.ToString();
        }

        #endregion CopperBedMercuryAdsorber
    }
}
