/*
 * Tests the techno-economic analysis extension on its example plant and on small host runs.
 * Per-unit costing writes TEA_ values into each unit's extra properties. TEAApi.Analyze and
 * PlantWideTEA.RunFullAnalysis combine those unit costs with settings such as operating hours,
 * construction years and carbon tax into CAPEX, OPEX, revenue, cash flows and NPV. A
 * CapitalCostCase passed to RunFullAnalysis keeps its maps between runs. The window tests click
 * the form's buttons and then poll the summary label, because a run finishes only after the
 * message loop has processed its completion.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using WELNOLIO.Extensions.TechnoEconomicAnalysis;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Analysis;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Forms;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;
using WELNOLIO.Host;
using WELNOLIO.Interfaces;
using WELNOLIO.Thermodynamics.Streams;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F011TechnoEconomicAnalysisTests
    {
        /// <summary>
        /// Loads the example plant with the TEA assembly. The optional writer captures the console
        /// text when a test needs it.
        /// </summary>
        static HostRun Plant(StringWriter output = null) =>
            F004LifeCycleAssessmentTests.Example("011-techno-economic-analysis.xml", typeof(TEAApi).Assembly, output);

        /// <summary>
        /// Ratio of two cost-index values. Tests use it both as the expected price factor and as
        /// the factor passed to per-unit costing.
        /// </summary>
        const double Cepci = 806.9 / 550.8;

        [Fact]
        public void MenuItemAndHookRefuseAndThePlantWideAnalysisRunsBehindThem()
        {
            var output = new StringWriter();
            var r = Plant(output);
            // Two errors are expected, one for each entry point named in the test.
            F004LifeCycleAssessmentTests.Errors(2, r);
            // "Exten\w+" matches both error sources, so one pattern counts the refusals from both
            // entry points.
            Assert.Equal(2, Regex.Matches(output.ToString(), "ERROR in <Exten\\w+>: Exception: Unable to retrieve").Count);

            // Per-unit costing: the pump at its feed's flow in L/s, A + B S^N (2010) corrected by CEPCI.
            var ep = F004LifeCycleAssessmentTests.Extra(r.Flowsheet);
            var p1 = F004LifeCycleAssessmentTests.Extra(r.Flowsheet.SimulationObjects["P1"]);
            // Volumetric flow in m3/s times 1000 gives the L/s that the pump correlation uses as
            // its size.
            double flow = ((MaterialStream)r.Flowsheet.SimulationObjects["EtOH-Feed"]).GetVolumetricFlow() * 1000;
            // At 1 L/s, the bracket is 8000 + 240 = 8240, which is then scaled by Cepci. The
            // comparison is to one decimal place.
            Assert.Equal((8000 + 240 * Math.Pow(flow, 0.9)) * Cepci, (double)p1["TEA_P1_Price_USD"], 1);
            Assert.Equal("kW", F004LifeCycleAssessmentTests.Extra(r.Flowsheet.SimulationObjects["C1"])["TEA_C1_CapacityUnit"]);

            // Plant-wide: CAPEX from the four units, OPEX, revenue of both products at their prices.
            var res = TEAApi.Analyze(r.Flowsheet);
            Assert.Equal(4, res.Equipment.Count);
            // The total is the sum of the per-item corrected prices, multiplied by Cepci once
            // more.
            Assert.Equal(res.Equipment.Sum(e => e.CorrectedPriceUSD) * Cepci, res.TotalEquipmentCostUSD, 3);
            // Each product's flow times its per-kg price, summed, times 8000 h × 3600 s.
            Assert.Equal((3 * 0.37 + 1 * 0.05) * 8000 * 3600, res.AnnualRevenueUSD, 3);
            // Total capital investment is capital cost plus 15 %.
            Assert.Equal(res.TotalCapitalCostUSD * 1.15, res.TotalCapitalInvestmentUSD, 3);
            Assert.Equal(22, res.CashFlow.Count);
            Assert.Equal(res.CashFlow.Sum(c => c.DiscountedCashFlow), res.NPVUSD, 3);
            // The plant-wide run stored this NPV in the flowsheet's extra properties.
            Assert.Equal(res.NPVUSD, (double)ep["TEA_NPV_USD"], 3);
            Assert.Contains("## Economic Indicators", (string)ep["TEA_MarkdownReport"]);
        }

        [Fact]
        public void ZeroConstructionYearsBookTheInvestmentAndCarbonCostReadsTheUnitsGwp()
        {
            var fs = Plant().Flowsheet;
            // No construction period: the investment is spent in year 0.
            var res = TEAApi.Analyze(fs, new TEASettings { ConstructionPeriodYears = 0 });
            Assert.Equal(0, res.CashFlow[0].Year);
            // With no construction years, year 0 carries the whole investment as a negative cash
            // flow.
            Assert.Equal(-res.TotalCapitalInvestmentUSD, res.CashFlow[0].CashFlow, 3);

            var s = new TEASettings { CarbonTaxPerTonneCO2 = 50 };
            // Baseline OPEX at a carbon tax of 50 per tonne, before the compressor gets a GWP
            // value.
            var before = TEAApi.Analyze(fs, s).AnnualOperatingCostsUSD;
            // The carbon cost reads each unit's LCA GWP in kg CO2-eq per second.
            F004LifeCycleAssessmentTests.Extra(fs.SimulationObjects["C1"])["LCA_C1_GWP_kgCO2eq"] = 0.01;
            // 0.01 kg/s × 8000 h × 3600 s = 288000 kg, which is 288 t. At 50 per tonne, OPEX rises
            // by 14400.
            Assert.Equal(before + 0.01 * 8000 * 3600 / 1000 * 50, TEAApi.Analyze(fs, s).AnnualOperatingCostsUSD, 3);
        }

        [Fact]
        public void TheCashFlowChartHasOneValuePerYearUnderADecimalComma()
        {
            var fs = Plant().Flowsheet;
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // de-DE writes decimals with a comma, which would split each value in two if the chart
            // data followed the thread culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                var report = TEAApi.Analyze(fs).MarkdownReport;
                // Exactly 22 pieces after splitting on commas means one invariant-formatted value
                // per cash-flow year.
                Assert.Equal(22, Regex.Match(report, @"line \[(.*)\]").Groups[1].Value.Split(',').Length);
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void AVesselWeighsItsSteelShell()
        {
            var v = new VesselSizer { WL = 20, RhoL = 800, WV = 5, RhoV = 10 };
            v.CalculateFromProperties();
            // The vessel's diameter and length are taken as the mean of its vertical and
            // horizontal sizings.
            double D = (v.DV + v.DH) / 2, L = (v.AV + v.AH) / 2;
            // A 2.5 mm steel wall (7890 kg/m3) over the cylinder and two hemispherical heads.
            Assert.InRange(v.EstimateWeight() / (Math.PI * D * (L + D) * 0.0025 * 7890), 0.99, 1.0);
        }

        [Fact]
        public void ARunAgainPricesTheKeptMapsAtTheNewHoursWithTheirEdits()
        {
            var fs = Plant().Flowsheet;
            // The same engine and case are used for both runs, so the second run sees the first
            // run's maps and any edits made to them.
            var tea = new PlantWideTEA(new EquipmentCostEngine());
            var ccase = new CapitalCostCase();
            tea.RunFullAnalysis(fs, ccase, new TEASettings());
            double raw = ccase.VariableCosts["RawMaterials"].CalculatedValue;
            // The per-kg price edit goes into the kept case, not into the settings.
            ccase.Materials["N2-Product"].UnitPricePerKg = 0.15; // a grid edit
            var res = tea.RunFullAnalysis(fs, ccase, new TEASettings { OperatingHoursPerYear = 5000 });
            // The second run kept the first one's prices at 8000 h.
            Assert.Equal((3 * 0.37 + 1 * 0.15) * 5000 * 3600, res.AnnualRevenueUSD, 3);
            // Raw-material cost scales with hours: for example, 1000 at 8000 h becomes 625 at 5000
            // h.
            Assert.Equal(raw * 5000 / 8000, ccase.VariableCosts["RawMaterials"].CalculatedValue, 3);
        }

        [Fact]
        public void AdsorberBedsAreSizedByTheirSorbentMass()
        {
            // 016 and 012 keep the mass in Config.Bed; the costing fell back to 100 kg.
            var r = Program.Run("<Host><Plugin>" + typeof(WELNOLIO.UnitOperations.ZeoliteAdsorber.ZeoliteAdsorberUnitOperation).Assembly.Location + "</Plugin>" +
                "<Plugin>" + typeof(WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.CopperBedMercuryAdsorberUnitOperation).Assembly.Location + "</Plugin>" +
                "<UnitOperation name='ZA-1' type='ZeoliteAdsorberUnitOperation'><Set path='Config.Bed.AdsorbentMass' value='2500'/></UnitOperation>" +
                "<UnitOperation name='HGA-1' type='CopperBedMercuryAdsorberUnitOperation'><Set path='Config.Bed.SorbentMass' value='20000'/></UnitOperation></Host>",
                Path.GetTempPath(), new StringWriter());
            // The expected capacity parameter of each bed is the sorbent mass set in its
            // configuration XML.
            foreach (var (tag, kg) in new[] { ("ZA-1", 2500.0), ("HGA-1", 20000.0) })
            {
                var uo = r.Flowsheet.SimulationObjects[tag];
                // Analyze writes its TEA_ values into the unit's extra properties, which are read
                // back on the next line.
                UnitOpCostAnalyzers.Analyze((IUnitOperation)uo, new EquipmentCostEngine(), Cepci);
                Assert.Equal(kg, (double)F004LifeCycleAssessmentTests.Extra(uo)["TEA_" + tag + "_CapacityParam"]);
            }
        }

        [Fact]
        public void PlugInUnitsFindTheirRowsAndArePriced()
        {
            // No row of equipment_data_2010.txt matched their names: priced $0, type "Unknown".
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            // Builds a Plugin element from the file of the assembly that defines the type.
            string P(Type t) => "<Plugin>" + t.Assembly.Location + "</Plugin>";
            // Builds a self-closing UnitOperation element with a tag and a type.
            string U(string n, string t) => "<UnitOperation name='" + n + "' type='" + t + "'/>";
            var r = Program.Run("<Host>" + P(typeof(WELNOLIO.UnitOperations.ZeoliteAdsorber.ZeoliteAdsorberUnitOperation)) +
                P(typeof(WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.CopperBedMercuryAdsorberUnitOperation)) +
                P(typeof(WELNOLIO.UnitOperations.ElectrolyteOps.ReverseOsmosisUnitOperation)) + P(typeof(WELNOLIO.UnitOperations.VaporCompressionChiller.VaporCompressionChillerUnitOperation)) +
                "<Plugin>018_WELNOLIOUnitOperationsRestrictio/src/bin/Debug/WELNOLIO.UnitOperations.RestrictionOrifice.dll</Plugin>" +
                U("ZA-1", "ZeoliteAdsorberUnitOperation") + U("HG-1", "CopperBedMercuryAdsorberUnitOperation") + U("RO-1", "ReverseOsmosisUnitOperation") +
                U("IX-1", "IonExchangeUnitOperation") + U("CH-1", "VaporCompressionChillerUnitOperation") + U("OR-1", "RestrictionOrifice") + "</Host>", dir, new StringWriter());
            // The chiller is given 86000 in its TotalShaftPower property through reflection, so
            // its capacity is not zero.
            r.Flowsheet.SimulationObjects["CH-1"].GetType().GetProperty("TotalShaftPower").SetValue(r.Flowsheet.SimulationObjects["CH-1"], 86000.0);
            foreach (var tag in new[] { "ZA-1", "HG-1", "RO-1", "IX-1", "CH-1", "OR-1" })
            {
                var uo = r.Flowsheet.SimulationObjects[tag];
                UnitOpCostAnalyzers.Analyze((IUnitOperation)uo, new EquipmentCostEngine(), Cepci);
                // The tag is the failure message, so an unpriced unit is named in the test output.
                Assert.True((double)F004LifeCycleAssessmentTests.Extra(uo)["TEA_" + tag + "_Price_USD"] > 0, tag);
            }
        }

        [Fact]
        public void WindowKeepsGridEditsRunsTheAnalysisAndShowsTheResults()
        {
            var fs = Plant().Flowsheet;
            using (var form = new TEAMainForm(fs))
            {
                form.Show();
                ((Button)form.Controls.Find("btnPopulate", true)[0]).PerformClick();
                var grid = (DataGridView)form.Controls.Find("gvEquipment", true)[0];
                Assert.Equal(4, grid.Rows.Count);
                // Switch the compressor off in the grid, then run.
                var row = grid.Rows.Cast<DataGridViewRow>().First(x => x.Cells[0].Value.ToString().Contains("C1"));
                // Column 1 is set to false to switch the compressor off, as a user would by
                // unticking it.
                row.Cells[1].Value = false;
                ((Button)form.Controls.Find("btnRun", true)[0]).PerformClick();
                var summary = form.Controls.Find("lblSummary", true)[0];
                var until = DateTime.Now.AddSeconds(60);
                // Pumps the message loop for up to 60 s, until the summary label shows the
                // finished run's NPV.
                while (!summary.Text.StartsWith("NPV") && DateTime.Now < until) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
                Assert.StartsWith("NPV: $", summary.Text);
                var report = form.Controls.Find("txtReport", true)[0].Text;
                // The switched-off compressor is left out of the report, while the pump stays in.
                Assert.DoesNotContain("Compressor - C1", report);
                Assert.Contains("Pump - P1", report);
                Assert.Equal(22, ((DataGridView)form.Controls.Find("gvCashFlow", true)[0]).Rows.Count);
                // Saves screenshots of the finished window for the given tab indices.
                F004LifeCycleAssessmentTests.Shots(form, "011-tea-window", 0, 1, 4);
            }
        }

        [Fact]
        public void WindowTakesNoEditsNorASecondRunWhileARunWorks()
        {
            using (var form = new TEAMainForm(Plant().Flowsheet))
            {
                form.Show();
                var run = (Button)form.Controls.Find("btnRun", true)[0];
                run.PerformClick();
                // Right after the click, both the grid and the run button are disabled.
                Assert.False(form.Controls.Find("gvEquipment", true)[0].Enabled);
                Assert.False(run.Enabled);
                var summary = form.Controls.Find("lblSummary", true)[0];
                var until = DateTime.Now.AddSeconds(60);
                while (!summary.Text.StartsWith("NPV") && DateTime.Now < until) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
                // Once the summary shows NPV, the run button is enabled again.
                Assert.True(run.Enabled);
            }
        }
    }
}
