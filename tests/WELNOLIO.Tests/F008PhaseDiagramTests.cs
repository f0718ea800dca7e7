using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram;
using WELNOLIO.Host;
using WELNOLIO.Interfaces;
using WELNOLIO.Thermodynamics.PropertyPackages;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F008PhaseDiagramTests
    {
        /// <summary>examples/008-phase-diagrams.xml with its plug-ins (026's package, 008) from the tests' folder.</summary>
        static string Example(bool withWindow = true)
        {
            var doc = XDocument.Load(Path.Combine(F026Dir(), "008-phase-diagrams.xml"));
            foreach (var p in doc.Root.Elements("Plugin")) p.Value = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Path.GetFileName(p.Value));
            if (!withWindow) doc.Root.Elements("Extender").Remove();
            return doc.ToString();
        }

        static string F026Dir()
        {
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            return Path.Combine(dir, "examples");
        }

        /// <summary>The rows of an exported CSV (header skipped), cut at the commas.</summary>
        static string[][] Csv(string file) => File.ReadAllLines(file).Skip(1).Select(l => l.Split(',')).ToArray();

        static double D(string s) => double.Parse(s, CultureInfo.InvariantCulture);

        [Fact]
        public void AnalyserComputesPlotsAndExportsTheFourDiagramsOfANaClKClBrine()
        {
            foreach (var f in Directory.GetFiles("/tmp", "008-*")) File.Delete(f);
            var output = new StringWriter();
            var r = Program.Run(Example(), F026Dir(), output);
            Assert.True(r.Errors == 0, output.ToString());
            // The window and the seven export dialogs, no message box (an error or "no chart" shows one).
            Assert.Equal(8, Regex.Matches(output.ToString(), "Dialog opened:").Count);
            foreach (var png in new[] { "solubility", "activity", "binary", "ternary" }) Assert.True(new FileInfo("/tmp/008-" + png + ".png").Length > 10000, png);

            // NaCl solubility at 20 C (6.14 mol/kg measured; this model's 25 C taus are fitted to 4 mol/kg).
            Assert.InRange(D(Csv("/tmp/008-solubility.csv").Single(x => D(x[0]) == 20)[1]), 6.0, 7.0);
            // gamma+- of NaCl at 1 mol/kg, 25 C: Robinson & Stokes 0.657.
            Assert.InRange(D(Csv("/tmp/008-activity.csv").Single(x => D(x[0]) == 1)[3]), 0.64, 0.67);
            // The ice line at 0.8745 mol/kg NaCl: -3.0 C measured; both salt branches end at a eutectic below -5 C.
            var bin = Csv("/tmp/008-binary.csv");
            Assert.Equal(-3.0, D(bin.Single(x => x[0] == "Ice (Sodium ion/Chloride ion)" && x[3] == "0.8745")[1]), 1);
            Assert.All(new[] { "NaCl", "KCl" }, s => Assert.Contains(bin, x => x[0] == s && D(x[1]) < -5));
        }

        [Fact]
        public void TernaryMapTakesEachRegionFromTheGivenSolution()
        {
            var r = Program.Run(Example(false), F026Dir(), new StringWriter());
            var pp = r.Flowsheet.PropertyPackages.Values.OfType<BaseElectrolytePropertyPackage>().Single();
            pp.CurrentMaterialStream = (IMaterialStream)r.Flowsheet.SimulationObjects["Brine"];
            var map = PhaseDiagramCalculator.CalcTernaryPhaseDiagram(pp, "Sodium chloride", "Sodium ion", "Chloride ion", 1, 1,
                "Potassium chloride", "Potassium ion", "Chloride ion", 1, 1, 298.15, 101325, 10, 7, 4);
            // Cells at m1 = 1.25..8.75, m2 = 0.875..6.125 mol/kg: dilute, NaCl past saturation, KCl past it, both.
            int Region(double m1, double m2) => map.Points.Single(p => p.M1 == m1 && p.M2 == m2).Region;
            Assert.Equal(new[] { 0, 1, 2, 3 }, new[] { Region(1.25, 0.875), Region(8.75, 0.875), Region(1.25, 6.125), Region(8.75, 6.125) });
        }
    }
}
