using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using WELNOLIO.Extensions.EquipmentDB;
using WELNOLIO.Host;
using WELNOLIO.UnitOperations.Pumps;
using WELNOLIO.UnitOperations.Valves;
using WELNOLIO.UnitOperations.UnitOperations;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F003EquipmentCatalogsTests
    {
        /// <summary>examples/003-equipment-catalogs.xml on the Host, run once: the flowsheet and what it printed.</summary>
        static readonly Lazy<(HostRun Run, string Out)> example = new Lazy<(HostRun, string)>(() =>
        {
            var w = new StringWriter();
            var r = F004LifeCycleAssessmentTests.Example("003-equipment-catalogs.xml", typeof(PumpCatalogExtender).Assembly, w);
            F004LifeCycleAssessmentTests.Errors(0, r);
            return (r, w.ToString());
        });

        static string Out => example.Value.Out;
        static string Res(string name) => new StreamReader(typeof(PumpCatalogExtender).Assembly.GetManifestResourceStream("WELNOLIO.Extensions.EquipmentDB." + name)).ReadToEnd();
        /// <summary>The Host on the given inputs, with the catalogue windows' plug-in loaded.</summary>
        static HostRun Host(string inputs, string dir) => Program.Run("<Host><Plugin>" + typeof(PumpCatalogExtender).Assembly.Location + "</Plugin>" + inputs + "<Release/></Host>", dir, new StringWriter());
        static T Obj<T>(string name) => (T)example.Value.Run.Flowsheet.SimulationObjects[name];

        /// <summary>What the nth input whose line starts with `input` printed (the labels and grids it changed).</summary>
        static List<string> Printed(string input, int nth = 0)
        {
            var lines = Out.Replace("\r", "").Split('\n');
            int at = Enumerable.Range(0, lines.Length).Where(i => lines[i].StartsWith(input)).ElementAt(nth);
            return lines.Skip(at + 1).TakeWhile(l => l.StartsWith("  ")).Select(l => l.Trim()).ToList();
        }

        static string[][] Rows(List<string> printed) =>
            printed.SkipWhile(l => !l.StartsWith("grid:")).Skip(1).TakeWhile(l => !l.StartsWith("shows:")).Select(l => l.Split(new[] { " | " }, StringSplitOptions.None)).ToArray();

        static double Num(string text, string key) =>
            double.Parse(Regex.Match(text, Regex.Escape(key) + @"\s*(-?[0-9.]+)").Groups[1].Value, CultureInfo.InvariantCulture);

        /// <summary>A value printed with `decimals` decimals is the hand-computed one.</summary>
        static void Shown(double expected, double printed, int decimals) =>
            Assert.True(Math.Abs(expected - printed) <= 0.5001 * Math.Pow(10, -decimals), expected + " printed as " + printed);

        [Fact]
        public void PumpWindowBrowsesAPumpAndDrawsTheCurvesOfAFrame()
        {
            var png = Path.Combine(Path.GetTempPath(), "f003-pump-curves.png");
            var r = Program.Run("<Host><Plugin>" + typeof(PumpCatalogExtender).Assembly.Location + "</Plugin>" +
                "<Extender type='EquipmentCatalogHandler' item='Pump Catalog'/>" +
                "<EditorInput control='TreeView' value='API610-OH2'/>" +
                "<EditorInput control='TreeView' value='Frame 80-50-200' png='" + png + "'/></Host>", Path.GetTempPath(), new StringWriter());
            try
            {
                F004LifeCycleAssessmentTests.Errors(0, r);
                var form = Application.OpenForms.OfType<PumpCatalogManager>().Single();
                var all = new List<Control>();
                void Walk(Control c) { foreach (Control x in c.Controls) { all.Add(x); Walk(x); } }
                Walk(form);
                var wrapper = (PumpPropertyWrapper)all.OfType<PropertyGrid>().Single().SelectedObject;
                Assert.Equal(new[] { "API610-OH2", "OH2", "2900", "Arr. 1, Arr. 2, Arr. 3" }, new[] { wrapper.ID, wrapper.API610Type, wrapper.Speed, wrapper.Seals });
                Assert.Equal(4, all.OfType<DataGridView>().Single(g => g.Columns.Contains("API 610")).Rows.Count);

                // The head curve (blue) falls from Q_min to Q_max; the efficiency (green) peaks inside the range.
                using (var bmp = new Bitmap(png))
                {
                    var blue = new List<Point>();
                    var green = new List<Point>();
                    for (int x = 0; x < bmp.Width; x++)
                        for (int y = 0; y < bmp.Height; y++)
                        {
                            var c = bmp.GetPixel(x, y);
                            if (c.R < 60 && c.G < 60 && c.B > 200) blue.Add(new Point(x, y));
                            if (c.R < 60 && c.G > 100 && c.G < 160 && c.B < 60) green.Add(new Point(x, y));
                        }
                    Assert.True(blue.Count > 500 && green.Count > 500, blue.Count + " blue, " + green.Count + " green pixels");
                    int left = blue.Min(p => p.X), right = blue.Max(p => p.X);
                    Assert.True(right - left > 500);
                    Assert.True(blue.Where(p => p.X == left).Average(p => p.Y) < blue.Where(p => p.X == right).Average(p => p.Y) - 50);
                    var top = green.OrderBy(p => p.Y).First();
                    Assert.InRange(top.X, green.Min(p => p.X) + 100, green.Max(p => p.X) - 50);
                }
            }
            finally { Program.Run("<Host><CloseEditors/></Host>", Path.GetTempPath(), new StringWriter()); }
        }

        [Fact]
        public void SizingDialogRanksThePumpsThatMeetADutyByDistanceFromTheirBep()
        {
            // 50 m3/h at 50 m, NPSHa 6 m. Head H = 1.2 H_BEP (D/Dmax)^2 - 0.2 H_BEP (Q/Q_BEP)^2 must be 95-130 % of
            // the duty: the 80-50-200 meets it with its full impeller at its BEP, the 100-65-200 at half its BEP
            // with 219 and 200 mm; the 100-65-250 gives too much head, the trimmed 80-50-200 too little.
            var rows = Rows(Printed("Dialog input: Find Matches"));
            Assert.Equal(new[] { "API610-OH2 80-50-200 219", "ISO2858-OH1 100-65-200 219", "ISO2858-OH1 100-65-200 200" },
                rows.Select(x => x[0] + " " + x[1] + " " + x[2]));
            double r200 = 200 / 219.0;
            Assert.Equal(new[] { 50.0, 60 - 0.2 * 50 / 4, 60 * r200 * r200 - 0.2 * 50 / 4 }.Select(h => h.ToString("F1", CultureInfo.InvariantCulture)), rows.Select(x => x[3]));
            // P = rho g Q H / eta, eta = eta_BEP (2 q - q^2): 0.68 at the 80-50-200's BEP.
            Shown(1000 * 9.80665 * 50 / 3600.0 * 50 / 0.68 / 1000, Num(rows[0][6], ""), 1);
            Assert.Equal(new[] { "100%", "50%", "50%" }, rows.Select(x => x[7]));
        }

        [Fact]
        public void PumpImportWritesTheFrameAndItsTrimmedCurvesOntoTheChosenPump()
        {
            var p = Obj<Pump>("P-102");
            Assert.Equal("API610-OH2 80-50-200", p.GraphicObject.Tag);
            Assert.Equal(68, p.Eficiencia, 6);
            Assert.Equal(Pump.CalculationMode.Curves, p.CalcMode);
            Assert.Equal("Centrifugal", p.PumpType);
            var cs = p.PumpCurveSet;
            Assert.Equal(new[] { 200.0, 2900 }, new[] { cs.ImpellerDiameter, cs.ImpellerSpeed });
            // 20 points from 30 to 150 % of the BEP flow; the 200 mm impeller's head, efficiency in %.
            Assert.Equal(20, cs.CurveHead.X.Count);
            Assert.Equal(15, cs.CurveHead.X[0], 9);
            Assert.Equal(75, cs.CurveHead.X[19], 9);
            double r = 200 / 219.0, q = 75;
            Assert.Equal(60 * r * r - 0.004 * q * q, cs.CurveHead.Y[19], 3);
            double qb = 50 * r, eb = 0.68 - 0.1 * (1 - r);
            Assert.Equal(100 * eb * (2 * q / qb - q * q / (qb * qb)), cs.CurveEfficiency.Y[19], 3);
            Assert.Equal(0.6 * 2.6 + 0.4 * 2.6 * q * q / 2500, cs.CurveNPSHr.Y[19], 3);
            Assert.Equal("S-6", ((IDictionary<string, object>)p.ExtraProperties)["MaterialGroup"]);
            // The other pump is left as it was.
            Assert.Equal(Pump.CalculationMode.OutletPressure, Obj<Pump>("P-101").CalcMode);
        }

        [Fact]
        public void PumpWindowSavesTheLoadedCatalogueAndAPdImportKeepsThePumpsEfficiency()
        {
            // The catalogue on file in one line: Save writes it back, indented, in the form Open reads.
            var dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "f003-save")).FullName;
            var file = Path.Combine(dir, "pumps.json");
            var catalogue = JObject.Parse(Res("IndustrialPumpCatalog.json"));
            File.WriteAllText(file, catalogue.ToString(Formatting.None));
            var r = Host("<UnitOperation name='P-301' type='Pump'/><Extender type='EquipmentCatalogHandler' item='Pump Catalog'/>" +
                "<EditorInput control='Open Catalog' value='click'><Dialog button='Open'><DialogInput control='File name:' file='pumps.json'/></Dialog></EditorInput>" +
                "<EditorInput control='Save' value='click'/><EditorInput control='TreeView' value='API674-PLUNGER'/>" +
                "<EditorInput control='Import to WELNOLIO' value='click'><Dialog button='Import to WELNOLIO'><DialogInput control='Frame:' value='Quintuplex'/></Dialog>" +
                "<Dialog button='Apply'><DialogInput control='ListBox' value='P-301'/></Dialog><Dialog/></EditorInput>", dir);
            F004LifeCycleAssessmentTests.Errors(0, r);
            var text = File.ReadAllText(file);
            Assert.True(text.Contains("\n") && JToken.DeepEquals(catalogue, JObject.Parse(text)));
            // The plunger frame carries no design efficiency: the pump keeps its 75 %.
            Assert.Equal(75, ((Pump)r.Flowsheet.SimulationObjects["P-301"]).Eficiencia);
        }

        [Fact]
        public void PumpWhoseFirstFrameListsNoImpellersIsShown()
        {
            // API610-OH2's first frame with an empty impeller list: selecting the pump shows it.
            var dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "f003-no-impellers")).FullName;
            var catalogue = JObject.Parse(Res("IndustrialPumpCatalog.json"));
            catalogue["pumps"][0]["sizes"][0]["impeller_diameters_mm"] = new JArray();
            File.WriteAllText(Path.Combine(dir, "pumps.json"), catalogue.ToString());
            var r = Host("<Extender type='EquipmentCatalogHandler' item='Pump Catalog'/>" +
                "<EditorInput control='Open Catalog' value='click'><Dialog button='Open'><DialogInput control='File name:' file='pumps.json'/></Dialog></EditorInput>" +
                "<EditorInput control='TreeView' value='API610-OH2'/>", dir);
            F004LifeCycleAssessmentTests.Errors(0, r);
        }

        // The MB-450 frame (d = 0.45 m) on methane at 8000 Am3/h, 11000 rpm, 10 bara, 303 K: phi = Q/(n d^3) lies
        // between the 100 % line's points 0.12 (psi 30.6, eta 0.80) and 0.14 (29.6, 0.82); h = psi n^2 d^2.
        static readonly double n = 11000 / 60.0, d = 0.45, q = 8000 / 3600.0, phi = q / (n * d * d * d),
            psi = 30.6 - (phi - 0.12) / 0.02, eta = 0.80 + (phi - 0.12), head = psi * n * n * d * d / 1000;

        [Fact]
        public void CompressorWindowFiltersAndRatesACentrifugalFrame()
        {
            Assert.Equal(new[] { "CC-MB", "CC-IG" }, Rows(Printed("Editor input: Filter")).Select(x => x[0]));
            var line = Printed("Editor input: Evaluate")[0];
            double R = 8.314 / 16.04, x = 1.31 / 0.31 * eta;
            // Hp = Z R T1 x (PR^(1/x) - 1), x = n/(n-1) = k eta/(k-1), solved for PR.
            double ratio = Math.Pow(1 + head / (0.998 * R * 303 * x), x);
            double rho = 10e5 * 16.04 / (0.998 * 8314 * 303);
            double surge = 0.100 * n * d * d * d * 3600;
            Shown(head, Num(line, "Hp="), 1);
            Shown(eta * 100, Num(line, "ηp="), 1);
            Shown(ratio, Num(line, "PR="), 2);
            Shown(303 * Math.Pow(ratio, 0.31 / (1.31 * eta)), Num(line, "Td="), 0);
            Shown(q * rho * head / (eta * 0.98), Num(line, "P="), 0);
            Shown((8000 - surge) / surge * 100, Num(line, "Surge margin="), 0);
            // The map: four speed lines of six points.
            Assert.StartsWith("grid: 24 row(s)", Printed("Editor input: Show Map")[0]);
        }

        [Fact]
        public void ReciprocatingSizingSplitsTheRatioIntoEqualStages()
        {
            // 3000 Nm3/h of natural gas (k 1.27) from 2 to 20 bara: two stages of sqrt(10) at 85 % adiabatic,
            // P = k/(k-1) p_N V_N T1/T_N (r^((k-1)/k) - 1) / 0.85, the second stage cooled to 308 K.
            var printed = Printed("Editor input: Size Compressor");
            var rows = Rows(printed);
            double k = 1.27, r = Math.Sqrt(10);
            double perK = 3000 / 3600.0 * 101325 / 273.15 * k / (k - 1) * (Math.Pow(r, (k - 1) / k) - 1) / 0.85 / 1000;
            Assert.Equal(2, rows.Length);
            Shown(r, Num(rows[0][3], ""), 2);
            Shown(303 * Math.Pow(r, (k - 1) / k), Num(rows[0][5], ""), 0);
            Shown(1 - 0.12 * (Math.Pow(r, 1 / k) - 1) - 0.05, Num(rows[0][6], ""), 3);
            Shown(perK * 303, Num(rows[0][8], ""), 1);
            Shown(perK * 308, Num(rows[1][8], ""), 1);
            Assert.Contains("2 stages", printed.Last());
            Shown(perK * 611, Num(printed.Last(), "Total power ="), 0);
            Assert.Contains("1 matching frame(s)", printed.Last());
        }

        [Fact]
        public void ReciprocatingSizingReadsThePrefilledKAndZAlikeOnACommaLocale()
        {
            // 3000 Nm3/h from 2 to 20 bara, MW 17.38, the tab's k 1.3 and Z 1.0: German settings size it alike.
            string Size(string culture)
            {
                var was = Thread.CurrentThread.CurrentCulture;
                Thread.CurrentThread.CurrentCulture = new CultureInfo(culture);
                try
                {
                    var w = new StringWriter();
                    F004LifeCycleAssessmentTests.Errors(0, Program.Run("<Host><Plugin>" + typeof(PumpCatalogExtender).Assembly.Location + "</Plugin>" +
                        "<Extender type='EquipmentCatalogHandler' item='Compressor Catalog'/><EditorInput control='Reciprocating Sizing' value='select'/>" +
                        "<EditorInput control='Q (Nm³/h):' value='3000'/><EditorInput control='Ps (bara):' value='2'/><EditorInput control='Pd (bara):' value='20'/>" +
                        "<EditorInput control='MW:' value='17.38'/><EditorInput control='Size Compressor' value='click'/><Release/></Host>", Path.GetTempPath(), w));
                    return w.ToString().Split('\n').Single(l => l.Contains("Total power ="));
                }
                finally { Thread.CurrentThread.CurrentCulture = was; }
            }
            Assert.Equal(Size(""), Size("de-DE"));
        }

        [Fact]
        public void ScrewEvaluationChargesTheMismatchWithTheBuiltInRatio()
        {
            // S-255 (Vi 3.6, 80 %) with 3000 Am3/h of air from 1.013 to 4.5 bara.
            var line = Printed("Editor input: Evaluate", 1)[0];
            double k = 1.4, pr = 4.5 / 1.013, built = Math.Pow(3.6, k), loss = (built - pr) / built * 0.5, eta = 0.80 * (1 - loss);
            Shown(pr, Num(line, "PR="), 2);
            Shown(loss * 100, Num(line, "loss ="), 1);
            Shown(eta * 100, Num(line, "ηs="), 1);
            Shown(3000 / 3600.0 * 1.013e5 * k / (k - 1) * (Math.Pow(pr, (k - 1) / k) - 1) / eta / 1000, Num(line, "P="), 1);
            // Adiabatic with the isentropic efficiency: Td = T1 (1 + (PR^((k-1)/k) - 1) / eta_s).
            Shown(303 * (1 + (Math.Pow(pr, (k - 1) / k) - 1) / eta), Num(line, "Td="), 0);
        }

        [Fact]
        public void CompressorImportWritesTheMapAsCurvesAtEachSpeedLine()
        {
            var k = Obj<Compressor>("K-101");
            Assert.Equal("K-101", k.GraphicObject.Tag);
            Assert.Equal(11000, k.Speed);
            Assert.Equal(Compressor.ProcessPathType.Polytropic, k.ProcessPath);
            Assert.Equal(Compressor.CalculationMode.Curves, k.CalcMode);
            Assert.Equal(new[] { 8800, 9900, 11000, 11550 }, k.Curves.Keys.OrderBy(x => x));
            Assert.Equal(81.2, k.PolytropicEfficiency, 6);
            // The 100 % line read as the window rates it: surge at phi 0.1, and 8000 Am3/h gives the same head.
            var h = k.Curves[11000]["HEAD"];
            Assert.Equal(0.100 * n * d * d * d * 3600, h.X[0], 6);
            int i = h.X.FindIndex(x => x > 8000);
            double t = (8000 - h.X[i - 1]) / (h.X[i] - h.X[i - 1]);
            Assert.Equal(head, h.Y[i - 1] + t * (h.Y[i] - h.Y[i - 1]), 6);
            Assert.Equal("Methane", ((IDictionary<string, object>)k.ExtraProperties)["GasName"]);
        }

        [Fact]
        public void CompressorImportWithTheDialogsDefaultsKeepsTheMapAtTheFramesDesignSpeed()
        {
            // MB-600 (design 8200 rpm): the speed box starts at the machine's maximum; the lines stay at 0.8-1.05 x 8200 rpm.
            var r = Host("<UnitOperation name='K-401' type='Compressor'/><Extender type='EquipmentCatalogHandler' item='Compressor Catalog'/>" +
                "<EditorInput control='Import →' value='click'><Dialog button='Import to Flowsheet'><DialogInput control='Frame:' value='MB-600 (D=600mm, 10500–21000 Am³/h)'/></Dialog>" +
                "<Dialog button='Apply'/><Dialog/></EditorInput>", Path.GetTempPath());
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.Equal(new[] { 6560, 7380, 8200, 8610 }, ((Compressor)r.Flowsheet.SimulationObjects["K-401"]).Curves.Keys.OrderBy(x => x));
        }

        [Fact]
        public void ReliefValveSizingFollowsApi520ForGasAndLiquid()
        {
            var vc = new ValveCatalogService();
            vc.LoadFromJsonString(Res("IndustrialValveCatalog.json"));
            // Set 10 barg, 10 % overpressure. Gas, 10 t/h of air at 300 K: A = W sqrt(T Z / M) / (C Kd P1[kPa]), Kd 0.975.
            double p1 = 11.01325 * 1.1, c = 0.03948 * Math.Sqrt(1.4 * Math.Pow(2 / 2.4, 6));
            var gas = vc.SizePRVGas(10000, 10, 0, 28.96, 300, 1.0, 1.4);
            Assert.Equal(10000 * Math.Sqrt(300 / 28.96) / (c * 0.975 * p1 * 100), gas.RequiredAreaMm2, 6);
            // Liquid, 60 m3/h of water: A = Q sqrt(rho / (2 dP)) / Kd, Kd 0.65, dP to atmosphere.
            var liquid = vc.SizePRVLiquid(60, 10, 0, 1.0);
            Assert.Equal(60 / 3600.0 * Math.Sqrt(1000 / (2 * (p1 - 1.01325) * 1e5)) / 0.65 * 1e6, liquid.RequiredAreaMm2, 6);
            Assert.Equal(new[] { "K", "J" }, new[] { gas.SelectedOrificeLetter, liquid.SelectedOrificeLetter });
        }

        [Fact]
        public void ValveWindowFiltersAndListsPressureTemperatureRatings()
        {
            Assert.Equal(new[] { "GLB-CG" }, Rows(Printed("Editor input: Filter", 1)).Select(x => x[0]));
            // ASME B16.5 group 1.1, class 300, bar gauge (the lowest temperature takes the first rating).
            var ratings = Rows(Printed("Editor input: Class:", 1)).ToDictionary(x => x[0], x => x[1]);
            Assert.Equal(10, ratings.Count);
            Assert.Equal(new[] { "51.1", "51.1", "46.6", "41.9", "28.8" }, new[] { "-29", "38", "100", "250", "425" }.Select(x => ratings[x]));
        }

        [Fact]
        public void ValveWindowOpensWithTheRatingsOfTheFirstClass()
        {
            var r = Program.Run("<Host><Plugin>" + typeof(PumpCatalogExtender).Assembly.Location + "</Plugin>" +
                "<Extender type='EquipmentCatalogHandler' item='Valve Catalog'/><EditorInput control='P-T Ratings' value='select'/></Host>", Path.GetTempPath(), new StringWriter());
            try
            {
                F004LifeCycleAssessmentTests.Errors(0, r);
                IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
                var page = All(Application.OpenForms.OfType<ValveCatalogManager>().Single()).OfType<TabPage>().Single(t => t.Text == "P-T Ratings");
                Assert.Equal(10, page.Controls.OfType<DataGridView>().Single().Rows.Count);
            }
            finally { Program.Run("<Host><CloseEditors/></Host>", Path.GetTempPath(), new StringWriter()); }
        }

        [Fact]
        public void IsaSizingGivesCvChokedFlowAndMatchesForLiquidGasAndSteam()
        {
            var liquid = Printed("Editor input: Size Valve", 0);
            // Liquid: Cv = Q[gpm] sqrt(SG / dP[psi]) = 1.156 Kv, Kv = Q sqrt(SG / dP[bar]).
            Shown(50 * 4.4029 * Math.Sqrt(1 / (3 * 14.5038)), Num(liquid.Last(), "Cv req ="), 1);
            Shown(50 * Math.Sqrt(1 / 3.0), Num(liquid.Last(), "Kv ="), 1);
            Assert.Contains("Choked: No", liquid.Last());
            Assert.Equal(new[] { "GLB-CG", "2", "56", "59.6%" }, Rows(liquid)[0].Take(5).Where((x, j) => j != 1));
            // Flashing water (pv 2 bar of pc 220.64): dP is capped at FL^2 (p1 - FF pv), FF = 0.96 - 0.28 sqrt(pv/pc).
            var flashing = Printed("Editor input: Size Valve", 1).Last();
            double dpMax = 0.81 * (10 - (0.96 - 0.28 * Math.Sqrt(2 / 220.64)) * 2);
            Shown(dpMax, Num(flashing, "ΔP_allow ="), 2);
            Shown(50 * 4.4029 * Math.Sqrt(1 / (dpMax * 14.5038)), Num(flashing, "Cv req ="), 1);
            Assert.Contains("Choked: YES", flashing);
            // Gas: W = 94.8 Cv Y p1 sqrt(x M / (T Z)), Y = 1 - x / (3 Fgamma xT), Fgamma = gamma / 1.4, xT 0.7.
            var gas = Printed("Editor input: Size Valve", 2).Last();
            double xc = 1.27 / 1.4 * 0.7, y = 1 - 0.25 / (3 * xc);
            Shown(5000 / (94.8 * y * 20 * Math.Sqrt(0.25 * 17.38 / (300 * 0.95))), Num(gas, "Cv req ="), 1);
            Assert.Contains("Choked: No", gas);
            // Steam (gamma 1.135): x = 0.6 passes Fgamma xT, so x is capped there and Y = 2/3.
            var steam = Printed("Editor input: Size Valve", 3).Last();
            xc = 1.135 / 1.4 * 0.7;
            Shown(2000 / (94.8 * 2 / 3.0 * 10 * Math.Sqrt(xc * 18.015 / 453.03)), Num(steam, "Cv req ="), 1);
            Assert.Contains("Choked: YES", steam);
        }

        [Fact]
        public void ValveImportWritesKvCharacteristicAndOpening()
        {
            var v = Obj<Valve>("FV-101");
            Assert.Equal("FV-101", v.GraphicObject.Tag);
            Assert.Equal(56 * 0.865, v.Kv, 6);
            Assert.Equal(Valve.FlowCoefficientType.Kv, v.FlowCoefficient);
            Assert.Equal(new[] { 0.9, 0.72, 100 }, new[] { v.FL, v.xT, v.OpeningPct });
            Assert.Equal(Valve.CalculationMode.OpeningbyCv, v.CalcMode);
            Assert.True(v.EnableOpeningKvRelationship);
            // The equal-percentage trim.
            Assert.Equal(Valve.OpeningKvRelationshipType.Logarithmic, v.DefinedOpeningKvRelationShipType);
            Assert.Equal(300, ((IDictionary<string, object>)v.ExtraProperties)["PressureClass"]);
        }

        [Fact]
        public void ReleaseClosesTheThreeCatalogueWindows()
        {
            Assert.Equal(3, Regex.Matches(Out, "Window opened: \"(Pump|Compressor|Valve) Catalog Manager").Count);
            Assert.Contains("Released 3 extender item(s); windows open: none", Out);
        }
    }
}
