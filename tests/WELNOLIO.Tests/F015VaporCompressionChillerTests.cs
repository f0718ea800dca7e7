/*
 * Builds small flowsheets in which an ammonia refrigeration cycle chills a methanol stream against
 * cooling water, runs them through the Host's XML steps, and checks the unit's results, unit
 * conversions, persistence, icon and editor. Run assembles the whole XML document and runs it;
 * Stages produces the stage-count and economizer-mask elements that go into Run's props. Vcc and S
 * then pull the unit and streams out of the finished run by name. Most tests first pass the run to
 * the shared Errors(0, r) check, then read results straight off the unit object. Each test builds
 * its own run, so no flowsheet state passes from one test to the next.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SkiaSharp;
using WELNOLIO.Host;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.VaporCompressionChiller;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F015VaporCompressionChillerTests
    {
        /// <summary>Ammonia chills methanol from 263.15 K to the outlet's 253.15 K against 298.15 K cooling water,
        /// as in examples/015-….xml, with the unit's property steps and then the steps given.</summary>
        static HostRun Run(string props, string steps = "<Calculate/>", string outlet = " T='253.15' P='300000'")
        {
            // Port 0 carries the process stream in and out, and port 1 the cooling water. The
            // condenser is set by a 10 K approach to the 298.15 K water, which is why the tests
            // expect a condensing temperature of 298.15 + 10 = 308.15 K.
            var xml = "<Host><Plugin>" + typeof(VaporCompressionChillerUnitOperation).Assembly.Location + "</Plugin>" +
                      "<Compounds>Water, Ammonia, Methanol</Compounds><PropertyPackage name='Ideal'/>" +
                      "<MaterialStream name='In' T='263.15' P='300000' massflow='10' composition='Methanol:1'/>" +
                      "<MaterialStream name='Out'" + outlet + "/>" +
                      "<MaterialStream name='CwIn' T='298.15' P='300000' massflow='30' composition='Water:1'/><MaterialStream name='CwOut'/>" +
                      "<UnitOperation name='VCC' type='VaporCompressionChillerUnitOperation'>" +
                      "<Invoke method='SetStringParameter'><Arg>RefrigerantComposition</Arg><Arg>Ammonia:1</Arg></Invoke>" +
                      "<Property name='Evaporator Temperature' value='243.15'/><Set path='CondenserSpecification' value='ApproachDeltaT'/>" +
                      "<Property name='Condenser Approach DeltaT' value='10'/>" + props + "</UnitOperation>" +
                      "<Connect from='In' to='VCC' toPort='0'/><Connect from='CwIn' to='VCC' toPort='1'/>" +
                      "<Connect from='VCC' to='Out' fromPort='0'/><Connect from='VCC' to='CwOut' fromPort='1'/>" + steps + "</Host>";
            // Whatever the Host writes goes into a StringWriter that nothing reads.
            return Program.Run(xml, Path.GetTempPath(), new StringWriter());
        }

        /// <summary>
        /// The result goes into Run's props, after the fixed properties. The tests pair economizer
        /// masks 0, 1 and 3 with one, two and three stages.
        /// </summary>
        static string Stages(int n, int economizers) =>
            "<Property name='Number of Stages' value='" + n + "'/><Set path='EconomizerMask' value='" + economizers + "'/>";

        /// <summary>
        /// Both lookups cast by name and throw if the run did not create the object under that
        /// name.
        /// </summary>
        static VaporCompressionChillerUnitOperation Vcc(HostRun r) => (VaporCompressionChillerUnitOperation)r.Flowsheet.SimulationObjects["VCC"];
        static MaterialStream S(HostRun r, string n) => (MaterialStream)r.Flowsheet.SimulationObjects[n];

        [Fact]
        public void CalculatesOneTwoAndThreeStagesFromTheInlets()
        {
            double lastCop = 0;
            // Each tuple is a stage count and its economizer mask. Every pair runs a fresh
            // flowsheet, but lastCop carries over so the stages can be compared.
            foreach (var (n, econ) in new[] { (1, 0), (2, 1), (3, 3) })
            {
                var r = Run(Stages(n, econ));
                F004LifeCycleAssessmentTests.Errors(0, r);
                var v = Vcc(r);
                // The process leaves at its outlet's temperature; the duty is its mass flow times its enthalpy drop.
                Assert.Equal(253.15, S(r, "Out").GetTemperature(), 3);
                Assert.Equal(10, S(r, "Out").GetMassFlow(), 9);
                // Mass enthalpies are multiplied by 1000 and by the 10 of mass flow, so the duty
                // is in watts. The final 0 compares them to whole watts.
                Assert.Equal(10 * 1000 * (S(r, "In").GetMassEnthalpy() - S(r, "Out").GetMassEnthalpy()), v.EvaporatorDuty, 0);
                Assert.InRange(v.EvaporatorDuty, 3.4e5, 3.6e5);
                // Cycle: saturated vapour at 243.15 K, equal stage ratios up to the condenser at 308.15 K, the
                // evaporator inlet last; the refrigerant flow carries the duty across the evaporator.
                var sp = v.StatePoints;
                // With n stages the cycle has 2n + 3 state points, so 5, 7 and 9 for one, two and
                // three stages. The second-to-last point is at the 308.15 K condensing
                // temperature.
                Assert.Equal(2 * n + 3, sp.Length);
                Assert.Equal(243.15, sp[0].Temperature, 3);
                Assert.Equal(308.15, sp[sp.Length - 2].Temperature, 3);
                Assert.Equal(n + 1, v.InterstagePressures.Length);
                // Every stage must match the first stage's pressure ratio to nine places.
                Assert.All(v.StageResults, s => Assert.Equal(v.StageResults[0].PressureRatio, s.PressureRatio, 9));
                // The molar flow is the duty divided by the enthalpy rise from the evaporator
                // inlet (the last point) to the saturated vapour (the first point).
                Assert.Equal(v.EvaporatorDuty / (sp[0].Enthalpy - sp[sp.Length - 1].Enthalpy), v.RefrigerantMolarFlow, 9);
                Assert.Equal(v.StageResults.Sum(s => s.ShaftPower), v.TotalShaftPower, 6);
                // The energy balance: the condenser rejects what the evaporator takes in plus all
                // of the shaft work.
                Assert.Equal(v.EvaporatorDuty + v.TotalShaftPower, v.CondenserDuty, 6);
                // The cooling water takes the condenser duty.
                Assert.Equal(S(r, "CwIn").GetMassEnthalpy() + v.CondenserDuty / 1000 / 30, S(r, "CwOut").GetMassEnthalpy(), 6);
                Assert.True(S(r, "CwOut").GetTemperature() > 300);
                // Below Carnot; every economizer flashes vapour; each added stage with economizers does better.
                Assert.Equal(v.EvaporatorDuty / v.TotalShaftPower, v.COP, 12);
                // The upper bound is the Carnot COP between 243.15 K and 308.15 K, that is 243.15
                // / 65 ≈ 3.74.
                Assert.InRange(v.COP, 1.5, 243.15 / (308.15 - 243.15));
                // For a single stage no economizer is expected; otherwise one fewer than the
                // stages.
                Assert.Equal(n == 1 ? 0 : n - 1, v.EconomizerResults.Count);
                Assert.All(v.EconomizerResults, e => Assert.InRange(e.VaporFractionFlash, 0.01, 0.5));
                // Because lastCop starts at 0, the first pass always succeeds. After that, each
                // stage count must beat the previous one.
                Assert.True(v.COP > lastCop);
                lastCop = v.COP;
            }
        }

        [Fact]
        public void CondenserCoolingSideTakesTheLiquidCoefficientForCoolingWater()
        {
            // 298.15 K water at 3 bar is a liquid (about 1000 kg/m³): 4 000 W/m²K on the cooling side, not a gas's 80.
            var r = Run("");
            F004LifeCycleAssessmentTests.Errors(0, r);
            var hx = Vcc(r).CondenserSizing;
            Assert.Equal(4000.0, hx.U_processSide);
            // The area must follow from the duty, the overall coefficient and the log-mean
            // temperature difference as Q / (U·LMTD).
            Assert.Equal(hx.Duty / (hx.U_overall * hx.LMTD), hx.Area, 9);
            Assert.True(hx.Area < 20);
        }

        [Fact]
        public void TheTargetIsTheProcessOutletsTemperature()
        {
            // Recalculated after DeCalculate cleared the outlets: the same duty.
            var r = Run("", "<Calculate/><Invoke object='VCC' method='DeCalculate'/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.Equal(10 * 1000 * (S(r, "In").GetMassEnthalpy() - S(r, "Out").GetMassEnthalpy()), Vcc(r).EvaporatorDuty, 0);
            Assert.Equal(253.15, S(r, "Out").GetTemperature(), 3);
            // An outlet without a temperature gives the code's own message; so does an outlet warmer than the inlet.
            r = Run("", outlet: "");
            Assert.StartsWith("VaporCompressionChiller: Process stream is not being cooled", Vcc(r).ErrorMessage);
            // At 270 K the outlet is warmer than the 263.15 K inlet, so this setting is rejected
            // with the same message as a missing temperature.
            r = Run("", outlet: " T='270' P='300000'");
            Assert.StartsWith("VaporCompressionChiller: Process stream is not being cooled", Vcc(r).ErrorMessage);
        }

        [Fact]
        public void PropertiesConvertToTheUnitSystem()
        {
            var v = Vcc(Run(""));
            var en = new English();
            Assert.Contains("Refrigerant Molar Flow", v.GetProperties(PropertyType.RO));
            Assert.Equal("F", v.GetPropertyUnit("Evaporator Temperature", en));
            // 243.15 K is −22 °F.
            Assert.Equal(-22, (double)v.GetPropertyValue("Evaporator Temperature", en), 6);
            // 104 °F is 313.15 K. The setter converts back to kelvin before it stores the value.
            Assert.True(v.SetPropertyValue("Condenser Temperature", "104", en));
            Assert.Equal(313.15, v.CondenserTemperature, 9);
            Assert.Equal(v.EvaporatorDuty / 1000, (double)v.GetPropertyValue("Evaporator Duty", new SI()), 9);
            // In the English system, watts are divided by 1055.05585262 joules per BTU and
            // multiplied by 3600, which gives BTU/h.
            Assert.Equal(v.TotalShaftPower / 1055.05585262 * 3600, (double)v.GetPropertyValue("Total Shaft Power", en), 6);
            // The setter accepts 5 and returns true, yet the stage count reads 3 afterwards.
            Assert.True(v.SetPropertyValue("Number of Stages", "5", new SI()));
            Assert.Equal(3, v.NumberOfStages);
            // COP is a result, so setting it fails.
            Assert.False(v.SetPropertyValue("COP", "9", new SI()));
        }

        [Fact]
        public void SaveRefusesAndSerializedConfigurationLoadsThroughTheHost()
        {
            var v = Vcc(Run(Stages(2, 1) + "<Set path='EvaporatorHXType' value='AirCooled'/>"));
            // SaveData and CloneXML both refuse with an exception. The configuration is instead
            // written directly with XMLSerializer and reloaded through the Host's Load step.
            var ex = Assert.Throws<Exception>(() => v.SaveData());
            Assert.Contains("higher level WELNOLIO Patreon subscription", ex.Message);
            Assert.Throws<Exception>(() => v.CloneXML());

            var file = Path.Combine(Path.GetTempPath(), "f015-config.xml");
            new XElement("Data", WELNOLIO.XMLSerializer.XMLSerializer.Serialize(v)).Save(file);
            var r = Run("", "<Load object='VCC' file='" + file + "'/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            // The reloaded unit gets back its stage count, heat-exchanger type and condenser
            // specification. Recalculating from them must reproduce the original COP.
            Assert.Equal(2, Vcc(r).NumberOfStages);
            Assert.Equal(HeatExchangerType.AirCooled, Vcc(r).EvaporatorSizing.Type);
            Assert.Equal(CondenserSpec.ApproachDeltaT, Vcc(r).CondenserSpecification);
            Assert.Equal(v.COP, Vcc(r).COP, 9);

            // A JSON clone keeps the refrigerant composition but carries no stage results.
            var clone = (VaporCompressionChillerUnitOperation)v.CloneJSON();
            Assert.Equal(1.0, clone.RefrigerantComposition["Ammonia"]);
            Assert.Empty(clone.StageResults);
        }

        [Fact]
        public void IconDrawsAndGivesImages()
        {
            // Through the Host's Draw step: the bitmap (a blank placeholder), the silhouette and the vector icon.
            var pngs = new[] { 2, 1, 0 }.Select(m => Path.Combine(Path.GetTempPath(), "f015-icon-" + m + ".png")).ToArray();
            // File i is drawn with mode 2 − i, so the files hold modes 2, 1 and 0 in that order.
            var r = Run("", string.Concat(pngs.Select((p, i) => "<Draw object='VCC' png='" + p + "' mode='" + (2 - i) + "'/>")));
            F004LifeCycleAssessmentTests.Errors(0, r);
            // Skipping the first file leaves out the mode-2 blank placeholder. Only the silhouette
            // and the vector icon must contain a dark pixel.
            foreach (var p in pngs.Skip(1))
                using (var bmp = SKBitmap.Decode(p))
                    Assert.Contains(bmp.Pixels, px => px.Red < 128);
            var v = Vcc(r);
            Assert.Equal(64, ((System.Drawing.Bitmap)v.GetIconBitmap()).Width);
            // These four bytes are the start of the PNG file signature.
            Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, v.GetIconBitmapBytes().Take(4));
        }

        [Fact]
        public void EditorOpensAndAnEditChangesTheResult()
        {
            var png = Path.Combine(Path.GetTempPath(), "f015-editor.png");
            // With three stages calculated first, the editor switches to one stage. Calculate then
            // runs again while the editor is still open.
            var r = Run(Stages(3, 3), "<Calculate/><Editor object='VCC' png='" + png + "' keepOpen='true'/>" +
                        "<EditorInput control='gridInput' row='Number of Stages' value='1'/><Calculate/>" +
                        "<EditorInput control='gridInput' row='HX Type' value='AirCooled'/><CloseEditors/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            // A PNG over 1000 bytes shows the editor actually rendered, rather than writing an
            // empty image.
            Assert.True(new FileInfo(png).Length > 1000);
            Assert.Equal(1, Vcc(r).NumberOfStages);
            Assert.Single(Vcc(r).StageResults);
            // The editor's "HX Type" row sets the evaporator's heat-exchanger type.
            Assert.Equal(HeatExchangerType.AirCooled, Vcc(r).EvaporatorHXType);
        }

        [Fact]
        public void EditorReadsNumbersInTheCultureItShowsThemIn()
        {
            var culture = CultureInfo.CurrentCulture;
            // The German culture uses a comma as its decimal separator, so "0,7" must read as 0.7.
            // The finally block restores the thread's culture so later tests are not affected.
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                var r = Run("", "<Editor object='VCC' keepOpen='true'/><EditorInput control='gridInput' row='Isentropic Efficiency' value='0,7'/>" +
                            "<EditorInput control='gridRefrigerant' row='Ammonia' value='0,5'/><CloseEditors/>");
                // The isentropic efficiency is read back from the first stage's entry.
                Assert.Equal(0.7, Vcc(r).IsentropicEfficiencies[0], 9);
                Assert.Equal(0.5, Vcc(r).RefrigerantComposition["Ammonia"], 9);
            }
            finally { CultureInfo.CurrentCulture = culture; }
        }

        [Fact]
        public void ShaftPowerGoesToTheEnergyStreamJoinedInTheEditor()
        {
            // Row 2, column 2 of the feeds grid joins energy stream W to input connector 2.
            // Calculate runs after the editor closes.
            var r = Run("", "<EnergyStream name='W'/><Editor object='VCC' keepOpen='true'/><EditorInput control='gridFeeds' row='2' column='2' value='W'/><CloseEditors/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.True(Vcc(r).GraphicObject.InputConnectors[2].IsAttached);
            // The energy stream gets the total shaft power in kW.
            Assert.Equal(Vcc(r).TotalShaftPower / 1000, ((EnergyStream)r.Flowsheet.SimulationObjects["W"]).EnergyFlow.Value, 9);
        }

        [Fact]
        public void EditorKeepsTheAnnotation()
        {
            var r = Run("", "<Editor object='VCC' keepOpen='true'/><EditorInput control='rtbAnnotations' value='R717 charge 40 kg'/><CloseEditors/>");
            Assert.Equal("R717 charge 40 kg", Vcc(r).Annotation);
        }
    }
}
