/*
 * Builds Markdown report text for pipe segments, component separators and reactors. PipeReport is
 * the largest path: it writes a heading, an inline SVG elevation diagram from PipeSchematicSVG,
 * the inlet stream block, configuration and profile tables, Mermaid line charts built from
 * per-section results, a results table and the outlet stream block. ComponentSeparatorReport
 * follows the same inlet, specifications, results and outlets layout. The two reactor helpers
 * write into a StringBuilder the caller passes in, so reactor reports can combine them with their
 * own sections. Every section relies on the class's shared helpers F, N, Row, StreamBlock,
 * GetInlet, GetOutlet, Downsample and MermaidLineChart.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using static System.FormattableString;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.Extensions.MarkdownReports
{
    public partial class MarkdownReportsExtension : IUnitOperationExtension
    {
        // Generates an inline SVG elevation profile diagram with
        // pipe schematic, arrows, junction markers, and node values.
        private static string PipeSchematicSVG(WELNOLIO.UnitOperations.UnitOperations.Pipe p, IUnitsOfMeasure su)
        {
            // A missing Profile or an empty Sections collection yields an empty string, and
            // PipeReport then leaves out the whole Schematic heading.
            var sections = p.Profile?.Sections;
            if (sections == null || sections.Count == 0) return string.Empty;

            // Sorting by key fixes the left-to-right drawing order, so section k is always drawn
            // after every section with a smaller key.
            var ordered = sections.OrderBy(kv => kv.Key)
                                  .Select(kv => kv.Value)
                                  .ToList();
            int n = ordered.Count;

            // Cumulative length and elevation
            var cumLen = new double[n + 1];
            var cumElev = new double[n + 1];
            // There are n+1 nodes, and node 0 sits at length 0 and elevation 0. Example:
            // Comprimento 100 and 300 with Elevacao 10 and -30 give cumLen [0,100,400] and cumElev
            // [0,10,-20].
            for (int i = 0; i < n; i++)
            {
                cumLen[i + 1] = cumLen[i] + ordered[i].Comprimento;
                cumElev[i + 1] = cumElev[i] + ordered[i].Elevacao;
            }
            double totalLength = cumLen[n];
            double minElev = cumElev.Min();
            double maxElev = cumElev.Max();
            double elevRange = maxElev - minElev;
            // A flat profile has all cumElev values equal. Forcing the range to 1 avoids dividing
            // by zero, and every node then maps to the bottom of the plot at y=305.
            if (elevRange < 0.001) elevRange = 1.0;

            double BuildXFunc(double m)
            {
                // Maps cumulative length linearly onto the plot's x span of 90 to 610. In the
                // example above, 100 of 400 gives 90 + 0.25 × 520 = 220.
                return 90.0 + m / totalLength * (610.0 - 90.0);
            }

            double BuildYFunc(double e)
            {
                // The y axis is inverted because SVG y grows downward: minElev maps to 305 and
                // maxElev to 90. With min -20 and range 30, elevation 0 gives 305 - 20/30 × 215 ≈
                // 161.7.
                return 305.0 - (e - minElev) / elevRange * (305.0 - 90.0);
            }

            string FormatTemperature(double v) => F(v, su.temperature);
            string FormatPressure(double v) => F(v, su.pressure);
            string FormatLength(double v) => F(v, su.distance);
            string FormatDiameter(double v) => F(v, su.diameter);

            var inlet = GetInlet(p, 0);
            var outlet = GetOutlet(p, 0);
            // Each value reads the first phase of the connected stream. A missing stream shows a
            // dash, and a null property is formatted as 0 through GetValueOrDefault.
            string inT = inlet != null ? FormatTemperature(inlet.Phases[0].Properties.temperature.GetValueOrDefault()) : "—";
            string inP = inlet != null ? FormatPressure(inlet.Phases[0].Properties.pressure.GetValueOrDefault()) : "—";
            string outT = outlet != null ? FormatTemperature(outlet.Phases[0].Properties.temperature.GetValueOrDefault()) : "—";
            string outP = outlet != null ? FormatPressure(outlet.Phases[0].Properties.pressure.GetValueOrDefault()) : "—";

            // Precompute node SVG coords
            var nodeX = new double[n + 1];
            var nodeY = new double[n + 1];
            // Node coordinates are computed once here, and the polygons, junction circles, grade
            // line, labels and arrow all reuse them.
            for (int i = 0; i <= n; i++)
            {
                nodeX[i] = BuildXFunc(cumLen[i]);
                nodeY[i] = BuildYFunc(cumElev[i]);
            }

            // Unit vector perpendicular to a section in SVG coordinates
            (double, double) SectionNormal(int k)
            {
                // Returns (-dy, dx) divided by the length. For a horizontal section drawn left to
                // right this is (0, 1), pointing down in SVG.
                double dx = nodeX[k + 1] - nodeX[k];
                double dy = nodeY[k + 1] - nodeY[k];
                double len = Math.Sqrt(dx * dx + dy * dy);
                // A zero-length section returns (0,0) instead of NaN, so its polygon collapses to
                // a line and its label is not offset.
                return len > 0 ? (-dy / len, dx / len) : (0.0, 0.0);
            }

            string BuildGrade(int k)
            {
                // Invariant keeps a period as the decimal separator, which SVG point lists require
                // whatever the current culture.
                return Invariant($"{nodeX[k]:F1},{nodeY[k]:F1}");
            }

            // Only the canvas size is a constant. The plot area bounds 90, 305, 520 and 215 are
            // repeated as literals below and must stay in step with BuildXFunc and BuildYFunc.
            const int w = 720, h = 420;
            // Four steps give five gridlines, from minElev to maxElev inclusive.
            double stepElev = elevRange / 4.0;

            var sb = new StringBuilder();
            sb.AppendLine($"<svg xmlns=\"http://www.w3.org/2000/svg\" viewBox=\"0 0 {w} {h}\" " +
                          $"width=\"{w}\" height=\"{h}\" font-family=\"Arial,sans-serif\">");
            sb.AppendLine("  <defs>");
            // The marker id pfa is referenced by marker-end on the flow arrow further down, so the
            // two must keep the same name.
            sb.AppendLine("    <marker id=\"pfa\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#2c7bb6\"/></marker>");
            sb.AppendLine("  </defs>");
            sb.AppendLine($"  <rect width=\"{w}\" height=\"{h}\" rx=\"6\" fill=\"#f5f7fa\"/>");
            // This rectangle spans x 90 to 610 and y 90 to 305, exactly the range that BuildXFunc
            // and BuildYFunc map into.
            sb.AppendLine($"  <rect x=\"{90}\" y=\"{90}\" width=\"{520}\" height=\"{215}\" " +
                          $"fill=\"#eef2f7\" rx=\"2\"/>");

            // Title
            sb.AppendLine($"  <text x=\"{350}\" y=\"22\" text-anchor=\"middle\" " +
                          $"fill=\"#2c3e50\" font-size=\"14\" font-weight=\"bold\">Pipe Elevation Profile</text>");

            // Y-axis line (left edge of plot area)
            sb.AppendLine($"  <line x1=\"{90}\" y1=\"{90}\" x2=\"{90}\" y2=\"{305}\" " +
                          $"stroke=\"#3c5068\" stroke-width=\"1.5\"/>");

            // Y-axis title (rotated)
            int elevTitleY = 197;
            int elevTitleX = 58;
            // Rotating by -90 degrees about the text's own anchor point turns the title vertical
            // without moving it.
            sb.AppendLine($"  <text x=\"{elevTitleX}\" y=\"{elevTitleY}\" text-anchor=\"middle\" " +
                          $"fill=\"#4a6670\" font-size=\"9\" " +
                          $"transform=\"rotate(-90 {elevTitleX} {elevTitleY})\">Elevation ({su.distance})</text>");

            // Y-axis grid lines, tick labels, and ticks
            for (int g = 0; g <= 4; g++)
            {
                // Gridlines are placed by SI elevation. With min -20 and range 30, g=0 to 4 gives
                // -20, -12.5, -5, 2.5 and 10.
                double elevSI = minElev + g * stepElev;
                double svgY = BuildYFunc(elevSI);
                // Only the tick label is converted to display units; the position still comes from
                // the SI value.
                double elevDisplay = Converter.ConvertFromSI(su.distance, elevSI);
                sb.AppendLine(Invariant($"  <line x1=\"{90}\" y1=\"{svgY:F1}\" x2=\"{610}\" y2=\"{svgY:F1}\" ") +
                              $"stroke=\"#c8d6e4\" stroke-width=\"0.8\" stroke-dasharray=\"4,3\"/>");
                sb.AppendLine(Invariant($"  <line x1=\"{86}\" y1=\"{svgY:F1}\" x2=\"{90}\" y2=\"{svgY:F1}\" ") +
                              $"stroke=\"#3c5068\" stroke-width=\"1\"/>");
                sb.AppendLine(Invariant($"  <text x=\"{84}\" y=\"{svgY + 3:F1}\" text-anchor=\"end\" ") +
                              $"fill=\"#4a6670\" font-size=\"8\">{elevDisplay:N1}</text>");
            }

            // Sea level line (if range spans 0)
            if (minElev < 0 && maxElev > 0)
            {
                // Because node 0 always has elevation 0, this line marks the inlet's level. It
                // appears only when the profile rises above that level and also falls below it.
                double seaY = BuildYFunc(0);
                sb.AppendLine(Invariant($"  <line x1=\"{90}\" y1=\"{seaY:F1}\" x2=\"{610}\" y2=\"{seaY:F1}\" ") +
                              $"stroke=\"#a08060\" stroke-width=\"1\" stroke-dasharray=\"6,3\"/>");
                sb.AppendLine(Invariant($"  <text x=\"{93}\" y=\"{seaY - 3:F1}\" fill=\"#a08060\" font-size=\"8\">Grade</text>"));
            }

            // Section polygons
            var fills = new[] { "#afc8dc", "#93b5cc" };
            // Each section is drawn as a quadrilateral band centred on its segment, with the two
            // fill colours alternating by index.
            for (int i = 0; i < n; i++)
            {
                var (ux, uy) = SectionNormal(i);
                // This is a half-width: the band extends 8 units to each side of the centreline,
                // so it is 16 units wide.
                double pipeThickness = 8;

                // The corners run along the -normal edge from node i to node i+1, then back along
                // the +normal edge, which gives a non-self-intersecting polygon.
                double x0 = nodeX[i] - ux * pipeThickness;
                double y0 = nodeY[i] - uy * pipeThickness;
                double x1 = nodeX[i + 1] - ux * pipeThickness;
                double y1 = nodeY[i + 1] - uy * pipeThickness;
                double x2 = nodeX[i + 1] + ux * pipeThickness;
                double y2 = nodeY[i + 1] + uy * pipeThickness;
                double x3 = nodeX[i] + ux * pipeThickness;
                double y3 = nodeY[i] + uy * pipeThickness;

                sb.AppendLine(Invariant($"  <polygon points=\"{x0:F1},{y0:F1} {x1:F1},{y1:F1} {x2:F1},{y2:F1} {x3:F1},{y3:F1}\" ") +
                              $"fill=\"" + fills[i % 2] + "\" stroke=\"#4a6680\" stroke-width=\"1.2\"/>");

                // Highlight band
                double hx0 = nodeX[i] - ux * pipeThickness * 0.35;
                // The highlight covers the strip between the -normal outer edge and 0.35 of the
                // half-width from the centre, which is the upper side for a left-to-right section.
                double hy0 = nodeY[i] - uy * pipeThickness * 0.35;
                double hx1 = nodeX[i + 1] - ux * pipeThickness * 0.35;
                double hy1 = nodeY[i + 1] - uy * pipeThickness * 0.35;
                sb.AppendLine(Invariant($"  <polygon points=\"{x0:F1},{y0:F1} {x1:F1},{y1:F1} {hx1:F1},{hy1:F1} {hx0:F1},{hy0:F1}\" ") +
                              $"fill=\"white\" fill-opacity=\"0.25\"/>");
            }

            // Dashed grade from start to end
            var gradePoints = string.Join(" ", Enumerable.Range(0, n + 1).Select(BuildGrade));
            // Draws a dashed centreline through all n+1 nodes over the section polygons.
            sb.AppendLine($"  <polyline points=\"{gradePoints}\" fill=\"none\" stroke=\"#3c5068\" " +
                          $"stroke-width=\"0.9\" stroke-dasharray=\"8,4,2,4\"/>");

            // Internal junction markers
            for (int j = 1; j < n; j++)
            {
                // Only interior nodes 1 to n-1 get a marker, so a single-section pipe has none.
                // The two end nodes get the inlet and outlet circles instead.
                double jx = nodeX[j];
                double jy = nodeY[j];
                sb.AppendLine(Invariant($"  <circle cx=\"{jx:F1}\" cy=\"{jy:F1}\" r=\"3.5\" ") +
                              $"fill=\"#ffffff\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
            }

            // Section labels
            for (int i = 0; i < n; i++)
            {
                // Each label is anchored at the section midpoint and pushed 30 units along
                // -normal, which is above the pipe for a left-to-right section.
                double midX = (nodeX[i] + nodeX[i + 1]) * 0.5;
                double midY = (nodeY[i] + nodeY[i + 1]) * 0.5;
                var (ux, uy) = SectionNormal(i);
                double labelOffset = 30;
                double labelX = midX - ux * labelOffset;
                double labelY = midY - uy * labelOffset;
                // If the 32-unit box would rise past the plot top at y=90, the label moves to the
                // other side and 32 lower so the box clears the pipe.
                if (labelY - 32 < 90) { labelX = midX + ux * labelOffset; labelY = midY + uy * labelOffset + 32; }
                // The box is 82 wide (±41), so clamping the centre to 133 to 567 keeps it within x
                // 92 to 608, inside the plot.
                labelX = Math.Max(133, Math.Min(567, labelX));
                // The box top is labelY - 28, and the two text baselines sit 11 and 23 below it.
                sb.AppendLine(Invariant($"  <rect x=\"{labelX - 41:F1}\" y=\"{labelY - 32 + 4:F1}\" ") +
                              $"width=\"{82}\" height=\"{32}\" rx=\"3\" " +
                              $"fill=\"white\" fill-opacity=\"0.90\" stroke=\"#7a92a4\" stroke-width=\"0.8\"/>");
                // The section number is 1-based and follows the sorted order, not the raw key
                // value.
                sb.AppendLine(Invariant($"  <text x=\"{labelX:F1}\" y=\"{labelY - 32 + 15:F1}\" text-anchor=\"middle\" ") +
                              $"fill=\"#2c3e50\" font-size=\"8\" font-weight=\"bold\">§{i + 1}: {FormatLength(ordered[i].Comprimento)}</text>");
                sb.AppendLine(Invariant($"  <text x=\"{labelX:F1}\" y=\"{labelY - 32 + 27:F1}\" text-anchor=\"middle\" ") +
                              $"fill=\"#4a6670\" font-size=\"8\">Ø " + FormatDiameter(ordered[i].DI) + "</text>");
            }

            // Flow arrow
            double ax = nodeX[0] + (nodeX[1] - nodeX[0]) * 0.12;
            // The arrow runs from 12% to 38% of the way along the first section, so it always
            // points in the flow direction from the inlet. n is at least 1 here because of the
            // early return.
            double ay = nodeY[0] + (nodeY[1] - nodeY[0]) * 0.12;
            double aex = nodeX[0] + (nodeX[1] - nodeX[0]) * 0.38;
            double aey = nodeY[0] + (nodeY[1] - nodeY[0]) * 0.38;
            sb.AppendLine(Invariant($"  <line x1=\"{ax:F1}\" y1=\"{ay:F1}\" x2=\"{aex:F1}\" y2=\"{aey:F1}\" ") +
                          $"stroke=\"#2c7bb6\" stroke-width=\"2\" marker-end=\"url(#pfa)\"/>");

            // Inlet / Outlet markers
            sb.AppendLine(Invariant($"  <circle cx=\"{nodeX[0]:F1}\" cy=\"{nodeY[0]:F1}\" r=\"5\" ") +
                          $"fill=\"#2c7bb6\" stroke=\"white\" stroke-width=\"1.5\"/>");
            // The outlet circle is placed at node n, the end of the last sorted section.
            sb.AppendLine(Invariant($"  <circle cx=\"{nodeX[n]:F1}\" cy=\"{nodeY[n]:F1}\" r=\"5\" ") +
                          $"fill=\"#b03020\" stroke=\"white\" stroke-width=\"1.5\"/>");

            // Labels
            double inY = 329;
            // Inlet and outlet labels sit at a fixed y just below the plot bottom at 305, whatever
            // the node's own height, so they never overlap the pipe.
            double outY = 329;
            sb.AppendLine(Invariant($"  <text x=\"{nodeX[0]:F1}\" y=\"{inY:F1}\" text-anchor=\"middle\" ") +
                          $"fill=\"#2c7bb6\" font-size=\"10\" font-weight=\"bold\">Inlet</text>");
            sb.AppendLine(Invariant($"  <text x=\"{nodeX[0]:F1}\" y=\"{inY + 13:F1}\" text-anchor=\"middle\" ") +
                          $"fill=\"#2c7bb6\" font-size=\"9\">{inT}</text>");
            sb.AppendLine(Invariant($"  <text x=\"{nodeX[0]:F1}\" y=\"{inY + 25:F1}\" text-anchor=\"middle\" ") +
                          $"fill=\"#2c7bb6\" font-size=\"9\">{inP}</text>");
            sb.AppendLine(Invariant($"  <text x=\"{nodeX[n]:F1}\" y=\"{outY:F1}\" text-anchor=\"middle\" ") +
                          $"fill=\"#b03020\" font-size=\"10\" font-weight=\"bold\">Outlet</text>");
            sb.AppendLine(Invariant($"  <text x=\"{nodeX[n]:F1}\" y=\"{outY + 13:F1}\" text-anchor=\"middle\" ") +
                          $"fill=\"#b03020\" font-size=\"9\">{outT}</text>");
            sb.AppendLine(Invariant($"  <text x=\"{nodeX[n]:F1}\" y=\"{outY + 25:F1}\" text-anchor=\"middle\" ") +
                          $"fill=\"#b03020\" font-size=\"9\">{outP}</text>");

            // Total length label
            sb.AppendLine($"  <text x=\"{350}\" y=\"{412}\" text-anchor=\"middle\" " +
                          $"fill=\"#4a6670\" font-size=\"9\">Total Length: " + FormatLength(totalLength) + "</text>");

            // The SVG string is embedded directly in the Markdown, so the report renders it only
            // where inline HTML is allowed.
            sb.AppendLine("</svg>");
            return sb.ToString();
        }

        /// <summary>
        /// Sections are written in a fixed order: heading, optional description, schematic, inlet
        /// stream, configuration, profile table and charts, results, outlet stream.
        /// </summary>
        private string PipeReport(WELNOLIO.UnitOperations.UnitOperations.Pipe p, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            sb.AppendLine("# Pipe Segment: " + p.GraphicObject.Tag);
            // The description line begins with a newline so that it forms its own italic paragraph
            // under the heading.
            if (!string.IsNullOrWhiteSpace(p.ComponentDescription))
                sb.AppendLine("\n_" + p.ComponentDescription + "_");
            sb.AppendLine();

            // Inline SVG elevation profile
            string svg = PipeSchematicSVG(p, su);
            // An empty string from PipeSchematicSVG means there are no sections, so no Schematic
            // heading is written.
            if (!string.IsNullOrEmpty(svg))
            {
                sb.AppendLine("## Schematic");
                sb.AppendLine();
                sb.AppendLine(svg);
            }

            // Index 0 is the pipe's first inlet connection, the same stream whose values the
            // schematic labels.
            sb.Append(StreamBlock("Inlet Stream", GetInlet(p, 0), su));

            sb.AppendLine("## Configuration");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            // Enum values are printed through ToString, so the table shows member names rather
            // than numbers.
            sb.AppendLine(Row("Specification", p.Specification.ToString()));
            sb.AppendLine(Row("Flow Correlation", p.SelectedFlowPackage.ToString()));
            sb.AppendLine(Row("Calculate Equilibrium", p.CalculateEquilibrium.ToString()));
            sb.AppendLine(Row("Calculate Heat Balance", p.CalculateHeatBalance.ToString()));
            sb.AppendLine();

            // Pipe profile table
            if (p.Profile?.Sections != null && p.Profile.Sections.Count > 0)
            {
                // The totals are summed in SI alongside the rows and converted only when
                // formatted.
                double totalLength = 0.0;
                double totalElevation = 0.0;

                sb.AppendLine("## Pipe Profile");
                sb.AppendLine();
                sb.AppendLine("| Section | Length | Internal Diameter | Elevation Change |");
                sb.AppendLine("|---------|--------|-------------------|------------------|");

                // Rows follow the Sections enumeration order rather than the sorted order used by
                // the schematic. Key + 1 shows the key as a 1-based section number.
                foreach (var kvp in p.Profile.Sections)
                {
                    var sec = kvp.Value;
                    sb.AppendLine(
                        "| " + (kvp.Key + 1) + " | " +
                        F(sec.Comprimento, su.distance) + " | " +
                        F(sec.DI, su.diameter) + " | " +
                        F(sec.Elevacao, su.distance) + " |");
                    totalLength += sec.Comprimento;
                    totalElevation += sec.Elevacao;
                }
                sb.AppendLine();
                sb.AppendLine("| **Totals** | **Value** |");
                sb.AppendLine("|------------|-----------|");
                sb.AppendLine(Row("Total Length", F(totalLength, su.distance)));
                sb.AppendLine(Row("Total Elevation Change", F(totalElevation, su.distance)));
                sb.AppendLine();

                // Profile charts (pressure, temperature, velocity)
                var pList = new List<double>();
                var tList = new List<double>();
                var vLiqList = new List<double>();
                var vVapList = new List<double>();
                // All results of every section are concatenated into one series per quantity, in
                // section enumeration order, so a chart point index runs across section
                // boundaries.
                foreach (var kvp in p.Profile.Sections)
                {
                    var results = kvp.Value.Results;
                    // Sections with no results contribute nothing and are skipped. Each quantity
                    // is also filtered on its own HasValue, so the four lists can end up with
                    // different lengths.
                    if (results == null || results.Count == 0) continue;
                    foreach (var r in results)
                    {
                        if (r.Pressure_Initial.HasValue) pList.Add(r.Pressure_Initial.Value);
                        if (r.Temperature_Initial.HasValue) tList.Add(r.Temperature_Initial.Value);
                        if (r.LiqVel.HasValue) vLiqList.Add(r.LiqVel.Value);
                        if (r.VapVel.HasValue) vVapList.Add(r.VapVel.Value);
                    }
                }
                // A chart needs at least two points; with zero or one, that chart and its heading
                // are left out.
                if (pList.Count > 1)
                {
                    // Values are converted from SI first and then downsampled to at most
                    // _maxChartPts points. The x labels are just positions 1 to the downsampled
                    // length.
                    double[] ys = Downsample(pList.Select(v => Converter.ConvertFromSI(su.pressure, v)).ToArray(), _maxChartPts);
                    string[] labels = Enumerable.Range(1, ys.Length).Select(i => i.ToString()).ToArray();
                    sb.AppendLine("## Pressure Profile");
                    sb.AppendLine();
                    sb.Append(MermaidLineChart("Pressure Profile — " + p.GraphicObject.Tag, labels, "Pressure (" + su.pressure + ")",
                        ("Pressure", ys)));
                }
                if (tList.Count > 1)
                {
                    double[] ys = Downsample(tList.Select(v => Converter.ConvertFromSI(su.temperature, v)).ToArray(), _maxChartPts);
                    string[] labels = Enumerable.Range(1, ys.Length).Select(i => i.ToString()).ToArray();
                    sb.AppendLine("## Temperature Profile");
                    sb.AppendLine();
                    sb.Append(MermaidLineChart("Temperature Profile — " + p.GraphicObject.Tag, labels, "Temperature (" + su.temperature + ")",
                        ("Temperature", ys)));
                }
                // The velocity chart appears if either phase has two or more points, and a phase
                // with fewer is simply left out of the series.
                if (vLiqList.Count > 1 || vVapList.Count > 1)
                {
                    sb.AppendLine("## Velocity Profile");
                    sb.AppendLine();
                    var series = new List<(string Name, double[] Data)>();
                    double[] yliq = vLiqList.Count > 1
                        ? Downsample(vLiqList.Select(v => Converter.ConvertFromSI(su.velocity, v)).ToArray(), _maxChartPts)
                        : null;
                    double[] yvap = vVapList.Count > 1
                        ? Downsample(vVapList.Select(v => Converter.ConvertFromSI(su.velocity, v)).ToArray(), _maxChartPts)
                        : null;
                    // At least one array is non-null by the condition above. When both exist, the
                    // x labels take the liquid series' length.
                    int len = (yliq ?? yvap).Length;
                    string[] labels = Enumerable.Range(1, len).Select(i => i.ToString()).ToArray();
                    if (yliq != null)
                        series.Add(("Liquid", yliq));
                    if (yvap != null)
                        series.Add(("Vapor", yvap));
                    sb.Append(MermaidLineChart("Velocity Profile — " + p.GraphicObject.Tag, labels, "Velocity (" + su.velocity + ")", series.ToArray()));
                }
            }

            sb.AppendLine("## Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            // A null DeltaP, DeltaT or DeltaQ is shown as zero instead of leaving the row out.
            sb.AppendLine(Row("Total Pressure Drop", F(p.DeltaP ?? 0.0, su.deltaP)));
            sb.AppendLine(Row("Friction Pressure Drop", F(p.PressureDrop_Friction, su.deltaP)));
            sb.AppendLine(Row("Static Pressure Drop", F(p.PressureDrop_Static, su.deltaP)));
            sb.AppendLine(Row("Temperature Change", F(p.DeltaT ?? 0.0, su.deltaT)));
            sb.AppendLine(Row("Heat Loss", F(p.DeltaQ ?? 0.0, su.heatflow)));
            sb.AppendLine();

            sb.Append(StreamBlock("Outlet Stream", GetOutlet(p, 0), su));
            return sb.ToString();
        }

        /// <summary>
        /// Writes the inlet stream, the per-component specifications, the energy imbalance, and
        /// then outlets 0 and 1 in that order.
        /// </summary>
        private string ComponentSeparatorReport(WELNOLIO.UnitOperations.UnitOperations.ComponentSeparator cs, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            sb.AppendLine("# Component Separator: " + cs.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(cs.ComponentDescription))
                sb.AppendLine("\n_" + cs.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(cs, 0), su));

            sb.AppendLine("## Separation Specifications");
            sb.AppendLine();
            // SpecifiedStreamIndex is shown 1-based, so index 0 appears as 1.
            sb.AppendLine(string.Format("**Specified Stream Index:** {0}", cs.SpecifiedStreamIndex + 1));
            sb.AppendLine();

            // A null or empty spec collection writes a placeholder sentence instead of an empty
            // table.
            if (cs.ComponentSepSpecs != null && cs.ComponentSepSpecs.Count > 0)
            {
                sb.AppendLine("| Component | Specification Type | Value | Unit |");
                sb.AppendLine("|-----------|-------------------|-------|------|");
                foreach (var kvp in cs.ComponentSepSpecs)
                {
                    var spec = kvp.Value;
                    // SpecValue is formatted with _nf and _ci, while the other columns use their
                    // default ToString.
                    sb.AppendLine(string.Format("| {0} | {1} | {2} | {3} |",
                        spec.ComponentID, spec.SepSpec, spec.SpecValue.ToString(_nf, _ci), spec.SpecUnit));
                }
            }
            else
            {
                sb.AppendLine("_No separation specifications defined._");
            }
            sb.AppendLine();

            sb.AppendLine("## Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Energy Imbalance", F(cs.EnergyImb, su.heatflow)));
            sb.AppendLine();

            // Exactly two outlets are reported, indices 0 and 1.
            sb.Append(StreamBlock("Outlet Stream 1", GetOutlet(cs, 0), su));
            sb.Append(StreamBlock("Outlet Stream 2", GetOutlet(cs, 1), su));
            return sb.ToString();
        }

        /// <summary>
        /// Appends the parameters and thermal results to the caller's builder. Any
        /// extraParamsMarkdown is inserted before the parameters table's closing blank line, so it
        /// should consist of table rows.
        /// </summary>
        private static void ReactorCommonSections(StringBuilder sb, WELNOLIO.UnitOperations.Reactors.Reactor r, IUnitsOfMeasure su, string extraParamsMarkdown = null)
        {
            // Operation mode that uses a coolant / heat exchange area
            const WELNOLIO.UnitOperations.Reactors.OperationMode heatExchangeMode = (WELNOLIO.UnitOperations.Reactors.OperationMode)4;

            sb.AppendLine("## Calculation Parameters");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Operation Mode", r.ReactorOperationMode.ToString()));
            // Falls back to ReactionSetID when the reaction set name is null or whitespace.
            sb.AppendLine(Row("Reaction Set", string.IsNullOrWhiteSpace(r.ReactionSetName) ? r.ReactionSetID : r.ReactionSetName));
            sb.AppendLine(Row("Pressure Drop", F(r.DeltaP ?? 0, su.deltaP)));

            // A null value adds nothing.
            if (extraParamsMarkdown != null)
                sb.Append(extraParamsMarkdown);

            sb.AppendLine();
            sb.AppendLine("## Thermal Results");
            sb.AppendLine();
            sb.AppendLine("| Result | Value |");
            sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Outlet Temperature", F(r.OutletTemperature, su.temperature)));
            sb.AppendLine(Row("Temperature Change", F(r.DeltaT ?? 0, su.deltaT)));
            sb.AppendLine(Row("Heat Duty", F(r.DeltaQ ?? 0, su.heatflow)));

            // The heat-transfer rows appear only in the mode matching the constant above.
            if (r.ReactorOperationMode == heatExchangeMode)
            {
                // Area and the HTC values are formatted with N and fixed unit text, not converted
                // through su like the other rows.
                sb.AppendLine(Row("Heat Transfer Area", N(r.CalculatedHeatExchangeArea) + " m²"));
                sb.AppendLine(Row("Coolant Inlet Temperature", F(r.CoolantInletTemperature, su.temperature)));
                sb.AppendLine(Row("Coolant Outlet Temperature", F(r.CoolantOutletTemperature, su.temperature)));
                // With wall properties the calculated overall HTC is shown, plus the internal and
                // external values when calculated; otherwise the specified overall HTC is shown.
                if (r.UseWallProperties)
                {
                    sb.AppendLine(Row("Calculated Overall HTC", N(r.CalculatedOverallHTC) + " W/m²·K"));
                    // An internal or external HTC row appears only when its Calculate flag is set
                    // and the value is positive.
                    if (r.CalculateInternalHTC && r.CalculatedInternalHTC > 0)
                        sb.AppendLine(Row("Calculated Internal HTC", N(r.CalculatedInternalHTC) + " W/m²·K"));
                    if (r.CalculateExternalHTC && r.CalculatedExternalHTC > 0)
                        sb.AppendLine(Row("Calculated External HTC", N(r.CalculatedExternalHTC) + " W/m²·K"));
                }
                else
                {
                    sb.AppendLine(Row("Overall HTC", N(r.OverallHeatTransferCoefficient) + " W/m²·K"));
                }
            }
            sb.AppendLine();
        }

        /// <summary>
        /// Writes nothing at all, not even the heading, when there are no conversions.
        /// </summary>
        private static void ReactorConversionsSection(StringBuilder sb, WELNOLIO.UnitOperations.Reactors.Reactor r)
        {
            var conversions = r.ComponentConversions;
            if (conversions == null || conversions.Count == 0)
                return;
            sb.AppendLine("## Component Conversions");
            sb.AppendLine();
            sb.AppendLine("| Component | Conversion |");
            sb.AppendLine("|-----------|-----------|");
            foreach (var kvp in conversions)
            {
                // Entries that are NaN, infinite or negative are skipped. A kept value is
                // multiplied by 100 before formatting with _cf, so 0.25 becomes 25 followed by a
                // percent sign.
                if (!double.IsNaN(kvp.Value) && !double.IsInfinity(kvp.Value) && kvp.Value >= 0)
                    sb.AppendLine("| " + kvp.Key + " | " + (kvp.Value * 100).ToString(_cf, _ci) + " % |");
            }
            sb.AppendLine();
        }
    }
}
