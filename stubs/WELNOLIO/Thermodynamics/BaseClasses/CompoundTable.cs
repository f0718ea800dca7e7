// Stand-in for the host simulator: the compound table shipped with it (Data/compounds.csv, embedded).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace WELNOLIO.Thermodynamics.BaseClasses
{
    public static class CompoundTable
    {
        private static Dictionary<string, ConstantProperties> _all;

        public static Dictionary<string, ConstantProperties> All => _all ?? (_all = Load());

        /// <summary>One entry per pair of compounds in the table (the first before the second in table order),
        /// as binary-parameter models hold them: made by make, so zero where no data is known.</summary>
        public static Dictionary<string, Dictionary<string, T>> Pairs<T>(Func<T> make)
        {
            var names = All.Keys.ToList();
            return names.ToDictionary(a => a, a => names.Skip(names.IndexOf(a) + 1).ToDictionary(b => b, b => make()));
        }

        /// <summary>The compound of that name (case-insensitive); throws when the table lacks it.</summary>
        public static ConstantProperties Get(string name)
        {
            var c = All.Values.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
            if (c == null) throw new ArgumentException("Compound not in the stand-in's table: " + name);
            return c;
        }

        private static Dictionary<string, ConstantProperties> Load()
        {
            var ci = CultureInfo.InvariantCulture;
            var d = new Dictionary<string, ConstantProperties>();
            using (var s = typeof(CompoundTable).Assembly.GetManifestResourceStream("WELNOLIO.Thermodynamics.Data.compounds.csv"))
            using (var r = new StreamReader(s))
            {
                string[] head = null;
                string line;
                while ((line = r.ReadLine()) != null)
                {
                    if (line.StartsWith("#") || line.Trim() == "") continue;
                    var f = line.Split(';');
                    if (head == null) { head = f; continue; }
                    Func<string, string> v = n => f[Array.IndexOf(head, n)];
                    Func<string, double> num = n => double.Parse(v(n), ci);
                    var c = new ConstantProperties
                    {
                        Name = v("Name"), CAS_Number = v("CAS"), Formula = v("Formula"), Molar_Weight = num("MolarWeight"),
                        Critical_Temperature = num("Tc_K"), Critical_Pressure = num("Pc_Pa"), Acentric_Factor = num("Omega"),
                        Normal_Boiling_Point = num("Tb_K"),
                        IG_Cp_Coefficients = new[] { num("CpA"), num("CpB"), num("CpC"), num("CpD") },
                        IG_Enthalpy_of_Formation_25C = num("Hf_kJmol"), IG_Gibbs_Energy_of_Formation_25C = num("Gf_kJmol"),
                        Liquid_Density = num("LiqDensity"), Liquid_Viscosity_A = num("ViscA"), Liquid_Viscosity_B = num("ViscB"),
                        Charge = (int)num("Charge"), IsIon = bool.Parse(v("IsIon")), IsSalt = bool.Parse(v("IsSalt")),
                        Elements = v("Elements").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)
                            .Select(e => e.Split(':')).ToDictionary(e => e[0], e => int.Parse(e[1], ci)),
                    };
                    d[c.Name] = c;
                }
            }
            return d;
        }
    }
}
