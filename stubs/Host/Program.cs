// Stand-in for the host program: loads the plug-in assemblies an input file names, builds the flowsheet it
// describes and runs its actions in order, printing what they give. The input format is in README.md
// ("Host input format"). Errors are printed; the exit code is 1 when any step failed.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using WELNOLIO.FlowsheetBase;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.Host
{
    /// <summary>One run of an input file: the flowsheet it built and the number of failed steps.</summary>
    public class HostRun
    {
        public Flowsheet Flowsheet { get; } = new Flowsheet();
        public List<Assembly> Plugins { get; } = new List<Assembly>();
        /// <summary>The extender menu items run, for Release.</summary>
        public List<object> Extenders { get; } = new List<object>();
        public int Errors { get; set; }
        public TextWriter Out { get; set; }
        public string BaseDir { get; set; }
    }

    public static class Program
    {
        private static readonly CultureInfo ci = CultureInfo.InvariantCulture;
        private static readonly List<string> pluginDirs = new List<string>();

        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length != 1)
            {
                Console.Error.WriteLine("usage: mono Host.exe input.xml");
                return 2;
            }
            return RunFile(args[0], Console.Out).Errors == 0 ? 0 : 1;
        }

        public static HostRun RunFile(string path, TextWriter output)
        {
            var full = Path.GetFullPath(path);
            return Run(File.ReadAllText(full), Path.GetDirectoryName(full), output);
        }

        /// <summary>Runs an input document; paths in it are taken from baseDir or the folders above it.</summary>
        public static HostRun Run(string xml, string baseDir, TextWriter output)
        {
            var run = new HostRun { Out = output, BaseDir = baseDir };
            run.Flowsheet.Log = output;
            AppDomain.CurrentDomain.AssemblyResolve -= Resolve;
            AppDomain.CurrentDomain.AssemblyResolve += Resolve;
            // Mono's file dialogs open in the folder they showed last; where that folder is gone they refuse
            // every name typed (the fallback, ~/Desktop, may not exist): a gone folder is forgotten. Reading the
            // setting opens the display, so a run without one (no dialog can show) leaves it be.
            var config = Environment.GetEnvironmentVariable("DISPLAY") == null ? null : typeof(Form).Assembly.GetType("System.Windows.Forms.MWFConfig");
            if (config?.GetMethod("GetValue", AnyMember).Invoke(null, new object[] { "FileDialog", "LastFolder" }) is string last && !Directory.Exists(last))
                config.GetMethod("RemoveClassValue", AnyMember).Invoke(null, new object[] { "FileDialog", "LastFolder" });
            foreach (var el in XDocument.Parse(xml).Root.Elements()) RunStep(run, el);
            output.Flush();
            return run;
        }

        /// <summary>Runs one step; an error is printed and counted.</summary>
        internal static void RunStep(HostRun run, XElement el)
        {
            try
            {
                Step(run, el);
            }
            catch (Exception ex)
            {
                while (ex is TargetInvocationException && ex.InnerException != null) ex = ex.InnerException;
                run.Errors++;
                run.Out.WriteLine("ERROR in <" + el.Name + ">: " + ex.GetType().Name + ": " + ex.Message);
            }
        }

        private static Assembly Resolve(object sender, ResolveEventArgs args)
        {
            var name = new AssemblyName(args.Name).Name;
            var loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name);
            if (loaded != null) return loaded;
            foreach (var dir in pluginDirs)
                foreach (var ext in new[] { ".dll", ".exe" })
                    if (File.Exists(Path.Combine(dir, name + ext))) return Assembly.LoadFrom(Path.Combine(dir, name + ext));
            return null;
        }

        private static string A(XElement el, string name, string def = null) => (string)el.Attribute(name) ?? def;

        private static double D(XElement el, string name) => double.Parse(A(el, name), ci);

        /// <summary>A path relative to the input file's folder or to one of the folders above it.</summary>
        public static string FindPath(HostRun run, string path, bool mustExist = true)
        {
            if (Path.IsPathRooted(path)) return path;
            for (var dir = new DirectoryInfo(run.BaseDir); dir != null; dir = dir.Parent)
            {
                var p = Path.Combine(dir.FullName, path);
                if (File.Exists(p) || Directory.Exists(p)) return p;
            }
            if (mustExist) throw new FileNotFoundException("Not found from " + run.BaseDir + ": " + path);
            return Path.Combine(run.BaseDir, path);
        }

        private static void Step(HostRun run, XElement el)
        {
            var fs = run.Flowsheet;
            var su = (Units)fs.FlowsheetOptions.SelectedUnitSystem;
            switch (el.Name.LocalName)
            {
                case "Plugin":
                    var file = FindPath(run, el.Value.Trim());
                    pluginDirs.Add(Path.GetDirectoryName(file));
                    run.Plugins.Add(Assembly.LoadFrom(file));
                    break;
                case "UnitSystem":
                    fs.FlowsheetOptions.SelectedUnitSystem = Units.Get(el.Value.Trim());
                    break;
                case "Compounds":
                    foreach (var c in el.Value.Split(',')) fs.AddCompound(c.Trim());
                    break;
                case "PropertyPackage":
                    var pp = (IPropertyPackage)Activator.CreateInstance(FindType(run, A(el, "type", "RaoultPropertyPackage")));
                    pp.Tag = A(el, "name", pp.ComponentName);
                    // The type names its model (e.g. "NRTL"); the user's name is the tag.
                    if (string.IsNullOrEmpty(pp.ComponentName)) pp.ComponentName = pp.Tag;
                    pp.UniqueID = A(el, "name", pp.UniqueID);
                    foreach (var s in el.Elements("Set")) SetPath(run, pp, A(s, "path"), A(s, "value"));
                    fs.AddPropertyPackage(pp);
                    break;
                case "MaterialStream":
                    AddStream(run, el);
                    break;
                case "Reaction":
                    // An equilibrium reaction of the flowsheet: stoichiometry "Name:coeff, ..." and ln K = A + B/T + C ln T + D T.
                    var rx = new WELNOLIO.Thermodynamics.BaseClasses.Reaction { Name = A(el, "name") };
                    foreach (var c in A(el, "stoich").Split(','))
                    {
                        var kv = c.Split(':');
                        rx.Components[kv[0].Trim()] = new WELNOLIO.Thermodynamics.BaseClasses.ReactionStoichBase(kv[0].Trim(), double.Parse(kv[1], ci));
                    }
                    rx.ID = A(el, "id", rx.ID);
                    rx.A = D(el, "A"); rx.B = A(el, "B") != null ? D(el, "B") : 0; rx.C = A(el, "C") != null ? D(el, "C") : 0; rx.D = A(el, "D") != null ? D(el, "D") : 0;
                    fs.Reactions[rx.ID] = rx;
                    break;
                case "ReactionSet":
                    // A reaction set of the flowsheet holding the named reactions, active.
                    var set = new WELNOLIO.Thermodynamics.BaseClasses.ReactionSet { Name = A(el, "name") };
                    foreach (var r in A(el, "reactions").Split(',').Select(n => fs.Reactions.Values.First(x => x.Name == n.Trim())))
                        set.Reactions[r.ID] = new WELNOLIO.Thermodynamics.BaseClasses.ReactionSetBase(r.ID, set.Reactions.Count, true);
                    fs.AddReactionSet(set);
                    break;
                case "EnergyStream":
                    var es = new EnergyStream();
                    fs.AddObject(es, A(el, "name"));
                    if (A(el, "flow") != null) es.EnergyFlow = D(el, "flow");
                    break;
                case "UnitOperation":
                    var uo = (ISimulationObject)Activator.CreateInstance(FindType(run, A(el, "type")));
                    fs.AddObject(uo, A(el, "name"), float.Parse(A(el, "x", "0"), ci), float.Parse(A(el, "y", "0"), ci));
                    foreach (var c in el.Elements()) Step(run, new XElement(c.Name, new XAttribute("object", A(el, "name")), c.Attributes(), c.Nodes()));
                    break;
                case "Connect":
                    fs.ConnectObjects(fs.GraphicObjects[A(el, "from")], fs.GraphicObjects[A(el, "to")],
                        int.Parse(A(el, "fromPort", "0"), ci), int.Parse(A(el, "toPort", "0"), ci));
                    break;
                case "Property":
                    var target = Obj(run, A(el, "object"));
                    if (!target.SetPropertyValue(A(el, "name"), A(el, "value"), su))
                        throw new InvalidOperationException(A(el, "object") + ": SetPropertyValue(\"" + A(el, "name") + "\") returned false.");
                    break;
                case "Set":
                    SetPath(run, Target(run, el), A(el, "path"), A(el, "value"));
                    break;
                case "Invoke":
                    Invoke(run, el);
                    break;
                case "Calculate":
                    Calculate(run, el);
                    break;
                case "Extension":
                    RunExtension(run, el);
                    break;
                case "Extender":
                    RunExtender(run, el);
                    break;
                case "Editor":
                    Editors.Open(run, el, Target(run, el));
                    break;
                case "EditorInput":
                    Editors.Input(run, el);
                    break;
                case "CloseEditors":
                    Editors.CloseAll(run);
                    break;
                case "Release":
                    // As the host does when the flowsheet closes: the extender items run release their resources.
                    foreach (var ext in run.Extenders) ext.GetType().GetMethod("ReleaseResources", Type.EmptyTypes)?.Invoke(ext, null);
                    Application.DoEvents();
                    var left = Application.OpenForms.Cast<Form>().Where(f => f.Visible).Select(f => "\"" + f.Text + "\"").ToList();
                    run.Out.WriteLine("Released " + run.Extenders.Count + " extender item(s); windows open: " + (left.Count == 0 ? "none" : string.Join(", ", left)));
                    run.Extenders.Clear();
                    break;
                case "Draw":
                    Draw(run, el);
                    break;
                case "Save":
                    var saved = Target(run, el);
                    var data = new XElement("Data", saved is WELNOLIO.Thermodynamics.PropertyPackages.PropertyPackage spp ? spp.SaveData() : ((ISimulationObject)saved).SaveData());
                    if (A(el, "file") == null) run.Out.WriteLine(data);
                    else { data.Save(FindPath(run, A(el, "file"), false)); run.Out.WriteLine("Saved " + (A(el, "object") ?? A(el, "package")) + " to " + A(el, "file")); }
                    break;
                case "Load":
                    var loaded = XElement.Load(FindPath(run, A(el, "file")));
                    run.Out.WriteLine("LoadData(" + A(el, "object") + ") = " + Obj(run, A(el, "object")).LoadData(loaded.Elements().ToList()));
                    break;
                case "Print":
                    Printer.Print(run, A(el, "object"));
                    break;
                default:
                    throw new ArgumentException("Unknown element <" + el.Name + ">");
            }
        }

        public static ISimulationObject Obj(HostRun run, string name)
        {
            ISimulationObject o;
            if (name == null || !run.Flowsheet.SimulationObjects.TryGetValue(name, out o)) throw new ArgumentException("No object named " + name);
            return o;
        }

        /// <summary>The element's object, package (package="name") or the flowsheet (neither given).</summary>
        private static object Target(HostRun run, XElement el)
        {
            if (A(el, "package") != null) return run.Flowsheet.PropertyPackages[A(el, "package")];
            if (A(el, "object") != null) return Obj(run, A(el, "object"));
            return run.Flowsheet;
        }

        public static Type FindType(HostRun run, string name)
        {
            var t = run.Plugins.Concat(new[] { typeof(Flowsheet).Assembly }).SelectMany(a => a.GetTypes())
                .FirstOrDefault(x => x.FullName == name || x.Name == name);
            if (t == null) throw new ArgumentException("No type named " + name + " in the loaded assemblies");
            return t;
        }

        private static void AddStream(HostRun run, XElement el)
        {
            var ms = new MaterialStream();
            run.Flowsheet.AddObject(ms, A(el, "name"));
            if (A(el, "package") != null) ms.PropertyPackage = (PropertyPackage)run.Flowsheet.PropertyPackages[A(el, "package")];
            if (A(el, "T") != null) ms.SetTemperature(D(el, "T"));
            if (A(el, "P") != null) ms.SetPressure(D(el, "P"));
            if (A(el, "H") != null) ms.SetMassEnthalpy(D(el, "H"));
            if (A(el, "S") != null) ms.SetMassEntropy(D(el, "S"));
            if (A(el, "VF") != null) ms.SetVaporFraction(D(el, "VF"));
            ms.SetFlashSpec(A(el, "spec", "PT"));
            if (A(el, "composition") != null)
            {
                var z = new double[ms.Phases[0].Compounds.Count];
                var names = ms.Phases[0].Compounds.Keys.ToList();
                foreach (var part in A(el, "composition").Split(','))
                {
                    var kv = part.Split(':');
                    int i = names.FindIndex(n => string.Equals(n, kv[0].Trim(), StringComparison.OrdinalIgnoreCase));
                    if (i < 0) throw new ArgumentException(A(el, "name") + ": compound not selected: " + kv[0]);
                    z[i] = double.Parse(kv[1], ci);
                }
                ms.SetOverallComposition(z);
            }
            if (A(el, "massflow") != null) ms.SetMassFlow(D(el, "massflow"));
            if (A(el, "molarflow") != null) ms.SetMolarFlow(D(el, "molarflow"));
        }

        /// <summary>Draws an object's graphic object (in its DrawMode, or `mode`) on a SkiaSharp canvas of its
        /// size and writes the PNG.</summary>
        private static void Draw(HostRun run, XElement el)
        {
            var go = Obj(run, A(el, "object")).GraphicObject;
            if (A(el, "mode") != null) go.DrawMode = int.Parse(A(el, "mode"), ci);
            using (var surface = SkiaSharp.SKSurface.Create(new SkiaSharp.SKImageInfo(go.Width, go.Height)))
            {
                surface.Canvas.Clear(SkiaSharp.SKColors.White);
                surface.Canvas.Translate(-go.X, -go.Y);
                go.Draw(surface.Canvas);
                using (var img = surface.Snapshot())
                using (var data = img.Encode(SkiaSharp.SKEncodedImageFormat.Png, 100))
                using (var f = File.Create(FindPath(run, A(el, "png"), false)))
                    data.SaveTo(f);
            }
            run.Out.WriteLine("Drew " + A(el, "object") + " (mode " + go.DrawMode + ", " + go.Width + "x" + go.Height + ") to " + A(el, "png"));
        }

        private static void Calculate(HostRun run, XElement el)
        {
            var fs = run.Flowsheet;
            if (A(el, "object") != null)
            {
                Obj(run, A(el, "object")).Calculate();
                run.Out.WriteLine("Calculated " + A(el, "object"));
                return;
            }
            int before = fs.Messages.Count;
            fs.RequestCalculation();
            int failed = fs.Messages.Skip(before).Count(m => m.Item1 == IFlowsheet.MessageType.GeneralError);
            run.Out.WriteLine("Flowsheet calculated: " + fs.SimulationObjects.Values.Count(o => o.Calculated) + " of " + fs.SimulationObjects.Count + " objects");
            if (failed > 0) throw new Exception(failed + " object(s) failed to calculate (messages above).");
        }

        // ------------------------------------------------------------------ reflection helpers

        private const BindingFlags AnyMember = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;

        /// <summary>Sets a member path such as "Config.BedLength" (a number picks a list element) on an object to a value given as text.</summary>
        public static void SetPath(HostRun run, object target, string path, string value)
        {
            var parts = path.Split('.');
            for (int i = 0; i < parts.Length - 1; i++) target = GetMember(target, parts[i]);
            var m = Member(target, parts.Last());
            if (m is PropertyInfo p) p.SetValue(target, ConvertText(run, value, p.PropertyType));
            else ((FieldInfo)m).SetValue(target, ConvertText(run, value, ((FieldInfo)m).FieldType));
        }

        public static object GetMember(object target, string name)
        {
            if (target is System.Collections.IList list && int.TryParse(name, out int index)) return list[index];
            var m = Member(target, name);
            return m is PropertyInfo p ? p.GetValue(target) : ((FieldInfo)m).GetValue(target);
        }

        /// <summary>The property, else the field, of that name (public or not).</summary>
        private static MemberInfo Member(object target, string name) =>
            (MemberInfo)target.GetType().GetProperty(name, AnyMember) ?? target.GetType().GetField(name, AnyMember)
            ?? throw new MissingMemberException(target.GetType().Name, name);

        /// <summary>Text to a value of type t; "@name" is a flowsheet object, "@flowsheet" the flowsheet, "@units" its unit
        /// system, "[..."/"{..." JSON.</summary>
        public static object ConvertText(HostRun run, string s, Type t)
        {
            if (s == "@units") return run.Flowsheet.FlowsheetOptions.SelectedUnitSystem;
            if (s != null && s.StartsWith("@")) return s == "@flowsheet" ? run.Flowsheet : (object)Obj(run, s.Substring(1));
            var u = Nullable.GetUnderlyingType(t);
            if (u != null) return string.IsNullOrEmpty(s) ? null : ConvertText(run, s, u);
            if (t == typeof(string) || t == typeof(object)) return s;
            // A list, array, dictionary or class member takes its value as JSON ("[400, 380]", "{\"P\": {...}}").
            if (s != null && (s.StartsWith("[") || s.StartsWith("{"))) return Newtonsoft.Json.JsonConvert.DeserializeObject(s, t);
            if (t.IsEnum) return Enum.Parse(t, s);
            return Convert.ChangeType(s, t, ci);
        }

        /// <summary>Calls a method (by name, with Arg children as its arguments) on an object or on the
        /// member at path; prints what it returns.</summary>
        private static void Invoke(HostRun run, XElement el)
        {
            // type= names a class whose static method is called (a plug-in's API).
            object target = A(el, "type") != null ? null : Target(run, el);
            if (A(el, "path") != null) foreach (var part in A(el, "path").Split('.')) target = GetMember(target, part);
            var type = target?.GetType() ?? FindType(run, A(el, "type"));
            var args = el.Elements("Arg").Select(a => a.Value).ToList();
            var name = A(el, "method");
            foreach (var m in type.GetMethods(AnyMember)
                .Where(m => m.Name == name && m.GetParameters().Length >= args.Count &&
                            m.GetParameters().Skip(args.Count).All(p => p.IsOptional)))
            {
                object[] values;
                try
                {
                    values = m.GetParameters().Select((p, i) => i < args.Count ? ConvertText(run, args[i], p.ParameterType) : p.DefaultValue).ToArray();
                }
                catch (FormatException) { continue; }
                // type= with an instance method: on a new instance of the class (an extension's report builder).
                var result = m.Invoke(target ?? (m.IsStatic ? null : Activator.CreateInstance(type)), values);
                if (m.ReturnType != typeof(void)) run.Out.WriteLine(name + " -> " + Printer.Show(result));
                return;
            }
            throw new MissingMethodException(type.Name, name);
        }

        /// <summary>Runs a unit-operation extension (a class with Run(unit operation)) on an object.</summary>
        private static void RunExtension(HostRun run, XElement el)
        {
            var ext = Activator.CreateInstance(FindType(run, A(el, "type")));
            var obj = Obj(run, A(el, "object"));
            var m = ext.GetType().GetMethods().First(x => x.Name == "Run" && x.GetParameters().Length == 1);
            m.Invoke(ext, new object[] { obj });
            run.Out.WriteLine("Extension " + ext.GetType().Name + " ran on " + obj.Name);
        }

        /// <summary>Runs an extender menu item: the type itself, or the item of its Collection whose ID or
        /// DisplayText is given; SetFlowsheet first, then Run().</summary>
        private static void RunExtender(HostRun run, XElement el)
        {
            object ext = Activator.CreateInstance(FindType(run, A(el, "type")));
            var coll = ext.GetType().GetProperty("Collection");
            if (coll != null && A(el, "item") != null)
                ext = ((System.Collections.IEnumerable)coll.GetValue(ext)).Cast<object>().First(x =>
                    new[] { "ID", "DisplayText" }.Any(p => x.GetType().GetProperty(p)?.GetValue(x) as string == A(el, "item")));
            ext.GetType().GetMethod("SetFlowsheet")?.Invoke(ext, new object[] { run.Flowsheet });
            run.Extenders.Add(ext);
            var before = Application.OpenForms.Cast<Form>().ToList();
            // A modal dialog the item opens is answered as the element says (Dialogs.Answer).
            Dialogs.Answer(run, el, () => ext.GetType().GetMethod("Run", Type.EmptyTypes).Invoke(ext, null));
            run.Out.WriteLine("Extender " + ext.GetType().Name + " ran");
            Editors.Keep(run, Application.OpenForms.Cast<Form>().Except(before).ToList());
        }
    }
}
