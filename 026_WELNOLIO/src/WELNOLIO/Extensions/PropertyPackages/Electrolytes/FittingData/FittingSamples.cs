/*
 * Supplies reference data for fitting electrolyte models: each sample pairs a salt's ion names,
 * stoichiometric coefficients and charges with CSV text of molality against gamma, phi, an
 * optional ksp and a row weight. ParseCsv turns that text, or a file read by LoadFile, into rows,
 * and the All list bundles the four built-in datasets at 298.15 K.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.FittingData
{
    public class FittingSampleRow
    {
        /// <summary>
        /// Molality is required; Gamma, Phi and Ksp stay null when their column is blank or
        /// unparsable, and Weight then stays 1.0.
        /// </summary>
        public double Molality;
        public double? Gamma;
        public double? Phi;
        public double? Ksp;
        public double Weight = 1.0;
    }

    public class FittingSample
    {
        public string Name;
        public string Cation;
        public string Anion;
        /// <summary>
        /// NuPlus and NuMinus count ions per formula unit, and ZPlus and ZMinus are charge
        /// magnitudes, both positive; for Na2SO4, NuPlus is 2 and ZMinus is 2.
        /// </summary>
        public int NuPlus;
        public int NuMinus;
        public int ZPlus;
        public int ZMinus;
        public double Temperature = 298.15;
        public string Description;
        /// <summary>
        /// Raw CSV text, turned into rows on demand by ParseCsv.
        /// </summary>
        public string Csv;
    }

    public static class FittingSamples
    {
        /// <summary>
        /// Layout shared by all datasets: lines starting with '#' are comments, the header row is
        /// skipped because its first field is not a number, and an empty field between commas
        /// leaves that value null.
        /// </summary>
        public const string NaCl_25C =
@"# NaCl in water at 25 C (298.15 K)
# Source: Robinson & Stokes, Electrolyte Solutions, 2nd ed. (1959)
m,gamma,phi,ksp,weight
0.1,0.778,0.9325,,1
0.2,0.735,0.9260,,1
0.3,0.710,0.9236,,1
0.5,0.681,0.9215,,1
0.7,0.665,0.9230,,1
1.0,0.657,0.9355,,1
1.4,0.659,0.9520,,1
1.8,0.667,0.9720,,1
2.0,0.670,0.9833,,1
2.5,0.688,1.0115,,1
3.0,0.714,1.0453,,1
3.5,0.746,1.0785,,1
4.0,0.783,1.1158,,1
4.5,0.826,1.1540,,1
5.0,0.874,1.1916,,1
5.5,0.928,1.2297,,1
6.0,0.986,1.2668,,1
";

        public const string KCl_25C =
@"# KCl in water at 25 C (298.15 K)
# Source: Robinson & Stokes, Electrolyte Solutions, 2nd ed. (1959)
m,gamma,phi,ksp,weight
0.1,0.770,0.9265,,1
0.2,0.718,0.9131,,1
0.3,0.688,0.9063,,1
0.5,0.649,0.8989,,1
0.7,0.626,0.8964,,1
1.0,0.604,0.8970,,1
1.4,0.586,0.9025,,1
1.8,0.577,0.9115,,1
2.0,0.573,0.9170,,1
2.5,0.569,0.9325,,1
3.0,0.569,0.9500,,1
3.5,0.572,0.9685,,1
4.0,0.577,0.9880,,1
4.5,0.583,1.0080,,1
5.0,0.592,1.0279,,1
";

        public const string CaCl2_25C =
@"# CaCl2 in water at 25 C (298.15 K)
# Source: Robinson & Stokes (1959) + Goldberg, JPCRD 10, 671 (1981)
m,gamma,phi,ksp,weight
0.1,0.518,0.854,,1
0.2,0.472,0.862,,1
0.3,0.455,0.880,,1
0.5,0.448,0.927,,1
0.7,0.460,0.983,,1
1.0,0.500,1.077,,1
1.4,0.579,1.213,,1
1.8,0.687,1.358,,1
2.0,0.755,1.432,,1
2.5,0.977,1.619,,1
3.0,1.280,1.802,,1
3.5,1.692,1.978,,1
4.0,2.253,2.151,,1
4.5,3.022,2.315,,1
5.0,4.079,2.467,,1
5.5,5.526,2.611,,1
6.0,7.530,2.740,,1
";

        /// <summary>
        /// Only the last row carries a ksp value, so only that row gets Ksp set.
        /// </summary>
        public const string Na2SO4_25C =
@"# Na2SO4 in water at 25 C (298.15 K)
# Source: Robinson & Stokes (1959); saturation point from IUPAC-NIST SDB
m,gamma,phi,ksp,weight
0.1,0.452,0.779,,1
0.2,0.373,0.738,,1
0.3,0.329,0.716,,1
0.5,0.275,0.696,,1
0.7,0.244,0.686,,1
1.0,0.212,0.680,,1
1.4,0.187,0.681,,1
1.5,0.182,0.682,,1
1.8,0.170,0.688,,1
1.97,0.164,0.692,0.479,1
";

        public static List<FittingSampleRow> ParseCsv(string csvText)
        {
            var rows = new List<FittingSampleRow>();
            if (string.IsNullOrEmpty(csvText)) return rows;

            using (var reader = new StringReader(csvText))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    line = line.Trim();
                    // Lines are trimmed first, so indented comments and whitespace-only lines are
                    // skipped too.
                    if (line.Length == 0 || line.StartsWith("#")) continue;
                    var parts = line.Split(',');
                    if (parts.Length < 1) continue;
                    double m;
                    // Invariant culture makes "0.1" parse the same under any locale; a row whose
                    // molality fails to parse, such as the header, is dropped whole.
                    if (!double.TryParse(parts[0].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out m)) continue;

                    var row = new FittingSampleRow { Molality = m };
                    double v;
                    // Each optional column is read only if present and numeric, so a short row
                    // such as "0.5,0.7" sets Gamma alone.
                    if (parts.Length > 1 && double.TryParse(parts[1].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v))
                        row.Gamma = v;
                    if (parts.Length > 2 && double.TryParse(parts[2].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v))
                        row.Phi = v;
                    if (parts.Length > 3 && double.TryParse(parts[3].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v))
                        row.Ksp = v;
                    if (parts.Length > 4 && double.TryParse(parts[4].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v))
                        row.Weight = v;

                    rows.Add(row);
                }
            }
            return rows;
        }

        /// <summary>
        /// Errors from File.ReadAllText propagate to the caller.
        /// </summary>
        public static List<FittingSampleRow> LoadFile(string path)
        {
            return ParseCsv(File.ReadAllText(path));
        }

        /// <summary>
        /// Built-in catalogue; each entry's Csv must go through ParseCsv to yield rows.
        /// </summary>
        public static readonly List<FittingSample> All = new List<FittingSample>
        {
            new FittingSample
            {
                Name = "NaCl / H2O @ 25 C", Cation = "Na+", Anion = "Cl-",
                NuPlus = 1, NuMinus = 1, ZPlus = 1, ZMinus = 1,
                Description = "Canonical 1:1 test (Robinson & Stokes, 1959).",
                Csv = NaCl_25C
            },
            new FittingSample
            {
                Name = "KCl / H2O @ 25 C", Cation = "K+", Anion = "Cl-",
                NuPlus = 1, NuMinus = 1, ZPlus = 1, ZMinus = 1,
                Description = "1:1 salt, mild structure breaker (Robinson & Stokes, 1959).",
                Csv = KCl_25C
            },
            new FittingSample
            {
                Name = "CaCl2 / H2O @ 25 C", Cation = "Ca+2", Anion = "Cl-",
                NuPlus = 1, NuMinus = 2, ZPlus = 2, ZMinus = 1,
                Description = "2:1 salt, gamma climbs above 1 at high m (Goldberg, 1981).",
                Csv = CaCl2_25C
            },
            new FittingSample
            {
                Name = "Na2SO4 / H2O @ 25 C", Cation = "Na+", Anion = "SO4-2",
                NuPlus = 2, NuMinus = 1, ZPlus = 1, ZMinus = 2,
                Description = "1:2 salt with K_sp at saturation (Robinson & Stokes / NIST).",
                Csv = Na2SO4_25C
            },
        };
    }
}
