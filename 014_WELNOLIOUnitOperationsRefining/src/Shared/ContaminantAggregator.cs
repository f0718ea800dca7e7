namespace WELNOLIO.UnitOperations.Refining.Shared
{
    using System;
    using System.Collections.Generic;
    using WELNOLIO.Interfaces;

    /// <summary>
    /// Bulk contaminant levels of a set of compound flows: each key's value is averaged over the
    /// compounds weighted by their mass flow (mol/s × g/mol).
    /// </summary>
    public static class ContaminantAggregator
    {
        public static CutContaminants Aggregate(Dictionary<string, double> molarFlows, Dictionary<string, ICompound> compounds)
        {
            var avg = MassAverage(molarFlows, compounds, ContaminantKeys.All);
            return new CutContaminants
            {
                SulfurWtPct = avg[0], NitrogenWtPct = avg[1], MercaptanSulfurWtPct = avg[2],
                NiPpm = avg[3], VPpm = avg[4], FePpm = avg[5], NaPpm = avg[6],
                CCRWtPct = avg[7], AsphaltenesWtPct = avg[8], TAN = avg[9]
            };
        }

        /// <summary>
        /// Mass-weighted averages of the keys. Compounds that carry none of the keys count in the
        /// total mass: a clean compound dilutes the others.
        /// </summary>
        internal static double[] MassAverage(Dictionary<string, double> molarFlows, Dictionary<string, ICompound> compounds, string[] keys)
        {
            var sums = new double[keys.Length];
            double mass = 0.0;
            foreach (var kv in molarFlows)
            {
                if (!compounds.TryGetValue(kv.Key, out var c) || c?.ConstantProperties == null) continue;
                double m = Math.Max(0.0, kv.Value) * c.ConstantProperties.Molar_Weight / 1000.0;
                mass += m;
                for (int k = 0; k < keys.Length; k++) sums[k] += m * ContaminantKeys.Get(c, keys[k]);
            }
            for (int k = 0; k < keys.Length; k++) sums[k] = mass > 0 ? sums[k] / mass : 0.0;
            return sums;
        }
    }

    /// <summary>
    /// Feed PNA: the mass-weighted paraffin, naphthene and aromatic fractions of the compounds
    /// that carry them (keys <see cref="ContaminantKeys.PNA"/>), normalised to sum to 1 over those
    /// compounds; not available when none does.
    /// </summary>
    public static class FeedPNAAggregator
    {
        public static CutPNA Aggregate(Dictionary<string, double> molarFlows, Dictionary<string, ICompound> compounds)
        {
            var avg = ContaminantAggregator.MassAverage(molarFlows, compounds, ContaminantKeys.PNA);
            double sum = avg[0] + avg[1] + avg[2];
            if (sum <= 0) return new CutPNA();
            return new CutPNA { Available = true, xP = avg[0] / sum, xN = avg[1] / sum, xA = avg[2] / sum };
        }
    }
}
