using System;
using System.Collections.Generic;
using System.Linq;

namespace WELNOLIO.Extensions.ReactionFinder.KnowledgeBase
{
    /// <summary>
    /// Balances a reaction over its elements and charge: the coefficients are the null space of the
    /// element matrix, which must be one-dimensional.
    /// </summary>
    public static class ElementBalance
    {
        /// <summary>
        /// Coefficients in the order reactants then products, reactants negative and products
        /// positive, scaled so the first reactant (the base reactant) is -1. Null when the species
        /// cannot be balanced in that direction or balance in more than one way.
        /// </summary>
        public static double[] Balance(IList<Species> reactants, IList<Species> products)
        {
            var all = reactants.Concat(products).ToList();
            int n = all.Count;
            // One row per element plus one for the charge.
            var rows = all.SelectMany(s => s.Elements.Keys).Distinct().ToList();
            var a = new double[rows.Count + 1, n];
            for (int j = 0; j < n; j++)
            {
                for (int i = 0; i < rows.Count; i++)
                    a[i, j] = all[j].Elements.TryGetValue(rows[i], out int c) ? c : 0;
                a[rows.Count, j] = all[j].Charge;
            }
            int m = rows.Count + 1;

            // Reduced row echelon form with partial pivoting.
            var pivotCols = new List<int>();
            int r = 0;
            for (int col = 0; col < n && r < m; col++)
            {
                int p = r;
                for (int i = r + 1; i < m; i++) if (Math.Abs(a[i, col]) > Math.Abs(a[p, col])) p = i;
                if (Math.Abs(a[p, col]) < 1e-9) continue;
                for (int k = 0; k < n; k++) { var t = a[r, k]; a[r, k] = a[p, k]; a[p, k] = t; }
                double pv = a[r, col];
                for (int k = 0; k < n; k++) a[r, k] /= pv;
                for (int i = 0; i < m; i++)
                {
                    if (i == r || a[i, col] == 0) continue;
                    double f = a[i, col];
                    for (int k = 0; k < n; k++) a[i, k] -= f * a[r, k];
                }
                pivotCols.Add(col);
                r++;
            }
            if (n - pivotCols.Count != 1) return null;

            int free = Enumerable.Range(0, n).First(j => !pivotCols.Contains(j));
            var v = new double[n];
            v[free] = 1;
            for (int i = 0; i < pivotCols.Count; i++) v[pivotCols[i]] = -a[i, free];
            if (Math.Abs(v[0]) < 1e-9) return null;
            double scale = -1.0 / v[0];
            for (int j = 0; j < n; j++)
            {
                v[j] = Math.Round(v[j] * scale, 9);
                bool reactant = j < reactants.Count;
                if (reactant ? v[j] >= 0 : v[j] <= 0) return null;
            }
            return v;
        }
    }
}
