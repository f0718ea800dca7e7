// Stand-in for the host program: prints flowsheet objects (properties in the selected unit system,
// streams with their phases, ExtraProperties, error and debug text).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.Host
{
    /// <summary>
    /// Writes flowsheet objects to the run's output as text: Print takes every object, or just the
    /// named one, and sends material streams to PrintStream and others to PrintObject. PrintStream
    /// lists the stream's properties, then for a calculated stream one line per phase, skipping
    /// phases with no positive mole fraction, and the y/x ratios when phases 2 and 3 both have
    /// positive mole fractions. For the whole flowsheet, Print then adds the flowsheet's extra
    /// properties and its reactions. Show renders each value, giving doubles six significant digits
    /// in the invariant culture.
    /// </summary>
    public static class Printer
    {
        private static readonly CultureInfo ci = CultureInfo.InvariantCulture;

        public static string Show(object v)
        {
            switch (v)
            {
                case null: return "(null)";
                case double d: return d.ToString("G6", ci);
                case float f: return f.ToString("G6", ci);
                case string s: return s;
                case byte[] bytes: return "byte[" + bytes.Length + "]";
                case System.Drawing.Image img: return img.GetType().Name + " " + img.Width + "x" + img.Height;
                case IDictionary dict: return "{" + string.Join(", ", dict.Keys.Cast<object>().Select(k => Show(k) + ": " + Show(dict[k]))) + "}";
                case IEnumerable seq: return "[" + string.Join(", ", seq.Cast<object>().Select(Show)) + "]";
                case IFormattable fo: return fo.ToString(null, ci);
                default: return v.ToString();
            }
        }

        public static void Print(HostRun run, string name)
        {
            var fs = run.Flowsheet;
            var objs = name == null ? fs.SimulationObjects.Values.ToList() : new List<ISimulationObject> { Program.Obj(run, name) };
            foreach (var o in objs)
            {
                if (o is MaterialStream ms) PrintStream(run, ms);
                else PrintObject(run, o);
            }
            if (name == null && fs.ExtraProperties is IDictionary<string, object> extra && extra.Count > 0)
            {
                run.Out.WriteLine("== Flowsheet");
                foreach (var kv in extra) run.Out.WriteLine("  Extra " + kv.Key + " = " + Show(kv.Value));
            }
            if (name == null) PrintReactions(run);
        }

        private static void PrintReactions(HostRun run)
        {
            var fs = run.Flowsheet;
            foreach (var r in fs.Reactions.Values)
                run.Out.WriteLine("== Reaction " + r.Name + " (" + r.ReactionType + "): " +
                    string.Join(", ", r.Components.Values.Select(c => c.CompName + " " + Show(c.StoichCoeff))));
            foreach (var rs in fs.ReactionSets.Values)
                run.Out.WriteLine("== Reaction set " + rs.Name + ": " +
                    string.Join(", ", rs.Reactions.Values.Select(e => fs.Reactions.TryGetValue(e.ReactionID, out var r) ? r.Name : e.ReactionID)));
        }

        private static void PrintObject(HostRun run, ISimulationObject o)
        {
            var su = run.Flowsheet.FlowsheetOptions.SelectedUnitSystem;
            var w = run.Out;
            w.WriteLine("== " + o.Name + " (" + o.GetDisplayName() + ", " + o.GetType().Name + ")" + (o.Calculated ? "" : " not calculated"));
            foreach (var p in o.GetProperties(PropertyType.ALL))
            {
                string unit = o.GetPropertyUnit(p, su);
                w.WriteLine("  " + p + " = " + Show(o.GetPropertyValue(p, su)) + (string.IsNullOrEmpty(unit) ? "" : " " + unit));
            }
            if (!string.IsNullOrEmpty(o.ErrorMessage)) w.WriteLine("  Error: " + o.ErrorMessage);
            PrintExtra(run, o);
            if (o is BaseClass b && !string.IsNullOrEmpty(b.DebugText))
                foreach (var line in b.DebugText.TrimEnd().Split('\n')) w.WriteLine("  Debug: " + line.TrimEnd());
        }

        private static void PrintExtra(HostRun run, ISimulationObject o)
        {
            if (o.ExtraProperties is IDictionary<string, object> extra)
                foreach (var kv in extra) run.Out.WriteLine("  Extra " + kv.Key + " = " + Show(kv.Value));
        }

        public static void PrintStream(HostRun run, MaterialStream ms)
        {
            var su = run.Flowsheet.FlowsheetOptions.SelectedUnitSystem;
            var w = run.Out;
            w.WriteLine("== " + ms.Name + " (Material Stream, spec " + ms.FlashSpec + ")" + (ms.Calculated ? "" : " not calculated"));
            foreach (var p in ms.GetProperties(PropertyType.ALL))
                w.WriteLine("  " + p + " = " + Show(ms.GetPropertyValue(p, su)) + " " + ms.GetPropertyUnit(p, su));
            if (!string.IsNullOrEmpty(ms.ErrorMessage)) w.WriteLine("  Error: " + ms.ErrorMessage);
            if (!ms.Calculated) return;
            foreach (var kv in ms.Phases)
            {
                var p = kv.Value.Properties;
                if ((kv.Key == 3 && ms.Phases[1].Properties.molarfraction > 0 && !p.pH.HasValue) || !(p.molarfraction > 0)) continue;
                w.WriteLine(string.Format(ci, "  phase {0} {1}: mole fraction {2:G6}, mass fraction {3:G6}, {4:G6} kg/s, T {5:G6} K, P {6:G6} Pa, " +
                    "rho {7:G6} kg/m3, h {8:G6} kJ/kg, s {9:G6} kJ/[kg.K], Cp {10:G6} kJ/[kg.K], mu {11:G6} Pa.s, k {12:G6} W/[m.K]",
                    kv.Key, kv.Value.Name, p.molarfraction, p.massfraction, p.massflow, p.temperature, p.pressure,
                    p.density, p.enthalpy, p.entropy, p.heatCapacityCp, p.viscosity, p.thermalConductivity));
                w.WriteLine("    x: " + string.Join(", ", kv.Value.Compounds.Values.Select(c => c.Name + " " + c.MoleFraction.GetValueOrDefault().ToString("G6", ci))));
                if (p.pH.HasValue || p.ionicStrength.HasValue)
                    w.WriteLine(string.Format(ci, "    pH {0:G6}, ionic strength {1:G6} mol/kg, osmotic coefficient {2:G6}, freezing point {3:G6} K",
                        p.pH, p.ionicStrength, p.osmoticCoefficient, p.freezingPoint));
            }
            var vap = ms.Phases[2].Compounds.Values.ToList();
            var liq = ms.Phases[3].Compounds.Values.ToList();
            if (ms.Phases[2].Properties.molarfraction > 0 && ms.Phases[3].Properties.molarfraction > 0)
                w.WriteLine("  K (y/x): " + string.Join(", ", vap.Select((c, i) => c.Name + " " +
                    (liq[i].MoleFraction > 0 ? (c.MoleFraction.GetValueOrDefault() / liq[i].MoleFraction.Value).ToString("G6", ci) : "-"))));
            PrintExtra(run, ms);
        }
    }
}
