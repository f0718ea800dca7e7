using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.ReactionFinder.KnowledgeBase
{
    /// <summary>
    /// A flowsheet compound as the suggester sees it: its name, the element counts parsed from its
    /// formula, its charge and whether it is a salt.
    /// </summary>
    public class Species
    {
        public string Name;
        public Dictionary<string, int> Elements;
        public int Charge;
        public bool IsSalt;

        public static List<Species> FromFlowsheet(IFlowsheet flowsheet)
        {
            return flowsheet.SelectedCompounds.Values.Select(c => new Species
            {
                Name = c.Name,
                Elements = ParseFormula(c.Formula),
                Charge = c.Charge,
                IsSalt = c.IsSalt
            }).Where(s => s.Elements.Count > 0).ToList();
        }

        /// <summary>True when this species has the given formula and charge.</summary>
        public bool Is(string formula, int charge = 0)
        {
            var e = ParseFormula(formula);
            return Charge == charge && e.Count == Elements.Count && e.All(kv => Elements.TryGetValue(kv.Key, out int n) && n == kv.Value);
        }

        /// <summary>
        /// Element counts of a formula such as "CH3COOH", "Ca(OH)2", "CaSO4.2H2O" or "CO3-2"; a
        /// trailing charge is dropped (the charge comes from the compound's data).
        /// </summary>
        public static Dictionary<string, int> ParseFormula(string formula)
        {
            var total = new Dictionary<string, int>();
            if (string.IsNullOrWhiteSpace(formula)) return total;
            string f = Regex.Replace(formula.Trim(), @"[+-]+\d*$", "");
            foreach (var part in f.Split('.', '·', '*'))
            {
                var m = Regex.Match(part.Trim(), @"^(\d*)(.*)$");
                int mult = m.Groups[1].Length > 0 ? int.Parse(m.Groups[1].Value) : 1;
                var stack = new Stack<Dictionary<string, int>>();
                stack.Push(new Dictionary<string, int>());
                foreach (Match t in Regex.Matches(m.Groups[2].Value, @"([A-Z][a-z]?|[(\[]|[)\]])(\d*)"))
                {
                    string tok = t.Groups[1].Value;
                    int n = t.Groups[2].Length > 0 ? int.Parse(t.Groups[2].Value) : 1;
                    if (tok == "(" || tok == "[") { stack.Push(new Dictionary<string, int>()); continue; }
                    if (tok == ")" || tok == "]")
                    {
                        if (stack.Count < 2) continue;
                        var inner = stack.Pop();
                        foreach (var kv in inner) Add(stack.Peek(), kv.Key, kv.Value * n);
                        continue;
                    }
                    Add(stack.Peek(), tok, n);
                }
                while (stack.Count > 1) { var inner = stack.Pop(); foreach (var kv in inner) Add(stack.Peek(), kv.Key, kv.Value); }
                foreach (var kv in stack.Pop()) Add(total, kv.Key, kv.Value * mult);
            }
            return total;
        }

        private static void Add(Dictionary<string, int> d, string element, int n)
        {
            d.TryGetValue(element, out int old);
            d[element] = old + n;
        }
    }
}
