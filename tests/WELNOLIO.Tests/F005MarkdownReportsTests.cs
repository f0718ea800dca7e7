/*
 * Runs the markdown-reports example through the host and checks the captured console text. The
 * extension's own entry point is refused and logged as an error, yet a report is still generated
 * behind it for each unit operation in the flowsheet, in a fixed order. The test reads headings,
 * drawings, tables and chart data back out of that text with regular expressions, so it depends on
 * the exact markdown layout.
 */
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using WELNOLIO.Extensions.MarkdownReports;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F005MarkdownReportsTests
    {
        [Fact]
        public void ExtensionRefusesAndAReportOfEachTypeIsBuiltBehindIt()
        {
            var output = new StringWriter();
            var r = F004LifeCycleAssessmentTests.Example("005-markdown-reports.xml", typeof(MarkdownReportsExtension).Assembly, output);
            var text = output.ToString();
            F004LifeCycleAssessmentTests.Errors(1, r);
            Assert.Contains("ERROR in <Extension>: Exception: Unable to retrieve a valid/active Premium Supporter subscription", text);

            // Takes the text after "# " on each line written by GenerateReport, so each report's
            // first heading gives one entry, in output order.
            var headings = Regex.Matches(text, "GenerateReport -> # ([^\n]*)").Cast<Match>().Select(m => m.Groups[1].Value).ToList();
            // The tank's heading carries only its tag, unlike every other entry.
            Assert.Equal(new[] { "Compressor: K-101", "Expander (Turbine): X-101", "Pump: P-101", "Heater: E-101", "Cooler: E-102",
                "Heat Exchanger: HX-101", "Mixer: MIX-101", "Splitter: SPL-101", "Valve: V-101", "Separator Vessel: D-101",
                "Pipe Segment: PIPE-101", "Component Separator: CS-101", "Distillation Column: T-101", "Absorption Column: T-102",
                "Conversion Reactor: R-101", "Equilibrium Reactor: R-102", "Gibbs Free Energy Reactor: R-103", "CSTR: R-104",
                "Plug Flow Reactor (PFR): R-105", "Reaktoro Gibbs Reactor: R-106", "TK-101" }, headings);
            Assert.DoesNotContain("Report generation error", text);
            // Exchanger, vessel and pipe drawings; conversions named after the flowsheet's reactions.
            Assert.Equal(3, Regex.Matches(text, "<svg ").Count);
            Assert.Contains("| Methanol synthesis | 25.00 % |", text);
            Assert.Contains("| Nusselt Constant C | 0.5400 |", text);
            Assert.Contains("No detailed report available for this unit operation type.", text);

            // Mermaid data: numbers separated by ", " and nothing else (pressures in Pa reach millions).
            var data = Regex.Matches(text, "    (?:line \"[^\"]*\" \\[([^\\]]*)\\]|y-axis \"[^\"]*\" (\\S+) --> (\\S+))").Cast<Match>().ToList();
            // At least 20 matches are required, so the per-value check below cannot pass on an
            // empty set.
            Assert.True(data.Count >= 20);
            // A line series gives each of its bracketed values and a y-axis gives its two bounds.
            // Each value must be fixed-point with exactly two decimals, so 1234567.89 passes while
            // 1,234,567.89 or 1.2E+06 fails.
            foreach (var m in data)
                foreach (var v in (m.Groups[1].Success ? m.Groups[1].Value.Split(new[] { ", " }, System.StringSplitOptions.None) : new[] { m.Groups[2].Value, m.Groups[3].Value }))
                    Assert.Matches("^-?[0-9]+\\.[0-9]{2}$", v);
        }
    }
}
