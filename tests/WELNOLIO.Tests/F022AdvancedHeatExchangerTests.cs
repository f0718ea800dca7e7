/*
 * Checks the advanced shell-and-tube heat exchanger through Host flowsheets in which hot water on
 * the shell and a cold water-methanol mix on the tubes pass through it. Run builds that XML with
 * optional steps, a package type and a replacement hot-inlet connection. It loads both the
 * exchanger's assembly and this test assembly as plugins, so ThrowingPHPackage can be named as the
 * package. ThrowingPHPackage fails only pressure-enthalpy flashes, which pushes the exchanger onto
 * its sensible-heat fallback. Tests cover the calculation modes, the F correction, a missing
 * inlet, flow direction, pressure drops by side, unit conversion, persistence, drawing, the editor
 * and a plain stream flash.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SkiaSharp;
using WELNOLIO.Host;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.AdvancedHeatExchanger;
using Xunit;

namespace WELNOLIO.Tests
{
    /// <summary>A package whose PH flash fails, so the rating takes its sensible-heat fallback.</summary>
    public class ThrowingPHPackage : WELNOLIO.Thermodynamics.PropertyPackages.RaoultPropertyPackage
    {
        /// <summary>
        /// Only pressure-enthalpy flashes are refused; every other flash type goes to the Raoult
        /// base class unchanged.
        /// </summary>
        public override WELNOLIO.Interfaces.IFlashCalculationResult CalculateEquilibrium2(FlashCalculationType t, double a, double b, double c)
        {
            if (t == FlashCalculationType.PressureEnthalpy) throw new Exception("PH flash refused");
            return base.CalculateEquilibrium2(t, a, b, c);
        }
    }

    public class F022AdvancedHeatExchangerTests
    {
        /// <summary>Hot water (shell) against cold water-methanol (tube), as in examples/022-….xml, plus steps.</summary>
        static HostRun Run(string steps, string package = "RaoultPropertyPackage", string connect = null)
        {
            // The package type attribute can name ThrowingPHPackage because this test assembly is
            // loaded too. A null connect keeps the default HotIn connection, and an empty string
            // leaves the hot inlet unconnected.
            var xml = "<Host><Plugin>" + typeof(AdvancedHeatExchanger).Assembly.Location + "</Plugin>" +
                      "<Plugin>" + typeof(ThrowingPHPackage).Assembly.Location + "</Plugin>" +
                      "<Compounds>Water, Methanol</Compounds><PropertyPackage name='Ideal' type='" + package + "'/>" +
                      "<MaterialStream name='HotIn' T='363.15' P='400000' massflow='5' composition='Water:1, Methanol:0'/>" +
                      "<MaterialStream name='ColdIn' T='293.15' P='300000' massflow='8' composition='Water:0.9, Methanol:0.1'/>" +
                      "<MaterialStream name='HotOut'/><MaterialStream name='ColdOut'/>" +
                      "<UnitOperation name='AHX' type='AdvancedHeatExchanger'><Property name='Number of Tubes per Shell' value='120'/></UnitOperation>" +
                      (connect ?? "<Connect from='HotIn' to='AHX' toPort='0'/>") + "<Connect from='ColdIn' to='AHX' toPort='1'/>" +
                      "<Connect from='AHX' to='HotOut' fromPort='0'/><Connect from='AHX' to='ColdOut' fromPort='1'/>" + steps + "</Host>";
            return Program.Run(xml, Path.GetTempPath(), new StringWriter());
        }

        static AdvancedHeatExchanger Hx(HostRun r) => (AdvancedHeatExchanger)r.Flowsheet.SimulationObjects["AHX"];
        static MaterialStream S(HostRun r, string n) => (MaterialStream)r.Flowsheet.SimulationObjects[n];

        [Fact]
        public void CalculatesEachModeFromTheInletsAndGeometry()
        {
            // Runs with the default mode and 120 tubes per shell.
            var r = Run("<Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            var hx = Hx(r);
            // Both outlets carry the duty; hot and cold enthalpy changes match it.
            Assert.Equal(hx.Q / 1000, 5 * (S(r, "HotIn").GetMassEnthalpy() - S(r, "HotOut").GetMassEnthalpy()), 1);
            // The duty in kW matches both 5 kg/s on the hot side and 8 kg/s on the cold side, to 1
            // decimal.
            Assert.Equal(hx.Q / 1000, 8 * (S(r, "ColdOut").GetMassEnthalpy() - S(r, "ColdIn").GetMassEnthalpy()), 1);
            Assert.Equal(hx.HotSideOutletTemperature, S(r, "HotOut").GetTemperature(), 2);
            // By default the hot fluid is on the shell, so its outlet pressure is the 400000 Pa
            // inlet less the shell-side drop.
            Assert.Equal(400000 - hx.ShellSidePressureDrop, S(r, "HotOut").GetPressure(), 3);
            Assert.True(hx.LMTD > 0 && hx.OverallCoefficientCalc > 0 && hx.Area > 0 && hx.TubeSidePressureDrop > 0);
            // The hot temperature profile has 21 points.
            Assert.Equal(21, hx.TemperatureProfileHot.Length);

            // Design mode meets the 320 K hot-outlet spec by resizing, so the tube count moves
            // away from 120.
            r = Run("<Property object='AHX' name='Calculation Mode' value='Design'/><Property object='AHX' name='Hot Side Outlet Temperature Spec' value='320'/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.Equal(320, Hx(r).HotSideOutletTemperature, 0);
            Assert.NotEqual(120, Hx(r).STProperties.Tube_NumberPerShell);

            r = Run("<Property object='AHX' name='Calculation Mode' value='Simulation'/><Property object='AHX' name='Overall Coefficient' value='400'/><Calculate/>");
            hx = Hx(r);
            F004LifeCycleAssessmentTests.Errors(0, r);
            // With U fixed at 400, Q = U × A × LMTD × F, to 3 decimals.
            Assert.Equal(400 * hx.Area * hx.LMTD * hx.LMTD_F, hx.Q, 3);
            Assert.Equal(hx.HotSideOutletTemperature, S(r, "HotOut").GetTemperature(), 1);

            r = Run("<Property object='AHX' name='Calculation Mode' value='FoulingFactor'/><Property object='AHX' name='Hot Side Outlet Temperature Spec' value='330'/>" +
                    "<Property object='AHX' name='Cold Side Outlet Temperature Spec' value='312'/><Calculate/>");
            hx = Hx(r);
            F004LifeCycleAssessmentTests.Errors(0, r);
            // Given both outlet specs, FoulingFactor mode derives an overall fouling factor, while
            // the shell fouling input stays at 0.0002.
            Assert.True(hx.OverallFoulingFactor > 0);
            Assert.Equal(0.0002, hx.STProperties.Shell_Fouling);
            Assert.Equal(hx.Q / 1000, 5 * (S(r, "HotIn").GetMassEnthalpy() - S(r, "HotOut").GetMassEnthalpy()), 1);
        }

        [Fact]
        public void EqualTemperatureChangesGiveTheLimitingCorrectionFactor()
        {
            // Hot 400 -> 360 K, cold 300 -> 340 K: R = 1, P = 0.4; F 0.921 for one shell pass, 0.981 for two.
            Assert.Equal(0.921, TwoPhaseCorrelations.ComputeFCorrection(400, 360, 300, 340, 1), 3);
            Assert.Equal(0.981, TwoPhaseCorrelations.ComputeFCorrection(400, 360, 300, 340, 2), 3);
        }

        [Fact]
        public void MissingInletGivesTheCodesOwnError()
        {
            // An empty connect string drops the HotIn connection, so port 0 gets no feed.
            var r = Run("<Calculate/>", connect: "");
            F004LifeCycleAssessmentTests.Errors(1, r);
            Assert.Equal("Hot-side inlet stream not connected.", Hx(r).ErrorMessage);
            // The hot outlet is left uncalculated.
            Assert.False(S(r, "HotOut").Calculated);
        }

        [Fact]
        public void CounterCurrentOutperformsCoCurrentAndTheFallbackAgrees()
        {
            var counter = Hx(Run("<Calculate/>"));
            var co = Hx(Run("<Property object='AHX' name='Flow Direction' value='CoCurrent'/><Calculate/>"));
            // Countercurrent flow must give more than 5 % more duty than cocurrent with the same
            // geometry.
            Assert.True(counter.Q > 1.05 * co.Q);
            // The local coefficients hardly depend on the flow direction.
            Assert.InRange(counter.OverallCoefficientCalc, 0.98 * co.OverallCoefficientCalc, 1.02 * co.OverallCoefficientCalc);
            // Without PH flashes the march steps temperatures by sensible heat and lands near the same duty.
            var fallback = Hx(Run("<Calculate/>", "ThrowingPHPackage"));
            Assert.InRange(fallback.Q, 0.98 * counter.Q, 1.02 * counter.Q);
        }

        [Fact]
        public void PressureDropsFollowTheSideEachStreamFlowsOn()
        {
            // In both modes the cold fluid moves to the shell, so each outlet loses the drop of
            // the side it now flows on.
            foreach (var mode in new[] { "Rating", "Simulation" })
            {
                var r = Run("<Property object='AHX' name='Shell-Side Fluid' value='Cold'/><Property object='AHX' name='Overall Coefficient' value='400'/>" +
                            "<Property object='AHX' name='Calculation Mode' value='" + mode + "'/><Calculate/>");
                var hx = Hx(r);
                // The hot fluid is now on the tubes, so its outlet loses the tube-side drop from
                // 400000 Pa.
                Assert.Equal(400000 - hx.TubeSidePressureDrop, S(r, "HotOut").GetPressure(), 3);
                Assert.Equal(300000 - hx.ShellSidePressureDrop, S(r, "ColdOut").GetPressure(), 3);
            }
            // Darcy friction (0.316 Re^-0.25) plus return and nozzle losses.
            var h = Hx(Run("<Calculate/>"));
            // In the default run the tube-side drop lies between 4800 and 5400 Pa.
            Assert.InRange(h.TubeSidePressureDrop, 4800, 5400);
        }

        [Fact]
        public void PropertiesConvertToTheUnitSystem()
        {
            var hx = Hx(Run("<Calculate/>"));
            var en = new English();
            Assert.Equal(38 + 13, hx.GetProperties(PropertyType.ALL).Length);
            Assert.Equal("ft", hx.GetPropertyUnit("Tube Length", en));
            Assert.True(hx.SetPropertyValue("Tube Length", "16", en));
            // 16 ft × 0.3048 gives the 4.8768 m stored, and it reads back as 16 ft.
            Assert.Equal(4.8768, hx.STProperties.Tube_Length, 6);
            Assert.Equal(16.0, (double)hx.GetPropertyValue("Tube Length", en), 6);
            // In English units the duty reads in BTU/h: kW divided by 1.05505585262 kJ per BTU,
            // times 3600 s per hour.
            Assert.Equal(hx.Q / 1000 / 1.05505585262 * 3600, (double)hx.GetPropertyValue("Heat Duty", en), 0);
            Assert.Equal(hx.Q / 1000, (double)hx.GetPropertyValue("Heat Duty", new SI()), 6);
            Assert.True(hx.SetPropertyValue("Shell Inside Diameter", "600", new Metric()));
            // The Metric value is stored unchanged as 600.
            Assert.Equal(600, hx.STProperties.Shell_Di, 6);
            // Setting the flow direction by name returns true, and the same name reads back.
            Assert.Equal("CoCurrent", (hx.SetPropertyValue("Flow Direction", "CoCurrent") ? hx.GetPropertyValue("Flow Direction") : null));
        }

        [Fact]
        public void TubeConductivityIsSetAndReadInTheUnitSystem()
        {
            // There is no Calculate step; only the property round trip is checked.
            var hx = Hx(Run(""));
            // 26 BTU/[ft.h.R] is 45.0 W/[m.K].
            Assert.True(hx.SetPropertyValue("Tube Thermal Conductivity", "26", new English()));
            // 26 × 1.730734666 gives the value of about 45.0 stored in SI.
            Assert.Equal(26 * 1.730734666, hx.STProperties.Tube_ThermalConductivity, 6);
            Assert.Equal(26, (double)hx.GetPropertyValue("Tube Thermal Conductivity", new English()), 6);
        }

        [Fact]
        public void PressureDropsTakeTheDeltaPUnit()
        {
            var hx = Hx(Run("<Calculate/>"));
            // Pressures in bar, pressure differences in kPa: a drop is a difference, as the editor shows it.
            var units = new Metric { deltaP = "kPa" };
            Assert.Equal("kPa", hx.GetPropertyUnit("Tube-Side Pressure Drop", units));
            // Pa divided by 1000 gives the kPa value.
            Assert.Equal(hx.TubeSidePressureDrop / 1000, (double)hx.GetPropertyValue("Tube-Side Pressure Drop", units), 9);
        }

        [Fact]
        public void SaveRefusesLoadRestoresAndJsonClones()
        {
            var hx = Hx(Run("<Property object='AHX' name='Calculation Mode' value='Simulation'/><Property object='AHX' name='Overall Coefficient' value='450'/>" +
                            "<Property object='AHX' name='Tube Layout' value='Square90'/><Calculate/>"));
            var ex = Assert.Throws<Exception>(() => hx.SaveData());
            Assert.Contains("higher level WELNOLIO Patreon subscription", ex.Message);
            Assert.Throws<Exception>(() => hx.CloneXML());

            // Serialize succeeds where SaveData refuses, and LoadData on a new exchanger accepts
            // its output.
            var data = WELNOLIO.XMLSerializer.XMLSerializer.Serialize(hx, false);
            var copy = new AdvancedHeatExchanger();
            Assert.True(copy.LoadData(data));
            Assert.Equal(AdvHXCalcMode.Simulation, copy.CalculationMode);
            Assert.Equal(450, copy.OverallCoefficient);
            // The hot-outlet spec was never set in this run, so it stays null after loading.
            Assert.Null(copy.HotSideOutletTemperatureSpec);
            Assert.Equal(TubeLayoutEnum.Square90, copy.STProperties.Tube_Layout);
            // The 120 tubes set by Run survive the round trip, as do the duty and the vibration
            // warnings.
            Assert.Equal(120, copy.STProperties.Tube_NumberPerShell);
            Assert.Equal(hx.Q, copy.Q);
            Assert.Equal(hx.VibrationWarnings, copy.VibrationWarnings);

            var clone = (AdvancedHeatExchanger)hx.CloneJSON();
            Assert.Equal(TubeLayoutEnum.Square90, clone.STProperties.Tube_Layout);
            // The clone's STProperties is a separate object from the original's, and the
            // temperature profile is not copied.
            Assert.NotSame(hx.STProperties, clone.STProperties);
            Assert.Null(clone.TemperatureProfileHot);
        }

        [Fact]
        public void IconDrawsAndGivesImages()
        {
            var hx = Hx(Run(""));
            var go = hx.GraphicObject;
            using (var surface = SKSurface.Create(new SKImageInfo(go.Width, go.Height)))
            {
                surface.Canvas.Clear(SKColors.White);
                // Draws in mode 1, then mode 0, over one canvas.
                go.DrawMode = 1;
                hx.Draw(surface.Canvas);
                go.DrawMode = 0;
                hx.Draw(surface.Canvas);
                // Any pixel darker than the white background shows that drawing took place.
                using (var bmp = SKBitmap.FromImage(surface.Snapshot()))
                    Assert.Contains(bmp.Pixels, p => p.Red < 128);
            }
            // The icon bitmap is 100 px wide.
            Assert.Equal(100, ((System.Drawing.Bitmap)hx.GetIconBitmap()).Width);
            Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, hx.GetIconBitmapBytes().Take(4));
        }

        [Fact]
        public void EditorOpensShowsResultsAndAnEditChangesTheNextCalculation()
        {
            var png = Path.Combine(Path.GetTempPath(), "f022-editor.png");
            // The editor sets Tube Length to 6 in its grid and closes; the last Editor step then
            // opens the editor of the Ideal package.
            var r = Run("<Calculate/><Editor object='AHX' png='" + png + "' keepOpen='true'/>" +
                        "<EditorInput control='gridInput' row='Tube Length' value='6'/><CloseEditors/><Editor package='Ideal'/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.True(new FileInfo(png).Length > 1000);
            Assert.Equal(6, Hx(r).STProperties.Tube_Length);
            // Area = 6 m × π × 0.0254 m × 120 tubes, about 57.5 m², the tube surface at the new
            // length.
            Assert.Equal(6 * Math.PI * 0.0254 * 120, Hx(r).Area, 6);
            // The exchanger is calculated again with the new length.
            Assert.True(Hx(r).Calculated);
        }

        [Fact]
        public void StreamFlashesPTAndPHIntoTwoPhases()
        {
            // A 50/50 water-methanol stream at 357 K and 101325 Pa is flashed PT on its own.
            var r = Program.Run("<Host><Compounds>Water, Methanol</Compounds><PropertyPackage name='Ideal'/>" +
                "<MaterialStream name='S' T='357' P='101325' molarflow='100' composition='Water:0.5, Methanol:0.5'/><Calculate object='S'/></Host>",
                Path.GetTempPath(), new StringWriter());
            var s = S(r, "S");
            double vf = s.GetPhaseMolarFraction("Vapor"), h = s.GetMassEnthalpy();
            Assert.InRange(vf, 0.3, 0.7);
            // Methanol is richer in the vapor than in the overall liquid.
            Assert.True(s.GetPhase("Vapor").Compounds["Methanol"].MoleFraction > s.GetPhase("OverallLiquid").Compounds["Methanol"].MoleFraction);
            // The Phases[2] and Phases[1] flows add up to the 100 fed.
            Assert.Equal(100, s.Phases[2].Properties.molarflow.Value + s.Phases[1].Properties.molarflow.Value, 9);
            s.SetTemperature(300);
            // Under a PH spec the stream keeps its enthalpy and ignores the new temperature, so
            // recalculating brings back 357 K and the same vapor fraction.
            s.SetFlashSpec("PH");
            s.Calculate();
            Assert.Equal(357, s.GetTemperature(), 4);
            Assert.Equal(vf, s.GetPhaseMolarFraction("Vapor"), 4);
        }
    }
}
