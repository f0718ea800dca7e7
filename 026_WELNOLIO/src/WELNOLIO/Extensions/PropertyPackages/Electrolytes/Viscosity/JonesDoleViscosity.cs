using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Viscosity
{
    /// <summary>
    /// Jones-Dole B-coefficient lookup and viscosity correction for aqueous electrolyte solutions.
    /// B values are at 25 °C in m³/kmol; temperature dependence uses dB/dT where available.
    /// </summary>
    public static class JonesDoleViscosity
    {
        // (B25 [m³/kmol], dB/dT [m³/kmol/K])
        private static readonly Dictionary<string, (double b25, double dbdt)> _bByFormula
            = new Dictionary<string, (double, double)>(StringComparer.OrdinalIgnoreCase);

        private static readonly Dictionary<string, (double b25, double dbdt)> _bByName
            = new Dictionary<string, (double, double)>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Runs once before first use. Each Reg call overwrites any earlier entry with the same
        /// normalized formula or name, so a later duplicate silently replaces an earlier one.
        /// </summary>
        static JonesDoleViscosity()
        {
            // Cations
            Reg("H+",   0.068, 0.0,      "Hydrogen ion", "Hydronium ion", "H3O+ ion");
            Reg("Li+",  0.150, 0.0,      "Lithium ion");
            Reg("Na+",  0.086, -0.00012, "Sodium ion");
            Reg("K+",  -0.007, 0.0,      "Potassium ion");
            Reg("Rb+", -0.030, 0.0,      "Rubidium ion");
            Reg("Cs+", -0.045, 0.0,      "Cesium ion", "Caesium ion");
            Reg("NH4+",-0.007, 0.0,      "Ammonium ion");
            Reg("Ag+",  0.090, 0.0,      "Silver ion");
            Reg("Ca2+", 0.285, -0.0002,  "Calcium ion");
            Reg("Mg2+", 0.385, -0.00025, "Magnesium ion");
            Reg("Ba2+", 0.220, 0.0,      "Barium ion");
            Reg("Sr2+", 0.261, 0.0,      "Strontium ion");
            Reg("Fe2+", 0.428, 0.0,      "Iron(II) ion", "Ferrous ion");
            Reg("Fe3+", 0.690, 0.0,      "Iron(III) ion", "Ferric ion");
            Reg("Zn2+", 0.369, 0.0,      "Zinc ion");
            Reg("Cu2+", 0.374, 0.0,      "Copper(II) ion", "Cupric ion");
            Reg("Mn2+", 0.385, 0.0,      "Manganese(II) ion");
            Reg("Al3+", 0.744, 0.0,      "Aluminum ion", "Aluminium ion");
            Reg("Cr3+", 0.648, 0.0,      "Chromium(III) ion");
            Reg("Ni2+", 0.386, 0.0,      "Nickel(II) ion");
            Reg("Co2+", 0.374, 0.0,      "Cobalt(II) ion");
            Reg("Pb2+", 0.312, 0.0,      "Lead(II) ion");
            // Anions
            Reg("F-",    0.107, 0.0,      "Fluoride ion", "Fluoride");
            Reg("Cl-",  -0.007, 0.0,      "Chloride ion", "Chloride");
            Reg("Br-",  -0.032, 0.0,      "Bromide ion", "Bromide");
            Reg("I-",   -0.068, 0.0,      "Iodide ion", "Iodide");
            Reg("OH-",   0.112, -0.0002,  "Hydroxide ion", "Hydroxide");
            Reg("HS-",   0.030, 0.0,      "Bisulfide ion", "Hydrosulfide ion");
            Reg("S2-",   0.200, 0.0,      "Sulfide ion");
            Reg("CN-",   0.030, 0.0,      "Cyanide ion");
            Reg("NO3-", -0.046, 0.0,      "Nitrate ion", "Nitrate");
            Reg("NO2-", -0.024, 0.0,      "Nitrite ion", "Nitrite");
            Reg("HCO3-", 0.032, 0.0,      "Bicarbonate ion", "Bicarbonate", "Hydrogen carbonate ion");
            Reg("CO32-", 0.294, 0.0,      "Carbonate ion", "Carbonate");
            Reg("SO42-", 0.208, -0.0002,  "Sulfate ion", "Sulfate");
            Reg("HSO4-", 0.068, 0.0,      "Bisulfate ion", "Hydrogen sulfate ion");
            Reg("PO43-", 0.495, 0.0,      "Phosphate ion", "Phosphate");
            Reg("HPO42-",0.340, 0.0,      "Hydrogen phosphate ion");
            Reg("H2PO4-",0.130, 0.0,      "Dihydrogen phosphate ion");
            Reg("ClO4-",-0.061, 0.0,      "Perchlorate ion", "Perchlorate");
            Reg("CH3COO-",0.246,0.0,      "Acetate ion", "Acetate");
            Reg("HCOO-", 0.052, 0.0,      "Formate ion", "Formate");
            Reg("CrO42-",0.305, 0.0,      "Chromate ion");
            Reg("MnO4-", 0.061, 0.0,      "Permanganate ion");
        }

        private static void Reg(string formula, double b25, double dbdt, params string[] names)
        {
            // Keys are stored in normalized form, so a lookup with "Ca(+2)" or "Ca+2" finds the
            // same entry as "Ca2+".
            var normKey = NormalizeFormula(formula);
            _bByFormula[normKey] = (b25, dbdt);
            foreach (var n in names)
                _bByName[n] = (b25, dbdt);
        }

        /// <summary>
        /// Converts parenthesised ion formula notation (e.g. "Ca(+2)") to the normalized key format ("Ca2+").
        /// </summary>
        public static string NormalizeFormula(string formula)
        {
            // Null or blank input yields "", which callers treat as "no formula" and then fall
            // back to the name lookup.
            if (string.IsNullOrWhiteSpace(formula)) return "";
            // Strip parentheses first (needed for regex match)
            string stripped = formula.Replace("(", "").Replace(")", "").Trim();
            // Move a trailing sign before its charge digits: "Ca+2" → "Ca2+"
            var decimalSuffix = System.Text.RegularExpressions.Regex.Match(stripped, @"^(.+?)([+-])(\d+)$");
            // Only a sign followed by digits at the very end is reordered. For example, "SO4(-2)"
            // becomes "SO4-2" and then "SO42-". "Cl-" has no trailing digits and is returned
            // unchanged.
            if (decimalSuffix.Success)
                return decimalSuffix.Groups[1].Value + decimalSuffix.Groups[3].Value + decimalSuffix.Groups[2].Value;
            // If already normalized (e.g. "Cl-"), return as-is after stripping parentheses
            return stripped;
        }

        /// <summary>
        /// Returns the Jones-Dole B-coefficient for the given ion at temperature T (K).
        /// Tries formula key first, then compound name.
        /// Returns 0.0 if the ion is not in the database.
        /// </summary>
        public static double GetBCoefficient(string formula, string name, double T)
        {
            var key = NormalizeFormula(formula ?? "");
            // A formula match takes priority over a name match. B varies linearly around 298.15 K,
            // e.g. Na+ at 348.15 K gives 0.086 - 0.00012 * 50 = 0.080.
            if (key.Length > 0 && _bByFormula.TryGetValue(key, out var entry))
                return entry.b25 + entry.dbdt * (T - 298.15);
            if (!string.IsNullOrEmpty(name) && _bByName.TryGetValue(name, out entry))
                return entry.b25 + entry.dbdt * (T - 298.15);
            // An unknown ion contributes nothing to the B term. It still counts toward the
            // concentration and ionic-strength sums in GetCorrectionFactor.
            return 0.0;
        }

        /// <summary>
        /// Computes the Jones-Dole viscosity correction ratio η_ratio = η/η_water.
        /// Returns 1.0 when there is no water or no ions present.
        /// </summary>
        public static double GetCorrectionFactor(
            IEnumerable<ICompound> phaseCompounds,
            double T)
        {
            double xW = 0.0;
            foreach (var c in phaseCompounds)
            {
                // The match is exact and case-sensitive on the name "Water", and only the first
                // such compound is used. If no compound has that name, xW stays 0.
                if (c.ConstantProperties.Name == "Water") { xW = c.MoleFraction.GetValueOrDefault(); break; }
            }
            // This guard prevents dividing by a zero or tiny water fraction in the molality
            // conversion below.
            if (xW < 1e-10) return 1.0;

            double sumBc = 0.0, sumC = 0.0, ionicStr = 0.0;
            foreach (var c in phaseCompounds)
            {
                if (!c.ConstantProperties.IsIon) continue;
                double x = c.MoleFraction.GetValueOrDefault();
                if (x < 1e-20) continue;
                // The ion-to-water mole ratio times 55.5 (mol of water per kg) approximates
                // molality. For example, x = 0.01 and xW = 0.98 give about 0.566 mol/kg.
                double cMolK = (x / xW) * 55.5;
                int z = c.ConstantProperties.Charge;
                double b = GetBCoefficient(c.ConstantProperties.Formula,
                                           c.ConstantProperties.Name, T);
                sumBc    += b * cMolK;
                sumC     += cMolK;
                // Ionic strength is I = ½ Σ m z². Ca2+ at 1 mol/kg adds 2, while Na+ at 1 mol/kg
                // adds 0.5.
                ionicStr += 0.5 * cMolK * z * z;
            }
            return ComputeRatio(sumBc, sumC, ionicStr, T);
        }

        /// <summary>
        /// Computes the Jones-Dole viscosity correction ratio from a flat ion list.
        /// </summary>
        /// <param name="ions">(Formula, Name, MoleFraction, Charge) for each ion.</param>
        /// <param name="T">Temperature in K (used for dB/dT temperature-dependence correction).</param>
        public static double GetCorrectionFactor(
            IEnumerable<(string formula, string name, double x, int charge)> ions,
            double T)
        {
            // In this overload x is used directly as the concentration with no water scaling. The
            // caller must therefore pass values on the scale the coefficients expect.
            double sumBc = 0.0, sumC = 0.0, ionicStr = 0.0;
            foreach (var (formula, name, x, charge) in ions)
            {
                if (x < 1e-20) continue;
                double b = GetBCoefficient(formula, name, T);
                sumBc    += b * x;
                sumC     += x;
                ionicStr += 0.5 * x * charge * charge;
            }
            return ComputeRatio(sumBc, sumC, ionicStr, T);
        }

        private static double ComputeRatio(double sumBc, double sumC, double ionicStr, double T)
        {
            // With no ions of meaningful amount the ratio is exactly 1, so pure water is left
            // uncorrected.
            if (sumC < 1e-15) return 1.0;
            // Ionic-strength square-root term combined with the Jones-Dole linear term
            // and a quadratic concentration term; result is clamped to [0.5, 5].
            const double kSlope = 0.005;
            // T is expected in kelvin and positive. At 298.15 K this factor is 1, and it shrinks
            // as T rises.
            double tTerm = Math.Sqrt(298.15 / T);
            // For example, NaCl at 1 mol/kg each ion and 298.15 K gives sumBc = 0.079, sumC = 2
            // and I = 1. The ratio is then 1 + 0.005 + 0.079 + 0.028 = 1.112.
            double ratio = 1.0 + kSlope * tTerm * Math.Sqrt(ionicStr) + sumBc + 0.007 * sumC * sumC;
            // Clamping keeps extreme or extrapolated inputs within [0.5, 5] of pure-water
            // viscosity.
            return Math.Max(0.5, Math.Min(5.0, ratio));
        }
    }
}
