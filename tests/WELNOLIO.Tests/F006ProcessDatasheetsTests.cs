/*
 * Drives the process-datasheets extension through the host and checks the markdown it writes. One
 * test runs the datasheets example. There the extension entry point is refused, but each datasheet
 * method still runs, both before and after the calculation. The test then compares the printed
 * duties with the values the unit operations hold. The other tests build a small water-water
 * exchanger in rating mode through the Ahx helper, which inserts extra property elements into the
 * unit's XML. They then check side-specific values and the schematic's baffle count.
 */
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using WELNOLIO.Extensions.ProcessDatasheets;
using WELNOLIO.Host;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.AdvancedHeatExchanger;
using WELNOLIO.UnitOperations.FiredHeater.Models;
using WELNOLIO.UnitOperations.ZeoliteAdsorber;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F006ProcessDatasheetsTests
    {
        [Fact]
        public void ExtensionRefusesAndTheDatasheetsAreBuiltBehindIt()
        {
            var output = new StringWriter();
            var r = F002CorrosionScalingTests.Example("006-process-datasheets.xml", output);
            var text = output.ToString();
            // The shared Errors check is given 1, which is the single refusal matched in the text
            // on the next line.
            F004LifeCycleAssessmentTests.Errors(1, r);
            Assert.Contains("ERROR in <Extension>: Exception: Unable to retrieve a valid/active Premium Supporter subscription", text);

            // Before the calculation: heater, adsorber and bed stop after their configuration.
            Assert.Equal(new[] { "FiredHeaterReport", "ZeoliteAdsorberReport", "CopperBedReport", "AdvancedHeatExchangerReport",
                                 "FiredHeaterReport", "ZeoliteAdsorberReport", "CopperBedReport" },
                Regex.Matches(text, "^(\\w+) -> # Process Datasheet", RegexOptions.Multiline).Cast<Match>().Select(m => m.Groups[1].Value));
            // Three "not calculated" notices, one for each datasheet written before the
            // calculation.
            Assert.Equal(3, Regex.Matches(text, "has not been calculated yet").Count);
            // Only one schematic drawing is expected in the whole output.
            Assert.Equal(1, Regex.Matches(text, "<svg ").Count);

            // Heat flows are kept in W by the unit operations and shown in kW.
            string Kw(double watts) => (watts / 1000).ToString("N4", CultureInfo.InvariantCulture) + " kW |";
            // The solved objects are cast to their concrete types so their stored results can be
            // compared with the printed text.
            var ahx = (AdvancedHeatExchanger)r.Flowsheet.SimulationObjects["AHX-1"];
            var fh = (FiredHeaterUnitOperation)r.Flowsheet.SimulationObjects["FHT-1"];
            var za = (ZeoliteAdsorberUnitOperation)r.Flowsheet.SimulationObjects["ZA-1"];
            Assert.Contains("| Duty (Q) | " + Kw(ahx.Q), text);
            Assert.Contains("| Total Duty Absorbed | " + Kw(fh.Results.TotalDutyAbsorbed), text);
            Assert.Contains("| Heat of Adsorption | " + Kw(za.Results.HeatOfAdsorption), text);
            Assert.Contains("## PSA Cycle Steps", text);
            Assert.Contains("## Wheeler-Jonas Breakthrough Analysis", text);
            Assert.Contains("| Fin Efficiency |", text);

            // Mermaid data: numbers separated by ", " and nothing else.
            foreach (Match m in Regex.Matches(text, "    line \"[^\"]*\" \\[([^\\]]*)\\]"))
                foreach (var v in m.Groups[1].Value.Split(new[] { ", " }, System.StringSplitOptions.None))
                    Assert.Matches("^-?[0-9]+\\.[0-9]{2}$", v);
        }

        /// <summary>The datasheet of a water-water exchanger calculated in rating mode with the given properties.</summary>
        static HostRun Ahx(string properties, StringWriter output) =>
            Program.Run("<Host><Plugin>" + typeof(ProcessDatasheetsExtension).Assembly.Location + "</Plugin>" +
                "<Plugin>" + typeof(AdvancedHeatExchanger).Assembly.Location + "</Plugin><Compounds>Water</Compounds><PropertyPackage name='Ideal'/>" +
                "<MaterialStream name='HotIn' T='363.15' P='400000' massflow='5' composition='Water:1'/>" +
                "<MaterialStream name='ColdIn' T='293.15' P='300000' massflow='8' composition='Water:1'/><MaterialStream name='HotOut'/><MaterialStream name='ColdOut'/>" +
                "<UnitOperation name='AHX-1' type='AdvancedHeatExchanger'><Property name='Calculation Mode' value='Rating'/>" +
                properties + "</UnitOperation>" +
                "<Connect from='HotIn' to='AHX-1' toPort='0'/><Connect from='ColdIn' to='AHX-1' toPort='1'/>" +
                "<Connect from='AHX-1' to='HotOut' fromPort='0'/><Connect from='AHX-1' to='ColdOut' fromPort='1'/><Calculate/>" +
                "<Invoke type='ProcessDatasheetsExtension' method='AdvancedHeatExchangerReport'><Arg>@AHX-1</Arg><Arg>@units</Arg></Invoke></Host>",
                Path.GetTempPath(), output);

        [Fact]
        public void ExchangerSidesTakeTheValuesOfTheSideTheyFlowOn()
        {
            // Cold water on the shell: the hot stream flows in the tubes and loses the tube-side drop.
            var output = new StringWriter();
            // The shell-side choice is the only property added to the rating case.
            var r = Ahx("<Property name='Shell-Side Fluid' value='Cold'/>", output);
            // 400000 Pa is HotIn's inlet pressure in the helper's XML, so the difference is the
            // drop the hot stream took.
            double lost = 400000 - ((MaterialStream)r.Flowsheet.SimulationObjects["HotOut"]).GetPressure();
            // A positive drop keeps the next match from passing on a zero value.
            Assert.True(lost > 0);
            // "[^#]*" keeps the match inside the Hot Side section, up to the next heading, so a
            // value from the cold side cannot satisfy it.
            Assert.Matches("### Hot Side[^#]*\\| Pressure Drop \\| " + Regex.Escape(lost.ToString("N4", CultureInfo.InvariantCulture)) + " Pa", output.ToString());
        }

        [Fact]
        public void SchematicGivesTheWholeBaffleCount()
        {
            // 4.88 m tubes at 0.25 m spacing: round(19.5) - 1 = 19 baffles (12 drawn).
            var output = new StringWriter();
            // Only tube length and central baffle spacing are set; all other exchanger inputs keep
            // their defaults.
            Ahx("<Property name='Tube Length' value='4.88'/><Property name='Central Baffle Spacing' value='0.25'/>", output);
            // The count and the word are joined by a non-breaking space, so text with an ordinary
            // space would not match.
            Assert.Contains("19\u00A0baffles", output.ToString());
        }
    }
}
