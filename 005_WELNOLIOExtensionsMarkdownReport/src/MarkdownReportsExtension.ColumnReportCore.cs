/*
 * Builds a Markdown report for a distillation or absorption column that is read through dynamic
 * member access. It first writes a summary table; reflux, distillate and duty rows are added only
 * for a DistillationColumn. If the top stage looks simulated, it then reads each stage's
 * temperature, pressure and liquid and vapor outflows once. It adds a full stage table and three
 * Mermaid line charts, which are built from downsampled values converted out of SI into the
 * caller's unit system `su`.
 */
using System;
using System.Linq;
using System.Text;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.Extensions.MarkdownReports;

public partial class MarkdownReportsExtension : WELNOLIO.Interfaces.IUnitOperationExtension
{
    // ── DistillationColumn + AbsorptionColumn ────────────────────────────────

    private string ColumnReportCore(dynamic col, WELNOLIO.Interfaces.IUnitsOfMeasure su)
    {
        var sb = new StringBuilder();
        // Any object that is not a DistillationColumn is titled as an absorption column.
        var isDistillation = col is DistillationColumn;
        var colType = isDistillation ? "Distillation Column" : "Absorption Column";

        sb.AppendLine($"# {colType}: {col.GraphicObject.Tag}");
        // The cast makes this call statically bound despite `col` being dynamic; the underscores
        // render the description in italics.
        if (!string.IsNullOrWhiteSpace((string)col.ComponentDescription))
            sb.AppendLine($"\n_{col.ComponentDescription}_");

        // ── Summary table ────────────────────────────────────────────────────
        sb.AppendLine();
        sb.AppendLine("## Column Summary");
        sb.AppendLine();
        sb.AppendLine("| Parameter | Value |");
        sb.AppendLine("|-----------|-------|");
        sb.AppendLine(Row("Number of Stages", col.NumberOfStages.ToString()));
        sb.AppendLine(Row("Condenser Type", col.CondenserType.ToString()));
        // Index 0 is reported as the top stage and the last index as the bottom, so the column
        // must have at least one stage here.
        sb.AppendLine(Row("Top Stage Pressure", F((double)col.Stages[0].P, su.pressure)));
        sb.AppendLine(Row("Bottom Stage Pressure", F((double)col.Stages[col.Stages.Count - 1].P, su.pressure)));
        // A NaN pressure drop leaves its row out of the table rather than printing NaN.
        if (!double.IsNaN((double)col.ColumnPressureDrop))
            sb.AppendLine(Row("Column Pressure Drop", F((double)col.ColumnPressureDrop, su.deltaP)));

        if (isDistillation)
        {
            sb.AppendLine(Row("Reflux Ratio", N((double)col.RefluxRatio)));
            sb.AppendLine(Row("Distillate Rate", F((double)col.DistillateFlowRate, su.molarflow)));
            sb.AppendLine(Row("Reboiler Duty", F((double)col.ReboilerDuty, su.heatflow)));
            sb.AppendLine(Row("Condenser Duty", F((double)col.CondenserDuty, su.heatflow)));
        }
        sb.AppendLine();

        // ── Per-stage profiles ───────────────────────────────────────────────
        var stages = col.Stages;
        int n = stages.Count;

        // The raw stage 0 value must exceed 100 before unit conversion; a value of 0 or NaN fails
        // the test, and the report then ends after the summary.
        if (n > 0 && (double)stages[0].T > 100.0)  // only if simulated
        {
            // Collect stage arrays
            var allT = new double[n]; var allP = new double[n]; var allL = new double[n]; var allV = new double[n];
            for (int i = 0; i < n; i++)
            {
                var stage = stages[i];
                allT[i] = (double)stage.T;
                allP[i] = (double)stage.P;
                allL[i] = (double)stage.Lout.Value;
                allV[i] = (double)stage.Vout.Value;
            }

            // Each series is downsampled independently with the same limit, and the labels are
            // sized from the temperature series, on the assumption that all four come out the same
            // length.
            var dL = Downsample(allT, _maxChartPts);
            var dP = Downsample(allP, _maxChartPts);
            var dFL = Downsample(allL, _maxChartPts);
            var dFV = Downsample(allV, _maxChartPts);
            var labels = StageLabels(dL.Length);

            // Convert arrays to current unit system
            var tConv = dL.Select(v => WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(su.temperature, v)).ToArray();
            var pConv = dP.Select(v => WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(su.pressure, v)).ToArray();
            var flowLConv = dFL.Select(v => WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(su.molarflow, v)).ToArray();
            var flowVConv = dFV.Select(v => WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(su.molarflow, v)).ToArray();

            // Stage table
            sb.AppendLine("## Stage Profiles");
            sb.AppendLine();
            sb.AppendLine("| Stage | Temperature | Pressure | Liquid Flow | Vapor Flow |");
            sb.AppendLine("|-------|-------------|----------|-------------|------------|");
            // The table covers all n stages rather than the downsampled set, so it can have more
            // rows than the charts have points; index 0 is printed as Stage 1.
            for (int i = 0; i < n; i++)
            {
                var s = stages[i];
                sb.AppendLine($"| {i + 1} | {F((double)s.T, su.temperature)} | {F((double)s.P, su.pressure)} | {F((double)s.Lout.Value, su.molarflow)} | {F((double)s.Vout.Value, su.molarflow)} |");
            }
            sb.AppendLine();

            sb.AppendLine("## Temperature Profile");
            sb.AppendLine();
            sb.Append(MermaidLineChart($"Stage Temperature Profile — {col.GraphicObject.Tag}",
                labels, "Temperature (" + su.temperature + ")",
                ("Temperature", tConv)));

            sb.AppendLine("## Pressure Profile");
            sb.AppendLine();
            sb.Append(MermaidLineChart($"Stage Pressure Profile — {col.GraphicObject.Tag}",
                labels, "Pressure (" + su.pressure + ")",
                ("Pressure", pConv)));

            sb.AppendLine("## Vapor & Liquid Flow Profile");
            sb.AppendLine();
            // Liquid and vapor are plotted as two series on one chart and share the same stage
            // labels.
            sb.Append(MermaidLineChart($"Stage Flow Profile — {col.GraphicObject.Tag}",
                labels, "Molar Flow (" + su.molarflow + ")",
                ("Liquid", flowLConv), ("Vapor", flowVConv)));
        }

        return sb.ToString();
    }
}
