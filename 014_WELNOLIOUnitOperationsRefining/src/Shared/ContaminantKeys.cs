namespace WELNOLIO.UnitOperations.Refining.Shared
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using WELNOLIO.Interfaces;

    /// <summary>
    /// Contaminant and PNA values that ride on a compound of a stream phase (an assay value of a
    /// pseudocomponent, or what a unit wrote on its outlet), read and written by key. Values are
    /// per compound object: each stream phase holds its own.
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

        /// <summary>The value under the key, 0 where the compound carries none.</summary>
        public static double Get(ICompound c, string key)
        {
            return c != null && values.TryGetValue(c, out var d) && d.TryGetValue(key, out var v) ? v : 0.0;
        }

        internal static bool HasAny(ICompound c, string[] keys)
        {
            return c != null && values.TryGetValue(c, out var d) && keys.Any(d.ContainsKey);
        }

        /// <summary>Copies every value of one compound onto another (e.g. feed compound to outlet compound).</summary>
        public static void Propagate(ICompound from, ICompound to)
        {
            if (from == null || to == null || ReferenceEquals(from, to) || !values.TryGetValue(from, out var d)) return;
            var target = values.GetOrCreateValue(to);
            foreach (var kv in d) target[kv.Key] = kv.Value;
        }
    }
}
