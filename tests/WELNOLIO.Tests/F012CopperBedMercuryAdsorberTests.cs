/*
 * Exercises a copper-bed mercury adsorber unit operation. Each test builds one fixed XML flowsheet
 * (a mercury-bearing gas feed, the adsorber and a treated outlet), appends its own steps and hands
 * the text to the host's Program.Run. It then reads the bed's Config and Results and the outlet
 * streams out of the returned flowsheet by object name. One test calls the adsorption model
 * directly with a configuration and a results object, with no host involved. The icon and
 * annotations checks are internal static so other test classes in the assembly can reuse them.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SkiaSharp;
using WELNOLIO.Host;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.CopperBedMercuryAdsorber;
using WELNOLIO.UnitOperations.UnitOperations;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F012CopperBedMercuryAdsorberTests
    {
        /// <summary>Natural gas with 5 ppb mercury through a CuS-on-alumina bed, as in examples/012-….xml, plus steps.</summary>
        static HostRun Run(string steps)
        {
            // The Plugin element carries the path of the assembly holding the adsorber type, so
            // the host can load that unit operation; the steps go just before the closing tag, so
            // they act on the finished flowsheet.
            var xml = "<Host><Plugin>" + typeof(CopperBedMercuryAdsorberUnitOperation).Assembly.Location + "</Plugin>" +
                      "<Compounds>Methane, Ethane, Nitrogen, Mercury</Compounds><PropertyPackage name='Ideal'/>" +
                      "<MaterialStream name='Feed' T='303.15' P='5000000' molarflow='500' composition='Methane:0.9, Ethane:0.07, Nitrogen:0.03, Mercury:5e-9'/>" +
                      "<MaterialStream name='Treated'/>" +
                      "<UnitOperation name='HGA' type='CopperBedMercuryAdsorberUnitOperation'><Property name='Sorbent Preset' value='CuSOnAlumina'/>" +
                      "<Property name='Sorbent Mass' value='20000'/><Property name='Vessel Diameter' value='2'/></UnitOperation>" +
                      "<Connect from='Feed' to='HGA'/><Connect from='HGA' to='Treated'/>" + steps + "</Host>";
            // Host output is written to a throwaway StringWriter; the test only inspects the
            // returned run.
            return Program.Run(xml, Path.GetTempPath(), new StringWriter());
        }

        static CopperBedMercuryAdsorberUnitOperation Bed(HostRun r) => (CopperBedMercuryAdsorberUnitOperation)r.Flowsheet.SimulationObjects["HGA"];
        static MaterialStream S(HostRun r, string n) => (MaterialStream)r.Flowsheet.SimulationObjects[n];

        [Fact]
        public void CalculatesRemovalLifetimeAndOutletInEachMode()
        {
            // Sets the capacity-based input and calculates; the first run has no Operation Mode
            // property, so it uses the unit's default mode.
            var r = Run("<Property object='HGA' name='Max Hg Capacity' value='50'/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            // Worked inlet value: 44.615 × 200.59 ≈ 8949.3 g/Nm3 of pure mercury, and times 5e-9
            // that gives 4.475e-5 g/Nm3, which is the 44.75 asserted in µg/Nm3.
            var res = Bed(r).Results;
            // 5e-9 mol/mol at 44.615 mol/Nm3 and 200.59 g/mol.
            Assert.Equal(44.75, res.InletHgConcentrationNm3, 2);
            // Capacity-based: the outlet is the breakthrough spec, the lifetime the bed's capacity over the Hg fed.
            Assert.Equal(1.0, res.OutletHgConcentrationNm3, 9);
            Assert.Equal(50, res.EquilibriumCapacity, 9);
            // Mercury fed per unit time is the inlet concentration times the actual volumetric
            // flow.
            double hgFed = res.InletHgConcentration * res.ActualVolumetricFlow;
            // Lifetime is the capacity of 50 times the 20000 sorbent mass, each scaled by 1e3,
            // divided by the feed rate, checked to whole seconds.
            Assert.Equal(50e3 * 20000e3 / hgFed, res.BedLifetimeSeconds, 0);
            // Reads a compound's molar flow in the first phase of the named stream.
            Func<string, string, double> flow = (s, c) => S(r, s).Phases[0].Compounds[c].MolarFlow.Value;
            // The mercury balance must close to 15 decimals: treated equals fed minus removed.
            Assert.Equal(flow("Feed", "Mercury") - res.HgRemovedMolarFlow, flow("Treated", "Mercury"), 15);
            Assert.Equal(flow("Feed", "Methane"), flow("Treated", "Methane"), 9);
            // The treated stream's pressure is the 5e6 feed pressure less the computed pressure
            // drop.
            Assert.Equal(5e6 - res.PressureDrop, S(r, "Treated").GetPressure(), 3);

            // A bed age of 2,000,000 puts the Wheeler-Jonas bed far beyond breakthrough.
            r = Run("<Property object='HGA' name='Operation Mode' value='WheelerJonas'/><Property object='HGA' name='Bed Age' value='2000000'/><Calculate/>");
            res = Bed(r).Results;
            // Langmuir near saturation at p_Hg = 0.025 Pa; a bed far past its breakthrough passes the inlet through.
            Assert.InRange(res.EquilibriumCapacity, 0.99 * 100.3, 100.3);
            // Wheeler-Jonas lifetime is the stoichiometric breakthrough time less a positive
            // mass-transfer correction.
            Assert.True(res.MassTransferCorrection > 0);
            Assert.Equal(res.StoichiometricBreakthroughTime - res.MassTransferCorrection, res.BedLifetimeSeconds, 3);
            Assert.Equal(1.0, res.BedSaturationFraction);
            Assert.Equal(res.InletHgConcentrationNm3, res.OutletHgConcentrationNm3, 6);

            // Switches only the isotherm, with no bed age, so the bed is fresh.
            r = Run("<Property object='HGA' name='Operation Mode' value='WheelerJonas'/><Property object='HGA' name='Isotherm Model' value='Freundlich'/><Calculate/>");
            // K_F p^(1/n) = 8 * 0.025^(1/3) mol/kg.
            Assert.Equal(8 * Math.Pow(0.025, 1.0 / 3) * 200.59, Bed(r).Results.EquilibriumCapacity, 1);
            // A fresh Wheeler-Jonas bed lets no mercury through.
            Assert.Equal(0, Bed(r).Results.OutletHgConcentration, 9);
        }

        [Fact]
        public void AtItsLifetimeTheBedLetsThroughTheBreakthroughSpec()
        {
            // Drives the model with no host; the positional arguments after the configuration are
            // passed through unchanged to both calls.
            var cfg = new CopperBedConfiguration { OperationMode = CopperBedOperationMode.WheelerJonas };
            var res = new CopperBedResults();
            MercuryAdsorptionModel.Calculate(cfg, 400, 5e6, 303.15, 1984, 0.25, res);
            // Sets the bed age in hours to the lifetime just computed in seconds. The same results
            // object is reused, so the second call overwrites it at exactly that age.
            cfg.BedAgeHours = res.BedLifetimeSeconds / 3600;
            MercuryAdsorptionModel.Calculate(cfg, 400, 5e6, 303.15, 1984, 0.25, res);
            Assert.Equal(cfg.BreakthroughConcentrationNm3, res.OutletHgConcentrationNm3, 6);
        }

        [Fact]
        public void MissingFeedGivesTheCodesOwnError()
        {
            // The flowsheet has no compounds, streams or connections, so calculating must fail on
            // the missing feed.
            var r = Program.Run("<Host><Plugin>" + typeof(CopperBedMercuryAdsorberUnitOperation).Assembly.Location + "</Plugin>" +
                                "<UnitOperation name='HGA' type='CopperBedMercuryAdsorberUnitOperation'/><Calculate/></Host>", Path.GetTempPath(), new StringWriter());
            // The failure is reported through the unit's ErrorMessage rather than thrown out of
            // the run.
            Assert.Equal("Feed inlet stream not connected.", Bed(r).ErrorMessage);
        }

        [Fact]
        public void PropertiesConvertToTheUnitSystem()
        {
            var bed = Bed(Run("<Calculate/>"));
            var en = new English();
            Assert.Equal("lb", bed.GetPropertyUnit("Sorbent Mass", en));
            // Worked conversion: 1000 lb × 0.45359237 = 453.59237 kg.
            Assert.True(bed.SetPropertyValue("Sorbent Mass", "1000", en));
            Assert.Equal(453.59237, bed.Config.Bed.SorbentMass, 4);
            // 100 °F is (100 − 32) × 5/9 + 273.15 ≈ 310.928 K.
            Assert.True(bed.SetPropertyValue("Operating Temperature", "100", en));
            Assert.Equal(310.928, bed.Config.OperatingTemperature, 3);
            // A pressure drop read in English units is the pascal value divided by 6894.757, i.e.
            // psi.
            Assert.Equal(bed.Results.PressureDrop / 6894.757, (double)bed.GetPropertyValue("Pressure Drop", en), 6);
            Assert.True(bed.SetPropertyValue("Operation Mode", "WheelerJonas", en));
            Assert.Equal("WheelerJonas", bed.GetPropertyValue("Operation Mode", en));
            // Bed Lifetime is a computed result, so setting it is refused and returns false.
            Assert.False(bed.SetPropertyValue("Bed Lifetime", "3", en));
        }

        [Fact]
        public void SaveRefusesLoadRestoresAndJsonClones()
        {
            // No Calculate step is included, so only the configuration matters here.
            var bed = Bed(Run("<Property object='HGA' name='Operation Mode' value='WheelerJonas'/><Property object='HGA' name='Isotherm Model' value='Freundlich'/>"));
            // Saving needs a higher subscription level, and both SaveData and CloneXML throw.
            Assert.Contains("higher level WELNOLIO Patreon subscription", Assert.Throws<Exception>(() => bed.SaveData()).Message);
            Assert.Throws<Exception>(() => bed.CloneXML());

            var file = Path.Combine(Path.GetTempPath(), "f012-config.xml");
            // Serializing the unit directly still works; the output is wrapped in a Data element
            // and written to a temporary file for the host's Load step.
            new XElement("Data", WELNOLIO.XMLSerializer.XMLSerializer.Serialize(bed)).Save(file);
            // A fresh flowsheet with default settings loads the file, so each asserted value comes
            // from the file.
            var r = Run("<Load object='HGA' file='" + file + "'/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            var copy = Bed(r).Config;
            Assert.Equal(CopperBedOperationMode.WheelerJonas, copy.OperationMode);
            Assert.Equal(HgIsothermModel.Freundlich, copy.IsothermModel);
            Assert.Equal(SorbentPreset.CuSOnAlumina, copy.SorbentPreset);
            Assert.Equal(20000, copy.Bed.SorbentMass);

            var clone = (CopperBedMercuryAdsorberUnitOperation)bed.CloneJSON();
            Assert.Equal(2.0, clone.Config.Bed.VesselDiameter);
            // The JSON clone must own a separate configuration object, not share the original's.
            Assert.NotSame(bed.Config, clone.Config);
        }

        [Fact]
        public void IconDrawsAndGivesImages() => AssertIconDraws(Bed(Run("")));

        /// <summary>Modes 0 and 1 draw the vector icon, mode 2 the (blank placeholder) bitmap; also 016's.</summary>
        internal static void AssertIconDraws(UnitOpBaseClass unit)
        {
            var go = unit.GraphicObject;
            // The drawing surface is sized to the unit's graphic object.
            using (var surface = SKSurface.Create(new SKImageInfo(go.Width, go.Height)))
            {
                foreach (var mode in new[] { 0, 1, 2 })
                {
                    // Clearing to white before each mode means each mode is judged on its own
                    // pixels.
                    surface.Canvas.Clear(SKColors.White);
                    go.DrawMode = mode;
                    ((IExternalUnitOperation)unit).Draw(surface.Canvas);
                    using (var bmp = SKBitmap.FromImage(surface.Snapshot()))
                        Assert.Equal(mode != 2, bmp.Pixels.Any(p => p.Red < 200));
                }
            }
            Assert.Equal(64, ((System.Drawing.Bitmap)unit.GetIconBitmap()).Width);
            // The first four bytes are the PNG file signature.
            Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, unit.GetIconBitmapBytes().Take(4));
        }

        [Fact]
        public void EditorAnnotationsTabShowsAndKeepsTheUnitsNote()
        {
            // The annotation is set before the editor opens, and keepOpen leaves the form
            // available through _editorForm.
            var bed = Bed(Run("<Set object='HGA' path='Annotation' value='old note'/><Editor object='HGA' keepOpen='true'/>"));
            AssertAnnotationsTab(bed, bed._editorForm);
        }

        /// <summary>The open editor's Annotations box shows the unit's note ("old note"), and a note typed there stays with the unit after it closes; also 016's.</summary>
        internal static void AssertAnnotationsTab(UnitOpBaseClass unit, System.Windows.Forms.Form editor)
        {
            // Reaches the editor's private rtbAnnotations control by reflection; if that field is
            // renamed, the lookup returns null and the test fails.
            var box = (System.Windows.Forms.Control)editor.GetType().GetField("rtbAnnotations", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(editor);
            Assert.Equal("old note", box.Text);
            box.Text = "bed changed";
            // Closing the form is what writes the edited text back to the unit.
            editor.Close();
            Assert.Equal("bed changed", unit.Annotation);
        }

        [Fact]
        public void EditorReadsADecimalCommaAndKeepsTheFeedWhenRefusingAStreamInUse()
        {
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // Under de-DE the comma is the decimal separator, so the editor must parse "0,45" as
            // 0.45; the finally block restores the thread's culture for later tests.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                // Gas2 is already the feed of a second adsorber HGB. Choosing it in HGA's first
                // feed row must be refused, leaving Feed attached.
                var r = Run("<MaterialStream name='Gas2'/><UnitOperation name='HGB' type='CopperBedMercuryAdsorberUnitOperation'/><Connect from='Gas2' to='HGB'/>" +
                            "<Editor object='HGA' keepOpen='true'/><EditorInput control='gridInput' row='Void Fraction' value='0,45'/>" +
                            "<EditorInput control='gridFeeds' row='0' column='2' value='Gas2'/><CloseEditors/>");
                Assert.Equal(0.45, Bed(r).Config.Bed.VoidFraction);
                // If nothing were attached, the null-conditional would give null and the assertion
                // would fail.
                Assert.Equal("Feed", Bed(r).GraphicObject.InputConnectors[0].AttachedConnector?.AttachedFrom.Tag);
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void EditorOpensAndAnEditChangesTheNextCalculation()
        {
            var png = Path.Combine(Path.GetTempPath(), "f012-editor.png");
            // The first Calculate runs before the edits; the second Calculate must pick up the
            // sorbent mass and mode typed into the editor grid.
            var r = Run("<Calculate/><Editor object='HGA' png='" + png + "' keepOpen='true'/><EditorInput control='tabControl1' value='Parameters'/>" +
                        "<EditorInput control='gridInput' row='Sorbent Mass' value='10000'/><EditorInput control='gridInput' row='Operation Mode' value='WheelerJonas'/>" +
                        "<Calculate/><CloseEditors/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            // A PNG over 1000 bytes shows the editor was actually rendered to the file.
            Assert.True(new FileInfo(png).Length > 1000);
            Assert.Equal(10000, Bed(r).Config.Bed.SorbentMass);
            Assert.Equal(CopperBedOperationMode.WheelerJonas, Bed(r).Config.OperationMode);
            Assert.True(Bed(r).Results.MassTransferCorrection > 0);
        }
    }
}
