/*
 * Loads emission and impact factors once, at construction, from a JSON resource embedded in the
 * assembly, and then answers lookups against them. Entries are kept in file order in a list and
 * indexed case-insensitively by CAS number and by name. Find tries an exact CAS match first, then
 * an exact name match, and then a substring match on the name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Newtonsoft.Json.Linq;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;

namespace WELNOLIO.Extensions.LifeCycleAssessment.Inventory
{
    /// <summary>
    /// Lookup database for emission/impact factors keyed by CAS number.
    /// </summary>
    public class EmissionFactorDatabase
    {
        /// <summary>
        /// Holds every entry, including those without a CAS number or name, in file order; the
        /// substring search walks it in that order.
        /// </summary>
        private readonly List<EmissionFactor> _factors = new List<EmissionFactor>();
        /// <summary>
        /// A later entry with the same CAS number or name replaces the earlier one here, but both
        /// stay in the list.
        /// </summary>
        private readonly Dictionary<string, EmissionFactor> _byCAS = new Dictionary<string, EmissionFactor>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, EmissionFactor> _byName = new Dictionary<string, EmissionFactor>(StringComparer.OrdinalIgnoreCase);

        public IReadOnlyList<EmissionFactor> AllFactors => _factors;

        public EmissionFactorDatabase()
        {
            LoadFromEmbeddedResource();
        }

        private void LoadFromEmbeddedResource()
        {
            var assembly = Assembly.GetExecutingAssembly();
            var resourceName = "WELNOLIO.Extensions.LifeCycleAssessment.Data.EmissionFactors.json";

            // If the resource name is not found, the stream is null and constructing StreamReader
            // throws, so the database cannot be created.
            using (var stream = assembly.GetManifestResourceStream(resourceName))
            using (var reader = new StreamReader(stream))
            {
                var json = reader.ReadToEnd();
                var doc = JObject.Parse(json);
                // Expects a top-level "compounds" array; each numeric key that is absent reads as
                // 0.
                var compounds = doc["compounds"] as JArray;

                foreach (var c in compounds)
                {
                    var ef = new EmissionFactor
                    {
                        Name = c["name"]?.ToString(),
                        CAS = c["cas"]?.ToString(),
                        GWP = c["gwp"]?.Value<double>() ?? 0,
                        AP = c["ap"]?.Value<double>() ?? 0,
                        EP = c["ep"]?.Value<double>() ?? 0,
                        ODP = c["odp"]?.Value<double>() ?? 0,
                        POCP = c["pocp"]?.Value<double>() ?? 0,
                        HTP = c["htp"]?.Value<double>() ?? 0,
                        ADP = c["adp"]?.Value<double>() ?? 0,
                        Source = c["source"]?.ToString()
                    };

                    _factors.Add(ef);

                    if (!string.IsNullOrEmpty(ef.CAS))
                        _byCAS[ef.CAS] = ef;

                    if (!string.IsNullOrEmpty(ef.Name))
                        _byName[ef.Name] = ef;
                }
            }
        }

        /// <summary>
        /// Look up emission factors by CAS number (preferred) or compound name (fallback).
        /// </summary>
        public EmissionFactor Find(string cas, string name)
        {
            // The exact lookups use the arguments as given; only the substring search trims.
            if (!string.IsNullOrEmpty(cas) && _byCAS.TryGetValue(cas, out var byCAS))
                return byCAS;

            if (!string.IsNullOrEmpty(name) && _byName.TryGetValue(name, out var byName))
                return byName;

            // Fuzzy match: check if any known compound name is contained in or contains the search name
            if (!string.IsNullOrEmpty(name))
            {
                // Returns the first entry in file order whose lowercased name contains the search
                // text or is contained in it. Example: "Methane gas" matches an entry named
                // "Methane".
                var lower = name.ToLowerInvariant().Trim();
                foreach (var ef in _factors)
                {
                    var efName = ef.Name.ToLowerInvariant();
                    if (efName.Contains(lower) || lower.Contains(efName))
                        return ef;
                }
            }

            // Null when no lookup matches, including when both arguments are empty.
            return null;
        }
    }
}
