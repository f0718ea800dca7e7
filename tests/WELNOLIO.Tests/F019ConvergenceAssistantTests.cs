// 019: the convergence assistant's solution providers (NeqSim, ThermoPack, the learned models, online) behind the main
// provider's subscription check, and the data generation and training the learned models rest on.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using WELNOLIO.AI.ConvergenceAssistant;
using WELNOLIO.AI.ConvergenceAssistant.Classes;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;
using Xunit;

namespace WELNOLIO.Tests
{
    /// <summary>
    /// Every test shares one static Settings object, so the subscription test restores the
    /// assistance level in a finally block and the tests that run after it still see Advanced.
    /// </summary>
    public class F019ConvergenceAssistantTests
    {
        /// <summary>
        /// The tests index response arrays by the same position as this list, so K-values and vapor
        /// flows at index i belong to Gas[i].
        /// </summary>
        static readonly string[] Gas = { "Methane", "Ethane", "Propane", "N-butane" };
        /// <summary>
        /// The mole fractions sum to 1 (0.8 + 0.1 + 0.06 + 0.04). That makes the sum of a
        /// response's vapor molar flows the vapor fraction itself, which the sums below rely on.
        /// </summary>
        static readonly double[] Z = { 0.8, 0.1, 0.06, 0.04 };
        /// <summary>
        /// A fresh GUID makes the home directory unique to each run under the temp folder.
        /// </summary>
        static readonly ManagerSettings Settings = new ManagerSettings
        {
            HomeDirectory = Path.Combine(Path.GetTempPath(), "f019-ace-" + Guid.NewGuid().ToString("N")),
            AssistanceLevel = (int)IManagerSettings.AssistanceLevels.Advanced,
            ProcessDataNumberOfPoints = 3, PTFlashTrainThreshold = 100, PVFlashTrainThreshold = 100, ModelTrainingIterations = 1500,
        };

        /// <summary>
        /// This runs before any test touches the class and makes Settings the very object Manager
        /// reads. That is why changing Settings.AssistanceLevel below changes what the providers
        /// see.
        /// </summary>
        static F019ConvergenceAssistantTests() { Manager.Settings = Settings; }

        /// <summary>
        /// Climbs from the test binaries' folder one parent at a time until a child named examples
        /// exists. If no ancestor has one, GetDirectoryName returns null at the root and
        /// Path.Combine throws.
        /// </summary>
        static string Examples()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            return Path.Combine(dir, "examples");
        }

        /// <summary>
        /// Builds a request for the shared gas. Pass null for the variable the request type solves
        /// for (P in a TV flash, T in a PV flash), and vf 0 or 1 to ask for a bubble or a dew
        /// point.
        /// </summary>
        static ConvergenceHelperRequest Request(ConvergenceHelperRequestType type, double? T, double? P, double vf = 0, string model = "Peng-Robinson (PR)") =>
            new ConvergenceHelperRequest { RequestType = type, ModelName = model, CompoundNames = Gas, MixtureMolarFlows = Z, Temperature = T, Pressure = P, VaporMolarFraction = vf };

        [Fact]
        public void MainProviderRefusesWithoutSubscriptionOnceAssistanceIsOn()
        {
            var main = new MainSolutionProvider();
            var env = new PhaseEnvelopeRequest { ModelName = "PR", CompoundNames = Gas, MolarComposition = Z };
            // While Settings holds Advanced, both entry points throw, and the message names the
            // subscription that is needed.
            Assert.Contains("Premium Supporter subscription", Assert.Throws<Exception>(() => main.GetSolutionEstimate(Request(ConvergenceHelperRequestType.TVFlash, 200, null))).Message);
            Assert.Contains("Premium Supporter subscription", Assert.Throws<Exception>(() => main.GetPhaseEnvelope(env)).Message);
            // At level 0 the same estimate call returns null instead of throwing.
            Settings.AssistanceLevel = 0;
            try { Assert.Null(main.GetSolutionEstimate(Request(ConvergenceHelperRequestType.TVFlash, 200, null))); }
            finally { Settings.AssistanceLevel = (int)IManagerSettings.AssistanceLevels.Advanced; }
        }

        // Both Peng-Robinson providers answer the same flash and saturation points, in K and Pa.
        [Fact]
        public void NeqSimAndThermoPackAgreeOnFlashAndSaturationPoints()
        {
            var neqsim = new NeqSimSolutionProvider();
            var tp = new ThermoPackSolutionProvider();
            // The two providers are asked for the same flash at 220 K and 3e6 Pa through different
            // request types, TPFlash and TwoPhaseTPVFEstimate.
            var n = (ConvergenceHelperResponse)neqsim.GetSolutionEstimate(Request(ConvergenceHelperRequestType.TPFlash, 220, 3e6));
            var t = (ConvergenceHelperResponse)tp.GetSolutionEstimate(Request(ConvergenceHelperRequestType.TwoPhaseTPVFEstimate, 220, 3e6));
            // Because Z totals 1, summing the vapor flows gives the vapor fraction; 0.7827 is
            // matched to 3 decimals.
            Assert.Equal(0.7827, t.VaporMolarFlows.Sum(), 3);
            Assert.Equal(t.VaporMolarFlows.Sum(), n.VaporMolarFlows.Sum(), 3);
            // For each compound, the ratio of the two providers' K-values must round to 1.00.
            for (int i = 0; i < Gas.Length; i++) Assert.Equal(1, n.KValuesVL1[i] / t.KValuesVL1[i], 2);

            // A TV flash with vf 0 at 200 K gives the bubble pressure, and with vf 1 at 250 K the
            // dew pressure. ThermoPack's VaporPFEstimate answers the same two questions below.
            double bubbleP = ((ConvergenceHelperResponse)neqsim.GetSolutionEstimate(Request(ConvergenceHelperRequestType.TVFlash, 200, null, 0))).Pressure;
            double dewP = ((ConvergenceHelperResponse)neqsim.GetSolutionEstimate(Request(ConvergenceHelperRequestType.TVFlash, 250, null, 1))).Pressure;
            Assert.Equal(1, bubbleP / ((ConvergenceHelperResponse)tp.GetSolutionEstimate(Request(ConvergenceHelperRequestType.VaporPFEstimate, 200, null, 0))).Pressure, 2);
            Assert.Equal(1, dewP / ((ConvergenceHelperResponse)tp.GetSolutionEstimate(Request(ConvergenceHelperRequestType.VaporPFEstimate, 250, null, 1))).Pressure, 2);
            // At 3e6 Pa each provider computes one saturation temperature, and the other provider
            // is checked against it, crossing over between bubble and dew.
            double bubbleT = ((ConvergenceHelperResponse)neqsim.GetSolutionEstimate(Request(ConvergenceHelperRequestType.PVFlash, null, 3e6, 0))).Temperature;
            double dewT = ((ConvergenceHelperResponse)tp.GetSolutionEstimate(Request(ConvergenceHelperRequestType.VaporTPFEstimate, null, 3e6, 1))).Temperature;
            // Precision 0 compares both temperatures after rounding them to whole kelvin.
            Assert.Equal(bubbleT, ((ConvergenceHelperResponse)tp.GetSolutionEstimate(Request(ConvergenceHelperRequestType.VaporTPFEstimate, null, 3e6, 0))).Temperature, 0);
            Assert.Equal(dewT, ((ConvergenceHelperResponse)neqsim.GetSolutionEstimate(Request(ConvergenceHelperRequestType.PVFlash, null, 3e6, 1))).Temperature, 0);
            // These ranges put the bubble point below and the dew point above the 220 K used for
            // the two-phase flash.
            Assert.InRange(bubbleT, 180, 190);
            Assert.InRange(dewT, 270, 280);
            // A compound ThermoPack has no identifier for gives the empty answer, wherever it stands in the list.
            var unknown = Request(ConvergenceHelperRequestType.TwoPhaseTPVFEstimate, 220, 3e6);
            // Positions 0, 1 and 3 put the unknown compound first, second and last.
            foreach (int at in new[] { 0, 1, 3 })
            {
                // The name list is rebuilt from Gas on each pass, so exactly one name differs.
                unknown.CompoundNames = Gas.Select((c, i) => i == at ? "Sodium ion" : c).ToArray();
                // The response itself is not null, since its property is read; only its K-values
                // are null.
                Assert.Null(((ConvergenceHelperResponse)tp.GetSolutionEstimate(unknown)).KValuesVL1);
            }
        }

        [Fact]
        public void PhaseEnvelopesFromThermoPackAndNeqSim()
        {
            var req = new PhaseEnvelopeRequest { ModelName = "Peng-Robinson (PR)", CompoundNames = Gas, MolarComposition = Z };
            var t = (PhaseEnvelopeResult)new ThermoPackSolutionProvider().GetPhaseEnvelope(req);
            var n = (PhaseEnvelopeResult)new NeqSimSolutionProvider().GetPhaseEnvelope(req);
            // The first entry of the first critical point is its temperature.
            double Tc = t.CriticalPoints[0][0];
            Assert.InRange(Tc, 230, 260);
            // Every bubble temperature lies below Tc and ThermoPack's dew branch starts at or
            // above it, so its dew list begins on the critical side.
            Assert.True(t.BubbleTemperatures.All(T => T < Tc) && t.DewTemperatures.First() >= Tc);
            Assert.Equal(n.BubbleTemperatures[0], t.BubbleTemperatures[0], 0);
            // NeqSim's first dew point matches ThermoPack's last, so the two providers list the
            // dew branch in opposite orders.
            Assert.Equal(n.DewTemperatures[0], t.DewTemperatures.Last(), 0);
            // NeqSim's bubble branch begins at 1e5 Pa.
            Assert.Equal(1e5, n.BubblePressures[0], 0);
            Assert.InRange(t.DewPressures.Max(), 9e6, 1.1e7);
        }

        // Data generated on a Host flowsheet is recorded by the Manager; the models trained on it estimate a
        // new flash of the same package as the flash itself gives it.
        [Fact]
        public void LearnedModelEstimatesAfterTrainingOnGeneratedData()
        {
            var ai = new AISolutionProvider();
            var tpreq = new ConvergenceHelperRequest { RequestType = ConvergenceHelperRequestType.TPFlash, ModelName = "Raoult's Law", CompoundNames = Gas,
                MixtureMolarFlows = new[] { 0.7, 0.15, 0.1, 0.05 }, Temperature = 225, Pressure = 2.1e6 };
            // Before any training there is no learned estimate for this package, so the answer is
            // null.
            Assert.Null(ai.GetSolutionEstimate(tpreq));

            // Runs the example flowsheet through the Host; the resulting flowsheet is handed to
            // the generator.
            var run = WELNOLIO.Host.Program.RunFile(Path.Combine(Examples(), "019-flowsheet.xml"), TextWriter.Null);
            // Taking the count before generation lets the check below count only the new records.
            int before = Manager.Database.Count;
            // Completion is signalled through JobFinished, which sets this event; the wait below
            // gives the job up to 120 s.
            var done = new ManualResetEventSlim();
            var gen = new BatchDataGenerator { JobFinished = () => done.Set() };
            gen.BatchGenerateDataComps(run.Flowsheet, new CancellationTokenSource());
            Assert.True(done.Wait(120000));
            // At least 2 * 4 * 27 = 216 new records must have been added.
            Assert.True(Manager.Database.Count - before >= 2 * 4 * 27);
            Assert.True(File.Exists(Manager.DatabaseFile));

            var trained = new ManualResetEventSlim();
            // JobFinished is static on ModelUpdater, so it is assigned before UpdateAll starts the
            // job.
            ModelUpdater.JobFinished = () => trained.Set();
            // Trains only for these four compounds and the Raoult's Law package, the pair tpreq
            // asks about.
            ModelUpdater.UpdateAll(new CancellationTokenSource(), Gas.ToList(), new[] { "Raoult's Law" }.ToList());
            Assert.True(trained.Wait(120000));

            var est = (ConvergenceHelperResponse)ai.GetSolutionEstimate(tpreq);
            // The Host flashes the same stream directly with the Raoult package, giving the
            // reference the learned estimate must reproduce.
            var check = WELNOLIO.Host.Program.Run("<Host><Compounds>Methane, Ethane, Propane, N-butane</Compounds><PropertyPackage name='Raoult'/>" +
                "<MaterialStream name='S' T='225' P='2100000' molarflow='1' composition='Methane:0.7, Ethane:0.15, Propane:0.1, N-butane:0.05'/><Calculate/></Host>",
                Examples(), TextWriter.Null);
            var s = (WELNOLIO.Thermodynamics.Streams.MaterialStream)check.Flowsheet.SimulationObjects["S"];
            // The feed totals 1 (0.7 + 0.15 + 0.1 + 0.05), so the phase's molar fraction must
            // equal the summed vapor flows to 2 decimals.
            Assert.Equal(s.Phases[2].Properties.molarfraction.Value, est.VaporMolarFlows.Sum(), 2);
            var y = s.Phases[2].Compounds.Values.Select(c => c.MoleFraction.Value).ToArray();
            var x = s.Phases[3].Compounds.Values.Select(c => c.MoleFraction.Value).ToArray();
            // The flash's own K-value for compound i is y[i]/x[i], and each learned K must lie
            // within 5 % of it.
            for (int i = 0; i < Gas.Length; i++) Assert.InRange(est.KValuesVL1[i] / (y[i] / x[i]), 0.95, 1.05);

            // A PV flash at vf 0 asks for the bubble temperature at 1.6e6 Pa of a feed not used
            // above.
            var pv = (ConvergenceHelperResponse)ai.GetSolutionEstimate(new ConvergenceHelperRequest { RequestType = ConvergenceHelperRequestType.PVFlash,
                ModelName = "Raoult's Law", CompoundNames = Gas, MixtureMolarFlows = new[] { 0.2, 0.3, 0.3, 0.2 }, Pressure = 1.6e6, VaporMolarFraction = 0 });
            // At a bubble point the sum of K[i] * z[i] is 1, here with z = 0.2, 0.3, 0.3, 0.2,
            // checked to one decimal.
            Assert.Equal(1, pv.KValuesVL1.Select((k, i) => k * new[] { 0.2, 0.3, 0.3, 0.2 }[i]).Sum(), 1);
        }

        // The online provider, run by the example program, sends its request to the estimate server stand-in, which
        // decodes it and answers; the provider returns that answer. The stand-in's self-signed certificate is trusted
        // as an operator trusts one (cert-sync --user), in a trust store of that run's own (XDG_CONFIG_HOME in a
        // folder deleted after).
        [Fact]
        public void OnlineProviderRequestReachesTheServerDecodedAndItsAnswerComesBack()
        {
            // The repository root is the parent of examples. The working folder is unique per run
            // and holds the certificate, the input file and that run's trust store.
            string repo = Path.GetDirectoryName(Examples()), dir = Path.Combine(Path.GetTempPath(), "f019-online-" + Guid.NewGuid().ToString("N"));
            string crt = Path.Combine(dir, "server.crt"), input = Path.Combine(dir, "online.xml");
            Directory.CreateDirectory(dir);
            // One TPFlash estimate at 220 K and 3e6 Pa with the shared gas and composition,
            // addressed to the online provider.
            File.WriteAllText(input, "<Assistant><Estimate provider='OnlineServerSolutionProvider' type='TPFlash' model='Peng-Robinson (PR)' " +
                "compounds='Methane, Ethane, Propane, N-butane' z='0.8,0.1,0.06,0.04' T='220' P='3000000'/></Assistant>");
            Process server = null;
            try
            {
                // The code's port (7182) is fixed: another test run's server may hold it for a moment.
                for (int i = 0; i < 60 && server == null; i++)
                {
                    server = Start("python3", Path.Combine(repo, "stubs", "EstimateServer", "estimate_server.py") + " --certout " + crt, dir);
                    // A server whose first output line does not start with listening is dropped,
                    // and another is started after a pause.
                    if (server.StandardOutput.ReadLine()?.StartsWith("listening") != true) { server = null; Thread.Sleep(1000); }
                }
                Assert.NotNull(server);
                // cert-sync inherits XDG_CONFIG_HOME = dir from Start, so the certificate lands in
                // that folder's store. The message must report exactly one new root.
                Assert.Contains("1 new root certificates were added", Output(Start("cert-sync", "--user " + crt, dir), out _));
                // Runs the example program's assembly under mono with the input file. Output waits
                // for it to exit and returns everything it printed.
                string output = Output(Start("mono", typeof(ConvergenceAssistantExample.Program).Assembly.Location + " " + input, dir), out int exit);
                // On failure the program's whole output becomes the assertion message.
                Assert.True(exit == 0 && output.Contains("ConvergenceHelperResponse:"), output);
                Assert.Contains("  KValuesVL1 = [", output); // the server's estimate, handed back
            }
            finally
            {
                // Killing the server and deleting the folder also removes the trust store with the
                // added certificate, whether or not the asserts passed.
                server?.Kill();
                Directory.Delete(dir, true);
            }
            // After the kill, the rest of the server's redirected output is read to its end. It
            // must hold the decoded request, with TPFlash sent as RequestType 0.
            Assert.Contains("request (key=YOUR-API-KEY): {\"RequestType\": 0, \"ModelName\": \"Peng-Robinson (PR)\", \"CompoundNames\": [\"Methane\", \"Ethane\", " +
                "\"Propane\", \"N-butane\"], \"MixtureMolarFlows\": [0.8, 0.1, 0.06, 0.04], \"Temperature\": 220.0, \"Pressure\": 3000000.0", server.StandardOutput.ReadToEnd());
        }

        static Process Start(string file, string args, string configHome)
        {
            // No shell is used, so the file starts directly with its arguments. Only standard
            // output is redirected, for Output and the listening check to read.
            var psi = new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardOutput = true };
            // Pointing XDG_CONFIG_HOME at the run's folder confines user-level configuration, the
            // trust store included, to that folder.
            psi.EnvironmentVariables["XDG_CONFIG_HOME"] = configHome;
            return Process.Start(psi);
        }

        static string Output(Process p, out int exit)
        {
            // Reading to the end before WaitForExit keeps the child from blocking on a full output
            // pipe.
            string text = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            exit = p.ExitCode;
            return text;
        }
    }
}
