/*
 * Builds Markdown report pages for heat exchangers, mixers, splitters and valves. Each report
 * method fills its own StringBuilder in the same way: a tag heading, an optional italic
 * description, parameter and result tables built with Row, and stream sections from StreamBlock
 * for streams found by connector index through GetInlet and GetOutlet. Values come in SI and are
 * shown in the units of su through F, or unitless through N. The heat exchanger page also embeds
 * an inline SVG shell-and-tube drawing with hard-coded coordinates, and a Mermaid line chart when
 * both temperature profiles are present.
 */
using System;
using System.Linq;
using System.Text;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.Extensions.MarkdownReports
{
    public partial class MarkdownReportsExtension : IUnitOperationExtension
    {

        // ---- HeatExchanger schematic ----------------------------------------

        private static string HeatExchangerSchematicSVG(HeatExchanger hx, IUnitsOfMeasure su)
        {
            // The flow arrangement is found by a case-insensitive substring match on the FlowDir
            // name. Any name containing "Counter" is drawn counter-current, and every other value
            // is drawn as co-current.
            bool isCounter = hx.FlowDir.ToString().IndexOf("Counter", StringComparison.OrdinalIgnoreCase) >= 0;
            // Connector 0 is treated as the hot side and connector 1 as the cold side. Either may
            // be null when nothing is connected.
            var hotIn  = GetInlet(hx, 0); var coldIn = GetInlet(hx, 1);
            // NaN marks a missing inlet stream, while a null temperature on a connected stream
            // becomes 0 through GetValueOrDefault.
            double hotInT  = hotIn  != null ? hotIn.Phases[0].Properties.temperature.GetValueOrDefault() : double.NaN;
            double coldInT = coldIn != null ? coldIn.Phases[0].Properties.temperature.GetValueOrDefault() : double.NaN;
            // Both NaN and exactly 0 render as an em dash, so a missing stream and an unset
            // temperature look the same on the drawing. Otherwise the value is converted from SI
            // and joined to the unit name with a non-breaking space, so the two never wrap apart.
            string Tf(double t) => (!double.IsNaN(t) && t != 0) ? Converter.ConvertFromSI(su.temperature, t).ToString(_nf, _ci) + "\u00A0" + su.temperature : "\u2014";
            string hotInTxt   = Tf(hotInT);
            string hotOutTxt  = Tf(hx.HotSideOutletTemperature);
            string coldInTxt  = Tf(coldInT);
            string coldOutTxt = Tf(hx.ColdSideOutletTemperature);
            // These summary strings reuse F, the same formatter as the tables, so drawing and
            // tables agree.
            string areaTxt = F(hx.Area.GetValueOrDefault(), su.area);
            string uTxt    = F(hx.OverallCoefficient.GetValueOrDefault(), su.heat_transf_coeff);
            string dutyTxt = F(hx.Q.GetValueOrDefault(), su.heatflow);
            string lmtdTxt = F(hx.LMTD, su.deltaT);
            var s = new StringBuilder();
            // The canvas is 840 wide and 220+90+100 = 410 high, which leaves room below the
            // equipment for the part captions and two summary lines.
            s.AppendLine($"<svg xmlns=\"http://www.w3.org/2000/svg\" viewBox=\"0 0 {840} {220+90+100}\" " +
                         $"width=\"{840}\" height=\"{220+90+100}\" font-family=\"Arial,sans-serif\">");
            s.AppendLine("  <defs>");
            // The red marker (ahR) tips the hot-stream arrows and the blue marker (ahB) the
            // cold-stream arrows, referenced by id through marker-end.
            s.AppendLine("    <marker id=\"ahR\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#b03020\"/></marker>");
            s.AppendLine("    <marker id=\"ahB\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#1a6fa0\"/></marker>");
            s.AppendLine("  </defs>");
            // This dashed centreline sits at y = 90+15+99 = 204, the vertical middle of the shell
            // rectangle (145 + 118/2). The hot arrows and the channel partition use the same y.
            s.AppendLine($"  <line x1=\"75\" y1=\"{90+15+99}\" x2=\"{840-20}\" y2=\"{90+15+99}\" stroke=\"#9aacba\" stroke-width=\"1\" stroke-dasharray=\"14,4,2,4\"/>");
            // This is the left head, a closed Bezier shape from x 127 to the shell face at 185,
            // spanning the shell height 145 to 263.
            s.AppendLine($"  <path d=\"M {185},{145} C {163},{145} {127},{188} {127},{204} " +
                         $"C {127},{220} {163},{263} {185},{263} Z\" fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
            // The shell body runs from x 185 to 575 and y 145 to 263. The baffles, tube lines and
            // nozzles below are placed against these edges.
            s.AppendLine($"  <rect x=\"{185}\" y=\"{145}\" width=\"{390}\" height=\"{118}\" fill=\"#eef2f7\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
            // Eight dashed tube lines are drawn at y 155 to 253, inset 2 px from each shell end.
            foreach (int dy in new[]{10,24,38,52,66,80,94,108})
            { if (dy >= 118) break; int typ=145+dy; s.AppendLine($"  <line x1=\"{187}\" y1=\"{typ}\" x2=\"{573}\" y2=\"{typ}\" stroke=\"#9ab0bf\" stroke-width=\"1\" stroke-dasharray=\"7,4\"/>"); }
            // Five baffles sit at x = 185 + (i+1)*390/6 in integer maths: 250, 315, 380, 445 and
            // 510. Even ones rise from the bottom (180–263) and odd ones hang from the top
            // (145–228), giving the alternating segmental pattern.
            for (int i = 0; i < 5; i++)
            { int ty=185+(i+1)*390/6; if(i%2==0) s.AppendLine($"  <line x1=\"{ty}\" y1=\"{180}\" x2=\"{ty}\" y2=\"{263}\" stroke=\"#4d6e87\" stroke-width=\"2.5\"/>"); else s.AppendLine($"  <line x1=\"{ty}\" y1=\"{145}\" x2=\"{ty}\" y2=\"{228}\" stroke=\"#4d6e87\" stroke-width=\"2.5\"/>"); }
            // The channel box runs from x 575 to 637. The horizontal line at y 204 splits it into
            // an upper and a lower half.
            s.AppendLine($"  <rect x=\"{575}\" y=\"{145}\" width=\"{62}\" height=\"{118}\" fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
            s.AppendLine($"  <line x1=\"{575}\" y1=\"{204}\" x2=\"{637}\" y2=\"{204}\" stroke=\"#3c5068\" stroke-width=\"1.8\"/>");
            // The right-hand head mirrors the left one, bulging out to x 695.
            s.AppendLine($"  <path d=\"M {637},{145} C {659},{145} {695},{188} {695},{204} C {695},{220} {659},{263} {637},{263} Z\" fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
            // dir -1 grows a nozzle upward from ny and +1 grows it downward. The 24×36 body is
            // centred on nx, and a 34×7 flange caps the outer end. For nozzle(280,145,-1), be =
            // 109, so the body spans y 109–145 and the flange 102–109.
            void nozzle(int nx, int ny, int dir, string fill) { int tc=ny,be=ny+dir*36; s.AppendLine($"  <rect x=\"{nx-12}\" y=\"{Math.Min(tc,be)}\" width=\"{24}\" height=\"{36}\" fill=\"{fill}\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>"); int fy=dir<0?be-7:be; s.AppendLine($"  <rect x=\"{nx-12-5}\" y=\"{fy}\" width=\"{34}\" height=\"{7}\" fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>"); }
            // The shell nozzles at x 280 and 470 match the cold inlet and outlet positions chosen
            // below. The channel gets one nozzle on top and one on the bottom.
            nozzle(280,145,-1,"#d8e4ec"); nozzle(470,145,-1,"#d8e4ec");
            nozzle(606,145,-1,"#d8e4ec"); nozzle(606,263,1,"#d8e4ec");
            // The hot stream is drawn left to right along the centreline, entering the left head
            // at x 125 and leaving the right head from x 697. This direction does not change with
            // the flow arrangement.
            s.AppendLine($"  <line x1=\"20\" y1=\"{204}\" x2=\"{125}\" y2=\"{204}\" stroke=\"#b03020\" stroke-width=\"3\" marker-end=\"url(#ahR)\"/>");
            s.AppendLine($"  <line x1=\"{697}\" y1=\"{204}\" x2=\"{820}\" y2=\"{204}\" stroke=\"#b03020\" stroke-width=\"3\" marker-end=\"url(#ahR)\"/>");
            s.AppendLine($"  <text x=\"20\" y=\"{188}\" fill=\"#8b1a0a\" font-size=\"11\" font-weight=\"bold\">Hot In</text>");
            s.AppendLine($"  <text x=\"20\" y=\"{200}\"  fill=\"#8b1a0a\" font-size=\"10\">{hotInTxt}</text>");
            s.AppendLine($"  <text x=\"{820}\" y=\"{188}\" text-anchor=\"end\" fill=\"#8b1a0a\" font-size=\"11\" font-weight=\"bold\">Hot Out</text>");
            s.AppendLine($"  <text x=\"{820}\" y=\"{200}\"  text-anchor=\"end\" fill=\"#8b1a0a\" font-size=\"10\">{hotOutTxt}</text>");
            // Counter-current puts the cold inlet at x 470, the hot-outlet end, so the cold fluid
            // runs against the hot one. Co-current swaps the inlet and outlet to 280 and 470.
            int coldInX = isCounter ? 470 : 280;
            int coldOutX = isCounter ? 280 : 470;
            // y 102 is the top of the shell nozzle flanges (145 - 36 - 7). The inlet arrow ends
            // there pointing down, and the outlet arrow starts there pointing up.
            int coldY = 102;
            s.AppendLine($"  <line x1=\"{coldInX}\" y1=\"{coldY-32}\" x2=\"{coldInX}\" y2=\"{coldY}\" stroke=\"#1a6fa0\" stroke-width=\"3\" marker-end=\"url(#ahB)\"/>");
            s.AppendLine($"  <text x=\"{coldInX}\" y=\"{coldY-36}\" text-anchor=\"middle\" fill=\"#0d4f78\" font-size=\"11\" font-weight=\"bold\">Cold In</text>");
            s.AppendLine($"  <text x=\"{coldInX}\" y=\"{coldY-24}\" text-anchor=\"middle\" fill=\"#0d4f78\" font-size=\"10\">" + coldInTxt + "</text>");
            s.AppendLine($"  <line x1=\"{coldOutX}\" y1=\"{coldY}\" x2=\"{coldOutX}\" y2=\"{coldY-32}\" stroke=\"#1a6fa0\" stroke-width=\"3\" marker-end=\"url(#ahB)\"/>");
            s.AppendLine($"  <text x=\"{coldOutX}\" y=\"{coldY-36}\" text-anchor=\"middle\" fill=\"#0d4f78\" font-size=\"11\" font-weight=\"bold\">Cold Out</text>");
            s.AppendLine($"  <text x=\"{coldOutX}\" y=\"{coldY-24}\" text-anchor=\"middle\" fill=\"#0d4f78\" font-size=\"10\">" + coldOutTxt + "</text>");
            // The label is centred on the shell middle (185 + 390/2 = 380). A semi-transparent
            // white box behind it keeps the text readable over the tube and baffle lines.
            int lblX = 380, lblY = 209;
            s.AppendLine($"  <rect x=\"{lblX-80}\" y=\"{lblY-13}\" width=\"160\" height=\"18\" fill=\"white\" fill-opacity=\"0.80\" rx=\"3\"/>");
            // The count 5 is written separately from the baffle loop above, so changing one needs
            // the same change in the other.
            s.AppendLine($"  <text x=\"{lblX}\" y=\"{lblY}\" text-anchor=\"middle\" fill=\"#607d8b\" font-size=\"10\" font-style=\"italic\">{5} segmental baffles</text>");
            // The captions sit at y 320, below the lowest drawn element: the bottom channel flange
            // ends at 263 + 36 + 7 = 306.
            int partY = 320;
            s.AppendLine($"  <text x=\"{155}\" y=\"{partY}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">Stationary Head</text>");
            s.AppendLine($"  <text x=\"{380}\" y=\"{partY}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">Shell</text>");
            s.AppendLine($"  <text x=\"{606}\" y=\"{partY}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">Channel</text>");
            // "Stationary Head" labels the left head (x 127–185) and "Front Head" labels the right
            // head (x 637–695).
            s.AppendLine($"  <text x=\"{665}\" y=\"{partY}\" text-anchor=\"middle\" fill=\"#4a6a82\" font-size=\"9\">Front Head</text>");
            // The summary line sits at y 344 and the arrangement line at 362, both within the
            // 410-high canvas.
            int sumY = partY + 24;
            string summary = "Area: " + areaTxt + "  \u2502  U: " + uTxt + "  \u2502  Duty: " + dutyTxt + "  \u2502  LMTD: " + lmtdTxt;
            s.AppendLine($"  <text x=\"{420}\" y=\"{sumY}\" text-anchor=\"middle\" fill=\"#333\" font-size=\"11\">{summary}</text>");
            string arrangement = isCounter ? "Counter-Current" : "Co-Current";
            s.AppendLine($"  <text x=\"{420}\" y=\"{sumY+18}\" text-anchor=\"middle\" fill=\"#607d8b\" font-size=\"10\" font-style=\"italic\">Flow arrangement: " + arrangement + "</text>");
            s.AppendLine("</svg>");
            return s.ToString();
        }

        /// <summary>
        /// Sections appear in a fixed order: schematic, inlet streams, design table, results,
        /// per-side tables, optional temperature chart, and finally outlet streams.
        /// </summary>
        private string HeatExchangerReport(HeatExchanger hx, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            sb.AppendLine($"# Heat Exchanger: {hx.GraphicObject.Tag}");
            // Underscores make the description italic in Markdown, and the leading newline
            // separates it from the heading.
            if (!string.IsNullOrWhiteSpace(hx.ComponentDescription)) sb.AppendLine($"\n_{hx.ComponentDescription}_");
            sb.AppendLine();
            sb.AppendLine("## Schematic"); sb.AppendLine(); sb.AppendLine(HeatExchangerSchematicSVG(hx, su));
            sb.Append(StreamBlock("Hot Side — Inlet Stream",  GetInlet(hx, 0), su));
            sb.Append(StreamBlock("Cold Side — Inlet Stream", GetInlet(hx, 1), su));
            sb.AppendLine("## Design & Configuration"); sb.AppendLine();
            sb.AppendLine("| Parameter | Value |"); sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Calculation Mode", hx.CalculationMode.ToString()));
            sb.AppendLine(Row("Flow Direction", hx.FlowDir.ToString()));
            sb.AppendLine(Row("Overall Heat Transfer Coefficient", F(hx.OverallCoefficient.GetValueOrDefault(), su.heat_transf_coeff)));
            sb.AppendLine(Row("Heat Transfer Area", F(hx.Area.GetValueOrDefault(), su.area)));
            // Dimensionless quantities such as correction factors go through N without a unit.
            // Dimensional ones go through F with their su unit.
            sb.AppendLine(Row("LMTD Correction Factor", N(hx.CorrectionFactorLMTD)));
            sb.AppendLine(Row("MITA (specified)", F(hx.MITA, su.deltaT)));
            sb.AppendLine(); sb.AppendLine("## Results"); sb.AppendLine();
            sb.AppendLine("| Result | Value |"); sb.AppendLine("|--------|-------|");
            sb.AppendLine(Row("Duty", F(hx.Q.GetValueOrDefault(), su.heatflow)));
            sb.AppendLine(Row("LMTD", F(hx.LMTD, su.deltaT)));
            sb.AppendLine(Row("Calculated MITA", F(hx.CalculatedMITA, su.deltaT)));
            sb.AppendLine(Row("LMTD F-Factor", N(hx.LMTD_F)));
            // The efficiency is scaled to a percentage before formatting, so 0.85 becomes 85
            // followed by " %".
            sb.AppendLine(Row("Thermal Efficiency", N(hx.ThermalEfficiency * 100) + " %"));
            sb.AppendLine(Row("Max Heat Exchange", F(hx.MaxHeatExchange, su.heatflow)));
            sb.AppendLine(); sb.AppendLine("### Hot Side"); sb.AppendLine();
            sb.AppendLine("| Property | Value |"); sb.AppendLine("|----------|-------|");
            sb.AppendLine(Row("Outlet Temperature", F(hx.HotSideOutletTemperature, su.temperature)));
            sb.AppendLine(Row("Temperature Change", F(hx.HotSideTemperatureChange, su.deltaT)));
            sb.AppendLine(Row("Pressure Drop", F(hx.HotSidePressureDrop, su.deltaP)));
            sb.AppendLine(); sb.AppendLine("### Cold Side"); sb.AppendLine();
            sb.AppendLine("| Property | Value |"); sb.AppendLine("|----------|-------|");
            sb.AppendLine(Row("Outlet Temperature", F(hx.ColdSideOutletTemperature, su.temperature)));
            sb.AppendLine(Row("Temperature Change", F(hx.ColdSideTemperatureChange, su.deltaT)));
            sb.AppendLine(Row("Pressure Drop", F(hx.ColdSidePressureDrop, su.deltaP)));
            sb.AppendLine();
            var hotProf  = hx.TemperatureProfileHot;
            var coldProf = hx.TemperatureProfileCold;
            // The chart is drawn only when both profiles exist and each has at least two points,
            // enough to span a start and an end of the axis.
            if (hotProf != null && coldProf != null && hotProf.Length > 1 && coldProf.Length > 1)
            {
                // Both series are cut to their common length so that the hot and cold points line
                // up by position.
                int n = Math.Min(hotProf.Length, coldProf.Length);
                var hRaw = hotProf.Take(n).ToArray(); var cRaw = coldProf.Take(n).ToArray();
                // Downsampling happens before unit conversion, so only the kept points are
                // converted. Both inputs have length n and share the same limit.
                var hDs = Downsample(hRaw, _maxChartPts); var cDs = Downsample(cRaw, _maxChartPts);
                var hC = hDs.Select(v => Converter.ConvertFromSI(su.temperature, v)).ToArray();
                var cC = cDs.Select(v => Converter.ConvertFromSI(su.temperature, v)).ToArray();
                int pts = hDs.Length;
                // Labels give each point's position as a percentage of the profile length. With 5
                // points, i/4*100 gives 0%, 25%, 50%, 75% and 100%.
                var labels = Enumerable.Range(0, pts).Select(i => (i / (double)(pts - 1) * 100).ToString("N0", _ci) + "%").ToArray();
                sb.AppendLine("## Temperature Profile"); sb.AppendLine();
                // Each tuple pairs a legend name with its converted series.
                sb.Append(MermaidLineChart("Temperature Profile — " + hx.GraphicObject.Tag, labels,
                    "Temperature (" + su.temperature + ")",
                    ("Hot Side", hC), ("Cold Side", cC)));
            }
            sb.Append(StreamBlock("Hot Side — Outlet Stream",  GetOutlet(hx, 0), su));
            sb.Append(StreamBlock("Cold Side — Outlet Stream", GetOutlet(hx, 1), su));
            return sb.ToString();
        }

        // ---- Mixer ----------------------------------------------------------

        private string MixerReport(Mixer m, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            sb.AppendLine($"# Mixer: {m.GraphicObject.Tag}");
            if (!string.IsNullOrWhiteSpace(m.ComponentDescription)) sb.AppendLine($"\n_{m.ComponentDescription}_");
            sb.AppendLine();
            sb.AppendLine("## Configuration"); sb.AppendLine();
            sb.AppendLine("| Parameter | Value |"); sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Outlet Pressure Rule", m.PressureCalculation.ToString()));
            sb.AppendLine();
            sb.AppendLine("## Inlet Streams"); sb.AppendLine();
            // cnt counts only connected inlets, so row numbers run 1, 2, 3 without gaps even when
            // some connectors are empty.
            int cnt = 0;
            // Every input connector of the graphic object is visited, and connectors without a
            // stream yield null and are skipped.
            for (int i = 0; i < m.GraphicObject.InputConnectors.Count; i++)
            {
                var s = GetInlet(m, i);
                if (s == null) continue;
                cnt++;
                var phase = s.Phases[0].Properties;
                // The table header is written when the first connected stream is found. With no
                // streams, only the italic note below appears.
                if (cnt == 1)
                {
                    sb.AppendLine("| # | Tag | Temperature | Pressure | Mass Flow | Vapor Fraction |");
                    sb.AppendLine("|---|-----|-------------|----------|-----------|----------------|");
                }
                // Temperature, pressure and mass flow come from Phases[0], while the vapor
                // fraction column reads the molar fraction of Phases[2]. Backticks show the tag as
                // inline code.
                sb.AppendLine($"| {cnt} | `{s.GraphicObject.Tag}` | " +
                    F(phase.temperature.GetValueOrDefault(), su.temperature) + " | " +
                    F(phase.pressure.GetValueOrDefault(), su.pressure)        + " | " +
                    F(phase.massflow.GetValueOrDefault(), su.massflow)        + " | " +
                    N(s.Phases[2].Properties.molarfraction.GetValueOrDefault()) + " |");
            }
            if (cnt == 0) sb.AppendLine("_No inlet streams connected._");
            sb.AppendLine();
            sb.Append(StreamBlock("Outlet Stream", GetOutlet(m, 0), su));
            return sb.ToString();
        }

        // ---- Splitter -------------------------------------------------------

        private string SplitterReport(Splitter s, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            sb.AppendLine($"# Splitter: {s.GraphicObject.Tag}");
            if (!string.IsNullOrWhiteSpace(s.ComponentDescription)) sb.AppendLine($"\n_{s.ComponentDescription}_");
            sb.AppendLine();
            sb.Append(StreamBlock("Inlet Stream", GetInlet(s, 0), su));
            sb.AppendLine("## Configuration"); sb.AppendLine();
            sb.AppendLine("| Parameter | Value |"); sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Operation Mode", s.OperationMode.ToString()));
            // Every ratio entry gets a row whatever the operation mode. Each element is converted
            // to double before N formats it.
            var ratios = s.Ratios;
            if (ratios != null)
                for (int i = 0; i < ratios.Count; i++)
                    sb.AppendLine(Row($"Split Ratio — Outlet {i+1}", N(Convert.ToDouble(ratios[i]))));
            // The flow specifications matter only outside split-ratio mode. The second one is
            // listed only when the splitter has more than one outlet.
            if (s.OperationMode != Splitter.OpMode.SplitRatios)
            {
                sb.AppendLine(Row("Outlet 1 Flow Spec", F(s.StreamFlowSpec, su.massflow)));
                if (s.OutCount > 1) sb.AppendLine(Row("Outlet 2 Flow Spec", F(s.Stream2FlowSpec, su.massflow)));
            }
            sb.AppendLine();
            sb.AppendLine("## Outlet Streams"); sb.AppendLine();
            // OutCount sets how many outlet blocks are written, one per outlet index.
            for (int i = 0; i < s.OutCount; i++)
                sb.Append(StreamBlock($"Outlet Stream {i+1}", GetOutlet(s, i), su));
            return sb.ToString();
        }

        // ---- Valve ----------------------------------------------------------

        private string ValveReport(Valve v, IUnitsOfMeasure su)
        {
            var sb = new StringBuilder();
            sb.AppendLine($"# Valve: {v.GraphicObject.Tag}");
            if (!string.IsNullOrWhiteSpace(v.ComponentDescription)) sb.AppendLine($"\n_{v.ComponentDescription}_");
            sb.AppendLine();
            sb.Append(StreamBlock("Inlet Stream", GetInlet(v, 0), su));
            sb.AppendLine("## Calculation Parameters"); sb.AppendLine();
            sb.AppendLine("| Parameter | Value |"); sb.AppendLine("|-----------|-------|");
            sb.AppendLine(Row("Calculation Mode", v.CalcMode.ToString()));
            // Kv is shown as the maximum coefficient next to the computed ActualKv, so the two can
            // be compared.
            sb.AppendLine(Row("Max Flow Coefficient (Kv)", N(v.Kv)));
            sb.AppendLine(Row("Actual Kv", N(v.ActualKv)));
            sb.AppendLine(Row("Opening", $"{v.OpeningPct:N2} %"));
            // The relationship type is shown only when the opening/Kv relationship is enabled, and
            // "Disabled" appears otherwise.
            sb.AppendLine(Row("Opening/Kv Relationship",
                v.EnableOpeningKvRelationship ? v.DefinedOpeningKvRelationShipType.ToString() : "Disabled"));
            sb.AppendLine(); sb.AppendLine("## Results"); sb.AppendLine();
            sb.AppendLine("| Result | Value |"); sb.AppendLine("|--------|-------|");
            // All result values are converted from SI to the matching su unit by F.
            sb.AppendLine(Row("Outlet Pressure", F(v.OutletPressure, su.pressure)));
            sb.AppendLine(Row("Pressure Drop", F(v.DeltaP, su.deltaP)));
            sb.AppendLine(Row("Temperature Change", F(v.DeltaT, su.deltaT)));
            sb.AppendLine(Row("Inlet Enthalpy", F(v.Hinlet, su.enthalpy)));
            sb.AppendLine(Row("Outlet Enthalpy", F(v.Houtlet, su.enthalpy)));
            sb.AppendLine();
            sb.Append(StreamBlock("Outlet Stream", GetOutlet(v, 0), su));
            return sb.ToString();
        }
    }
}
