/*
 * Builds an air-separation flowsheet in which a zeolite adsorber splits a nitrogen–oxygen feed
 * into a product and a waste stream, runs it through the Host's XML steps, and checks mass and
 * heat balances, errors, unit conversions, persistence, icon and editor. Run calculates once, then
 * sets each compound's Langmuir parameters, and finally appends the caller's steps. The results a
 * test reads therefore come from a Calculate inside those steps. Za and S fetch the unit and
 * streams by name. Several checks go through shared helpers of the F012 and F004 tests.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.Host;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.ZeoliteAdsorber;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F016ZeoliteAdsorberTests
    {
        /// <summary>Air on zeolite 5A (the preset's Langmuir values for N2 and O2), as in examples/016-….xml, plus steps.</summary>
        static HostRun Run(string steps)
        {
            // After the first Calculate, component 0 is nitrogen and 1 is oxygen, the order the
            // load test asserts. Each compound gets qSat1, b0_1 and dH1. Without a later Calculate
            // in the steps, the results still reflect the values from before these Sets.
            var xml = "<Host><Plugin>" + typeof(ZeoliteAdsorberUnitOperation).Assembly.Location + "</Plugin>" +
                      "<Compounds>Nitrogen, Oxygen</Compounds><PropertyPackage name='Ideal'/>" +
                      "<MaterialStream name='Air' T='298.15' P='300000' molarflow='50' composition='Nitrogen:0.79, Oxygen:0.21'/>" +
                      "<MaterialStream name='Product'/><MaterialStream name='Waste'/>" +
                      "<UnitOperation name='ZA' type='ZeoliteAdsorberUnitOperation'><Property name='Desorption Pressure' value='50000'/>" +
                      "<Property name='Cycle Time' value='120'/></UnitOperation>" +
                      "<Connect from='Air' to='ZA'/><Connect from='ZA' to='Product' fromPort='0'/><Connect from='ZA' to='Waste' fromPort='1'/>" +
                      "<Calculate/><Set object='ZA' path='Config.ComponentData.0.qSat1' value='3.14'/><Set object='ZA' path='Config.ComponentData.0.b0_1' value='4.93e-10'/>" +
                      "<Set object='ZA' path='Config.ComponentData.0.dH1' value='17200'/><Set object='ZA' path='Config.ComponentData.1.qSat1' value='2.54'/>" +
                      "<Set object='ZA' path='Config.ComponentData.1.b0_1' value='5.16e-10'/><Set object='ZA' path='Config.ComponentData.1.dH1' value='12600'/>" +
                      steps + "</Host>";
            return Program.Run(xml, Path.GetTempPath(), new StringWriter());
        }

        static ZeoliteAdsorberUnitOperation Za(HostRun r) => (ZeoliteAdsorberUnitOperation)r.Flowsheet.SimulationObjects["ZA"];
        static MaterialStream S(HostRun r, string n) => (MaterialStream)r.Flowsheet.SimulationObjects[n];

        [Fact]
        public void CalculatesEachModeWithEachIsothermAndConservesTheFeed()
        {
            // The loop covers two operation modes and three isotherm models, so six separate runs.
            // Every run sets the desorption temperature to the 298.15 K of the feed.
            foreach (var mode in new[] { "Equilibrium", "PSACycle" })
                foreach (var model in new[] { "Langmuir", "DualSiteLangmuir", "Freundlich" })
                {
                    var r = Run("<Property object='ZA' name='Operation Mode' value='" + mode + "'/><Property object='ZA' name='Isotherm Model' value='" + model +
                                "'/><Property object='ZA' name='Desorption Temperature' value='298.15'/><Calculate/>");
                    F004LifeCycleAssessmentTests.Errors(0, r);
                    var res = Za(r).Results;
                    var n2 = res.ComponentResults[0];
                    // Each run must leave some nitrogen on the bed at desorption, but less than at
                    // adsorption. The mode and model in the message identify which run failed.
                    Assert.True(n2.LoadingAdsorption > n2.LoadingDesorption && n2.LoadingDesorption > 0, mode + " " + model);
                    // Raffinate and desorbate together carry the whole feed (the PSA cycle once passed about half).
                    Assert.Equal(50, res.RaffinateMolarFlow + res.DesorbateMolarFlow, 9);
                    Assert.Equal(res.RaffinateMolarFlow, S(r, "Product").GetMolarFlow(), 9);
                    Assert.Equal(n2.DesorbateMolarFlow, S(r, "Waste").Phases[0].Compounds["Nitrogen"].MolarFlow.Value, 9);
                    // The waste leaves at the 50000 Pa desorption pressure.
                    Assert.Equal(50000, S(r, "Waste").GetPressure());
                    // Heat: adsorbed flow times site-1 heat, W; it warms the raffinate.
                    Assert.Equal(res.ComponentResults.Sum(c => c.AdsorbedMolarFlow * Za(r).Config.GetComponentData(c.ComponentName).dH1), res.HeatOfAdsorption, 6);
                    Assert.True(S(r, "Product").GetTemperature() > 298.15);
                    // Only the PSA cycle reports steps, four of them.
                    Assert.Equal(mode == "PSACycle" ? 4 : 0, res.CycleSteps.Count);
                }
            // 5A takes up nitrogen over oxygen, so the desorbate is nitrogen-rich.
            var eq = Za(Run("<Calculate/>")).Results;
            Assert.Equal("Nitrogen", eq.KeyComponentName);
            Assert.True(eq.KeyComponentPurityDesorbate > 0.79 && eq.KeyComponentPurityRaffinate < 0.79);
        }

        [Fact]
        public void PressureAndTemperatureSwingCyclesReturnEachCompoundOfTheFeed()
        {
            foreach (var regen in new[] { "PressureSwing", "TemperatureSwing" })
            {
                var r = Run("<Property object='ZA' name='Operation Mode' value='PSACycle'/><Property object='ZA' name='Regeneration Mode' value='" + regen +
                            "'/><Property object='ZA' name='Pressurisation Time Fraction' value='0.2'/><Calculate/>");
                F004LifeCycleAssessmentTests.Errors(0, r);
                // This is a balance per compound rather than in total: for each regeneration mode,
                // product plus waste must return every compound's feed flow.
                foreach (var c in new[] { "Nitrogen", "Oxygen" })
                    Assert.Equal(S(r, "Air").Phases[0].Compounds[c].MolarFlow.Value,
                                 S(r, "Product").Phases[0].Compounds[c].MolarFlow.Value + S(r, "Waste").Phases[0].Compounds[c].MolarFlow.Value, 9);
            }
        }

        [Fact]
        public void EditorAnnotationsTabShowsAndKeepsTheUnitsNote()
        {
            // The note is set before the editor opens, so the shared helper can check the tab
            // against an existing annotation.
            var za = Za(Run("<Set object='ZA' path='Annotation' value='old note'/><Editor object='ZA' keepOpen='true'/>"));
            F012CopperBedMercuryAdsorberTests.AssertAnnotationsTab(za, za._editorForm);
        }

        [Fact]
        public void PressureSwingNeedsALowerDesorptionPressure()
        {
            // A 400000 Pa desorption pressure is above the 300000 Pa feed, so a pressure swing is
            // refused with this message.
            var r = Run("<Property object='ZA' name='Desorption Pressure' value='400000'/><Calculate/>");
            Assert.StartsWith("Desorption pressure (400000 Pa) must be lower", Za(r).ErrorMessage);
            // Under a temperature swing the same 400000 Pa is accepted, and the waste leaves at
            // 423.15 K.
            r = Run("<Property object='ZA' name='Desorption Pressure' value='400000'/><Property object='ZA' name='Regeneration Mode' value='TemperatureSwing'/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.Equal(423.15, S(r, "Waste").GetTemperature(), 6);
        }

        [Fact]
        public void PropertiesConvertToTheUnitSystem()
        {
            var za = Za(Run("<Calculate/>"));
            var en = new English();
            Assert.Equal("psi", za.GetPropertyUnit("Desorption Pressure", en));
            // 10 psi is 68947.57 Pa, and reading the value back in English units gives 10 again.
            Assert.True(za.SetPropertyValue("Desorption Pressure", "10", en));
            Assert.Equal(68947.57, za.Config.DesorptionPressure, 1);
            Assert.Equal(10.0, (double)za.GetPropertyValue("Desorption Pressure", en), 6);
            // The heat of adsorption is held in W. The SI system shows it in kW, and the English
            // system in BTU/h at 3.412142 per watt, compared to whole units.
            Assert.Equal(za.Results.HeatOfAdsorption / 1000, (double)za.GetPropertyValue("Heat of Adsorption", new SI()), 9);
            Assert.Equal(za.Results.HeatOfAdsorption * 3.412142, (double)za.GetPropertyValue("Heat of Adsorption", en), 0);
            Assert.True(za.SetPropertyValue("Isotherm Model", "DualSiteLangmuir", en));
            // The isotherm model is set and read back as its name string, not as a number.
            Assert.Equal("DualSiteLangmuir", za.GetPropertyValue("Isotherm Model", en));
            // The heat of adsorption is a result, so setting it fails.
            Assert.False(za.SetPropertyValue("Heat of Adsorption", "1", en));
        }

        [Fact]
        public void SaveRefusesLoadRestoresAndJsonClones()
        {
            // No Calculate follows these steps, so only the configuration matters here.
            var za = Za(Run("<Property object='ZA' name='Operation Mode' value='PSACycle'/><Property object='ZA' name='Regeneration Mode' value='Combined'/>"));
            Assert.Contains("higher level WELNOLIO Patreon subscription", Assert.Throws<Exception>(() => za.SaveData()).Message);
            Assert.Throws<Exception>(() => za.CloneXML());

            var file = Path.Combine(Path.GetTempPath(), "f016-config.xml");
            new XElement("Data", WELNOLIO.XMLSerializer.XMLSerializer.Serialize(za)).Save(file);
            // The fresh host declares no compounds or streams. Load alone must restore the whole
            // configuration, including component names and parameters set in Run.
            var fresh = Program.Run("<Host><Plugin>" + typeof(ZeoliteAdsorberUnitOperation).Assembly.Location + "</Plugin>" +
                                    "<UnitOperation name='ZA' type='ZeoliteAdsorberUnitOperation'/><Load object='ZA' file='" + file + "'/></Host>",
                                    Path.GetTempPath(), new StringWriter());
            F004LifeCycleAssessmentTests.Errors(0, fresh);
            var cfg = Za(fresh).Config;
            Assert.Equal(OperationMode.PSACycle, cfg.OperationMode);
            Assert.Equal(RegenerationMode.Combined, cfg.RegenerationMode);
            Assert.Equal(120, cfg.CycleTime);
            Assert.Equal(new[] { "Nitrogen", "Oxygen" }, cfg.ComponentData.Select(c => c.ComponentName));
            Assert.Equal(4.93e-10, cfg.ComponentData[0].b0_1);

            var clone = (ZeoliteAdsorberUnitOperation)za.CloneJSON();
            Assert.Equal(12600, clone.Config.ComponentData[1].dH1);
            // The clone holds its own Config object, not a shared reference, yet keeps oxygen's
            // dH1 of 12600.
            Assert.NotSame(za.Config, clone.Config);
        }

        [Fact]
        public void IconDrawsAndGivesImages() => F012CopperBedMercuryAdsorberTests.AssertIconDraws(Za(Run("")));

        [Fact]
        public void EditorReadsNumbersInTheCultureItShowsThemIn()
        {
            var culture = CultureInfo.CurrentCulture;
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                var za = Za(Run("<Editor object='ZA' keepOpen='true'/><EditorInput control='gridInput' row='Void Fraction' value='0,4'/>" +
                                "<EditorInput control='gridIsotherm' row='Nitrogen' value='3,5'/><CloseEditors/>"));
                // The German culture reads "0,4" as 0.4. The finally block restores the culture.
                Assert.Equal(0.4, za.Config.Bed.VoidFraction, 9);
                // An edit reads back every cell of its row.
                Assert.Equal(new[] { 3.5, 4.93e-10, 17200 }, new[] { za.Config.ComponentData[0].qSat1, za.Config.ComponentData[0].b0_1, za.Config.ComponentData[0].dH1 });
            }
            finally { CultureInfo.CurrentCulture = culture; }
        }

        [Fact]
        public void EditorOpensAndAPresetChangesTheNextCalculation()
        {
            var png = Path.Combine(Path.GetTempPath(), "f016-editor.png");
            // The steps open the Parameters tab, set the dual-site model and then choose the 5A
            // preset. The following Calculate uses whatever the preset wrote into the component
            // data.
            var r = Run("<Editor object='ZA' png='" + png + "' keepOpen='true'/><EditorInput control='tabControl1' value='Parameters'/>" +
                        "<EditorInput control='gridInput' row='Isotherm Model' value='DualSiteLangmuir'/><EditorInput control='gridInput' row='Zeolite Preset' value='Zeolite5A'/>" +
                        "<Calculate/><CloseEditors/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.True(new FileInfo(png).Length > 1000);
            var za = Za(r);
            Assert.Equal(ZeolitePreset.Zeolite5A, za.Config.Preset);
            Assert.Equal(IsothermModel.DualSiteLangmuir, za.Config.IsothermModel);
            // The 5A dual-site nitrogen values, and the loading they give.
            Assert.Equal(6.5e-10, za.Config.ComponentData[0].b0_1);
            Assert.Equal(1.2, za.Config.ComponentData[0].qSat2);
            // The partial pressures are the feed's 0.79 and 0.21 of 300000 Pa, that is 237000 and
            // 63000 Pa, at the 298.15 K feed temperature.
            Assert.Equal(IsothermModels.ComputeLoadings(IsothermModel.DualSiteLangmuir, za.Config.ComponentData, new[] { 237000.0, 63000.0 }, 298.15)[0],
                         za.Results.ComponentResults[0].LoadingAdsorption, 6);
        }
    }
}
