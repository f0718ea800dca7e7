/*
 * Runs the built host under mono as a separate process with no display, feeding it an example
 * input from the repository, and checks that it exits with code zero and prints exactly four lines
 * that begin "== S1 ".
 */
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;
using WELNOLIO.Host;
using Xunit;

namespace WELNOLIO.Tests
{
    public class HostTests
    {
        [Fact]
        public void HostRunsAnInputWithNoWindowWithoutADisplay()
        {
            var dir = Path.GetDirectoryName(typeof(Program).Assembly.Location);
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            var psi = new ProcessStartInfo("mono", "\"" + typeof(Program).Assembly.Location + "\" examples/host-material-stream.xml")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, WorkingDirectory = dir };
            // Without DISPLAY, the child has no display to open a window on.
            psi.EnvironmentVariables.Remove("DISPLAY");
            using (var p = Process.Start(psi))
            {
                var output = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
                p.WaitForExit();
                // The combined output becomes the failure message.
                Assert.True(p.ExitCode == 0, output);
                // Multiline lets ^ match at each line start, so this counts lines.
                Assert.Equal(4, Regex.Matches(output, "^== S1 ", RegexOptions.Multiline).Count);
            }
        }
    }
}
