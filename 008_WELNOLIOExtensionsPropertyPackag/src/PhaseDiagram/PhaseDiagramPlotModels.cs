/*
 * Builds OxyPlot chart models for four kinds of electrolyte phase data: salt solubility against
 * temperature, mean ionic activity coefficient against molality, a binary temperature against
 * mass-fraction diagram, and a ternary map of two salt molalities. Each public method is
 * independent and shares no state with the others; every call makes a new PlotModel from the data
 * object it is given. A null input returns null, and input with too few usable points still
 * returns a model with its axes and title but without curves. Temperatures come in as kelvin and
 * are converted to °C by subtracting 273.15 wherever they are plotted or labelled. The order in
 * which series and annotations are added sets the draw order, so the code adds fills before the
 * lines that go over them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using OxyColors = OxyPlot.OxyColors;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram
{
    /// <summary>
    /// Builds OxyPlot <see cref="PlotModel"/> instances for the phase diagram sheets.
    /// </summary>
    public static class PhaseDiagramPlotModels
    {
        /// <summary>
        /// Solubility-vs-temperature curve.
        /// X axis: temperature [°C]; Y axis: solubility [mol_salt/kg_water].
        /// </summary>
        public static PlotModel BuildSolubilityModel(SolubilityCurve curve)
        {
            // A null curve gives null rather than an empty chart, so callers must check the result
            // before showing it.
            if (curve == null) return null;

            var model = new PlotModel
            {
                Title = $"{curve.SaltName} — Solubility vs Temperature",
                TitleFontSize = 12,
                PlotAreaBorderColor = OxyColors.Black
            };

            model.Axes.Add(new LinearAxis
            {
                Position = AxisPosition.Bottom,
                Title = "Temperature [°C]",
                MajorGridlineStyle = LineStyle.Dot,
                MinorGridlineStyle = LineStyle.None
            });

            model.Axes.Add(new LinearAxis
            {
                Position = AxisPosition.Left,
                Title = "Solubility of " + curve.SaltName + " [mol/kg]",
                MajorGridlineStyle = LineStyle.Dot,
                MinorGridlineStyle = LineStyle.None,
                Minimum = 0
            });

            // Only converged points with a real concentration are plotted, and they keep the order
            // of curve.Points because the line series joins them in list order.
            var converged = curve.Points
                .Where(p => p.Converged && !double.IsNaN(p.Concentration)).ToList();

            // With fewer than two usable points a line cannot be drawn, so the model returns with
            // its axes and title only and without the region labels.
            if (converged.Count < 2)
                return model;

            // Solubility line
            var solSeries = new LineSeries
            {
                Title          = "Solubility",
                Color          = OxyColors.DarkBlue,
                StrokeThickness = 2.5,
                MarkerType     = MarkerType.Circle,
                MarkerSize     = 3,
                MarkerFill     = OxyColors.DarkBlue
            };
            // Each point's kelvin temperature becomes °C on the X axis, so 298.15 K plots at 25
            // °C.
            foreach (var pt in converged)
                solSeries.Points.Add(new DataPoint(pt.Temperature - 273.15, pt.Concentration));
            model.Series.Add(solSeries);

            // Mark unsaturated region with light annotation text
            double tMidC = (converged.Min(p => p.Temperature - 273.15) +
                            converged.Max(p => p.Temperature - 273.15)) / 2.0;
            // The region labels sit at the middle of the plotted temperature span, at fixed
            // fractions of 110% of the highest concentration. For example, a peak of 6 mol/kg
            // gives yTop 6.6, so the unsaturated label is at 1.65 and the supersaturated label is
            // at 5.94, just under the curve's top.
            double yTop = converged.Max(p => p.Concentration) * 1.10;

            // StrokeThickness 0 removes the box around the text, so only the grey label is drawn.
            model.Annotations.Add(new OxyPlot.Annotations.TextAnnotation
            {
                Text          = "Unsaturated (liquid only)",
                TextPosition  = new DataPoint(tMidC, yTop * 0.25),
                TextColor     = OxyColors.Gray,
                StrokeThickness = 0
            });
            model.Annotations.Add(new OxyPlot.Annotations.TextAnnotation
            {
                Text          = "Supersaturated (solid + liquid)",
                TextPosition  = new DataPoint(tMidC, yTop * 0.9),
                TextColor     = OxyColors.Gray,
                StrokeThickness = 0
            });

            return model;
        }

        /// <summary>
        /// gamma±(sp) vs molality with a reference line at unity.
        /// X axis: molality [molal]; Y axis: gamma±(sp).
        /// </summary>
        public static PlotModel BuildActivityModel(ActivityCurve curve)
        {
            if (curve == null) return null;

            var pts = curve.Points;

            var model = new PlotModel
            {
                Title = $"{curve.SpeciesName} — Mean Ionic Activity Coefficient at {curve.Temperature - 273.15:F1} °C",
                TitleFontSize = 12,
                PlotAreaBorderColor = OxyColors.Black,
                LegendPosition = LegendPosition.TopRight,
                LegendBackground = OxyColor.FromAColor(220, OxyColors.White),
                LegendBorder = OxyColors.Gray
            };

            var validPts = new List<DataPoint>();
            foreach (var p in pts)
            {
                double g = p.MeanIonicGamma;
                // Points are dropped when gamma is NaN, infinite, zero or negative, or above 1e6.
                // Such values would break the axis-range arithmetic below or squash the visible
                // curve.
                if (!double.IsNaN(g) && !double.IsInfinity(g) && g > 0 && g <= 1e6)
                    validPts.Add(new DataPoint(p.Molality, g));
            }

            // The X axis runs from 0 to 5% beyond the largest molality, and never ends below 1. A
            // largest molality of 4 gives 4.2, while 0.5 gives 1.0. With no valid points the range
            // is 0 to 1.
            double xMax = validPts.Count > 0
                ? Math.Max(1.0, validPts.Max(p => p.X) * 1.05)
                : 1.0;

            double yMin = validPts.Count > 0 ? validPts.Min(p => p.Y) : 0.0;
            double yMax = validPts.Count > 0 ? validPts.Max(p => p.Y) : 2.0;
            // A margin of 0.1 is added on each side. The bottom is clamped at 0 and the top is
            // capped near 100.1 so that one extreme value cannot stretch the axis. For example,
            // gammas from 0.6 to 1.4 give a range of 0.5 to 1.5. With no valid points the range
            // becomes 0 to 2.1.
            yMin = Math.Max(0.0, yMin - 0.1);
            yMax = Math.Min(100.0, yMax) + 0.1;

            // The range can invert when every gamma is above the cap. For example, all values near
            // 200 give yMin 199.9 and yMax 100.1. The axis then falls back to 0 to 2.
            if (yMin >= yMax) { yMin = 0.0; yMax = 2.0; }

            model.Axes.Add(new LinearAxis
            {
                Position = AxisPosition.Bottom,
                Title = "Molality [mol/kg]",
                MajorGridlineStyle = LineStyle.Dot,
                Minimum = 0,
                Maximum = xMax
            });

            model.Axes.Add(new LinearAxis
            {
                Position = AxisPosition.Left,
                Title = "gamma\u00b1",
                MajorGridlineStyle = LineStyle.Dot,
                Minimum = yMin,
                Maximum = yMax
            });

            // Unity reference line
            if (yMin <= 1.0 && yMax >= 1.0)
            {
                // The horizontal line at gamma = 1 is added only when 1 lies inside the fixed Y
                // range computed above, so it never forces the axis to widen.
                model.Annotations.Add(new OxyPlot.Annotations.LineAnnotation
                {
                    Type = OxyPlot.Annotations.LineAnnotationType.Horizontal,
                    Y = 1.0,
                    Color = OxyColors.LightGray,
                    LineStyle = LineStyle.Solid,
                    StrokeThickness = 1.0
                });
            }

            // The curve needs at least two valid points. With fewer, the chart still shows its
            // axes and, when 1 is in range, the reference line.
            if (validPts.Count >= 2)
            {
                var gammaSeries = new LineSeries
                {
                    Title          = "gamma\u00b1",
                    Color          = OxyColors.DarkRed,
                    StrokeThickness = 2.5
                };
                foreach (var pt in validPts)
                    gammaSeries.Points.Add(pt);
                model.Series.Add(gammaSeries);
            }

            return model;
        }

        /// <summary>
        /// Binary T–w equilibrium diagram with ice region and precipitation curves.
        /// X axis: mass fraction of salt [–]; Y axis: temperature [°C].
        /// </summary>
        public static PlotModel BuildBinaryModel(BinaryPhaseDiagram diagram)
        {
            if (diagram == null) return null;

            var model = new PlotModel
            {
                Title = "T–w Phase Diagram (all salts)",
                TitleFontSize = 12,
                PlotAreaBorderColor = OxyColors.Black,
                LegendPlacement = LegendPlacement.Outside,
                LegendPosition = LegendPosition.TopCenter,
                LegendOrientation = LegendOrientation.Horizontal
            };

            var xAxis = new LinearAxis
            {
                Position = AxisPosition.Bottom,
                Title = "Mass fraction of salt",
                MajorGridlineStyle = LineStyle.Dot,
                MinorGridlineStyle = LineStyle.None,
                Minimum = 0,
                Maximum = 1.05
            };
            var yAxis = new LinearAxis
            {
                Position = AxisPosition.Left,
                Title = "Temperature [°C]",
                MajorGridlineStyle = LineStyle.Dot,
                MinorGridlineStyle = LineStyle.None
            };
            model.Axes.Add(xAxis);
            model.Axes.Add(yAxis);

            // Assign a distinct color to each salt branch
            var branchColors = new[]
            {
                OxyColors.DarkBlue, OxyColors.Firebrick, OxyColors.DarkGreen,
                OxyColors.DarkOrange, OxyColors.Purple, OxyColors.Teal,
                OxyColors.Brown, OxyColors.OliveDrab
            };

            var saltBranches = new List<(BinaryPhaseBranch b, List<BinaryPhasePoint> pts, OxyColor color)>();
            var iceBranches  = new List<(BinaryPhaseBranch b, List<BinaryPhasePoint> pts)>();

            int colorIdx = 0;
            foreach (var branch in diagram.Branches)
            {
                // NaN points are removed, and each branch is sorted by temperature. The fills, the
                // lines and the label logic below all rely on this ascending-temperature order,
                // including the choice of middle point and the anchor index.
                var pts = branch.Points
                    .Where(p => !double.IsNaN(p.MassFraction) && !double.IsNaN(p.Temperature))
                    .OrderBy(p => p.Temperature).ToList();
                if (pts.Count < 2) continue;

                // A branch counts as ice when its reaction name starts with "Ice" in any letter
                // case. Every other branch is treated as a salt.
                bool isIce = branch.ReactionName.StartsWith("Ice", StringComparison.OrdinalIgnoreCase);
                if (isIce)
                    iceBranches.Add((branch, pts));
                else
                {
                    // Colours are handed out only to salt branches and cycle through the eight
                    // entries. Ice branches therefore do not use up a colour, and a ninth salt
                    // would reuse dark blue.
                    saltBranches.Add((branch, pts, branchColors[colorIdx % branchColors.Length]));
                    colorIdx++;
                }
            }

            // --- Salt branch shaded areas ---
            // Each salt branch is filled between the curve and w = 1.

            // Draw fills first (background layer)
            foreach (var (branch, pts, color) in saltBranches)
            {
                // Each salt fill is a transparent-edged band at alpha 40. It spans from the branch
                // curve to a second boundary at w = 1 at the same temperatures, which shades the
                // solid-plus-liquid side of the curve.
                var fillSeries = new AreaSeries
                {
                    Color           = OxyColors.Transparent,
                    Fill            = OxyColor.FromAColor(40, color),
                    StrokeThickness = 0,
                    RenderInLegend  = false
                };
                // Both boundaries take the same °C values point by point, so the band has
                // horizontal edges at the branch's lowest and highest temperatures.
                foreach (var p in pts)
                    fillSeries.Points.Add(new DataPoint(p.MassFraction, p.Temperature - 273.15));

                // Second boundary at w = 1
                foreach (var p in pts)
                    fillSeries.Points2.Add(new DataPoint(1.0, p.Temperature - 273.15));

                model.Series.Add(fillSeries);
            }

            // --- Ice region ---
            // Use ConstantY2 below the lowest ice temperature to fill beyond the plot bottom.
            foreach (var (iceBranch, iceBranchPts) in iceBranches)
            {
                double ice_T_min_C = iceBranchPts.Min(p => p.Temperature - 273.15);
                // The ice area fills from the ice curve down to 10 °C below its lowest point. With
                // no Points2, the series uses ConstantY2 as its lower boundary.
                double shadeBottom = ice_T_min_C - 10.0;  // extend beyond plot bottom

                // Ice fills are added after the salt fills, so where the two overlap the light
                // blue is drawn on top.
                var iceFillSeries = new AreaSeries
                {
                    Color           = OxyColors.Transparent,
                    Fill            = OxyColor.FromArgb(40, 100, 160, 230),
                    StrokeThickness = 0,
                    RenderInLegend  = false,
                    ConstantY2      = shadeBottom
                };
                foreach (var p in iceBranchPts)
                    iceFillSeries.Points.Add(new DataPoint(p.MassFraction, p.Temperature - 273.15));
                model.Series.Add(iceFillSeries);
            }

            // --- Draw lines on top of fills ---

            // Lines for each salt at its own color
            foreach (var (branch, pts, color) in saltBranches)
            {
                // The lines are added after every fill, so each curve is drawn over all shaded
                // areas. The branch's reaction name becomes its legend entry, while the fills are
                // left out of the legend.
                var lineSeries = new LineSeries
                {
                    Color          = color,
                    StrokeThickness = 2.0,
                    MarkerType     = MarkerType.Circle,
                    MarkerSize     = 2.5,
                    MarkerFill     = color,
                    Title          = branch.ReactionName
                };
                foreach (var p in pts)
                    lineSeries.Points.Add(new DataPoint(p.MassFraction, p.Temperature - 273.15));
                model.Series.Add(lineSeries);
            }

            // Ice lines
            foreach (var (iceBranch, iceBranchPts) in iceBranches)
            {
                var iceSeries = new LineSeries
                {
                    Color          = OxyColor.FromRgb(50, 110, 200),
                    StrokeThickness = 1.8,
                    LineStyle      = LineStyle.Dash,
                    Title          = iceBranch.ReactionName
                };
                foreach (var p in iceBranchPts)
                    iceSeries.Points.Add(new DataPoint(p.MassFraction, p.Temperature - 273.15));
                model.Series.Add(iceSeries);
            }

            // Salt branches with a known solid composition, ordered by it (ascending).
            var saltBranchesByComp = saltBranches
                .Where(lb => !double.IsNaN(lb.b.SolidComposition))
                .OrderBy(lb => lb.b.SolidComposition)
                .ToList();

            // --- Composition lines: vertical lines at each solid composition ---
            // Salts with solid composition ~1.0 (anhydrous) are drawn solid + thicker;
            // others (hydrates) are long-dashed + thinner. Labels are spread along
            // 10–90% of each line.
            int branchCount = saltBranchesByComp.Count;
            // One vertical line is drawn for each salt branch with a known solid composition.
            // Branches whose SolidComposition is NaN get neither a line nor the bracket shading
            // below.
            for (int li = 0; li < branchCount; li++)
            {
                var lb = saltBranchesByComp[li];
                double comp = lb.b.SolidComposition;
                // A composition of 0.999 or more counts as pure salt. Smaller fractions are drawn
                // as hydrates with a thinner, long-dashed line.
                bool isAnhydrous = comp >= 0.999;

                // Label text: anhydrous as-is, hydrates with ·nH₂O(s)
                string labelTxt = lb.b.HydrationNumber > 0
                    ? $"{lb.b.ReactionName}·{lb.b.HydrationNumber}H₂O(s)"
                    : lb.b.ReactionName + "(s)";

                // Evenly spaced label positions: 10% .. 90% along the line.
                double yFraction = branchCount > 1
                    ? 0.10 + 0.80 * (double)li / (branchCount - 1)
                    : 0.5;

                model.Annotations.Add(new OxyPlot.Annotations.LineAnnotation
                {
                    Type       = OxyPlot.Annotations.LineAnnotationType.Vertical,
                    X          = comp,
                    Color      = lb.color,
                    StrokeThickness = isAnhydrous ? 2.5 : 1.6,
                    LineStyle  = isAnhydrous ? LineStyle.Solid : LineStyle.LongDash,
                    Text       = labelTxt,
                    TextColor  = lb.color,
                    FontWeight = 700.0,
                    TextLinePosition    = yFraction,
                    TextOrientation     = OxyPlot.Annotations.AnnotationTextOrientation.Vertical,
                    TextVerticalAlignment   = VerticalAlignment.Middle,
                    TextHorizontalAlignment = HorizontalAlignment.Center
                });
            }

            // --- Highlight the upper composition bracket [max salt comp, 1.05] ---
            double maxSaltComp = saltBranchesByComp.Count > 0
                ? saltBranchesByComp.Max(lb => lb.b.SolidComposition)
                : double.NaN;

            if (!double.IsNaN(maxSaltComp))
            {
                // The grey rectangle covers from the largest solid composition to the right edge
                // of the X axis at 1.05. Its vertical bounds of ±double.MaxValue make it span
                // every Y value the axis shows.
                model.Annotations.Add(new OxyPlot.Annotations.RectangleAnnotation
                {
                    MinimumX = maxSaltComp,
                    MaximumX = 1.05,
                    MinimumY = double.MinValue,
                    MaximumY = double.MaxValue,
                    Fill     = OxyColor.FromArgb(45, 120, 120, 120),
                    StrokeThickness = 0
                });
            }

            // --- Overall T range across all lines ---
            double T_min_C = double.PositiveInfinity;
            // The overall °C range covers every salt and ice branch. Each kept branch has at least
            // two points, so Min and Max are safe. The bounds stay infinite only when no branch
            // survived filtering, and in that case no region labels are drawn.
            double T_max_C = double.NegativeInfinity;
            foreach (var (b, pts, _) in saltBranches)
            {
                T_min_C = Math.Min(T_min_C, pts.Min(p => p.Temperature - 273.15));
                T_max_C = Math.Max(T_max_C, pts.Max(p => p.Temperature - 273.15));
            }
            foreach (var (b, pts) in iceBranches)
            {
                T_min_C = Math.Min(T_min_C, pts.Min(p => p.Temperature - 273.15));
                T_max_C = Math.Max(T_max_C, pts.Max(p => p.Temperature - 273.15));
            }

            // --- Region labels ---
            if (!double.IsInfinity(T_min_C) && !double.IsInfinity(T_max_C))
            {
                // The liquid label goes near the left edge at w = 0.05, halfway up the combined
                // temperature range.
                double tMid = 0.5 * (T_min_C + T_max_C);

                // Liquid label — at the left, middle of T range
                model.Annotations.Add(new OxyPlot.Annotations.TextAnnotation
                {
                    Text           = "Liquid (unsaturated)",
                    TextPosition   = new DataPoint(0.05, tMid),
                    TextColor      = OxyColors.DimGray,
                    FontWeight     = 700.0,
                    StrokeThickness = 0,
                    TextHorizontalAlignment = HorizontalAlignment.Left
                });

                // Solid + Liquid labels. Salts are ordered by the mass fraction at the
                // middle of their branch; each label is placed right of its branch.
                var saltBranchesByMidFraction = saltBranches
                    .OrderBy(lb => lb.pts[lb.pts.Count / 2].MassFraction)
                    .ToList();

                // The middle element is taken by index in the temperature-sorted list, so a
                // 5-point branch uses index 2. The salts are ordered by that point's mass
                // fraction, which sets the order in which each label looks to its right for space.
                int saltOrder = saltBranchesByMidFraction.Count;
                for (int si = 0; si < saltOrder; si++)
                {
                    var lb = saltBranchesByMidFraction[si];

                    // Anchor point between 25% and 85% along the branch, spread by salt order.
                    double targetFrac = saltOrder > 1
                        ? 0.25 + 0.6 * (double)si / (saltOrder - 1)
                        : 0.55;
                    // The index is clamped to the valid range. Example: with 11 points and
                    // targetFrac 0.25, idx = round(0.25 × 10) = round(2.5) = 2, as halves round
                    // to even.
                    int idx = Math.Max(0, Math.Min(lb.pts.Count - 1,
                        (int)Math.Round(targetFrac * (lb.pts.Count - 1))));
                    // The label's height is the branch's own temperature at the anchor index, so
                    // each label stays level with a point on its curve.
                    double anchorX = lb.pts[idx].MassFraction;
                    double tAt    = lb.pts[idx].Temperature - 273.15;

                    // For the anchored T value, find the next salt's composition at
                    // similar T — we want to avoid stacking labels on top of each other.
                    double avoidX = 1.0;
                    // Only salts later in the mid-fraction order are checked. The first one that
                    // has a point within 25 °C of the anchor temperature and lies to the right of
                    // the anchor sets the right-hand limit. When none qualifies, the limit stays
                    // at w = 1.
                    for (int j = si + 1; j < saltOrder; j++)
                    {
                        var other = saltBranchesByMidFraction[j];
                        var closest = other.pts
                            .OrderBy(p => Math.Abs(p.Temperature - 273.15 - tAt))
                            .First();
                        // The nearest-temperature point is found by a full sort of the other
                        // branch. Its mass fraction counts only if that point is both close in
                        // temperature and further right.
                        if (Math.Abs(closest.Temperature - 273.15 - tAt) < 25 &&
                            closest.MassFraction > anchorX)
                        {
                            avoidX = closest.MassFraction;
                            break;
                        }
                    }

                    // Place between the anchor and avoidX, slightly before avoidX.
                    double labelX = Math.Min(0.97, 0.5 * (anchorX + avoidX) - 0.02);
                    // The label is placed just short of the midpoint between the anchor and the
                    // limit, and never beyond 0.97. An anchor of 0.3 with a limit of 0.5 gives
                    // 0.38. An anchor of 0.96 with a limit of 1 gives 0.96, which is not right of
                    // the anchor, so 0.97 is used instead.
                    if (labelX <= anchorX) labelX = Math.Min(0.97, anchorX + 0.04);

                    model.Annotations.Add(new OxyPlot.Annotations.TextAnnotation
                    {
                        Text           = lb.b.ReactionName + "(s) + Liquid",
                        TextPosition   = new DataPoint(labelX, tAt),
                        TextColor      = lb.color,
                        FontWeight     = 700.0,
                        StrokeThickness = 0,
                        TextHorizontalAlignment = HorizontalAlignment.Left
                    });
                }

                // Ice + Liquid label — placed just below the lowest ice temperature,
                // at half the largest ice-branch mass fraction.
                if (iceBranches.Count > 0)
                {
                    // The ice label's x is half the largest mass fraction on any ice branch, and
                    // at least 0.02 so that it stays off the axis. For example, a largest ice w of
                    // 0.23 gives 0.115. The label sits 2 °C below the coldest ice point.
                    double w0 = iceBranches.Max(ib => ib.pts.Max(p => p.MassFraction)) * 0.5;
                    double tBelow = iceBranches.Min(ib => ib.pts.Min(p => p.Temperature - 273.15)) - 2.0;

                    model.Annotations.Add(new OxyPlot.Annotations.TextAnnotation
                    {
                        Text           = "Ice + Liquid",
                        TextPosition   = new DataPoint(Math.Max(w0, 0.02), tBelow),
                        TextColor      = OxyColor.FromRgb(50, 110, 200),
                        FontWeight     = 700.0,
                        StrokeThickness = 0,
                        TextHorizontalAlignment = HorizontalAlignment.Left
                    });
                }
            }

            return model;
        }

        /// <summary>
        /// Ternary conversion map in (m1, m2) space with region-coded colouring.
        /// </summary>
        public static PlotModel BuildTernaryModel(TernaryPhaseDiagram tern)
        {
            if (tern == null) return null;

            var pts = tern.Points;

            var model = new PlotModel
            {
                Title = $"{tern.Salt1Name} + {tern.Salt2Name} + H2O at {tern.Temperature - 273.15:F1} °C",
                TitleFontSize = 12,
                PlotAreaBorderColor = OxyColors.Black,
                LegendPosition = LegendPosition.TopRight,
                LegendBackground = OxyColor.FromAColor(230, OxyColors.White),
                LegendBorder = OxyColors.Gray
            };

            var xAxis = new LinearAxis
            {
                Position = AxisPosition.Bottom,
                Title = $"{tern.Salt1Name} molality [mol/kg]",
                MajorGridlineStyle = LineStyle.Dot,
                Minimum = 0
            };
            var yAxis = new LinearAxis
            {
                Position = AxisPosition.Left,
                Title = $"{tern.Salt2Name} molality [mol/kg]",
                MajorGridlineStyle = LineStyle.Dot,
                Minimum = 0
            };
            model.Axes.Add(xAxis);
            model.Axes.Add(yAxis);

            // Region colours: -1=unconverged, 0=unsaturated, 1=salt1, 2=salt2, 3=both
            var regionColors = new[]
            {
                (code: -1, color: OxyColor.FromAColor(120, OxyColors.Gray),       label: "Unconverged"),
                (code:  0, color: OxyColor.FromAColor(200, OxyColor.FromRgb(100, 180, 255)), label: "Unsaturated"),
                (code:  1, color: OxyColor.FromAColor(220, OxyColor.FromRgb(255, 120, 80)),  label: $"{tern.Salt1Name} ppt"),
                (code:  2, color: OxyColor.FromAColor(220, OxyColor.FromRgb(80, 200, 100)),  label: $"{tern.Salt2Name} ppt"),
                (code:  3, color: OxyColor.FromAColor(220, OxyColor.FromRgb(200, 80, 200)),  label: "Both precipitate")
            };

            if (pts.Count == 0) return model;

            // The distinct sorted molalities on each axis are treated as the grid lines of the
            // computed map.
            var m1Vals = pts.Select(p => p.M1).Distinct().OrderBy(x => x).ToArray();
            var m2Vals = pts.Select(p => p.M2).Distinct().OrderBy(x => x).ToArray();

            if (m1Vals.Length >= 2 && m2Vals.Length >= 2)
            {
                // The cell size is the average grid spacing. For example, 11 distinct m1 values
                // from 0 to 5 give dx = 0.5, and the X axis then ends at 5.25 so that the last
                // cell is fully visible. Two or more distinct values ensure the spacing is
                // positive.
                double dx = (m1Vals[m1Vals.Length - 1] - m1Vals[0]) / (m1Vals.Length - 1);
                double dy = (m2Vals[m2Vals.Length - 1] - m2Vals[0]) / (m2Vals.Length - 1);
                xAxis.Maximum = m1Vals[m1Vals.Length - 1] + dx / 2.0;
                yAxis.Maximum = m2Vals[m2Vals.Length - 1] + dy / 2.0;

                foreach (var (code, color, label) in regionColors)
                {
                    var regionPts = pts.Where(p => p.Region == code).ToList();
                    if (regionPts.Count == 0) continue;

                    // Use square annotations for each cell to mimic a continuous region look
                    foreach (var p in regionPts)
                    {
                        // Each point becomes a filled rectangle centred on it, one cell wide and
                        // one cell high, drawn below the series layer. Cells are added in
                        // region-code order from -1 to 3, and points with any other code are not
                        // drawn.
                        model.Annotations.Add(new OxyPlot.Annotations.RectangleAnnotation
                        {
                            MinimumX = p.M1 - dx / 2.0,
                            MaximumX = p.M1 + dx / 2.0,
                            MinimumY = p.M2 - dy / 2.0,
                            MaximumY = p.M2 + dy / 2.0,
                            Fill     = color,
                            StrokeThickness = 0,
                            Layer    = OxyPlot.Annotations.AnnotationLayer.BelowSeries
                        });
                    }

                    // Add a tiny invisible scatter series purely for legend entries
                    var legendSeries = new ScatterSeries
                    {
                        Title          = label,
                        MarkerType     = MarkerType.Square,
                        MarkerFill     = color,
                        MarkerSize     = 7,
                        MarkerStroke   = OxyColors.Transparent
                    };
                    // A single NaN point gives the series a legend entry but draws no marker, so
                    // the legend shows one swatch for each region that is present.
                    legendSeries.Points.Add(new ScatterPoint(double.NaN, double.NaN, double.NaN, double.NaN));
                    model.Series.Add(legendSeries);
                }
            }
            else
            {
                // When either axis has fewer than two distinct values, no cell size can be
                // derived. Points are then shown as small square markers, and the axes keep their
                // automatic maximum.
                foreach (var (code, color, label) in regionColors)
                {
                    var regionPts = pts.Where(p => p.Region == code).ToList();
                    if (regionPts.Count == 0) continue;
                    var s = new ScatterSeries
                    {
                        Title          = label,
                        MarkerType     = MarkerType.Square,
                        MarkerFill     = color,
                        MarkerSize     = 4,
                        MarkerStroke   = OxyColors.Transparent
                    };
                    foreach (var p in regionPts)
                        s.Points.Add(new ScatterPoint(p.M1, p.M2, double.NaN, double.NaN));
                    model.Series.Add(s);
                }
            }

            return model;
        }
    }
}
