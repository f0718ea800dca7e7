// 019's example program: runs the steps of an input file (examples/019-convergence-assistant.xml) against the
// convergence assistant: settings, estimates and phase envelopes from a provider, batch data generation on a
// Host flowsheet, model training. Prints every result.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using WELNOLIO.AI.ConvergenceAssistant;
using WELNOLIO.AI.ConvergenceAssistant.Classes;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;

namespace ConvergenceAssistantExample
{
    public static class Program
    {
        private static readonly CultureInfo ci = CultureInfo.InvariantCulture;

        public static int Main(string[] args)
        {
            // args[0] is required. Making the path absolute gives Run an absolute folder, so the
            // flowsheet files named by Generate steps resolve against the input file's folder, not
            // the working directory.
            var file = Path.GetFullPath(args[0]);
            return Run(XElement.Load(file), Path.GetDirectoryName(file), Console.Out);
        }

        /// <summary>Runs each step; returns the number of steps that failed.</summary>
        public static int Run(XElement input, string baseDir, TextWriter o)
        {
            int errors = 0;
            // Each child element of the root is one step, run in document order; steps share state
            // only through the static Manager and ModelUpdater, so a Settings step must come
            // before steps that read the database.
            foreach (var el in input.Elements())
            {
                // Only the first line of the element's XML is echoed as the step header.
                o.WriteLine("== " + el.ToString().Split('\n')[0]);
                // A failing step is counted and reported, and the loop goes on to the next one;
                // the count becomes Main's return value, so the exit code is the number of failed
                // steps.
                try { Step(el, baseDir, o); }
                catch (Exception ex) { errors++; o.WriteLine("ERROR: " + ex.Message); }
            }
            return errors;
        }

        /// <summary>
        /// Returns null for a missing attribute, which the optional T, P and H inputs test for; a
        /// missing required attribute fails at its Split and counts as a step error.
        /// </summary>
        private static string A(XElement el, string name) => (string)el.Attribute(name);

        /// <summary>
        /// Splits on commas and parses with the invariant culture, so "0.25,0.75" gives {0.25,
        /// 0.75} whatever the machine's locale.
        /// </summary>
        private static double[] Numbers(string s) => s.Split(',').Select(v => double.Parse(v, ci)).ToArray();

        /// <summary>
        /// Looks the class up by simple name among all types of the assembly holding
        /// MainSolutionProvider and builds a new instance per step; First throws when no type has
        /// that name.
        /// </summary>
        private static IAIAssistedSolutionProvider Provider(XElement el) =>
            (IAIAssistedSolutionProvider)Activator.CreateInstance(typeof(MainSolutionProvider).Assembly.GetTypes().First(t => t.Name == A(el, "provider")));

        private static void Step(XElement el, string baseDir, TextWriter o)
        {
            switch (el.Name.LocalName)
            {
                case "Settings":
                    // Manager.Settings members (the add-in's ManagerSettings) from the attributes.
                    foreach (var a in el.Attributes())
                    {
                        // An attribute naming no property gives a null p and the step fails; the
                        // value is converted with the invariant culture, so "1.5" or "true" parse
                        // the same everywhere.
                        var p = Manager.Settings.GetType().GetProperty(a.Name.LocalName);
                        p.SetValue(Manager.Settings, Convert.ChangeType(a.Value, p.PropertyType, ci));
                    }
                    // Runs after every attribute is applied, so initialization sees the new
                    // settings.
                    Manager.Initialize();
                    o.WriteLine("Settings set; solver data records: " + Manager.Database.Count);
                    break;
                case "Estimate":
                    // T, P and H stay null when their attribute is absent, while a missing VF
                    // becomes 0.
                    var req = new ConvergenceHelperRequest
                    {
                        RequestType = (ConvergenceHelperRequestType)Enum.Parse(typeof(ConvergenceHelperRequestType), A(el, "type")),
                        ModelName = A(el, "model"),
                        CompoundNames = A(el, "compounds").Split(',').Select(c => c.Trim()).ToArray(),
                        MixtureMolarFlows = Numbers(A(el, "z")),
                        Temperature = A(el, "T") != null ? double.Parse(A(el, "T"), ci) : (double?)null,
                        Pressure = A(el, "P") != null ? double.Parse(A(el, "P"), ci) : (double?)null,
                        MassEnthalpy = A(el, "H") != null ? double.Parse(A(el, "H"), ci) : (double?)null,
                        VaporMolarFraction = A(el, "VF") != null ? double.Parse(A(el, "VF"), ci) : 0,
                    };
                    Print(o, Provider(el).GetSolutionEstimate(req));
                    break;
                case "Envelope":
                    var env = new PhaseEnvelopeRequest
                    {
                        ModelName = A(el, "model"),
                        CompoundNames = A(el, "compounds").Split(',').Select(c => c.Trim()).ToArray(),
                        MolarComposition = Numbers(A(el, "z")),
                    };
                    Print(o, Provider(el).GetPhaseEnvelope(env));
                    break;
                case "Generate":
                    // Builds the flowsheet with the Host, solves it, then runs the batch data generator on it.
                    var run = WELNOLIO.Host.Program.RunFile(Path.Combine(baseDir, A(el, "flowsheet")), TextWriter.Null);
                    int before = Manager.Database.Count;
                    var gen = new BatchDataGenerator();
                    var done = new ManualResetEventSlim();
                    // The handler is attached before generation starts, and Wait blocks until
                    // JobFinished signals, so the count below sees the finished batch.
                    gen.JobFinished = () => done.Set();
                    gen.BatchGenerateDataComps(run.Flowsheet, new CancellationTokenSource());
                    done.Wait();
                    o.WriteLine("Generated solver data: " + (Manager.Database.Count - before) + " records (" + Manager.Database.Count + " in " + Manager.DatabaseFile + ")");
                    // Groups the whole database, not just this step's new records, by request type
                    // and model.
                    foreach (var g in Manager.Database.GroupBy(d => d.Request.RequestType + " / " + d.Request.ModelName))
                        o.WriteLine("  " + g.Key + ": " + g.Count());
                    break;
                case "Train":
                    var finished = new ManualResetEventSlim();
                    // Both callbacks are static and are replaced by each Train step before
                    // UpdateAll starts.
                    ModelUpdater.StatusUpdate = s => o.WriteLine("  " + s);
                    ModelUpdater.JobFinished = () => finished.Set();
                    ModelUpdater.UpdateAll(new CancellationTokenSource(), A(el, "compounds").Split(',').Select(c => c.Trim()).ToList(), A(el, "packages").Split(',').Select(c => c.Trim()).ToList());
                    finished.Wait();
                    break;
                default:
                    throw new ArgumentException("Unknown step " + el.Name);
            }
        }

        /// <summary>Prints a response's or envelope's properties (arrays in full, lists of arrays by row).</summary>
        public static void Print(TextWriter o, object result)
        {
            // Arrays print in full with G6, so {1.23456789, 2} prints as "[1.23457, 2]"; a
            // List<double[]> prints one parenthesised row per array, joined by "; ", and other
            // values go through Convert.ToString, which turns null into an empty string.
            if (result == null) { o.WriteLine("(null)"); return; }
            o.WriteLine(result.GetType().Name + ":");
            foreach (var p in result.GetType().GetProperties())
            {
                var v = p.GetValue(result);
                string s = v is double[] a ? "[" + string.Join(", ", a.Select(x => x.ToString("G6", ci))) + "]"
                    : v is System.Collections.Generic.List<double[]> l ? string.Join("; ", l.Select(r => "(" + string.Join(", ", r.Select(x => x.ToString("G6", ci))) + ")"))
                    : Convert.ToString(v, ci);
                o.WriteLine("  " + p.Name + " = " + s);
            }
        }
    }
}
