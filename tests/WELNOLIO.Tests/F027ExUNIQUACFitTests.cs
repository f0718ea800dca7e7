using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.ExUNIQUACFit;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Fitting.ExUNIQUAC;
using WELNOLIO.Host;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F027ExUNIQUACFitTests
    {
        [Fact]
        public void FitterTakesTheIonsFromTheDatabaseFitsTheNaClPairsAndSavesTheSidecar()
        {
            const string sidecar = "/tmp/027-ExtendedUNIQUAC_Parameters_user.json";
            File.Delete(sidecar);
            var output = new StringWriter();
            var r = F004LifeCycleAssessmentTests.Example("027-exuniquac-fit.xml", typeof(ExUNIQUACFitHandler).Assembly, output);
            Assert.True(r.Errors == 0, output.ToString());
            Assert.Equal(3, Regex.Matches(output.ToString(), "Dialog opened:").Count);

            var json = JObject.Parse(File.ReadAllText(sidecar));
            var pairs = (JObject)json["interaction_parameters"];
            Assert.Equal(new[] { "H2O|Na+", "H2O|Cl-", "Na+|Cl-" }, pairs.Properties().Select(p => p.Name));
            Assert.All(pairs.Properties(), p => Assert.NotNull(p.Value["u0"]));
            // From 0.0096 (the database's Thomsen pairs) to 0.0080 with the database's r, q of Na+ and Cl-
            // (picked from its ions); with the ion lists left empty they stay 1 and the fit ends at 0.068.
            Assert.InRange((double)json["_metadata"]["chi2"], 0, 0.009);
        }

        [Fact]
        public void ListedParameterStartsKeepTheirValuesOnACommaDecimalLocale()
        {
            var culture = CultureInfo.CurrentCulture;
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                using (var form = new FormExUNIQUACFit())
                {
                    const BindingFlags own = BindingFlags.NonPublic | BindingFlags.Instance;
                    var grid = (DataGridView)typeof(FormExUNIQUACFit).GetField("_gridParams", own).GetValue(form);
                    // A row as "Populate parameter list" writes it: the database's u0 of H2O-Na+ and the bounds.
                    grid.Rows.Add("H2O", "Na+", "u0", 733.286, -5000.5, 5000d, true);
                    var core = (FittingCoreExUNIQUAC)typeof(FormExUNIQUACFit).GetMethod("BuildCore", own).Invoke(form, null);
                    Assert.Equal(733.286, core.Parameters[0].Initial);
                    Assert.Equal(-5000.5, core.Parameters[0].Lower);
                }
            }
            finally { CultureInfo.CurrentCulture = culture; }
        }

        // The example run from this build's plug-in, with one text of it replaced.
        static HostRun RunExample(string text, string replacement)
        {
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            var xml = File.ReadAllText(Path.Combine(dir, "examples", "027-exuniquac-fit.xml"))
                .Replace("027_WELNOLIOExtensionsPropertyPackag/src/bin/Debug/WELNOLIO.Extensions.PropertyPackages.Electrolytes.ExUNIQUACFit.dll", typeof(ExUNIQUACFitHandler).Assembly.Location)
                .Replace(text, replacement);
            return Program.Run(xml, Path.Combine(dir, "examples"), new StringWriter());
        }

        [Fact]
        public void TheSidecarNamesTheFittedValuesAsTheFitRanThoughTheGridChangedAfter()
        {
            const string sidecar = "/tmp/027-ExtendedUNIQUAC_Parameters_user.json";
            File.Delete(sidecar);
            var r = RunExample("<EditorInput control=\"Save", "<EditorInput control=\"_gridParams\" row=\"H2O\" column=\"6\" value=\"false\" /><EditorInput control=\"Save");
            Assert.True(r.Errors == 0, r.Out.ToString());
            // H2O-Na+ u0 unticked after the fit: the three fitted pairs are still written, each with its own u0.
            var pairs = (JObject)JObject.Parse(File.ReadAllText(sidecar))["interaction_parameters"];
            Assert.Equal(new[] { "H2O|Na+", "H2O|Cl-", "Na+|Cl-" }, pairs.Properties().Select(p => p.Name));
        }

        [Fact]
        public void AWholeNumberSpinnerStepsByOne()
        {
            using (var form = new FormExUNIQUACFit())
            {
                const BindingFlags own = BindingFlags.NonPublic | BindingFlags.Instance;
                ((NumericUpDown)typeof(FormExUNIQUACFit).GetField("_numNuPlus", own).GetValue(form)).UpButton();
                var core = (FittingCoreExUNIQUAC)typeof(FormExUNIQUACFit).GetMethod("BuildCore", own).Invoke(form, null);
                Assert.Equal(2, core.System.NuPlus);  // one arrow click on nu+ from 1 (was 1.1: shown as 1, read as 1)
            }
        }

        [Fact]
        public void ASidecarPathThatCannotBeWrittenIsReportedNotThrown()
        {
            var r = RunExample("/tmp/027-ExtendedUNIQUAC_Parameters_user.json", "/tmp/027-no-such-folder/ExtendedUNIQUAC_Parameters_user.json");
            // A folder that is not there: the save shows a message box (answered OK), as a failed load does.
            Assert.True(r.Errors == 0, r.Out.ToString());
            Assert.Equal(4, Regex.Matches(r.Out.ToString(), "Dialog opened:").Count);
        }
    }
}
