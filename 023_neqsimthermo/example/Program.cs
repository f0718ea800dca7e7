// Example for 023: reads jobs from an input file (see examples/023-neqsimthermo.txt), builds
// each phase with its components, initialises it at T and P and prints what it computes; runs
// the flashes through the NeqSim system stand-in built on 023's phases.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using neqsim.thermo.component;
using neqsim.thermo.phase;
using neqsim.thermo.system;
using neqsim.thermodynamicOperations;

namespace NeqSimThermoExample
{
    public static class Program
    {
        /// <summary>
        /// Reads the job file one line at a time and prints one result block per job. It returns 0
        /// even when jobs fail.
        /// </summary>
        public static int Main(string[] args)
        {
            // Setting the invariant culture for this thread and for later threads keeps '.' as the
            // decimal sign in the printed numbers.
            CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            string path = args.Length > 0 ? args[0] : "examples/023-neqsimthermo.txt";
            foreach (string line in File.ReadAllLines(path))
            {
                // Fields are split on spaces and tabs. Blank lines, and lines whose first field
                // starts with #, are skipped.
                string[] f = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (f.Length == 0 || f[0].StartsWith("#"))
                {
                    continue;
                }
                // A failing job prints its line and the exception message, and the loop goes on
                // with the next line.
                try
                {
                    // Only the word flash selects Flash. Any other first field goes to Phase,
                    // which does not read that field.
                    Console.WriteLine(f[0] == "flash" ? Flash(f) : Phase(f));
                }
                catch (Exception ex)
                {
                    Console.WriteLine(line.Trim() + Environment.NewLine + "  failed: " + ex.Message);
                }
            }
            return 0;
        }

        private static double Number(string s) => double.Parse(s, CultureInfo.InvariantCulture);

        /// <summary>name=moles fields, and the optional Dij=a,b;c,d matrix.</summary>
        private static List<KeyValuePair<string, double>> Components(string[] f, int first, out double[][] Dij)
        {
            var components = new List<KeyValuePair<string, double>>();
            Dij = null;
            for (int i = first; i < f.Length; i++)
            {
                string[] kv = f[i].Split('=');
                // A field without = throws when kv[1] is read, which fails the whole line. A later
                // Dij field replaces an earlier one.
                if (kv[0] == "Dij")
                {
                    // Rows are split on ; and values on commas, so Dij=0,0.1;0.1,0 gives [[0,
                    // 0.1], [0.1, 0]].
                    Dij = kv[1].Split(';').Select(row => row.Split(',').Select(Number).ToArray()).ToArray();
                }
                else
                {
                    // Components keep file order, duplicates included, and that order becomes the
                    // index used in Phase.
                    components.Add(new KeyValuePair<string, double>(kv[0], Number(kv[1])));
                }
            }
            return components;
        }

        /// <summary>phase class T/K P/bar phasetype(0 liquid, 1 gas) name=moles ... [Dij=...]</summary>
        public static string Phase(string[] f)
        {
            // An unknown class name throws here, because throwOnError is true.
            Type type = typeof(PhaseSrkEos).Assembly.GetType("neqsim.thermo.phase." + f[1], true);
            double T = Number(f[2]);
            double P = Number(f[3]);
            int phaseType = int.Parse(f[4]);
            var components = Components(f, 5, out double[][] Dij);
            Phase phase = (Phase)Activator.CreateInstance(type);
            for (int i = 0; i < components.Count; i++)
            {
                // Index i is the component's position, which the getComponent(i) calls below rely
                // on.
                phase.addcomponent(components[i].Key, components[i].Value, components[i].Value, i);
            }
            if (Dij != null)
            {
                // The constructor that copies the components of another phase and takes the
                // interaction parameters.
                double[][] alpha = Dij.Select(row => new double[row.Length]).ToArray();
                phase = (Phase)Activator.CreateInstance(type, phase, alpha, Dij, null, null);
            }
            // n is the total number of moles passed to init.
            double n = components.Sum(c => c.Value);
            phase.setTemperature(T);
            phase.setPressure(P);
            phase.setMixingRule(2);
            // Temperature, pressure and mixing rule 2 are set before init, and every value printed
            // below is read after it.
            phase.init(n, components.Count, 1, phaseType, 1.0);

            var o = new StringWriter();
            o.Write($"{f[1]} at {T} K, {P} bar:");
            // The checks run in this order, and only the first matching class adds its values.
            if (phase is PhaseHydrate hydrate)
            {
                o.Write($" molar volume {hydrate.molarVolume(P, T, 0.0, 0.0, phaseType):F5} (1e-5 m3/mol basis)");
                for (int i = 0; i < components.Count; i++)
                {
                    var c = (ComponentHydrate)phase.getComponent(i);
                    // The second argument of calcYKI picks the cavity: 0 is printed as small and 1
                    // as large.
                    o.Write($"; {c.getName()} fills {c.calcYKI(0, 0, phase):F4} of small, {c.calcYKI(0, 1, phase):F4} of large cavities");
                }
            }
            else if (phase is PhaseElectrolyteCPA cpa)
            {
                o.Write($" Z {phase.getZ():F5}, g {cpa.calc_g():F6}, dlng/dV {cpa.calc_lngV():E4}, d2lng/dV2 {cpa.calc_lngVV():E4}, d3lng/dV3 {cpa.calc_lngVVV():E4}");
            }
            else if (phase is PhaseSolid)
            {
                o.Write($" type \"{phase.getPhaseTypeName()}\", Z {phase.getZ():F5}");
                for (int i = 0; i < components.Count; i++)
                {
                    o.Write($"; {phase.getComponent(i).GetType().Name} {phase.getComponent(i).getName()} {phase.getComponent(i).getNumberOfMolesInPhase()} mol");
                }
            }
            else if (phase is PhaseEos)
            {
                o.Write($" Z {phase.getZ():F5}, molar volume {phase.getMolarVolume():F4}, corrected {phase.getCorrectedVolume():F4} (1e-5 m3/mol)");
            }
            else if (phase is PhaseGE ge)
            {
                o.Write($" GE {ge.getExessGibbsEnergy(phase, components.Count, T, P, phaseType):F3} J");
                for (int i = 0; i < components.Count; i++)
                {
                    o.Write($"; gamma {phase.getComponent(i).getName()} {phase.getActivityCoefficient(i, 0):F5}");
                }
            }
            // Log fugacity coefficients are printed for every phase except hydrate and solid,
            // including a class that matched none of the branches above.
            if (!(phase is PhaseHydrate) && !(phase is PhaseSolid))
            {
                o.Write(Environment.NewLine + "   ln phi:");
                for (int i = 0; i < components.Count; i++)
                {
                    o.Write($" {phase.getComponent(i).getName()} {phase.getComponent(i).getLogFugacityCoefficient():F5}");
                }
            }
            return o.ToString();
        }

        /// <summary>flash system operation T/K P/bar name=moles ...</summary>
        public static string Flash(string[] f)
        {
            // Here f[2] is the operation name, f[3] the temperature and f[4] the pressure, and the
            // components start at f[5].
            Type type = typeof(SystemThermo).Assembly.GetType("neqsim.thermo.system." + f[1], true);
            var system = (SystemInterface)Activator.CreateInstance(type);
            foreach (var c in Components(f, 5, out _))
            {
                system.addComponent(c.Key, c.Value, "mole/sec");
            }
            system.setTemperature(Number(f[3]));
            system.setPressure(Number(f[4]));
            var ops = new ThermodynamicOperations(system);
            // The operation is looked up by name and called with no arguments. An unknown name
            // makes GetMethod return null, and the call then throws, which Main reports.
            typeof(ThermodynamicOperations).GetMethod(f[2]).Invoke(ops, null);

            var o = new StringWriter();
            o.Write($"{f[1]} {f[2]}: T {system.getTemperature():F3} K, P {system.getPressure():F4} bar");
            // Either phase may be null after the flash, and that phase is then left out.
            foreach (PhaseInterface phase in new[] { system.getGasPhase(), system.getLiquidPhase() })
            {
                if (phase == null)
                {
                    continue;
                }
                o.Write(Environment.NewLine + $"   {phase.getPhaseTypeName()}: {phase.getFlowRate("mole/sec"):G5} mol/s, x");
                double[] x = phase.getMolarComposition();
                for (int i = 0; i < x.Length; i++)
                {
                    o.Write($" {phase.getComponent(i).getName()} {x[i]:F4}");
                }
            }
            // K is printed only when both phases exist, as phi_liquid / phi_gas, which equals y/x
            // when the fugacities are equal. It pairs components by index across the two phases.
            if (system.getGasPhase() != null && system.getLiquidPhase() != null)
            {
                o.Write(Environment.NewLine + "   K:");
                for (int i = 0; i < system.getGasPhase().getNumberOfComponents(); i++)
                {
                    o.Write($" {system.getGasPhase().getComponent(i).getName()} {system.getLiquidPhase().getComponent(i).getFugacityCoefficient() / system.getGasPhase().getComponent(i).getFugacityCoefficient():F4}");
                }
            }
            return o.ToString();
        }
    }
}
