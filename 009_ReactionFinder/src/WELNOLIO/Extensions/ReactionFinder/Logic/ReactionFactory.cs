using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using WELNOLIO.Extensions.ReactionFinder.KnowledgeBase;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Extensions.ReactionFinder.Logic
{
    /// <summary>Builds reactions from balanced coefficients and writes their equations and signatures.</summary>
    public static class ReactionFactory
    {
        /// <summary>
        /// A reaction over the species with the coefficients of ElementBalance (reactants first).
        /// Forward orders are the reactant coefficients, reverse orders the product ones.
        /// </summary>
        public static Reaction Create(string name, IList<Species> reactants, IList<Species> products, double[] coeffs)
        {
            var r = new Reaction { ID = Guid.NewGuid().ToString(), Name = name, BaseReactant = reactants[0].Name };
            var all = reactants.Concat(products).ToList();
            for (int i = 0; i < all.Count; i++)
            {
                bool reactant = i < reactants.Count;
                r.Components[all[i].Name] = new ReactionStoichBase(all[i].Name, coeffs[i])
                {
                    IsBaseReactant = i == 0, DirectOrder = reactant ? -coeffs[i] : 0, ReverseOrder = reactant ? 0 : coeffs[i]
                };
            }
            return r;
        }

        /// <summary>
        /// Components with a non-zero coefficient in ordinal order, the coefficients divided by the
        /// first one's magnitude, so the same reaction written at another scale gives the same text.
        /// </summary>
        public static string Signature(Dictionary<string, double> stoich)
        {
            var items = stoich.Where(kv => kv.Value != 0).OrderBy(kv => kv.Key, StringComparer.Ordinal).ToList();
            if (items.Count == 0) return string.Empty;
            double scale = Math.Abs(items[0].Value);
            return string.Join(";", items.Select(kv => kv.Key + ":" + (kv.Value / scale).ToString("0.####", CultureInfo.InvariantCulture)));
        }

        /// <summary>"a A + b B --> c C", with "&lt;-->" for an equilibrium; coefficients of 1 are left out.</summary>
        public static string BuildEquationString(IReaction r)
        {
            Func<IEnumerable<KeyValuePair<string, double>>, string> side = terms => string.Join(" + ", terms.Select(kv =>
                (kv.Value == 1 ? "" : kv.Value.ToString("0.###", CultureInfo.InvariantCulture) + " ") + kv.Key));
            var stoich = r.Components.Select(kv => new KeyValuePair<string, double>(kv.Key, kv.Value.StoichCoeff)).ToList();
            string lhs = side(stoich.Where(kv => kv.Value < 0).Select(kv => new KeyValuePair<string, double>(kv.Key, -kv.Value)));
            string rhs = side(stoich.Where(kv => kv.Value > 0));
            return lhs + (r.ReactionType == ReactionType.Equilibrium ? " <--> " : " --> ") + rhs;
        }
    }
}
