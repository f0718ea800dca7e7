/*
 * Tests the refinery plugin's unit operations in two ways. The first is one shared run of the
 * refinery example through the Host program. The second is small flowsheets or single units built
 * inside each test. The shared run is built lazily on first access and reused by every test that
 * reads Obj, Value, Mass, Duty or Printed, so those tests share one flowsheet and its state. The
 * per-type theories find unit types by reflection over the plugin assembly. Editor tests open a
 * form, pump pending messages so its setup runs, act on its grids, then close it in a finally
 * block.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using SkiaSharp;
using WELNOLIO.FlowsheetBase;
using WELNOLIO.Host;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.Refining.ShortcutCDU;
using WELNOLIO.UnitOperations.UnitOperations;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F014RefiningTests
    {
        /// <summary>
        /// Invariant culture, so numbers printed by the Host parse the same on any machine's
        /// culture settings.
        /// </summary>
        static readonly CultureInfo ci = CultureInfo.InvariantCulture;
        /// <summary>
        /// The plugin assembly. Its file path is written into each Plugin element so the Host loads
        /// exactly this build, and its types feed Units and Create.
        /// </summary>
        static readonly Assembly Plugin = typeof(ShortcutCDUUnitOperation).Assembly;

        /// <summary>examples/014-refinery.xml, run once: calculate, print, one edit in each editor, calculate, print.</summary>
        static readonly Lazy<(HostRun Run, string Output)> Refinery = new Lazy<(HostRun, string)>(() =>
        {
            // Walks up from the test binaries until a directory holds an examples folder. At a
            // drive root GetDirectoryName returns null and Path.Combine then throws, so a missing
            // folder ends the run with an exception instead of looping.
            var dir = AppContext.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            // Every Plugin element's text is replaced with this assembly's path; [^<]* matches
            // only plain text between the tags.
            var xml = Regex.Replace(File.ReadAllText(Path.Combine(dir, "examples", "014-refinery.xml")), "<Plugin>[^<]*</Plugin>", "<Plugin>" + Plugin.Location + "</Plugin>");
            // The Host writes its printed blocks here instead of to the console.
            var w = new StringWriter();
            // Tuple elements are evaluated left to right, so Program.Run has finished writing
            // before w.ToString() reads the output.
            return (Program.Run(xml, Path.Combine(dir, "examples"), w), w.ToString());
        });

        /// <summary>
        /// The first call from any test triggers the whole example run through Refinery.Value.
        /// </summary>
        static ISimulationObject Obj(string name) => Refinery.Value.Run.Flowsheet.SimulationObjects[name];
        /// <summary>
        /// Properties are read in SI, so the hand-worked figures below are in kg/s, Pa and kW
        /// (kJ/kg times kg/s).
        /// </summary>
        static double Value(string obj, string prop) => Convert.ToDouble(Obj(obj).GetPropertyValue(prop, new SI()));
        static double Mass(string stream) => ((MaterialStream)Obj(stream)).GetMassFlow();
        static double Duty(string stream) => ((EnergyStream)Obj(stream)).EnergyFlow.Value;

        /// <summary>Printed values of one property of one object, in print order (before and after the edits).</summary>
        static double[] Printed(string obj, string prop)
        {
            // Each printed object block follows a "== " header and begins with its name and " (".
            // The trailing " (" keeps a name that is a prefix of another from matching its blocks.
            var blocks = Refinery.Value.Output.Split(new[] { "== " }, StringSplitOptions.None).Where(b => b.StartsWith(obj + " ("));
            // Takes the first non-space token after "\n  prop = " in each block. A block without
            // that property yields an empty string, and double.Parse then throws a
            // FormatException.
            return blocks.Select(b => double.Parse(Regex.Match(b, "\n  " + Regex.Escape(prop) + " = (\\S+)").Groups[1].Value, ci)).ToArray();
        }

        // Values after the edits, worked out by hand from the feeds in the example and the units' defaults.
        [Theory]
        [InlineData("ALK-1")] [InlineData("AMT-1")] [InlineData("BLD-1")] [InlineData("SRU-1")] [InlineData("COK-1")] [InlineData("FCC-1")]
        [InlineData("HCR-1")] [InlineData("HDS-1")] [InlineData("ISO-1")] [InlineData("REF-1")] [InlineData("CDU-1")]
        public void EachUnitCalculatesProductsDutyAndResultsFromItsFeed(string unit)
        {
            // The shared run must have reported zero errors before any balance is checked, using
            // the helper shared with the life-cycle tests.
            F004LifeCycleAssessmentTests.Errors(0, Refinery.Value.Run);
            Assert.True(Obj(unit).Calculated);
            // Mole fractions times molar masses give the H2S mass share. H2S contributes 1.7041 of
            // 19.7469 g/mol, about 8.63 wt%, so 10 kg/s of sour gas carries about 0.863 kg/s of
            // H2S.
            double h2sIn = 10 * 0.05 * 34.082 / (0.85 * 16.043 + 0.05 * 34.082 + 0.04 * 44.01 + 0.06 * 44.097);   // kg/s in the sour gas
            switch (unit)
            {
                case "ALK-1":   // 2 kg/s olefin, 90 % converted, 1.78 kg alkylate and 1.1 MJ per kg
                    // 2 × 0.9 = 1.8 kg/s of olefin converted, times 1.78, gives 3.204 kg/s of
                    // alkylate.
                    Assert.Equal(2 * 0.9 * 1.78, Mass("Alkylate"), 6);
                    // Whatever of the 18 kg/s total inlet is not alkylate leaves as purge: 18 −
                    // 3.204 = 14.796 kg/s.
                    Assert.Equal(18 - 2 * 0.9 * 1.78, Mass("Purge"), 6);
                    // 1.8 kg/s converted × 1100 kJ/kg = 1980 kW.
                    Assert.Equal(2 * 0.9 * 1100, Duty("Q-ALK"), 6);
                    break;
                case "AMT-1":   // 90 % of the sour gas H2S to the acid gas
                    // 0.9 × 0.863 ≈ 0.777 kg/s. It is checked to three decimals because h2sIn is
                    // computed from rounded molar masses.
                    Assert.Equal(0.9 * h2sIn, Value(unit, "H2S Removed"), 3);
                    // The amine unit only splits the gas, so both outlets add up to the 10 kg/s
                    // feed.
                    Assert.Equal(10, Mass("SweetGas") + Mass("AcidGas"), 6);
                    break;
                case "SRU-1":   // 95 % of that H2S as sulfur, 220 kJ per mol
                    // The H2S converted to sulfur is moved on a molar basis: 0.95 × 0.777 ≈ 0.738
                    // kg/s ÷ 34.082 ≈ 0.02165 kmol/s, times 32.065 ≈ 0.694 kg/s of sulfur.
                    Assert.Equal(0.95 * 0.9 * h2sIn / 34.082 * 32.065, Mass("SulfurProduct"), 3);
                    // 0.02165 kmol/s × 220000 kJ/kmol ≈ 4763 kW, compared to whole units only.
                    Assert.Equal(0.95 * 0.9 * h2sIn / 34.082 * 220000, Duty("Q-SRU"), 0);
                    break;
                case "BLD-1":   // averaged inlet pressures, all four gasolines
                    // A plain mean of the four inlet pressures, not mass-weighted: 5.45e6 / 4 =
                    // 1.3625e6 Pa.
                    Assert.Equal((1.5e6 + 3e6 + 7e5 + 2.5e5) / 4, ((MaterialStream)Obj("Gasoline")).GetPressure(), 3);
                    // The blender sums its four inlets into one outlet without loss.
                    Assert.Equal(Mass("Reformate") + Mass("Isomerate") + Mass("Alkylate") + Mass("FccGasoline"), Mass("Gasoline"), 6);
                    break;
                case "COK-1":   // no CCR in the feed: 10 wt% fallback, coke 1.6 x CCR x (1 + 0.5 (xA 0 - 0.4)), 150 kJ/kg heater
                    // 30 kg/s × 1.6 × 0.10 × (1 + 0.5 × (0 − 0.4)) = 30 × 0.16 × 0.8 = 3.84 kg/s
                    // of coke.
                    Assert.Equal(30 * 0.16 * 0.8, Value(unit, "Coke Mass Flow"), 6);
                    // The other 26.16 kg/s is spread over the five product streams. Coke is a
                    // result, not a stream.
                    Assert.Equal(30 - 30 * 0.16 * 0.8, new[] { "CokGas", "CokLPG", "CokNaphtha", "CokLGO", "CokHGO" }.Sum(Mass), 4);
                    // The heater duty scales only with the feed: 30 × 150 = 4500 kW.
                    Assert.Equal(30 * 150, Duty("Q-COK"), 6);
                    break;
                case "FCC-1":   // products plus coke make the feed; 32 MJ per kg coke burnt
                    // The FCC feed is 40 kg/s. Coke counts only as a reported result, so the
                    // streams alone fall short of the feed by the coke mass.
                    Assert.Equal(40, new[] { "FccGas", "FccLPG", "FccGasoline", "FccLCO", "FccSlurry" }.Sum(Mass) + Value(unit, "Coke Mass Flow"), 4);
                    Assert.Equal(Value(unit, "Coke Mass Flow") * 32000, Duty("Q-FCC"), 3);
                    break;
                case "HCR-1":   // converted feed takes up 2.5 wt% hydrogen; 2.5 MJ per kg converted
                    // The HCR feed is the Diesel cut from the CDU. The conversion is read back
                    // from the unit, not worked out here.
                    double conv = Value(unit, "Conversion"), feed = Mass("Diesel");
                    Assert.InRange(conv, 0.05, 0.99);
                    Assert.Equal(feed * conv * 2500, Duty("Q-HCR"), 3);
                    // The products weigh more than the feed because hydrogen is added.
                    Assert.True(new[] { "HcrLE", "HcrNaphtha", "HcrKero", "HcrDiesel", "HcrUCO" }.Sum(Mass) > feed);
                    break;
                case "HDS-1":   // same flow out, sulfur and nitrogen from thiophene and pyridine reduced
                    Assert.Equal(Mass("Naphtha"), Mass("NaphthaTreated"), 6);
                    // An inlet above 0.5 wt% sulfur must come out below 0.001 wt%, which shows the
                    // sulfur removal really ran.
                    Assert.True(Value(unit, "Inlet Sulfur (wt%)") > 0.5 && Value(unit, "Outlet Sulfur (wt%)") < 1e-3);
                    Assert.InRange(Value(unit, "Nitrogen Conversion"), 0.01, 0.99);
                    break;
                case "ISO-1":   // base 0.90 / 0.03, less 2 x (xA - 0.02) for the toluene in the feed
                    // Toluene mass fraction from the feed's mole fractions: 4.607 / 80.663 ≈
                    // 0.0571.
                    double xA = 0.05 * 92.141 / (0.4 * 72.15 + 0.45 * 86.177 + 0.1 * 84.161 + 0.05 * 92.141);
                    Assert.Equal(xA, Value(unit, "Feed xA"), 6);
                    // The 0.90 base share is divided by 0.90 + 0.03 and cut by 2 × (0.0571 − 0.02)
                    // ≈ 0.0742. So 20 × 0.9 / 0.93 × 0.9258 ≈ 17.92 kg/s of isomerate.
                    Assert.Equal(20 * 0.9 / 0.93 * (1 - 2 * (xA - 0.02)), Mass("Isomerate"), 4);
                    Assert.Equal(20 * 150, Duty("Q-ISO"), 6);
                    break;
                case "REF-1":
                    // All reformer feed leaves through the hydrogen, light-ends and reformate
                    // outlets.
                    Assert.Equal(Mass("NaphthaTreated"), Mass("RefH2") + Mass("RefLE") + Mass("Reformate"), 4);
                    Assert.Equal(Mass("NaphthaTreated") * 500, Duty("Q-REF"), 3);
                    break;
                case "CDU-1":   // the cuts make up the crude; the energy balance is the cuts' heat less the crude's
                    var cuts = new[] { "Naphtha", "Kerosene", "Diesel", "AGO", "Residue" };
                    // The five cuts make up the 100 kg/s crude.
                    Assert.Equal(100, cuts.Sum(Mass), 6);
                    // Each cut's heat flow is its mass flow times its mass enthalpy. The unit's
                    // deviation is those summed, less the crude's.
                    double hOut = cuts.Sum(c => Mass(c) * ((MaterialStream)Obj(c)).GetMassEnthalpy());
                    Assert.Equal(hOut - 100 * ((MaterialStream)Obj("Crude")).GetMassEnthalpy(), Value(unit, "Energy Balance Deviation"), 3);
                    break;
            }
        }

        // Each editor opened from DisplayEditForm (the Host's <Editor>), one grid value was typed, the flowsheet ran again.
        [Theory]
        [InlineData("ALK-1", "Alkylate Mass Flow")] [InlineData("AMT-1", "H2S Removed")] [InlineData("BLD-1", "Outlet Pressure")]
        [InlineData("SRU-1", "Sulfur Mass Flow")] [InlineData("COK-1", "Coke Mass Flow")] [InlineData("FCC-1", "Conversion")]
        [InlineData("HCR-1", "Conversion")] [InlineData("HDS-1", "Nitrogen Conversion")] [InlineData("ISO-1", "Isomerate Mass Flow")]
        [InlineData("REF-1", "H2 Yield")] [InlineData("CDU-1", "Cut Naphtha Mass Flow")]
        public void AnEditInTheEditorChangesTheResult(string unit, string result)
        {
            // The Host prints this line each time it opens a unit's editor from the example's
            // editor step.
            Assert.Contains("Editor opened: \"" + unit + " (", Refinery.Value.Output);
            var v = Printed(unit, result);
            // Exactly two blocks per unit: one print before the edits and one after.
            Assert.Equal(2, v.Length);
            // The two printed values must differ in the first six decimals.
            Assert.NotEqual(v[0], v[1], 6);
        }

        // 004's life cycle and 011's cost analyses pick each unit by its display name.
        [Fact]
        public void LifeCycleAndCostAnalysesFindEachUnit()
        {
            // Both analyses write into the shared flowsheet's objects, so this test leaves extra
            // properties on the objects the other tests also read.
            var fs = Refinery.Value.Run.Flowsheet;
            WELNOLIO.Extensions.LifeCycleAssessment.LCAApi.Analyze(fs);
            WELNOLIO.Extensions.TechnoEconomicAnalysis.TEAApi.Analyze(fs);
            foreach (var tag in new[] { "ALK-1", "AMT-1", "BLD-1", "SRU-1", "COK-1", "FCC-1", "HCR-1", "HDS-1", "ISO-1", "REF-1", "CDU-1" })
            {
                var ep = ((BaseClass)Obj(tag)).ExtraProperties;
                // The cost analysis stores a price per unit under a key built from the unit's tag.
                Assert.True((double)ep["TEA_" + tag + "_Price_USD"] > 0, tag);
                if (tag != "BLD-1") Assert.True((int)ep["LCA_" + tag + "_InventoryItemCount"] > 0, tag);   // 004 books nothing for a blender
            }
        }

        /// <summary>
        /// Every concrete unit-operation type in the plugin, ordered by name so the cases keep the
        /// same order. Only the type name is passed, and Create resolves it again.
        /// </summary>
        public static IEnumerable<object[]> Units() => Plugin.GetTypes()
            .Where(t => typeof(IExternalUnitOperation).IsAssignableFrom(t) && !t.IsAbstract).OrderBy(t => t.Name).Select(t => new object[] { t.Name });

        static UnitOpBaseClass Create(string type, Flowsheet fs = null)
        {
            // First throws if no plugin type has that name. A lone unit gets a fresh flowsheet
            // with its log discarded and is always tagged "U".
            var u = (UnitOpBaseClass)Activator.CreateInstance(Plugin.GetTypes().First(t => t.Name == type));
            (fs ?? new Flowsheet { Log = TextWriter.Null }).AddObject(u, "U");
            return u;
        }

        [Theory]
        [MemberData(nameof(Units))]
        public void MissingConnectionGivesTheCodesOwnError(string type)
        {
            // A unit with no streams connected must throw its own InvalidOperationException, not
            // fail somewhere deeper during the calculation.
            var ex = Assert.Throws<InvalidOperationException>(() => Create(type).Calculate());
            Assert.EndsWith("not connected.", ex.Message);
        }

        [Theory]
        [MemberData(nameof(Units))]
        public void SaveIsRefusedAndASerializedConfigurationLoadsAndClones(string type)
        {
            var u = Create(type);
            // SaveData is refused with a message mentioning a subscription, so the serializer is
            // called directly below.
            Assert.Contains("subscription", Assert.Throws<Exception>(() => u.SaveData()).Message);
            // A changed configuration, written by the serializer behind the check, comes back whole.
            var cfg = u.GetType().GetProperty("Config").GetValue(u);
            // The first double or int property of the unit's Config, whichever comes first in
            // reflection order.
            var num = cfg.GetType().GetProperties().First(p => p.PropertyType == typeof(double) || p.PropertyType == typeof(int));
            // ChangeType gives 3 as an int or 3.0 as a double to match the property, so SetValue
            // does not reject the value.
            num.SetValue(cfg, Convert.ChangeType(3, num.PropertyType));
            var data = WELNOLIO.XMLSerializer.XMLSerializer.Serialize(u);
            var copy = Create(type);
            Assert.True(copy.LoadData(data));
            // Comparing the XML elements as strings shows that loading and serializing again
            // reproduces every element.
            Assert.Equal(data.Select(e => e.ToString()), WELNOLIO.XMLSerializer.XMLSerializer.Serialize(copy).Select(e => e.ToString()));
            // The changed setting itself survives the load.
            Assert.Equal(3.0, Convert.ToDouble(num.GetValue(copy.GetType().GetProperty("Config").GetValue(copy))));
            // So does a JSON clone (copy and paste).
            Assert.Equal(data.Select(e => e.ToString()), WELNOLIO.XMLSerializer.XMLSerializer.Serialize(u.CloneJSON()).Select(e => e.ToString()));
        }

        // Each editor's Annotations tab shows the unit's note and keeps what is typed there.
        [Theory]
        [MemberData(nameof(Units))]
        public void EditorKeepsTheAnnotation(string type)
        {
            var fs = new Flowsheet { Log = TextWriter.Null };
            var u = Create(type, fs);
            u.Annotation = "old";
            u.DisplayEditForm();
            var form = fs.Forms.Single();
            // The form field is looked up by name, as a public field of the editor.
            var box = (RichTextBox)form.GetType().GetField("rtbAnnotations").GetValue(form);
            Assert.Equal("old", box.Text);
            box.Text = "checked 2024";
            // Closing the form is what writes the text box back into the unit's Annotation.
            form.Close();
            Assert.Equal("checked 2024", u.Annotation);
        }

        // Picking, for a fed inlet, a stream that already feeds another unit is refused: the inlet keeps its feed.
        [Theory]
        [InlineData("BlenderUnitOperation")]
        [InlineData("CokerUnitOperation")]
        [InlineData("FCCUnitOperation")]
        [InlineData("HCRUnitOperation")]
        [InlineData("AlkylationUnitOperation")]
        [InlineData("AmineUnitOperation")]
        [InlineData("ClausUnitOperation")]
        [InlineData("HDSUnitOperation")]
        [InlineData("IsomerizationUnitOperation")]
        [InlineData("ReformerUnitOperation")]
        [InlineData("ShortcutCDUUnitOperation")]
        public void EditorKeepsTheFeedWhenAPickIsRefused(string type)
        {
            var fs = new Flowsheet { Log = TextWriter.Null };
            var u = Create(type, fs);
            // A second unit, V, of the same type, so stream B can already be feeding another unit.
            fs.AddObject((UnitOpBaseClass)Activator.CreateInstance(u.GetType()), "V");
            fs.AddObject(new MaterialStream(), "A");
            fs.AddObject(new MaterialStream(), "B");
            // A feeds U's first inlet and B feeds V's first inlet; both use port 0.
            fs.ConnectObjects(fs.GraphicObjects["A"], u.GraphicObject, 0, 0);
            fs.ConnectObjects(fs.GraphicObjects["B"], fs.GraphicObjects["V"], 0, 0);
            u.DisplayEditForm();
            var form = fs.Forms.Single();
            try
            {
                // Lets the form finish its setup so the grid has rows before it is edited.
                Application.DoEvents();
                ((DataGridView)form.GetType().GetField("gridFeeds", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form)).Rows[0].Cells[2].Value = "B";
                // The refusal is reported as a flowsheet message with this exact text.
                Assert.Contains(fs.Messages, m => m.Item2 == "Selected object already connected.");
                // U's first inlet is still attached to stream A after the refusal.
                Assert.Equal("A", u.GraphicObject.InputConnectors[0].AttachedConnector?.AttachedFrom.Tag);
            }
            finally { form.Close(); }
        }

        [Fact]
        public void PropertiesConvertUnits()
        {
            var alk = Create("AlkylationUnitOperation");
            var eng = new English();
            // In English units, 50 °F = 10 °C = 283.15 K is stored.
            Assert.True(alk.SetPropertyValue("Operating Temperature", "50", eng));
            Assert.Equal(283.15, ((dynamic)alk).Config.OperatingTemperature, 6);
            Assert.True(alk.SetPropertyValue("Operating Pressure", 100.0, eng));
            // 100 psi × 6894.757 Pa/psi ≈ 689475.7 Pa, checked to whole pascals.
            Assert.Equal(100 * 6894.757, ((dynamic)alk).Config.OperatingPressure, 0);
            // Reading the value back in English units turns it into 100 psi again.
            Assert.Equal(100.0, (double)alk.GetPropertyValue("Operating Pressure", eng), 6);
            Assert.Equal("psi", alk.GetPropertyUnit("Operating Pressure", eng));
            // The same ALK-1 duty read in English units and in SI must differ by the kW-to-BTU/h
            // factor.
            Assert.Equal(3412.14, Convert.ToDouble(Obj("ALK-1").GetPropertyValue("Cooler Duty", eng)) / Value("ALK-1", "Cooler Duty"), 2);   // BTU/h per kW
        }

        [Theory]
        [MemberData(nameof(Units))]
        public void IconIsDrawnInEachMode(string type)
        {
            var u = (IExternalUnitOperation)Create(type);
            var bmp = (System.Drawing.Bitmap)((UnitOpBaseClass)u).GetIconBitmap();
            // The icon bitmap must be 64 pixels wide and have at least one pixel that is not fully
            // transparent.
            Assert.Equal(64, bmp.Width);
            Assert.Contains(Enumerable.Range(0, 64 * 64).Select(i => bmp.GetPixel(i % 64, i / 64).A), a => a > 0);
            var go = ((UnitOpBaseClass)u).GraphicObject;
            // Counts the non-white pixels left on a white canvas the size of the graphic object
            // after the unit draws itself in the given mode.
            int Drawn(int mode)
            {
                go.DrawMode = mode;
                using (var skb = new SKBitmap(go.Width, go.Height))
                using (var c = new SKCanvas(skb))
                {
                    c.Clear(SKColors.White);
                    u.Draw(c);
                    return Enumerable.Range(0, go.Width * go.Height).Count(i => skb.GetPixel(i % go.Width, i / go.Width) != SKColors.White);
                }
            }
            // Modes 0 and 1 must draw something.
            Assert.True(Drawn(0) > 0 && Drawn(1) > 0);
            Assert.Equal(0, Drawn(2));   // the bitmap (a blank placeholder) is drawn in place of the vector icon
        }

        [Fact]
        public void IsomerateShareFCCSlateAndCDUEnergyStayInRange()
        {
            // Builds a Host script: feed F at 20 kg/s, 400 K and 3 bar, half n-pentane and half
            // n-hexadecane; unit U with optional settings; and one outlet Pi on each port from 0
            // to outlets − 1.
            string Unit(string type, int outlets, string set) => "<Host><Plugin>" + Plugin.Location + "</Plugin><Compounds>Propane, Isopentane, N-pentane, Methane, Isooctane, n-Hexadecane</Compounds>" +
                "<PropertyPackage name='Ideal'/><MaterialStream name='F' T='400' P='300000' massflow='20' composition='N-pentane:0.5, n-Hexadecane:0.5'/>" +
                "<UnitOperation name='U' type='" + type + "'>" + set + "</UnitOperation><Connect from='F' to='U'/>" +
                string.Concat(Enumerable.Range(0, outlets).Select(i => "<MaterialStream name='P" + i + "'/><Connect from='U' to='P" + i + "' fromPort='" + i + "'/>")) +
                "<Calculate/></Host>";
            // No aromatics (below the 2 % reference): the isomerate share would pass 1 and the light ends go negative.
            var r = Program.Run(Unit("IsomerizationUnitOperation", 2, ""), Path.GetTempPath(), new StringWriter());
            F004LifeCycleAssessmentTests.Errors(0, r);
            // With no aromatics the share is held at 1: all 20 kg/s goes to the isomerate.
            Assert.Equal(20, ((MaterialStream)r.Flowsheet.SimulationObjects["P0"]).GetMassFlow(), 6);
            // The light-ends outlet carries exactly zero, not a negative flow.
            Assert.Equal(0, ((MaterialStream)r.Flowsheet.SimulationObjects["P1"]).GetMassFlow(), 6);
            // A slate without LCO and slurry: all products finite, the converted ones take the feed.
            r = Program.Run(Unit("FCCUnitOperation", 5, "<Set path='Config.BaseLCO' value='0'/><Set path='Config.BaseSlurry' value='0'/>"), Path.GetTempPath(), new StringWriter());
            F004LifeCycleAssessmentTests.Errors(0, r);
            var masses = Enumerable.Range(0, 5).Select(i => ((MaterialStream)r.Flowsheet.SimulationObjects["P" + i]).GetMassFlow()).ToArray();
            Assert.All(masses, m => Assert.False(double.IsNaN(m)));
            // Ports 3 and 4 carry the LCO and slurry, whose base yields are set to zero.
            Assert.Equal(0, masses[3] + masses[4]);
            // A sharp cut leaves the heavy cuts empty: the CDU's energy figure sums the others.
            r = Program.Run(Unit("ShortcutCDUUnitOperation", 5, "<Property name='Overlap (K)' value='0'/>"), Path.GetTempPath(), new StringWriter());
            // Elements 0–4 are the cut outlets. Element 5 is the feed F, used for the inlet heat
            // term.
            var ms = Enumerable.Range(0, 5).Select(i => (MaterialStream)r.Flowsheet.SimulationObjects["P" + i]).Append((MaterialStream)r.Flowsheet.SimulationObjects["F"]).ToArray();
            // With no overlap the heaviest cut, on port 4, gets nothing.
            Assert.Equal(0, ms[4].GetMassFlow());
            // Only cuts with flow enter the sum, so an empty cut's enthalpy never adds to the
            // deviation.
            Assert.Equal(ms.Take(5).Where(m => m.GetMassFlow() > 0).Sum(m => m.GetMassFlow() * m.GetMassEnthalpy()) - ms[5].GetMassFlow() * ms[5].GetMassEnthalpy(),
                Convert.ToDouble(r.Flowsheet.SimulationObjects["U"].GetPropertyValue("Energy Balance Deviation", new SI())), 6);
        }

        // A base UCO yield of 0: the unconverted oil is what the conversion leaves (was NaN).
        [Fact]
        public void HCRWithNoBaseUCOLeavesTheUnconvertedShare()
        {
            // Pure n-hexadecane at 10 kg/s with the base unconverted-oil yield set to zero.
            var r = Program.Run("<Host><Plugin>" + Plugin.Location + "</Plugin><Compounds>Propane, Isooctane, n-Dodecane, n-Hexadecane</Compounds><PropertyPackage name='Ideal'/>" +
                "<MaterialStream name='F' T='600' P='3000000' massflow='10' composition='n-Hexadecane:1'/><UnitOperation name='U' type='HCRUnitOperation'><Set path='Config.BaseUCO' value='0'/></UnitOperation>" +
                string.Concat(Enumerable.Range(0, 5).Select(i => "<MaterialStream name='P" + i + "'/><Connect from='U' to='P" + i + "' fromPort='" + i + "'/>")) +
                "<Connect from='F' to='U'/><Calculate/></Host>", Path.GetTempPath(), new StringWriter());
            F004LifeCycleAssessmentTests.Errors(0, r);
            double conv = Convert.ToDouble(r.Flowsheet.SimulationObjects["U"].GetPropertyValue("Conversion", new SI()));
            Assert.InRange(conv, 0.05, 0.99);
            // Port 4 takes the unconverted share: 10 × (1 − conv).
            Assert.Equal(10 * (1 - conv), ((MaterialStream)r.Flowsheet.SimulationObjects["P4"]).GetMassFlow(), 6);
        }

        // Mercaptan sulfur is part of the total sulfur: the HDS takes out as H2S just the sulfur that leaves the oil.
        [Fact]
        public void HDSRemovesTheSulfurThatLeavesTheFeed()
        {
            // A heptane feed with 2 mol% thiophene; a first calculation runs inside the Host
            // script.
            var r = Program.Run("<Host><Plugin>" + Plugin.Location + "</Plugin><Compounds>N-heptane, Thiophene</Compounds><PropertyPackage name='Ideal'/>" +
                "<MaterialStream name='F' T='600' P='3000000' massflow='10' composition='N-heptane:0.98, Thiophene:0.02'/><UnitOperation name='U' type='HDSUnitOperation'/>" +
                "<MaterialStream name='P'/><Connect from='F' to='U'/><Connect from='U' to='P'/><Calculate/></Host>", Path.GetTempPath(), new StringWriter());
            var u = (UnitOpBaseClass)r.Flowsheet.SimulationObjects["U"];
            // a third of the thiophene's sulfur is assayed as mercaptan sulfur
            var thiophene = ((MaterialStream)r.Flowsheet.SimulationObjects["F"]).Phases[0].Compounds["Thiophene"];
            // The mercaptan assay is set on the feed's thiophene after the first run, so the
            // manual Calculate below is the run that uses it.
            WELNOLIO.UnitOperations.Refining.Shared.ContaminantKeys.Set(thiophene, "MercaptanSulfurWtPct", 12.7);
            u.Calculate();
            double V(string p) => Convert.ToDouble(u.GetPropertyValue(p, new SI()));
            Assert.True(V("Mercaptan Conversion") > 0.5);
            // Dividing by 100 turns the wt% drop into a fraction. Feed flow times that fraction
            // must equal the reported sulfur removed, to nine decimals.
            Assert.Equal(V("Feed Mass Flow") * (V("Inlet Sulfur (wt%)") - V("Outlet Sulfur (wt%)")) / 100, V("Sulfur Removed"), 9);
        }

        // The blender pools each inlet's own sulfur (the FCC gasoline's is on inlet 3), weighted by its mass flow.
        [Fact]
        public void BlenderPoolsEachInletsOwnSulfur()
        {
            var inlets = new[] { "Reformate", "Isomerate", "Alkylate", "FccGasoline" };
            double S(MaterialStream m)
            {
                var x = m.GetOverallComposition();
                return WELNOLIO.UnitOperations.Refining.Shared.ContaminantAggregator.Aggregate(m.Phases[0].Compounds.Keys.Select((k, i) => (k, i)).ToDictionary(t => t.k, t => x[t.i] * m.GetMolarFlow()), m.Phases[0].Compounds).SulfurWtPct;
            }
            // The FCC gasoline must carry sulfur, so the pool check below is not comparing zeros.
            Assert.True(S((MaterialStream)Obj("FccGasoline")) > 0.01);
            // Pool sulfur is the mass-weighted mean of the four inlets' own sulfur contents.
            Assert.Equal(inlets.Sum(s => Mass(s) * S((MaterialStream)Obj(s))) / inlets.Sum(Mass), Value("BLD-1", "Pool Sulfur wt%"), 6);
        }

        [Fact]
        public void CDUEditorTakesOverlapAsWidthKeepsTheCutsOnViewAndAppliesADeletedCut()
        {
            var fs = new Flowsheet { Log = TextWriter.Null };
            // In metric units the overlap width is shown in °C. A temperature difference has the
            // same size in K and °C, so no 273.15 offset applies.
            fs.FlowsheetOptions.SelectedUnitSystem = new Metric();
            var cdu = (ShortcutCDUUnitOperation)Create("ShortcutCDUUnitOperation", fs);
            cdu.DisplayEditForm();
            var form = fs.Forms.Single();
            try
            {
                Application.DoEvents();
                DataGridView Grid(string n) => (DataGridView)form.GetType().GetField(n, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(form);
                // The input grid is searched by the row label in column 0; the value sits in
                // column 1.
                var row = Grid("gridInput").Rows.Cast<DataGridViewRow>().First(x => (string)x.Cells[0].Value == "Overlap width");
                Assert.Equal(10, double.Parse((string)row.Cells[1].Value, ci));   // 10 K is 10 °C wide
                row.Cells[1].Value = "20";
                // Typing 20 into the grid changes Config at once, without closing the form.
                Assert.Equal(20, cdu.Config.OverlapK);
                // Only showing the Cuts page changes nothing.
                foreach (var (tabs, page) in new[] { ("tabControl1", "Connections"), ("TabControl2", "Cuts") })
                {
                    var tc = (TabControl)form.GetType().GetField(tabs, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                    tc.SelectedTab = tc.TabPages.Cast<TabPage>().First(t => t.Text == page);
                }
                Application.DoEvents();
                // Filling the Cuts page must leave the five default cuts alone.
                Assert.Equal(5, cdu.Config.Cuts.Count);
                // The user deletes the AGO row: the cut and its outlet go.
                var cuts = Grid("gridCuts");
                // Row 3 is the AGO cut. It is made current and selected so the delete key acts on
                // it.
                cuts.CurrentCell = cuts.Rows[3].Cells[0];
                cuts.Rows[3].Selected = true;
                // ProcessDeleteKey is the grid's non-public handler for the Delete key, invoked by
                // reflection to delete the row as a key press would.
                typeof(DataGridView).GetMethod("ProcessDeleteKey", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(cuts, new object[] { Keys.Delete });
                Assert.Equal(new[] { "Naphtha", "Kerosene", "Diesel", "Residue" }, cdu.Config.Cuts.Select(c => c.Name));
                // Deleting the cut also removes one outlet connector, leaving four.
                Assert.Equal(4, cdu.GraphicObject.OutputConnectors.Count);
            }
            finally { form.Close(); }
        }

        // Under a comma-decimal culture the editor shows "95,5" for 95.5 and reads it back so.
        [Theory]
        [InlineData("AmineUnitOperation", "H2S Removal", "H2SRemovalFraction", 0.955)]
        [InlineData("ClausUnitOperation", "Sulfur Recovery", "SulfurRecoveryFraction", 0.955)]
        [InlineData("CokerUnitOperation", "Dry Gas of Total Gas", "DryGasOfTotalGas", 0.955)]
        [InlineData("HCRUnitOperation", "Target Conversion", "TargetConversion", 0.955)]
        [InlineData("IsomerizationUnitOperation", "Base Isomerate", "BaseIsomerate", 0.955)]
        [InlineData("AlkylationUnitOperation", "Olefin Conversion", "OlefinConversion", 0.955)]
        [InlineData("FCCUnitOperation", "Target Conversion", "TargetConversion", 0.955)]
        [InlineData("HDSUnitOperation", "Mercaptan Conversion", "MercaptanConversion", 0.955)]
        [InlineData("ReformerUnitOperation", "Base Reformate", "BaseReformate", 0.955)]
        [InlineData("ShortcutCDUUnitOperation", "Overlap width", "OverlapK", 95.5)]
        public void EditorReadsAValueInTheCultureItShowsIt(string type, string row, string member, double expected)
        {
            var culture = CultureInfo.CurrentCulture;
            // Sets a comma-decimal culture for this thread only; it is restored in finally.
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            var fs = new Flowsheet { Log = TextWriter.Null };
            var u = Create(type, fs);
            u.DisplayEditForm();
            var form = fs.Forms.Single();
            try
            {
                Application.DoEvents();
                var grid = (DataGridView)form.GetType().GetField("gridInput", BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(form);
                // "95,5" is read as 95.5 under de-DE. The grid shows fractions as percentages, so
                // the fraction settings store 0.955, while the overlap width stores 95.5.
                grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == row).Cells[1].Value = "95,5";
                var cfg = u.GetType().GetProperty("Config").GetValue(u);
                Assert.Equal(expected, (double)cfg.GetType().GetProperty(member).GetValue(cfg), 9);
            }
            finally { form.Close(); CultureInfo.CurrentCulture = culture; }
        }
    }
}
