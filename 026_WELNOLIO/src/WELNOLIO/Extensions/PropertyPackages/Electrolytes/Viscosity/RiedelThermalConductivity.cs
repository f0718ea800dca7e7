using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Viscosity
{
    /// <summary>
    /// Riedel thermal conductivity correction factors for aqueous electrolyte solutions,
    /// in dimensionless relative form:
    ///   λ_ratio = 1 − Σ α · c_ion  (α constant with T)
    /// </summary>
    public static class RiedelThermalConductivity
    {
        // Dimensionless α per ion
        private static readonly Dictionary<string, double> _alphaByFormula
            = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);

        private static readonly Dictionary<string, double> _alphaByName
            = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// This table uses the same ion list and normalization as the viscosity table, so both
        /// corrections resolve an ion in the same way.
        /// </summary>
        static RiedelThermalConductivity()
        {
            // Cations
            Reg("H+",   -0.030, "Hydrogen ion", "Hydronium ion", "H3O+ ion");
            Reg("Li+",   0.023, "Lithium ion");
            Reg("Na+",   0.0044, "Sodium ion");
            Reg("K+",   -0.010, "Potassium ion");
            Reg("Rb+",  -0.013, "Rubidium ion");
            Reg("Cs+",  -0.017, "Cesium ion", "Caesium ion");
            Reg("NH4+", -0.007, "Ammonium ion");
            Reg("Ag+",   0.008, "Silver ion");
            Reg("Ca2+",  0.0045, "Calcium ion");
            Reg("Mg2+",  0.003, "Magnesium ion");
            Reg("Ba2+",  0.013, "Barium ion");
            Reg("Sr2+",  0.008, "Strontium ion");
            Reg("Fe2+",  0.009, "Iron(II) ion", "Ferrous ion");
            Reg("Fe3+",  0.012, "Iron(III) ion", "Ferric ion");
            Reg("Zn2+",  0.009, "Zinc ion");
            Reg("Cu2+",  0.010, "Copper(II) ion", "Cupric ion");
            Reg("Mn2+",  0.009, "Manganese(II) ion");
            Reg("Al3+",  0.012, "Aluminum ion", "Aluminium ion");
            Reg("Cr3+",  0.011, "Chromium(III) ion");
            Reg("Ni2+",  0.009, "Nickel(II) ion");
            Reg("Co2+",  0.009, "Cobalt(II) ion");
            Reg("Pb2+",  0.011, "Lead(II) ion");
            // Anions
            Reg("F-",   -0.002, "Fluoride ion", "Fluoride");
            Reg("Cl-",   0.0053, "Chloride ion", "Chloride");
            Reg("Br-",   0.019, "Bromide ion", "Bromide");
            Reg("I-",    0.035, "Iodide ion", "Iodide");
            Reg("OH-",  -0.016, "Hydroxide ion", "Hydroxide");
            Reg("HS-",   0.008, "Bisulfide ion", "Hydrosulfide ion");
            Reg("S2-",   0.010, "Sulfide ion");
            Reg("CN-",   0.008, "Cyanide ion");
            Reg("NO3-",  0.011, "Nitrate ion", "Nitrate");
            Reg("NO2-",  0.008, "Nitrite ion", "Nitrite");
            Reg("HCO3-", 0.010, "Bicarbonate ion", "Bicarbonate", "Hydrogen carbonate ion");
            Reg("CO32-", 0.005, "Carbonate ion", "Carbonate");
            Reg("SO42-",-0.003, "Sulfate ion", "Sulfate");
            Reg("HSO4-", 0.006, "Bisulfate ion", "Hydrogen sulfate ion");
            Reg("PO43-", 0.002, "Phosphate ion", "Phosphate");
            Reg("HPO42-",0.001, "Hydrogen phosphate ion");
            Reg("H2PO4-",0.005, "Dihydrogen phosphate ion");
            Reg("ClO4-", 0.015, "Perchlorate ion", "Perchlorate");
            Reg("CH3COO-",0.012,"Acetate ion", "Acetate");
            Reg("HCOO-", 0.008, "Formate ion", "Formate");
            Reg("CrO42-",0.006, "Chromate ion");
            Reg("MnO4-", 0.010, "Permanganate ion");
        }

        private static void Reg(string formula, double alpha, params string[] names)
        {
            // Normalizing with the viscosity class's rule keeps the keys consistent with lookups
            // in GetAlphaCoefficient.
            var normKey = JonesDoleViscosity.NormalizeFormula(formula);
            _alphaByFormula[normKey] = alpha;
            foreach (var n in names)
                _alphaByName[n] = alpha;
        }

        /// <summary>
        /// Returns the dimensionless Riedel α coefficient for the given ion.
        /// Accepts both plain formula keys (e.g. "Cl-") and parenthesised notation (e.g. "Ca(+2)").
        /// Tries formula key first, then compound name. Returns 0.0 if not found.
        /// </summary>
        public static double GetAlphaCoefficient(string formula, string name)
        {
            var key = JonesDoleViscosity.NormalizeFormula(formula ?? "");
            // A formula match takes priority over a name match. α has no temperature term, so the
            // result is the tabulated value at any T.
            if (key.Length > 0 && _alphaByFormula.TryGetValue(key, out double alpha))
                return alpha;
            if (!string.IsNullOrEmpty(name) && _alphaByName.TryGetValue(name, out alpha))
                return alpha;
            return 0.0;
        }

        /// <summary>
        /// Computes the Riedel thermal conductivity correction ratio λ/λ_water = 1 − Σ(α·m_ion),
        /// with m_ion the ion concentration referred to 55.5 mol/kg water.
        /// Returns 1.0 when there is no water or no ions.
        /// </summary>
        public static double GetCorrectionFactor(
            IEnumerable<ICompound> phaseCompounds,
            double T)
        {
            double xW = 0.0;
            foreach (var c in phaseCompounds)
            {
                // The match is exact and case-sensitive on "Water", and the first match wins. If
                // none is found the method returns 1.0.
                if (c.ConstantProperties.Name == "Water") { xW = c.MoleFraction.GetValueOrDefault(); break; }
            }
            if (xW < 1e-10) return 1.0;

            double sum = 0.0;
            bool hasIons = false;
            foreach (var c in phaseCompounds)
            {
                if (!c.ConstantProperties.IsIon) continue;
                double x = c.MoleFraction.GetValueOrDefault();
                if (x < 1e-20) continue;
                // This uses the same molality approximation as the viscosity correction: the
                // ion-to-water mole ratio times 55.5 mol/kg.
                double cMolK = (x / xW) * 55.5;
                double alpha = GetAlphaCoefficient(c.ConstantProperties.Formula,
                                                   c.ConstantProperties.Name);
                // An unknown ion adds 0 here but still sets hasIons, so the result becomes
                // Clamp(1.0) = 1.0 unless other ions contribute.
                sum += alpha * cMolK;
                hasIons = true;
            }
            // Returning exactly 1 leaves pure water, or water with only negligible ions,
            // uncorrected.
            if (!hasIons) return 1.0;
            // For example, NaCl at 1 mol/kg each ion gives sum = 0.0044 + 0.0053 = 0.0097, so the
            // ratio is 0.9903.
            return Clamp(1.0 - sum);
        }

        /// <summary>
        /// Computes the Riedel thermal conductivity correction ratio from a flat ion list.
        /// λ_ratio = 1 − Σ(α_i · x_i)
        /// </summary>
        /// <param name="ions">(Formula, Name, MoleFraction, Charge) for each ion.</param>
        /// <param name="T">Temperature in K (α is considered temperature-independent here).</param>
        public static double GetCorrectionFactor(
            IEnumerable<(string formula, string name, double x, int charge)> ions,
            double T)
        {
            double sum = 0.0;
            bool hasIons = false;
            foreach (var (formula, name, x, charge) in ions)
            {
                // This overload ignores charge and T, and uses x directly without water scaling.
                if (x < 1e-20) continue;
                double alpha = GetAlphaCoefficient(formula, name);
                sum += alpha * x;
                hasIons = true;
            }
            if (!hasIons) return 1.0;
            return Clamp(1.0 - sum);
        }

        /// <summary>
        /// The ratio is limited to [0.5, 1.5]. A large positive Σα·c therefore cannot push
        /// conductivity to zero or below, and negative α values cannot inflate it without bound.
        /// </summary>
        private static double Clamp(double ratio)
        {
            // Clamp to avoid non-physical negative conductivity for concentrated solutions
            return Math.Max(0.5, Math.Min(1.5, ratio));
        }
    }
}
