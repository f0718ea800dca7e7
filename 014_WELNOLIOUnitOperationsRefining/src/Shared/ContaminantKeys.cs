namespace WELNOLIO.UnitOperations.Refining.Shared
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using WELNOLIO.Interfaces;

    /// <summary>
    /// Contaminant and PNA values that ride on a compound of a stream phase, read and written by key.
    /// A value set on a compound (an assay value of a pseudocomponent, or what a unit wrote on its
    /// outlet) belongs to that compound object only: each stream phase holds its own. A real compound
    /// with no value set carries what its formula gives: its sulfur and nitrogen wt%, and, for a
    /// hydrocarbon, its PNA class.
    /// </summary>
    public static class ContaminantKeys
    {
        /// <summary>Contaminant keys, in CutContaminants order. wt% and ppm (wt) of the compound; TAN in mg KOH/g.</summary>
        public static readonly string[] All =
        {
            "WtPctSulfur", "WtPctNitrogen", "MercaptanSulfurWtPct", "Ni_ppm_wt", "V_ppm_wt", "Fe_ppm_wt", "Na_ppm_wt",
            "CCR_wt_pct", "AsphaltenesWtPct", "TAN"
        };

        /// <summary>Paraffin, naphthene and aromatic mass fractions of the compound.</summary>
        public static readonly string[] PNA = { "ParaffinMassFrac", "NaphtheneMassFrac", "AromaticMassFrac" };

        static readonly ConditionalWeakTable<ICompound, Dictionary<string, double>> values =
            new ConditionalWeakTable<ICompound, Dictionary<string, double>>();

        public static void Set(ICompound c, string key, double v)
        {
            if (c == null) return;
            values.GetOrCreateValue(c)[key] = v;
        }

        /// <summary>The value set under the key, else the one the compound's formula gives (0 for most keys).</summary>
        public static double Get(ICompound c, string key)
        {
            if (c == null) return 0.0;
            if (values.TryGetValue(c, out var d) && d.TryGetValue(key, out var v)) return v;
            return FromFormula(c.ConstantProperties, key);
        }

        /// <summary>Copies every value set on one compound onto another (e.g. feed compound to outlet compound).</summary>
        public static void Propagate(ICompound from, ICompound to)
        {
            if (from == null || to == null || ReferenceEquals(from, to) || !values.TryGetValue(from, out var d)) return;
            var target = values.GetOrCreateValue(to);
            foreach (var kv in d) target[kv.Key] = kv.Value;
        }

        // A hydrocarbon CnHm is a paraffin for m = 2n+2, an aromatic for m <= 2n-6, else a naphthene.
        static double FromFormula(ICompoundConstantProperties cp, string key)
        {
            if (cp == null || cp.IsPF == 1 || cp.Elements == null || cp.Molar_Weight <= 0) return 0.0;
            var atoms = cp.Elements.Keys.Cast<string>().ToDictionary(k => k, k => System.Convert.ToInt32(cp.Elements[k]));
            atoms.TryGetValue("C", out int nC);
            atoms.TryGetValue("H", out int nH);
            bool hydrocarbon = nC > 0 && nH > 0 && atoms.Count == 2;
            switch (key)
            {
                case "WtPctSulfur": return atoms.TryGetValue("S", out int nS) ? 100.0 * nS * 32.065 / cp.Molar_Weight : 0.0;
                case "WtPctNitrogen": return atoms.TryGetValue("N", out int nN) ? 100.0 * nN * 14.007 / cp.Molar_Weight : 0.0;
                case "ParaffinMassFrac": return hydrocarbon && nH == 2 * nC + 2 ? 1.0 : 0.0;
                case "AromaticMassFrac": return hydrocarbon && nH <= 2 * nC - 6 ? 1.0 : 0.0;
                case "NaphtheneMassFrac": return hydrocarbon && nH < 2 * nC + 2 && nH > 2 * nC - 6 ? 1.0 : 0.0;
                default: return 0.0;
            }
        }
    }
}
