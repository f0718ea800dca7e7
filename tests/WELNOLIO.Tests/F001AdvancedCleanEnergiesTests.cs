using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using WELNOLIO.Extensions.AdvancedCleanEnergies;
using WELNOLIO.Extensions.AdvancedCleanEnergies.Analysis;
using WELNOLIO.Host;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F001AdvancedCleanEnergiesTests
    {
        static HostRun Units(StringWriter output = null) =>
            F004LifeCycleAssessmentTests.Example("001-advanced-clean-energies.xml", typeof(AdvancedCleanEnergiesExtension).Assembly, output);

        static IDictionary<string, object> Extra(HostRun r, string name) => F004LifeCycleAssessmentTests.Extra(r.Flowsheet.SimulationObjects[name]);

        [Fact]
        public void ExtensionRefusesAndEachAnalysisWritesItsValuesBehindIt()
        {
            var output = new StringWriter();
            var r = Units(output);
            F004LifeCycleAssessmentTests.Errors(1, r);
            Assert.Contains("ERROR in <Extension>: Exception: Unable to retrieve a valid/active Premium Supporter subscription", output.ToString());

            // Hydro: the flow from the inlet's 1000 kg/s of water, the ideal power rho g Q h.
            var hydro = Extra(r, "HT-1");
            Assert.Equal(1.0, (double)hydro["ACE_Hydro_FlowRate_m3s"], 6);
            Assert.Equal(1000 * 9.80665 * 95 / 1000.0, (double)hydro["ACE_Hydro_IdealPower_kW"], 2);
            Assert.Equal("Francis (mixed-flow)", hydro["ACE_Hydro_TurbineType"]);
            // Solar: nameplate 500 x 1.7 m2 x 20 % at 1 kW/m2; performance ratio 122.4 / (170 x 0.8).
            var solar = Extra(r, "PV-1");
            Assert.Equal(170.0, (double)solar["ACE_Solar_P_STC_kW"], 3);
            Assert.Equal(0.9, (double)solar["ACE_Solar_PerformanceRatio"], 3);
            // Wind: Cp is the generated power over 0.5 rho A v3 of the three rotors.
            Assert.Equal(2394.0 / (0.5 * 1.225 * 6361.7 * 512 * 3 / 1000), (double)Extra(r, "WT-1")["ACE_Wind_Cp"], 3);
            // Electrolyzer: 2000 A through 100 cells make 1.036 mol/s of hydrogen (Faraday); 380 kW over it.
            var elec = Extra(r, "EL-1");
            Assert.Equal(380.0, (double)elec["ACE_Elec_PowerInput_kW"], 3);
            Assert.Equal(380 / (2000 * 100 / (2 * 96485.0) * 0.002016 * 3600), (double)elec["ACE_Elec_SEC_kWh_kgH2"], 1);
            Assert.StartsWith("Grade D", (string)elec["ACE_Elec_ISO14687_Grade"]);
            // Fuel cell: 90 A through 48 cells use 80 % of the hydrogen fed; the round trip takes the electrolyzer's 66 %.
            var fc = Extra(r, "FC-1");
            Assert.Equal(0.8, (double)fc["ACE_FC_FuelUtilization"], 3);
            Assert.Equal(0.66 * (double)fc["ACE_FC_Eta_el_LHV_pct"], (double)fc["ACE_FC_RoundTripEff_pct"], 1);
            Assert.StartsWith("PASS", (string)fc["ACE_FC_ISO14687_Compliance"]);
            Assert.Contains("xychart-beta", (string)fc["ACE_MarkdownReport"]);

            foreach (var name in new[] { "HT-1", "PV-1", "WT-1", "EL-1", "FC-1" })
            {
                var extra = Extra(r, name);
                Assert.DoesNotContain(extra.Keys, k => k.EndsWith("_Error"));
                Assert.StartsWith("# ", (string)extra["ACE_MarkdownReport"]);
            }
        }

        [Fact]
        public void CarbonMonoxideInTheFuelFailsTheFuelQualityCheck()
        {
            var r = Units();
            var fuel = (MaterialStream)r.Flowsheet.SimulationObjects["H2-Fuel"];
            // Water, Hydrogen, Carbon monoxide: 1 µmol/mol of CO, five times the ISO 14687-2 limit.
            fuel.SetOverallComposition(new[] { 0.00005, 0.999949, 0.000001 });
            PEMFuelCellAnalysis.Analyze((PEMFuelCellUnitOpBase)r.Flowsheet.SimulationObjects["FC-1"]);
            var fc = Extra(r, "FC-1");
            Assert.Equal(1.0, (double)fc["ACE_FC_CO_ppm_inlet"], 6);
            Assert.StartsWith("FAIL — check: CO", (string)fc["ACE_FC_ISO14687_Compliance"]);
            Assert.Contains(r.Flowsheet.Messages, m => m.Item2.Contains("CO contamination"));
        }

        [Fact]
        public void WindSpecificPowerIsPerRotorAndCpAboveBetzIsFlagged()
        {
            var r = Units();
            var wt = (WindTurbine)r.Flowsheet.SimulationObjects["WT-1"];
            // Three 6361.7 m2 rotors at 8 m/s carry 5985 kW of wind: 4500 kW is Cp 0.75, above 16/27.
            wt.GeneratedPower = 4500;
            WindTurbineAnalysis.Analyze(wt);
            Assert.Equal(4500e3 / (3 * 6361.7), (double)Extra(r, "WT-1")["ACE_Wind_SpecificPower_Wm2"], 1);
            Assert.Contains(r.Flowsheet.Messages, m => m.Item2.Contains("exceeds Betz limit"));
        }

        [Fact]
        public void ChartValuesKeepTheirDecimalPointOnACommaLocale()
        {
            var r = Units();
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try { WindTurbineAnalysis.Analyze((WindTurbine)r.Flowsheet.SimulationObjects["WT-1"]); }
            finally { Thread.CurrentThread.CurrentCulture = culture; }
            // Two bars for the two labels: Cp and the Betz limit 16/27.
            Assert.Matches(@"bar \[\d+\.\d{4}, 0\.5926\]", (string)Extra(r, "WT-1")["ACE_MarkdownReport"]);
        }
    }
}
