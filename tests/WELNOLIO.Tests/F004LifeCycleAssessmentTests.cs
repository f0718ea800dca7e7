/*
 * Tests the life-cycle-assessment plug-in by running the 004 example flowsheet on the Host and
 * checking what the assessment writes into the extra properties of the flowsheet and its units.
 * They also check the LCAApi, InventoryBuilder and UnitOpLCAAnalyzers results behind those values,
 * and the LCA window. The internal helpers Example, Errors, Extra and Shots are shared with other
 * test classes, which use them to run examples, check error counts and read extra properties.
 * Every test calls Plant again, so each one gets a fresh flowsheet and tests share no simulation
 * state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using WELNOLIO.Extensions.LifeCycleAssessment;
using WELNOLIO.Extensions.LifeCycleAssessment.Analysis;
using WELNOLIO.Extensions.LifeCycleAssessment.Forms;
using WELNOLIO.Extensions.LifeCycleAssessment.ImpactAssessment;
using WELNOLIO.Extensions.LifeCycleAssessment.Inventory;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;
using WELNOLIO.Host;
using WELNOLIO.Interfaces;
using WELNOLIO.Thermodynamics.Streams;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F004LifeCycleAssessmentTests
    {
        /// <summary>Runs examples/NNN-….xml on the Host with its plug-in taken from the test's own copy.</summary>
        internal static HostRun Example(string file, Assembly plugin, StringWriter output = null)
        {
            // Walks up from the test binary's directory, one parent at a time, until a folder
            // holding an "examples" directory is found.
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            // Each Plugin element in the example is rewritten to the given assembly's location, so
            // the run loads the build under test; the examples folder also becomes the run's
            // working directory.
            var xml = Regex.Replace(File.ReadAllText(Path.Combine(dir, "examples", file)), "<Plugin>[^<]*</Plugin>", "<Plugin>" + plugin.Location + "</Plugin>");
            return Program.Run(xml, Path.Combine(dir, "examples"), output ?? new StringWriter());
        }

        /// <summary>Asserts a Host run's error count; a wrong count fails with the run's output.</summary>
        internal static void Errors(int expected, HostRun r) =>
            Assert.True(r.Errors == expected, "Host errors: " + r.Errors + ", expected " + expected + ". Output:\n" + r.Out);

        /// <summary>
        /// A flowsheet's extra properties are used when given an IFlowsheet; any other object is
        /// cast to ISimulationObject, and the result is read as a string-keyed dictionary.
        /// </summary>
        internal static IDictionary<string, object> Extra(object o) =>
            (IDictionary<string, object>)(o is IFlowsheet fs ? fs.ExtraProperties : ((ISimulationObject)o).ExtraProperties);

        /// <summary>Screenshots of the given tabs of a window (from the screen, as the Host takes them).</summary>
        internal static void Shots(Form form, string name, params int[] pages)
        {
            // Only the form's first direct TabControl child is used; tab controls nested inside
            // panels are not searched.
            var tabs = form.Controls.OfType<TabControl>().First();
            foreach (var page in pages)
            {
                // The page is selected before each capture because the screenshot is taken from
                // the screen. Pages 0 and 3 of "004-lca-window" are saved as 004-lca-window-0.png
                // and 004-lca-window-3.png in the temp folder.
                tabs.SelectedIndex = page;
                using (var bmp = Editors.Screenshot(form))
                    bmp.Save(Path.Combine(Path.GetTempPath(), name + "-" + page + ".png"), ImageFormat.Png);
            }
        }

        static HostRun Plant(StringWriter output = null) =>
            Example("004-life-cycle-assessment.xml", typeof(LCAApi).Assembly, output);

        [Fact]
        public void MenuItemAndHookRefuseAndThePlantWideAssessmentRunsBehindThem()
        {
            var output = new StringWriter();
            var r = Plant(output);
            // The menu item and the per-unit hook refuse; everything else ran.
            Errors(2, r);
            // Both expected errors must be this exception, reported from an element whose name
            // starts with "Exten".
            Assert.Equal(2, Regex.Matches(output.ToString(), "ERROR in <Exten\\w+>: Exception: Unable to retrieve").Count);

            var ep = Extra(r.Flowsheet);
            foreach (var cat in new[] { "GWP", "AP", "EP", "ODP", "POCP", "HTP", "ADP" })
                Assert.True(ep.ContainsKey("LCA_" + cat + "_Annual") && ep.ContainsKey("LCA_" + cat + "_PerFU") && ep.ContainsKey("LCA_" + cat + "_Unit"));
            // The functional unit is the heaviest product stream, 2 kg/s over 8000 h.
            Assert.Equal("1 kg MeOH-Product", ep["LCA_FunctionalUnit"]);
            // The expected yearly count of functional units: 2 kg/s × 3600 s/h × 8000 h =
            // 57,600,000 kg.
            Assert.Equal(2 * 3600 * 8000.0, (double)ep["LCA_AnnualProductionFU"], 3);
            Assert.Equal("Upstream (Raw Materials)", ep["LCA_Hotspot_1_Name"]);
            Assert.Equal("K-101", ep["LCA_Hotspot_2_Name"]);
            Assert.Contains("## Hotspot Identification", (string)ep["LCA_MarkdownReport"]);

            // Each contribution counted once: the breakdown adds up to the plant total.
            var res = LCAApi.Analyze(r.Flowsheet);
            // The contributions sum to the annual total, so no source is counted twice or left
            // out.
            Assert.Equal(res.GWP_Annual, res.Contributions.Sum(c => c.GWP_kgCO2eq), 3);
            Assert.Equal(100.0, res.Contributions.Sum(c => c.ContributionPercent), 6);
            Assert.Equal(res.GWP_Annual, (double)ep["LCA_GWP_Annual"], 3);
        }

        [Fact]
        public void PerUnitHookWritesTheUnitsImpactRates()
        {
            var fs = Plant().Flowsheet;
            // Behind the check, as LCAExtension.Run does it for the compressor.
            var cf = new CharacterizationFactors();
            // Upstream impacts are switched off, so the only item left for K-101 is its own
            // electricity use.
            var settings = new LCASettings { IncludeUpstreamImpacts = false };
            var items = new InventoryBuilder(new EmissionFactorDatabase(), new UtilityEmissions()).Build(fs, settings)
                .Where(i => i.SourceUnitOp == "K-101").ToList();
            var k101 = fs.SimulationObjects["K-101"];
            // Writes the unit's LCA_K-101_* rates into the compressor's extra properties, where
            // the assertions below read them.
            UnitOpLCAAnalyzers.Analyze((IUnitOperation)k101, items, cf);

            // The compressor's power comes from its energy stream, W-K101, in kW.
            double kW = ((EnergyStream)fs.SimulationObjects["W-K101"]).EnergyFlow.Value;
            Assert.Single(items);
            Assert.Equal(InventoryFlowType.Electricity, items[0].FlowType);
            // kg CO2-eq per second: kW / 3600 s/h x 0.475 kg/kWh (world grid).
            Assert.Equal(kW / 3600 * 0.475, (double)Extra(k101)["LCA_K-101_GWP_kgCO2eq"], 9);
            // The expected ADP in MJ is exactly eight times the GWP rate for the same electricity.
            Assert.Equal(kW / 3600 * 0.475 * 8, (double)Extra(k101)["LCA_K-101_ADP_MJ"], 9);
            Assert.Contains("K-101 - Electricity", (string)Extra(k101)["LCA_K-101_MarkdownReport"]);
        }

        [Fact]
        public void BoundaryAndProductStreamSettingsChangeTheResult()
        {
            var fs = Plant().Flowsheet;
            var cradle = LCAApi.Analyze(fs, new LCASettings());
            var gate = LCAApi.Analyze(fs, new LCASettings { Boundary = SystemBoundary.GateToGate });
            // Gate-to-gate leaves out the upstream raw materials: only the on-site units remain.
            Assert.Equal(0, gate.InventorySummary.RawMaterials);
            // Gate-to-gate equals cradle-to-gate minus the single upstream contribution, so
            // nothing else changes with the boundary.
            Assert.Equal(cradle.GWP_Annual - cradle.Contributions.First(c => c.UnitOperation.StartsWith("Upstream")).GWP_kgCO2eq, gate.GWP_Annual, 3);

            var ng = LCAApi.Analyze(fs, new LCASettings { ProductStreamName = "NG-Product" });
            Assert.Equal(1 * 3600 * 8000.0, ng.AnnualProductionFU, 3);
            // NG-Product carries 1 kg/s against MeOH-Product's 2 kg/s, so the annual impacts are
            // spread over half as many units and each per-unit figure doubles.
            Assert.Equal(cradle.GWP * 2, ng.GWP, 9);
        }

        [Fact]
        public void ReverseOsmosisPumpingIsCountedAsElectricity()
        {
            // 013 keeps the feed pump's power (flow x TMP, W) as Results.EnergyConsumption.
            var r = Program.Run("<Host><Plugin>" + typeof(WELNOLIO.UnitOperations.ElectrolyteOps.ReverseOsmosisUnitOperation).Assembly.Location + "</Plugin>" +
                "<Compounds>Water, Sodium ion, Chloride ion</Compounds><PropertyPackage name='Ideal'/>" +
                "<MaterialStream name='Feed' T='298.15' P='1600000' massflow='1' composition='Water:0.9982, Sodium ion:0.0009, Chloride ion:0.0009'/>" +
                "<MaterialStream name='Permeate'/><MaterialStream name='Brine'/>" +
                "<UnitOperation name='RO-1' type='ReverseOsmosisUnitOperation'><Property name='TMP' value='1500000'/></UnitOperation>" +
                "<Connect from='Feed' to='RO-1'/><Connect from='RO-1' to='Permeate'/><Connect from='RO-1' to='Brine' fromPort='1'/><Calculate/></Host>",
                Path.GetTempPath(), new StringWriter());
            LCAApi.Analyze(r.Flowsheet);
            var ro = (WELNOLIO.UnitOperations.ElectrolyteOps.ReverseOsmosisUnitOperation)r.Flowsheet.SimulationObjects["RO-1"];
            // The result is kept in watts, so dividing by 1000 gives kW. Checking kW > 1 makes
            // sure real pumping power was counted, because zero power would also pass the equality
            // below.
            double kW = ro.Results.EnergyConsumption / 1000.0;
            Assert.True(kW > 1);
            Assert.Equal(kW / 3600 * 0.475, (double)Extra(ro)["LCA_RO-1_GWP_kgCO2eq"], 9);
        }

        [Fact]
        public void WindowRunsTheAnalysisAndShowsTheResults()
        {
            var fs = Plant().Flowsheet;
            using (var form = new LCAMainForm(fs))
            {
                form.Show();
                ((Button)form.Controls.Find("btnRun", true)[0]).PerformClick();
                var summary = form.Controls.Find("lblSummary", true)[0];
                // The summary label starts with "GWP" only once the results are shown. The loop
                // keeps the message loop running so the window can update, and it gives up after
                // 60 s.
                var until = DateTime.Now.AddSeconds(60);
                while (!summary.Text.StartsWith("GWP") && DateTime.Now < until) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
                Assert.StartsWith("GWP: 0.98", summary.Text);
                Assert.Contains("Hotspots: Upstream (Raw Materials), K-101, E-101", summary.Text);
                // The expected counts are ten inventory rows and one impact row for each of the
                // seven categories checked in the first test.
                Assert.Equal(10, ((DataGridView)form.Controls.Find("gvInventory", true)[0]).Rows.Count);
                Assert.Equal(7, ((DataGridView)form.Controls.Find("gvImpacts", true)[0]).Rows.Count);
                Shots(form, "004-lca-window", 0, 3);
            }
        }
    }
}
