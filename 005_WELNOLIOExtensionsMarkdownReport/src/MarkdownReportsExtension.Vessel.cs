/*
 * Builds the Markdown report for a separator vessel, with an inline SVG schematic of the vessel
 * embedded in it. VesselReport writes the headings, an inlet table, a configuration table and the
 * outlet blocks, and calls VesselSchematicSVG to draw the vessel. Both read the same connections:
 * they scan the input connectors for inlet streams and take outlet connectors 0, 1 and 2 as the
 * vapor, first liquid and second liquid streams. The schematic draws a horizontal or a vertical
 * vessel depending on the equipment type. It labels each stream with its temperature and pressure
 * in the report's unit system. It also adds a flash-condition box, which shows the vessel size
 * when both sizes for that orientation are positive.
 */
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using System;
using System.Text;

namespace WELNOLIO.Extensions.MarkdownReports
{
    public partial class MarkdownReportsExtension : IUnitOperationExtension
    {
        // ---- Vessel report ---------------------------------------------------

        private static string VesselSchematicSVG(Vessel v, IUnitsOfMeasure su)
        {
            // Shows a dash for NaN and also for exactly zero. Any other value is converted from SI
            // to the report's temperature unit, formatted with _nf and the culture _ci, and joined
            // to the unit by a non-breaking space (U+00A0).
            string Tf(double val) => (!double.IsNaN(val) && val != 0)
                ? Converter.ConvertFromSI(su.temperature, val).ToString(_nf, _ci) + "\u00A0" + su.temperature : "—";
            // Follows the same rule as Tf, so a pressure of exactly 0 is shown as a dash rather
            // than a number.
            string Pf(double val) => (!double.IsNaN(val) && val != 0)
                ? Converter.ConvertFromSI(su.pressure, val).ToString(_nf, _ci) + "\u00A0" + su.pressure : "—";
            // Needs a strictly positive size, so zero, negative and NaN values (NaN > 0 is false)
            // all give a dash.
            string Df(double hm) => hm > 0
                ? Converter.ConvertFromSI(su.diameter, hm).ToString(_nf, _ci) + "\u00A0" + su.diameter : "—";
            // Follows the same positive-only rule as Df but formats with _cf instead of _nf.
            string Lf(double ho) => ho > 0
                ? Converter.ConvertFromSI(su.distance, ho).ToString(_cf, _ci) + "\u00A0" + su.distance : "—";
            // The feed shown on the drawing is the first connected inlet found. The scan stops at
            // Count - 1, so the last input connector is never read. With zero or one input
            // connectors the loop does not run and every feed label becomes a dash.
            MaterialStream feed = null;
            for (int i = 0; i < v.GraphicObject.InputConnectors.Count - 1; i++)
            { feed = GetInlet(v, i); if (feed != null) break; }
            // Outlet connector 0 is drawn as vapor, 1 as the first liquid and 2 as the second
            // liquid. Any of them may be null, and each label below then falls back to a dash.
            var vap = GetOutlet(v, 0);
            var liq1 = GetOutlet(v, 1);
            var liq2 = GetOutlet(v, 2);
            // These labels use the first phase's properties. GetValueOrDefault turns a missing
            // value into 0, which Tf and Pf then render as a dash, so an unset property and an
            // absent stream look the same.
            string feedT = feed != null ? Tf(feed.Phases[0].Properties.temperature.GetValueOrDefault()) : "—";
            string feedP = feed != null ? Pf(feed.Phases[0].Properties.pressure.GetValueOrDefault()) : "—";
            string vapT = vap != null ? Tf(vap.Phases[0].Properties.temperature.GetValueOrDefault()) : "—";
            string vapP = vap != null ? Pf(vap.Phases[0].Properties.pressure.GetValueOrDefault()) : "—";
            string liq1T = liq1 != null ? Tf(liq1.Phases[0].Properties.temperature.GetValueOrDefault()) : "—";
            string liq1P = liq1 != null ? Pf(liq1.Phases[0].Properties.pressure.GetValueOrDefault()) : "—";
            // Only a temperature is prepared for the second liquid, because the two-liquid label
            // layouts print just name and temperature under each liquid nozzle.
            string liq2T = liq2 != null ? Tf(liq2.Phases[0].Properties.temperature.GetValueOrDefault()) : "—";
            // Decides whether a second liquid nozzle, pipe and label are drawn, and whether the
            // first liquid outlet moves off the centreline.
            bool has2 = liq2 != null;
            // The comparison ignores case, and a null or any other value falls to the vertical
            // drawing.
            bool isH = string.Equals(v.SelectedEquipmentType, "Horizontal", StringComparison.OrdinalIgnoreCase);
            // The flash temperature comes from the vapor outlet when one is connected. Otherwise
            // it uses the fixed FlashTemperature only when OverrideT is set, and a dash in any
            // other case. Flash pressure follows the same order with OverrideP and FlashPressure.
            string flashT = vap != null ? Tf(vap.Phases[0].Properties.temperature.GetValueOrDefault())
                             : (v.OverrideT ? Tf(v.FlashTemperature) : "—");
            string flashP = vap != null ? Pf(vap.Phases[0].Properties.pressure.GetValueOrDefault())
                             : (v.OverrideP ? Pf(v.FlashPressure) : "—");
            // ---- Generate SVG string ----
            var sb = new StringBuilder();
            // In the horizontal drawing the shell runs from x 110 to 450 and y 148 to 248. Feed
            // and vapor nozzles sit on top, liquid nozzles sit underneath, and stream labels go
            // above and below the pipes.
            if (isH)
            {
                // The feed nozzle is at x 205, left of the centre at 280, and the vapor nozzle is
                // at 382, right of it, so the demister can sit between the vapor outlet and the
                // feed.
                int fiX = 205, voX = 382;
                int ctrX = 280, nozT = 120;
                // Traced values: the nozzle body spans y 120 to 148 and ends on the shell top. Its
                // flange spans 114 to 120, and the feed and vapor pipes run between y 82 and 114.
                int nozF = nozT - 6;      // top nozzle flange
                int arrT = nozF - 32;     // top end of feed / vapor pipes
                // The bottom nozzles span 248 to 276, their flanges 276 to 282, and the liquid
                // pipes start at 282 and end at 314.
                int botF = 276;           // bottom nozzle flange
                int pipBot = botF + 6;
                int lipT = 210;           // liquid level
                // With two liquids, Liq 1 is placed 22 px right of centre (302) and Liq 2 22 px
                // left (258). With one liquid it stays on the centreline at 280.
                int l1X = has2 ? ctrX + 22 : ctrX;
                int l2X = ctrX - 22;
                // The canvas is fixed at 640 x 372 and does not depend on the vessel's real size.
                // Every coordinate below is a hand-placed pixel position.
                sb.AppendLine($"<svg xmlns=\"http://www.w3.org/2000/svg\" viewBox=\"0 0 {640} {372}\" " +
                              $"width=\"{640}\" height=\"{372}\" font-family=\"Arial,sans-serif\">");
                // Three arrowhead markers are defined, one per pipe colour, so each pipe's arrow
                // matches its stroke. refX 5 puts the tip at the line's end point, and orient auto
                // points it along the line.
                sb.AppendLine("  <defs>\n" +
                    "    <marker id=\"va\"  markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#607d8b\"/></marker>\n" +
                    "    <marker id=\"vaR\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#b03020\"/></marker>\n" +
                    "    <marker id=\"vaB\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#1a6fa0\"/></marker>\n" +
                    "  </defs>");
                // The dash-dot centreline at y 198 is the middle of the shell (148 + 248) / 2. It
                // extends from 56 to 504, past both head tips at 68 and 492.
                sb.AppendLine($"  <line x1=\"{56}\" y1=\"{198}\" x2=\"{504}\" y2=\"{198}\" " +
                              $"stroke=\"#9aacba\" stroke-width=\"1\" stroke-dasharray=\"10,3,2,3\"/>");
                // The straight shell is drawn before the heads so the heads' fill covers the
                // shell's end strokes where they meet.
                sb.AppendLine($"  <rect x=\"{110}\" y=\"{148}\" width=\"{340}\" height=\"{100}\" " +
                              $"fill=\"#eef2f7\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
                // The left head is two cubic Béziers running from the shell's top-left corner
                // (110,148) out to a tip at (68,198) and back to (110,248). Each curve passes near
                // the shell corner first, which gives a rounded end.
                sb.AppendLine($"  <path d=\"M {110},{148} " +
                              $"C {110},{138} {68},{194} {68},{198} " +
                              $"C {68},{202} {110},{258} {110},{248} Z\" " +
                              $"fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
                // right elliptical head
                int head2X = 450;
                // Mirrors the left head. The tip sits 42 px to the right of x 450, at 492.
                sb.AppendLine($"  <path d=\"M {head2X},{148} " +
                              $"C {head2X},{138} {head2X + 42},{194} {head2X + 42},{198} " +
                              $"C {head2X + 42},{202} {head2X},{258} {head2X},{248} Z\" " +
                              $"fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
                // ---- liquid fill and level line ----
                sb.AppendLine($"  <rect x=\"{112}\" y=\"{lipT}\" width=\"{336}\" " +
                              $"height=\"{248 - lipT - 2}\" fill=\"#2471a3\" fill-opacity=\"0.12\"/>");
                // The fill rectangle before this line runs from the level at y 210 down to 246,
                // giving a height of 248 - 210 - 2 = 36. It is inset 2 px from the shell stroke on
                // three sides, and this dashed line marks its top.
                sb.AppendLine($"  <line x1=\"{112}\" y1=\"{lipT}\" " +
                              $"x2=\"{448}\" y2=\"{lipT}\" stroke=\"#1a6fa0\" stroke-width=\"1.5\" stroke-dasharray=\"5,3\"/>");
                // The label is right-aligned at x 105, just outside the left end of the shell. It
                // is moved 4 px down so it sits level with the line.
                sb.AppendLine($"  <text x=\"{105}\" y=\"{lipT + 4}\" text-anchor=\"end\" " +
                              $"fill=\"#1a6fa0\" font-size=\"8\">Liquid Level</text>");
                // ---- demister (vertical pad before the vapor outlet) ----
                int demX = voX - 20;
                // The demister pad is drawn 20 px left of the vapor nozzle, at x 362 to 372, and
                // spans y 152 to 244 inside the shell.
                sb.AppendLine($"  <rect x=\"{demX}\" y=\"{152}\" width=\"10\" height=\"{92}\" " +
                              $"fill=\"#b0c8d8\" stroke=\"#5a7a94\" stroke-width=\"1\" stroke-dasharray=\"3,2\"/>");
                // The label is rotated -90 degrees about (367,198) so it reads upward along the
                // narrow pad.
                sb.AppendLine($"  <text x=\"{demX + 5}\" y=\"{202}\" text-anchor=\"middle\" " +
                              $"fill=\"#607d8b\" font-size=\"7\" " +
                              $"transform=\"rotate(-90 {demX + 5} {198})\">Demister</text>");
                // ---- nozzles ----
                foreach (var exX in new[] { fiX, voX })
                {
                    // Each nozzle is a 20 x 28 body with a wider 30 x 6 flange on its outer end.
                    // The same shapes are reused for the bottom nozzles with the flange below the
                    // body.
                    sb.AppendLine($"  <rect x=\"{exX - 10}\" y=\"{nozT}\" width=\"{20}\" height=\"{28}\" " +
                                  $"fill=\"#d8e4ec\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                    sb.AppendLine($"  <rect x=\"{exX - 10 - 5}\" y=\"{nozF}\" " +
                                  $"width=\"{30}\" height=\"{6}\" fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                }
                // Draws one bottom nozzle when there is one liquid outlet and two when has2 is
                // set, at the positions worked out from l1X and l2X.
                foreach (var dX2 in has2 ? new[] { l1X, l2X } : new[] { l1X })
                {
                    sb.AppendLine($"  <rect x=\"{dX2 - 10}\" y=\"{248}\" width=\"{20}\" height=\"{28}\" " +
                                  $"fill=\"#d8e4ec\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                    sb.AppendLine($"  <rect x=\"{dX2 - 10 - 5}\" y=\"{botF}\" " +
                                  $"width=\"{30}\" height=\"{6}\" fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                }
                // ---- pipes ----
                sb.AppendLine($"  <line x1=\"{fiX}\" y1=\"{arrT}\" x2=\"{fiX}\" y2=\"{nozF}\" " +
                              $"stroke=\"#b03020\" stroke-width=\"3\" marker-end=\"url(#vaR)\"/>");
                // The feed pipe runs from y 82 down to the flange, so its arrow points into the
                // vessel. The vapor pipe runs the other way, so its arrow points away from the
                // vessel.
                sb.AppendLine($"  <line x1=\"{voX}\" y1=\"{nozF}\" x2=\"{voX}\" y2=\"{arrT}\" " +
                              $"stroke=\"#607d8b\" stroke-width=\"3\" marker-end=\"url(#va)\"/>");
                // Liquid pipes run downward from the flange for 32 px, so the arrow points away
                // from the vessel.
                sb.AppendLine($"  <line x1=\"{l1X}\" y1=\"{pipBot}\" x2=\"{l1X}\" y2=\"{pipBot + 32}\" " +
                              $"stroke=\"#1a6fa0\" stroke-width=\"3\" marker-end=\"url(#vaB)\"/>");
                if (has2)
                {
                    sb.AppendLine($"  <line x1=\"{l2X}\" y1=\"{pipBot}\" x2=\"{l2X}\" y2=\"{pipBot + 32}\" " +
                                  $"stroke=\"#1a6fa0\" stroke-width=\"3\" marker-end=\"url(#vaB)\"/>");
                }
                // ---- stream labels above nozzles ----
                int lbl1Y = arrT - 12, lbl2Y = lbl1Y - 12, ttlY = lbl2Y - 13;
                // The label rows are worked out from arrT = 82: pressure at 70, temperature at 58
                // and the bold title at 45, so the three read top to bottom as title, temperature,
                // pressure.
                sb.AppendLine($"  <text x=\"{fiX}\" y=\"{ttlY}\" text-anchor=\"middle\" " +
                              $"fill=\"#8b1a0a\" font-size=\"10\" font-weight=\"bold\">Feed In</text>");
                sb.AppendLine($"  <text x=\"{fiX}\" y=\"{lbl2Y}\" text-anchor=\"middle\" " +
                              $"fill=\"#8b1a0a\" font-size=\"9\">{feedT}</text>");
                sb.AppendLine($"  <text x=\"{fiX}\" y=\"{lbl1Y}\" text-anchor=\"middle\" " +
                              $"fill=\"#8b1a0a\" font-size=\"9\">{feedP}</text>");
                sb.AppendLine($"  <text x=\"{voX}\" y=\"{ttlY}\" text-anchor=\"middle\" " +
                              $"fill=\"#4a6670\" font-size=\"10\" font-weight=\"bold\">Vapor Out</text>");
                sb.AppendLine($"  <text x=\"{voX}\" y=\"{lbl2Y}\" text-anchor=\"middle\" " +
                              $"fill=\"#4a6670\" font-size=\"9\">{vapT}</text>");
                sb.AppendLine($"  <text x=\"{voX}\" y=\"{lbl1Y}\" text-anchor=\"middle\" " +
                              $"fill=\"#4a6670\" font-size=\"9\">{vapP}</text>");
                // The liquid labels start 44 px below the pipe start: title at 326, temperature at
                // 338 and, in the one-liquid layout, pressure at 350. This keeps them inside the
                // 372 px canvas.
                int l1Lbl = pipBot + 44, l1LblT = l1Lbl + 12;
                // One liquid gets a three-line label. With two liquids each label is only name and
                // temperature, in smaller type, so the two side-by-side labels 44 px apart take
                // less room.
                if (!has2)
                {
                    sb.AppendLine($"  <text x=\"{l1X}\" y=\"{l1Lbl}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"10\" font-weight=\"bold\">Liquid Out</text>");
                    sb.AppendLine($"  <text x=\"{l1X}\" y=\"{l1LblT}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"9\">{liq1T}</text>");
                    sb.AppendLine($"  <text x=\"{l1X}\" y=\"{l1LblT + 12}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"9\">{liq1P}</text>");
                }
                else
                {
                    sb.AppendLine($"  <text x=\"{l1X}\" y=\"{l1Lbl}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"9\" font-weight=\"bold\">Liq 1</text>");
                    sb.AppendLine($"  <text x=\"{l1X}\" y=\"{l1LblT}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"8\">{liq1T}</text>");
                    sb.AppendLine($"  <text x=\"{l2X}\" y=\"{l1Lbl}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"9\" font-weight=\"bold\">Liq 2</text>");
                    sb.AppendLine($"  <text x=\"{l2X}\" y=\"{l1LblT}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"8\">{liq2T}</text>");
                }
                // ---- P/T block at tank centre ----
                int ct = ctrX;
                // The size line is shown only when both DH and AH are positive. Otherwise the box
                // keeps just the flash temperature and pressure row.
                bool fd = v.DH > 0 && v.AH > 0;
                int bh = fd ? 3 : 2;
                // The backing box grows upward and downward with the line count. For bh = 2 it
                // spans y 181 for 26 px, and for bh = 3 it spans y 175 for 38 px, which covers the
                // text rows at 196 and 209. Its 0.82 opacity lets the centreline show through
                // faintly.
                sb.AppendLine($"  <rect x=\"{ct - 95}\" y=\"{187 - (bh - 1) * 6}\" " +
                              $"width=\"{190}\" height=\"{14 + (bh - 1) * 12}\" " +
                              $"fill=\"white\" fill-opacity=\"0.82\" rx=\"3\"/>");
                // Temperature and pressure share one row, separated by en spaces (U+2002) around a
                // bar.
                sb.AppendLine($"  <text x=\"{ct}\" y=\"{196}\" text-anchor=\"middle\" " +
                              $"fill=\"#4d6e87\" font-size=\"9\">{flashT}\u2002|\u2002{flashP}</text>");
                // The size line shows diameter from DH and length from AH, using thin spaces
                // around the × sign.
                if (fd)
                    sb.AppendLine($"  <text x=\"{ct}\" y=\"{209}\" text-anchor=\"middle\" " +
                                  $"fill=\"#4d6e87\" font-size=\"8\">Ø\u00A0{Df(v.DH)}\u2009×\u2009L\u00A0{Lf(v.AH)}</text>");
            }
            else // Vertical
            {
                // In the vertical drawing the shell stands on the centreline x = 210, spanning x
                // 162 to 258 and y 110 to 375. Vapor leaves from the top, feed enters from the
                // right, and liquid leaves from the bottom.
                int cx = 210;
                // The vertical canvas is fixed at 520 x 530, taller than the horizontal one, to
                // fit the top and bottom labels.
                sb.AppendLine($"<svg xmlns=\"http://www.w3.org/2000/svg\" viewBox=\"0 0 {520} {530}\" " +
                              $"width=\"{520}\" height=\"{530}\" font-family=\"Arial,sans-serif\">");
                sb.AppendLine("  <defs>\n" +
                    "    <marker id=\"va\"  markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#607d8b\"/></marker>\n" +
                    "    <marker id=\"vaR\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#b03020\"/></marker>\n" +
                    "    <marker id=\"vaB\" markerWidth=\"6\" markerHeight=\"4\" refX=\"5\" refY=\"2\" orient=\"auto\"><polygon points=\"0 0,6 2,0 4\" fill=\"#1a6fa0\"/></marker>\n" +
                    "  </defs>");
                // The vertical centreline runs from y 57 to 428, past the head tips at 72 and 413.
                sb.AppendLine($"  <line x1=\"{cx}\" y1=\"{57}\" x2=\"{cx}\" y2=\"{428}\" " +
                              $"stroke=\"#9aacba\" stroke-width=\"1\" stroke-dasharray=\"10,3,2,3\"/>");
                // The top head curves from the shell's top corners (162,110) and (258,110) up to
                // the tip at (210,72), where the vapor nozzle attaches.
                sb.AppendLine($"  <path d=\"M {cx - 48},{110} " +
                              $"C {cx - 48},{98} {cx - 4},{72} {cx},{72} " +
                              $"C {cx + 4},{72} {cx + 48},{98} {cx + 48},{110} Z\" " +
                              $"fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
                // The shell is 96 wide and 265 tall, from y 110 to 375.
                sb.AppendLine($"  <rect x=\"{cx - 48}\" y=\"{110}\" width=\"{96}\" height=\"{265}\" " +
                              $"fill=\"#eef2f7\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
                // The bottom head mirrors the top one, running from y 375 down to a tip at 413,
                // where the liquid nozzle attaches.
                sb.AppendLine($"  <path d=\"M {cx - 48},{375} " +
                              $"C {cx - 48},{387} {cx - 4},{413} {cx},{413} " +
                              $"C {cx + 4},{413} {cx + 48},{387} {cx + 48},{375} Z\" " +
                              $"fill=\"#dde6ef\" stroke=\"#3c5068\" stroke-width=\"2\"/>");
                // ---- demister (horizontal pad inside vertical vessel) ----
                int demY = 132;
                // The horizontal pad is inset 4 px inside the shell walls (x 166 to 254). It sits
                // just below the top head, under the vapor outlet.
                sb.AppendLine($"  <rect x=\"{166}\" y=\"{demY}\" width=\"{88}\" height=\"10\" " +
                              $"fill=\"#b0c8d8\" stroke=\"#5a7a94\" stroke-width=\"1\" stroke-dasharray=\"3,2\"/>");
                // The label is placed at x 265, outside the right wall, because the pad is only 10
                // px tall.
                sb.AppendLine($"  <text x=\"{265}\" y=\"{demY + 9}\" " +
                              $"fill=\"#607d8b\" font-size=\"8\">Demister</text>");
                // ---- liquid fill and level line ----
                int lipY = 263;
                // The liquid fill runs from the level at y 263 to 373, inset 2 px from the shell
                // walls and 2 px above the shell's bottom edge at 375.
                sb.AppendLine($"  <rect x=\"{164}\" y=\"{lipY}\" width=\"{92}\" " +
                              $"height=\"{110}\" fill=\"#2471a3\" fill-opacity=\"0.12\"/>");
                sb.AppendLine($"  <line x1=\"{164}\" y1=\"{lipY}\" x2=\"{256}\" y2=\"{lipY}\" " +
                              $"stroke=\"#1a6fa0\" stroke-width=\"1.5\" stroke-dasharray=\"5,3\"/>");
                sb.AppendLine($"  <text x=\"{156}\" y=\"{lipY + 5}\" text-anchor=\"end\" " +
                              $"fill=\"#1a6fa0\" font-size=\"8\">Liquid Level</text>");
                // ---- vapor outlet nozzle (top) ----
                int vapY = 44;
                // The vapor nozzle body spans y 44 to 72 and meets the head tip. The flange spans
                // 38 to 44, and the vapor pipe runs from 38 up to 6.
                int vapF = vapY - 6;
                sb.AppendLine($"  <rect x=\"{cx - 10}\" y=\"{vapY}\" width=\"{20}\" height=\"{28}\" " +
                              $"fill=\"#d8e4ec\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                sb.AppendLine($"  <rect x=\"{cx - 10 - 5}\" y=\"{vapF}\" " +
                              $"width=\"{30}\" height=\"{6}\" fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                // ---- feed nozzle (right side) ----
                int feedY = 286;
                // Although named as a y value, feedY is used as an x position here: the flange
                // sits at x 286 to 292, and the feed pipe ends at 292.
                int feedPipeX = feedY + 6;
                // The feed nozzle body lies on its side, spanning x 258 (the right shell wall) to
                // 286 and y 192 to 212. Its middle at y 202 is where the feed pipe runs.
                sb.AppendLine($"  <rect x=\"{258}\" y=\"{192}\" width=\"{28}\" height=\"{20}\" " +
                              $"fill=\"#d8e4ec\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                sb.AppendLine($"  <rect x=\"{feedY}\" y=\"{187}\" " +
                              $"width=\"{6}\" height=\"{30}\" fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                // ---- liquid outlet nozzle (bottom) ----
                int liqY = 441;
                // The bottom nozzle body spans 413 to 441, the flange 441 to 447, and the liquid
                // pipes run from 447 down to 479.
                int liqPipeY = liqY + 6;
                // This centre bottom nozzle is drawn whether or not has2 is set.
                sb.AppendLine($"  <rect x=\"{cx - 10}\" y=\"{413}\" width=\"{20}\" height=\"{28}\" " +
                              $"fill=\"#d8e4ec\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                sb.AppendLine($"  <rect x=\"{cx - 10 - 5}\" y=\"{liqY}\" " +
                              $"width=\"{30}\" height=\"{6}\" fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                // The second liquid nozzle sits 28 px left of centre, mirroring liq1X = 238 on the
                // right.
                int liq2X = 182;
                if (has2)
                {
                    // second liquid outlet nozzle
                    sb.AppendLine($"  <rect x=\"{liq2X - 10}\" y=\"{413}\" width=\"{20}\" height=\"{28}\" " +
                                  $"fill=\"#d8e4ec\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                    sb.AppendLine($"  <rect x=\"{liq2X - 10 - 5}\" y=\"{liqY}\" " +
                                  $"width=\"{30}\" height=\"{6}\" fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                }
                // vapor pipe going up
                sb.AppendLine($"  <line x1=\"{cx}\" y1=\"{vapF}\" x2=\"{cx}\" y2=\"{vapF - 32}\" " +
                              $"stroke=\"#607d8b\" stroke-width=\"3\" marker-end=\"url(#va)\"/>");
                // feed pipe coming in from the right
                sb.AppendLine($"  <line x1=\"{feedPipeX + 32}\" y1=\"{202}\" x2=\"{feedPipeX}\" y2=\"{202}\" " +
                              $"stroke=\"#b03020\" stroke-width=\"3\" marker-end=\"url(#vaR)\"/>");
                // With two liquids, the first liquid pipe and its label move 28 px right of
                // centre. Otherwise they stay on the centreline below the centre nozzle.
                int liq1X = has2 ? 238 : cx;
                if (has2)
                {
                    sb.AppendLine($"  <rect x=\"{liq1X - 10}\" y=\"{413}\" width=\"{20}\" height=\"{28}\" " +
                                  $"fill=\"#d8e4ec\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                    sb.AppendLine($"  <rect x=\"{liq1X - 10 - 5}\" y=\"{liqY}\" " +
                                  $"width=\"{30}\" height=\"{6}\" fill=\"#c8d6e0\" stroke=\"#3c5068\" stroke-width=\"1.5\"/>");
                }
                // Each liquid pipe runs 32 px down from the flange, and its arrow points away from
                // the vessel.
                sb.AppendLine($"  <line x1=\"{liq1X}\" y1=\"{liqPipeY}\" x2=\"{liq1X}\" y2=\"{liqPipeY + 32}\" " +
                              $"stroke=\"#1a6fa0\" stroke-width=\"3\" marker-end=\"url(#vaB)\"/>");
                if (has2)
                {
                    sb.AppendLine($"  <line x1=\"{liq2X}\" y1=\"{liqPipeY}\" x2=\"{liq2X}\" " +
                                  $"y2=\"{liqPipeY + 32}\" stroke=\"#1a6fa0\" stroke-width=\"3\" marker-end=\"url(#vaB)\"/>");
                }
                // The vapor labels are stacked at 12 px steps starting 36 px above the flange, so
                // the pressure row ends up just above the pipe's top end.
                int vLbl = vapF - 36;
                sb.AppendLine($"  <text x=\"{cx}\" y=\"{vLbl}\" text-anchor=\"middle\" " +
                              $"fill=\"#4a6670\" font-size=\"11\" font-weight=\"bold\">Vapor Out</text>");
                sb.AppendLine($"  <text x=\"{cx}\" y=\"{vLbl + 12}\" text-anchor=\"middle\" " +
                              $"fill=\"#4a6670\" font-size=\"10\">{vapT}</text>");
                sb.AppendLine($"  <text x=\"{cx}\" y=\"{vLbl + 24}\" text-anchor=\"middle\" " +
                              $"fill=\"#4a6670\" font-size=\"10\">{vapP}</text>");
                // The feed labels start 4 px beyond the pipe's outer end at x 324. Their rows at
                // 188, 200 and 212 bracket the pipe at y 202.
                int fLblX = feedPipeX + 36;
                sb.AppendLine($"  <text x=\"{fLblX}\" y=\"{188}\" " +
                              $"fill=\"#8b1a0a\" font-size=\"11\" font-weight=\"bold\">Feed In</text>");
                sb.AppendLine($"  <text x=\"{fLblX}\" y=\"{200}\"  fill=\"#8b1a0a\" font-size=\"10\">{feedT}</text>");
                sb.AppendLine($"  <text x=\"{fLblX}\" y=\"{212}\" fill=\"#8b1a0a\" font-size=\"10\">{feedP}</text>");
                // The liquid labels start at y 483, with further rows at 495 and 507, all inside
                // the 530 px canvas.
                int liqLbl = liqPipeY + 36;
                if (!has2)
                {
                    sb.AppendLine($"  <text x=\"{cx}\" y=\"{liqLbl}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"11\" font-weight=\"bold\">Liquid Out</text>");
                    sb.AppendLine($"  <text x=\"{cx}\" y=\"{liqLbl + 12}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"10\">{liq1T}</text>");
                    sb.AppendLine($"  <text x=\"{cx}\" y=\"{liqLbl + 24}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"10\">{liq1P}</text>");
                }
                else
                {
                    sb.AppendLine($"  <text x=\"{liq1X}\" y=\"{liqLbl}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"10\" font-weight=\"bold\">Liq 1</text>");
                    sb.AppendLine($"  <text x=\"{liq1X}\" y=\"{liqLbl + 12}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"9\">{liq1T}</text>");
                    sb.AppendLine($"  <text x=\"{liq2X}\" y=\"{liqLbl}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"10\" font-weight=\"bold\">Liq 2</text>");
                    sb.AppendLine($"  <text x=\"{liq2X}\" y=\"{liqLbl + 12}\" text-anchor=\"middle\" " +
                                  $"fill=\"#0d4f78\" font-size=\"9\">{liq2T}</text>");
                }
                // The size line is shown only when both DV and AV are positive. Here temperature
                // and pressure take separate rows because the shell is narrow.
                bool fd2 = v.DV > 0 && v.AV > 0;
                int pBlockY = 184;
                // The box starts at y 170 and is 42 px tall for three rows or 28 px for two. It
                // covers text baselines at 183, 196 and 209.
                sb.AppendLine($"  <rect x=\"{166}\" y=\"{pBlockY - 14}\" width=\"{88}\" " +
                              $"height=\"{(fd2 ? 42 : 28)}\" fill=\"white\" fill-opacity=\"0.82\" rx=\"3\"/>");
                sb.AppendLine($"  <text x=\"{cx}\" y=\"{pBlockY - 1}\" text-anchor=\"middle\" " +
                              $"fill=\"#4d6e87\" font-size=\"9\">{flashT}</text>");
                sb.AppendLine($"  <text x=\"{cx}\" y=\"{pBlockY + 12}\" text-anchor=\"middle\" " +
                              $"fill=\"#4d6e87\" font-size=\"9\">{flashP}</text>");
                if (fd2)
                    sb.AppendLine($"  <text x=\"{cx}\" y=\"{pBlockY + 25}\" text-anchor=\"middle\" " +
                                  $"fill=\"#4d6e87\" font-size=\"8\">Ø\u00A0{Df(v.DV)}\u2009H\u00A0{Lf(v.AV)}</text>");
            }
            // Both orientations share this closing tag, so each branch must open its own svg
            // element.
            sb.AppendLine("</svg>");
            return sb.ToString();
        }
        // helpers that need the instance (stream names / helpers)
        private string VesselReport(Vessel v, IUnitsOfMeasure su)
        {
            // The Markdown report is built in this order: title, optional description, schematic,
            // inlet table, configuration table and outlet blocks.
            var sb = new StringBuilder();
            // The heading uses the vessel's flowsheet tag.
            sb.AppendLine("# Separator Vessel: " + v.GraphicObject.Tag);
            // A description that is null, empty or only whitespace is left out. Any other
            // description is printed in italics after a blank line.
            if (!string.IsNullOrWhiteSpace(v.ComponentDescription))
                sb.AppendLine("\n_" + v.ComponentDescription + "_");
            sb.AppendLine(); sb.AppendLine("## Schematic"); sb.AppendLine();
            sb.AppendLine(VesselSchematicSVG(v, su)); // embedded as inline svg

            // ---- Inlet Streams -----------------------------------------------
            sb.AppendLine("## Inlet Streams"); sb.AppendLine();
            bool gotInlet = false;
            // This uses the same Count - 1 bound as the schematic's feed scan, so the first row
            // here is the stream labelled Feed In on the drawing.
            for (int i = 0; i < v.GraphicObject.InputConnectors.Count - 1; i++)
            {
                var s = GetInlet(v, i);
                if (s == null) continue;
                var p = s.Phases[0].Properties;
                // The table header is written only before the first connected inlet. If no inlet
                // is connected there is no header, and the placeholder line below is written
                // instead.
                if (!gotInlet)
                {
                    sb.AppendLine("| # | Tag | Temperature | Pressure | Mass Flow | Vapor Fraction |");
                    sb.AppendLine("|---|-----|-------------|----------|-----------|----------------|");
                }
                gotInlet = true;
                // The row number is the connector index plus one, so unconnected connectors leave
                // gaps: a single stream on connector 2 is listed as 3. The vapor fraction column
                // reads the molar fraction of phase index 2.
                sb.AppendLine($"| {i + 1} | `{s.GraphicObject.Tag}` | " +
                    F(p.temperature.GetValueOrDefault(), su.temperature) + " | " +
                    F(p.pressure.GetValueOrDefault(), su.pressure) + " | " +
                    F(p.massflow.GetValueOrDefault(), su.massflow) + " | " +
                    N(s.Phases[2].Properties.molarfraction.GetValueOrDefault()) + " |");
            }
            // This placeholder shows only when every scanned connector was empty.
            if (!gotInlet) sb.AppendLine("_No inlet streams connected._");
            sb.AppendLine();

            // ---- Configuration -----------------------------------------------
            sb.AppendLine("## Configuration"); sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            // Enum values are printed by their member names.
            sb.AppendLine(Row("Calculation Mode", v.CalculationMode.ToString()));
            sb.AppendLine(Row("Outlet Pressure Rule", v.PressureCalculation.ToString()));
            // Fixed flash values are listed only when their override flag is set. This matches the
            // schematic's fallback for flash temperature and pressure when no vapor outlet is
            // connected.
            if (v.OverrideT) sb.AppendLine(Row("Fixed Flash Temperature", F(v.FlashTemperature, su.temperature)));
            if (v.OverrideP) sb.AppendLine(Row("Fixed Flash Pressure", F(v.FlashPressure, su.pressure)));
            // The heat duty row appears only when DeltaQ has a value.
            if (v.DeltaQ != null) sb.AppendLine(Row("Heat Duty", F(v.DeltaQ.Value, su.heatflow)));
            sb.AppendLine();

            // ---- Outlet Streams ----------------------------------------------
            sb.AppendLine("## Outlet Streams"); sb.AppendLine();
            // The vapor and first liquid blocks are always requested, even when the outlet is
            // unconnected, in outlet-connector order 0 and 1.
            sb.Append(StreamBlock("Vapor Outlet", GetOutlet(v, 0), su));
            sb.Append(StreamBlock("Liquid Outlet 1", GetOutlet(v, 1), su));
            var s3 = GetOutlet(v, 2);
            // The second liquid block is added only when outlet connector 2 is connected.
            if (s3 != null) sb.Append(StreamBlock("Liquid Outlet 2 (Heavy Phase)", s3, su));

            // The returned Markdown contains the raw SVG markup inline, so it displays as a
            // drawing only where the renderer allows inline HTML.
            return sb.ToString();
        }
    }
}
