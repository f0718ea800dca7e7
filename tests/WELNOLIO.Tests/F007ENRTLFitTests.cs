using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.ENRTLFit;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting.ENRTL;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.FittingData;
using WELNOLIO.Host;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F007ENRTLFitTests
    {
        [Fact]
        public void FitterLoadsTheDatabaseASampleAndACsvThenFitsNaClAndSavesTheSidecar()
        {
            const string sidecar = "/tmp/007-enrtl_parameters_user.json";
            File.Delete(sidecar);
            var output = new StringWriter();
            var r = F004LifeCycleAssessmentTests.Example("007-enrtl-fit.xml", typeof(ENRTLFitHandler).Assembly, output);
            Assert.True(r.Errors == 0, output.ToString());
            // The window and the two file dialogs, no message box (a failed load, run or save shows one).
            Assert.Equal(3, Regex.Matches(output.ToString(), "Dialog opened:").Count);

            // chi2 of the database's NaCl taus (Chen et al. 1982) on the CSV's points, where the fit starts.
            var core = new FittingCoreENRTL { System = new SaltSystem { CationName = "Na+", CationCharge = 1, NuPlus = 1, AnionName = "Cl-", AnionCharge = -1, NuMinus = 1 } };
            core.Parameters.Add(new FitParameter { Name = "tau_wca" });
            core.Parameters.Add(new FitParameter { Name = "tau_caw" });
            foreach (var row in FittingSamples.LoadFile(Path.Combine(r.BaseDir, "007-nacl-25c.csv")))
                core.Data.Add(new DataPoint { Molality = row.Molality, HasGamma = row.Gamma.HasValue, GammaPm = row.Gamma ?? 0, HasPhi = row.Phi.HasValue, Phi = row.Phi ?? 0, HasSolubility = row.Ksp.HasValue, Ksp = row.Ksp ?? 0 });
            double start = core.Objective(new[] { 8.885, -4.549 });

            var json = JObject.Parse(File.ReadAllText(sidecar));
            Assert.Equal("NaCl", (string)json["_metadata"]["salt"]);
            // Falls, and to ~2 % on gamma+- and phi (with the solvent's long-range term ~1/170 of Chen's
            // the fit could not follow phi and stayed at 0.13).
            Assert.InRange((double)json["_metadata"]["chi2"], 0, System.Math.Min(start / 1.5, 0.02));
            Assert.InRange((double)json["fitted_parameters"]["tau_wca"], 8.5, 9.5);
            Assert.InRange((double)json["fitted_parameters"]["tau_caw"], -5.0, -4.2);
        }

        [Fact]
        public void OnACommaLocaleTheFitStartsFromTheParameterGridsValues()
        {
            const string sidecar = "/tmp/007-enrtl_parameters_user.json";
            File.Delete(sidecar);
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try { F004LifeCycleAssessmentTests.Example("007-enrtl-fit.xml", typeof(ENRTLFitHandler).Assembly); }
            finally { Thread.CurrentThread.CurrentCulture = culture; }
            // Started from the database's 8.885 and -4.549, not from 0 (which ends near tau_wca = -6).
            Assert.InRange((double)JObject.Parse(File.ReadAllText(sidecar))["fitted_parameters"]["tau_wca"], 8.5, 9.5);
        }

        // The example run from this build's plug-in, with one text of it replaced.
        static HostRun RunExample(string text, string replacement)
        {
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            var xml = File.ReadAllText(Path.Combine(dir, "examples", "007-enrtl-fit.xml"))
                .Replace("007_WELNOLIOExtensionsPropertyPackag/src/bin/Debug/WELNOLIO.Extensions.PropertyPackages.Electrolytes.ENRTLFit.dll", typeof(ENRTLFitHandler).Assembly.Location)
                .Replace(text, replacement);
            return Program.Run(xml, Path.Combine(dir, "examples"), new StringWriter());
        }

        [Fact]
        public void AWholeNumberSpinnerStepsByOne()
        {
            using (var form = new FormENRTLFit())
            {
                const BindingFlags own = BindingFlags.NonPublic | BindingFlags.Instance;
                ((NumericUpDown)typeof(FormENRTLFit).GetField("_numZPlus", own).GetValue(form)).UpButton();
                var core = (FittingCoreENRTL)typeof(FormENRTLFit).GetMethod("BuildCore", own).Invoke(form, null);
                Assert.Equal(2.0, core.System.CationCharge);  // one arrow click on z+ from 1 (was 1.1, shown as 1)
            }
        }

        [Fact]
        public void TheSidecarNamesTheFittedValuesAsTheFitRanThoughTheGridChangedAfter()
        {
            const string sidecar = "/tmp/007-enrtl_parameters_user.json";
            File.Delete(sidecar);
            var r = RunExample("<EditorInput control=\"Save", "<EditorInput control=\"_gridParams\" row=\"tau_wca\" column=\"4\" value=\"false\" /><EditorInput control=\"Save");
            Assert.True(r.Errors == 0, r.Out.ToString());
            // tau_wca unticked after the fit: each fitted value still under its own name (tau_caw took tau_wca's 9.08).
            var fit = JObject.Parse(File.ReadAllText(sidecar))["fitted_parameters"];
            Assert.InRange((double)fit["tau_wca"], 8.5, 9.5);
            Assert.InRange((double)fit["tau_caw"], -5.0, -4.2);
        }

        [Fact]
        public void ASidecarPathThatCannotBeWrittenIsReportedNotThrown()
        {
            var r = RunExample("/tmp/007-enrtl_parameters_user.json", "/tmp/007-no-such-folder/enrtl_parameters_user.json");
            // A folder that is not there: the save shows a message box (answered OK), as a failed load does.
            Assert.True(r.Errors == 0, r.Out.ToString());
            Assert.Equal(4, Regex.Matches(r.Out.ToString(), "Dialog opened:").Count);
        }
    }
}
