/*
 * Loads substance characterization factors from a JSON resource embedded in the assembly and turns
 * a named emission mass into six impact values. The constructor fills the factor list once. Find
 * searches that list by CAS or substance name, and ComputeDirectEmissionImpact multiplies the
 * matched factor by the mass. The list is only appended to during construction, so Factors exposes
 * a read-only view of that fixed set.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.LifeCycleAssessment.ImpactAssessment
{
    public class CharacterizationFactors
    {
        public IReadOnlyList<CharacterizationFactor> Factors => _factors;
        private readonly List<CharacterizationFactor> _factors = new List<CharacterizationFactor>();

        public CharacterizationFactors()
        {
            LoadFromEmbeddedResource();
        }

        private void LoadFromEmbeddedResource()
        {
            var assembly = Assembly.GetExecutingAssembly();
            // If the resource name does not match, the stream is null and StreamReader throws, so
            // construction fails. A JSON object without a factors array fails in the foreach.
            using (var stream = assembly.GetManifestResourceStream("WELNOLIO.Extensions.LifeCycleAssessment.Data.CharacterizationFactors.json"))
            using (var reader = new StreamReader(stream))
            {
                var json = reader.ReadToEnd();
                var obj = JObject.Parse(json);
                var factorsArray = obj["factors"] as JArray;
                foreach (var item in factorsArray)
                {
                    // Missing keys leave the text fields null and the numeric categories at 0, so
                    // a partly filled entry still loads.
                    _factors.Add(new CharacterizationFactor
                    {
                        Substance = item["substance"]?.ToString(),
                        CAS = item["cas"]?.ToString(),
                        Compartment = item["compartment"]?.ToString(),
                        GWP = item["gwp"]?.Value<double>() ?? 0,
                        AP = item["ap"]?.Value<double>() ?? 0,
                        EP = item["ep"]?.Value<double>() ?? 0,
                        ODP = item["odp"]?.Value<double>() ?? 0,
                        POCP = item["pocp"]?.Value<double>() ?? 0,
                        HTP = item["htp"]?.Value<double>() ?? 0,
                    });
                }
            }
        }

        public CharacterizationFactor Find(string nameOrCas)
        {
            if (string.IsNullOrEmpty(nameOrCas)) return null;
            // Factors are checked in list order and the first hit wins, with CAS tested before
            // name for each factor. CAS must equal the raw input ignoring case, while the name
            // test is a substring match on the trimmed lower-case input. So an input such as
            // ethane also matches a substance called Methane if that entry comes first.
            string search = nameOrCas.ToLowerInvariant().Trim();
            foreach (var f in _factors)
            {
                if (f.CAS != null && f.CAS.Equals(nameOrCas, StringComparison.OrdinalIgnoreCase))
                    return f;
                if (f.Substance != null && f.Substance.ToLowerInvariant().Contains(search))
                    return f;
            }
            return null;
        }

        public Dictionary<ImpactCategoryType, double> ComputeDirectEmissionImpact(string nameOrCas, double massKg)
        {
            // ADP is absent from this map, so callers that need all seven categories must add it
            // themselves. An unmatched substance returns these zeros.
            var result = new Dictionary<ImpactCategoryType, double>
            {
                { ImpactCategoryType.GWP, 0 },
                { ImpactCategoryType.AP, 0 },
                { ImpactCategoryType.EP, 0 },
                { ImpactCategoryType.ODP, 0 },
                { ImpactCategoryType.POCP, 0 },
                { ImpactCategoryType.HTP, 0 },
            };
            var factor = Find(nameOrCas);
            if (factor == null) return result;
            result[ImpactCategoryType.GWP] = massKg * factor.GWP;
            result[ImpactCategoryType.AP] = massKg * factor.AP;
            result[ImpactCategoryType.EP] = massKg * factor.EP;
            result[ImpactCategoryType.ODP] = massKg * factor.ODP;
            result[ImpactCategoryType.POCP] = massKg * factor.POCP;
            result[ImpactCategoryType.HTP] = massKg * factor.HTP;
            return result;
        }
    }

    public class CharacterizationFactor
    {
        public string Substance { get; set; }
        public string CAS { get; set; }
        public string Compartment { get; set; }
        public double GWP { get; set; }
        public double AP { get; set; }
        public double EP { get; set; }
        public double ODP { get; set; }
        public double POCP { get; set; }
        public double HTP { get; set; }
    }
}
