using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using WELNOLIO.CorrosionScaling;
using WELNOLIO.CorrosionScaling.Models;
using WELNOLIO.Host;
using WELNOLIO.UnitOperations.AdvancedHeatExchanger;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F002CorrosionScalingTests
    {
        /// <summary>Runs examples/NNN-….xml on the Host with each plug-in taken, by file name, from the test's own folder.</summary>
        internal static HostRun Example(string file, StringWriter output = null)
        {
            var bin = AppDomain.CurrentDomain.BaseDirectory;
            var dir = bin;
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            var xml = Regex.Replace(File.ReadAllText(Path.Combine(dir, "examples", file)), "<Plugin>[^<]*?([^/<]+)</Plugin>",
                m => "<Plugin>" + Path.Combine(bin, m.Groups[1].Value) + "</Plugin>");
            return Program.Run(xml, Path.Combine(dir, "examples"), output ?? new StringWriter());
        }

        [Fact]
        public void SelfTestProgramPasses()
        {
            var console = Console.Out;
            var output = new StringWriter();
            Console.SetOut(output);
            try { CorrosionScalingTests.RunAll(); }
            finally { Console.SetOut(console); }
            Assert.Contains("All tests passed.", output.ToString());
        }

        [Fact]
        public void ProfileSegmentsAtTheInletTemperatureKeepTheInletSpeciation()
        {
            // Test 7's water: 3 mmol/kg of carbonate and no alkalinity, so nearly all of it is dissolved CO2.
            var inlet = WELNOLIO.CorrosionScaling.Models.ElectrolyteSpeciation.Compute(303.15, 500000, 0.003, 0, 0.002, 0.004, 0.002, 0, 0, 0.08, 0.002, 0.09, 0, 0);
            var a = HeatExchangerAnalysis.Analyze(inlet, 303.15, 303.15, 313.15, 313.15, 500000, 0.5, 0, 0,
                new WELNOLIO.CorrosionScaling.Models.EquipmentParameters { InnerDiameter_m = 0.02, FluidVelocity_ms = 1.5 }, 5);
            Assert.InRange(inlet.pH, 4.2, 4.7);
            Assert.All(a.Segments, s => Assert.Equal(inlet.pH, s.Corrosion.pH, 6));
        }

        [Fact]
        public void ExtensionRefusesAndThePipeAndExchangerAnalysesRunBehindIt()
        {
            var output = new StringWriter();
            var r = Example("002-corrosion-scaling.xml", output);
            F004LifeCycleAssessmentTests.Errors(1, r);
            Assert.Contains("ERROR in <Extension>: Exception: You need a higher level WELNOLIO Patreon subscription", output.ToString());

            // Pipe: two sections of the 0.1 m bore; the hard water takes up the sour gas's CO2 (pH about 4,
            // calcite dissolves), and its "Carbon dioxide" (1.4 bar) and "Hydrogen sulfide" (6 kPa) both corrode.
            var pipe = F004LifeCycleAssessmentTests.Extra(r.Flowsheet.SimulationObjects["PIPE-1"]);
            Assert.Equal(2, Convert.ToInt32(pipe["CSA_SectionCount"]));
            Assert.Equal(100.0, (double)pipe["CSA_Sec0_DI_mm"], 6);
            Assert.InRange((double)pipe["CSA_Sec0_pH_worst"], 3.8, 4.3);
            Assert.InRange((double)pipe["CSA_MaxLSI"], -3.5, -2.0);
            Assert.InRange((double)pipe["CSA_Sec0_MaxCR_CO2"], 0.1, 5.0);
            Assert.InRange((double)pipe["CSA_Sec0_MaxCR_H2S"], 0.1, 5.0);
            Assert.Contains("## Section-by-Section Summary", (string)pipe["CSA_MarkdownReport"]);

            // Host exchanger: the cooling water (more ions, less water) is analysed; calcite's solubility
            // falls as it heats, so the worst LSI sits at its 45 °C outlet.
            var hx = F004LifeCycleAssessmentTests.Extra(r.Flowsheet.SimulationObjects["HX-1"]);
            Assert.Equal("Cold", hx["CSA_ProcessSide"]);
            Assert.Equal(45.0, (double)hx["CSA_WorstLSI_T_C"], 1);
            Assert.Equal(836.0, (double)hx["CSA_HeatDuty_kW"], 6);
            Assert.Equal(11500.0, (double)hx["CSA_UA_WperK"], 6);

            // Advanced exchanger (022 calculated it): its duty in kW and its design data.
            var ahx = (AdvancedHeatExchanger)r.Flowsheet.SimulationObjects["AHX-1"];
            var a = F004LifeCycleAssessmentTests.Extra(ahx);
            Assert.Equal(ahx.Q / 1000, (double)a["CSA_HeatDuty_kW"], 6);
            Assert.Equal("AEL", a["CSA_TEMA_Type"]);
            Assert.Contains("## 5. Advanced HX Design Data", (string)a["CSA_MarkdownReport"]);
        }

        [Fact]
        public void NeutralBrineIsNeutral()
        {
            // NaCl water without CO2: pH = pKw/2, 7.00 at 25 °C and 6.51 at 60 °C.
            double PH(double T) => ElectrolyteSpeciation.Compute(T, 101325, 0, 0, 0, 0, 0, 0, 0, 0.03, 0, 0.03, 0).pH;
            Assert.InRange(PH(298.15), 6.95, 7.05);
            Assert.InRange(PH(333.15), 6.46, 6.56);
        }

        [Fact]
        public void DebyeHuckelAIsTheLog10One()
        {
            // Davies for a divalent ion at I = 0.1 mol/kg, 25 °C: log10 γ = -0.509·4·(√I/(1+√I) - 0.3·I), γ = 0.37.
            Assert.InRange(ElectrolyteSpeciation.DaviesActivityCoefficient(0.1, 2, 298.15), 0.36, 0.38);
        }

        [Fact]
        public void SodiumInTenthMolalBrineHasKiellandsActivityCoefficient()
        {
            // 0.1 mol/kg NaCl at 25 °C, Na+ of 4 Å: log10 γ = -0.509·√I/(1 + 0.328·4·√I), γ = 0.77.
            var spec = ElectrolyteSpeciation.Compute(298.15, 101325, 0, 0, 0, 0, 0, 0, 0, 0.1, 0, 0.1, 0);
            Assert.InRange(spec.ActivityCoefficients["Na+"], 0.76, 0.78);
        }

        [Fact]
        public void FlowingLineCorrodesAtTheDeWaardRate()
        {
            // 60 °C, 1 bar CO2, pH 4, 4" bore: de Waard-Milliams about 4.6 mm/yr; flow only adds a mass-transfer limit.
            double Rate(double v) => CorrosionModels.CO2CorrosionRate(60, 1, 4, v, 0.1016);
            Assert.InRange(Rate(1), 3.0, 8.0);
            Assert.True(Rate(0.001) > 0.5 * Rate(0));
        }

        [Fact]
        public void AeratedWaterCorrodesAtItsOxygenLimitingCurrent()
        {
            // 8 ppm O2 at 25 °C and 1 m/s: a limiting current of a few A/m², by Faraday (Fe → Fe²⁺) 1.16 mm/yr per A/m².
            Assert.InRange(CorrosionModels.O2CorrosionRate(8000, 25, 1), 2.0, 8.0);
        }

        [Fact]
        public void GasCO2IsNotCountedAsDissolved()
        {
            // The same liquid under the same gas, at 2 % and at 50 % vapour: the same water chemistry.
            string Pipe(string n, string z) => $"<MaterialStream name='W{n}' T='325' P='800000' massflow='20' composition='{z}'/>" +
                $"<UnitOperation name='P{n}' type='Pipe'><Set path='Profile.Sections' value='{{\"0\": {{\"Comprimento\": 100, \"DI\": 0.15}}}}'/></UnitOperation>" +
                $"<Connect from='W{n}' to='P{n}'/>";
            var r = Program.Run("<Host><Plugin>" + typeof(CorrosionScalingTests).Assembly.Location + "</Plugin>" +
                "<Compounds>Water, Methane, Carbon dioxide, Calcium ion, Bicarbonate ion, Sodium ion, Chloride ion</Compounds><PropertyPackage name='Ideal'/>" +
                Pipe("A", "Water:0.9549, Methane:0.03, Carbon dioxide:0.012, Calcium ion:0.0005, Bicarbonate ion:0.0008, Sodium ion:0.0008, Chloride ion:0.0010") +
                Pipe("B", "Water:0.493697, Methane:0.432155, Carbon dioxide:0.0725665, Calcium ion:0.000255168, Bicarbonate ion:0.000408269, Sodium ion:0.000408269, Chloride ion:0.000510335") +
                "<Calculate/><Invoke type='CorrosionScalingUOExtension' method='AnalyzePipeSegmentUO'><Arg>@PA</Arg></Invoke>" +
                "<Invoke type='CorrosionScalingUOExtension' method='AnalyzePipeSegmentUO'><Arg>@PB</Arg></Invoke></Host>", Path.GetTempPath(), new StringWriter());
            double PH(string n) => (double)F004LifeCycleAssessmentTests.Extra(r.Flowsheet.SimulationObjects[n])["CSA_Sec0_pH_worst"];
            Assert.Equal(PH("PA"), PH("PB"), 2);
        }

        [Fact]
        public void StrongScalingAtLowTemperatureGetsACO2DoseForItsExcess()
        {
            // Hard Ca(HCO3)2 water at 40 °C: pH about 8.2 and LSI about 3.1, so CO2 injection lowers the pH by the excess.
            var spec = ElectrolyteSpeciation.Compute(313.15, 200000, 0.04, 0, 0, 0.02, 0, 0, 0, 0, 0, 0, 0, 0);
            var scaling = ScalingModels.Calculate(spec);
            Assert.True(scaling.LSI > 2.5);
            double Dose(double targetLSI) => InhibitorDosing.ScaleInhibitors(scaling, spec, 100, targetLSI)
                .Single(i => i.Type == InhibitorType.pH_Adjustment_CO2).RecommendedDose_ppm;
            // About 0.7 mol/kg of CO2 to reach pH 5 (a few percent of the water), less for a smaller excess.
            Assert.InRange(Dose(0), 1e4, 1e5);
            Assert.True(Dose(1) < Dose(0));
        }

        [Fact]
        public void ShortLifeAgainstTheRiskIntervalNeedsAction()
        {
            // 2.6 mm/yr for a year of the 9.53 mm wall leaves about 1.5 yr to the 3 mm minimum, under twice High risk's 2 yr interval.
            var corrosion = new CorrosionResult { CR_CO2_mmyr = 2.6, RiskLevel = CorrosionRisk.High };
            var today = new DateTime(2025, 1, 1);
            var r = RemainingLifeAnalysis.Calculate(corrosion, new PipingComponentData { InstallationDate = today.AddYears(-1) }, today);
            Assert.InRange(r.RemainingLife_yr, 1.4, 1.6);
            Assert.Equal(IntegrityStatus.ActionRequired, r.Status);
        }
    }
}
