/*
 * Supplies emission factors for electricity, heating and cooling. Electricity is driven by a
 * region-to-GWP table read from an embedded JSON resource at construction. The electricity factor
 * derives every other category from the region's GWP by fixed multipliers. The cooling factor is a
 * fraction of that electricity factor, so both follow the same region lookup, while heating uses
 * fixed values independent of region.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Newtonsoft.Json.Linq;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;

namespace WELNOLIO.Extensions.LifeCycleAssessment.Inventory
{
    public class UtilityEmissions
    {
        public IReadOnlyDictionary<string, double> GridMixes => _gridMix;
        /// <summary>
        /// Region keys compare case-insensitively, so lookups ignore case, and a later entry whose
        /// name differs only in case overwrites the earlier one.
        /// </summary>
        private readonly Dictionary<string, double> _gridMix = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);

        public UtilityEmissions()
        {
            LoadGridMix();
        }

        private void LoadGridMix()
        {
            var assembly = Assembly.GetExecutingAssembly();
            using (var stream = assembly.GetManifestResourceStream("WELNOLIO.Extensions.LifeCycleAssessment.Data.ElectricityGridMix.json"))
            using (var reader = new StreamReader(stream))
            {
                var json = reader.ReadToEnd();
                var obj = JObject.Parse(json);
                var regions = obj["gridMixes"] as JArray;
                foreach (var item in regions)
                {
                    var name = item["region"]?.ToString();
                    var gwp = item["kgCO2eq_per_kWh"]?.Value<double>() ?? 0.0;
                    // Entries without a region name are skipped, and one without a kgCO2eq_per_kWh
                    // value is stored as 0.
                    if (!string.IsNullOrEmpty(name))
                        _gridMix[name] = gwp;
                }
            }
        }

        public EmissionFactor GetElectricityFactor(string region)
        {
            double gwp = 0.475; // world average default
            if (!string.IsNullOrEmpty(region) && _gridMix.TryGetValue(region, out double val))
                gwp = val;

            // A null, empty or unlisted region keeps the default GWP, but an unlisted region still
            // appears in Name. With GWP 0.475 the other fields come to AP 0.0011875, EP
            // 0.00011875, POCP 0.000038, HTP 0.038 and ADP 3.8.
            return new EmissionFactor
            {
                Name = "Electricity (" + (region ?? "World Average") + ")",
                CAS = "",
                GWP = gwp,
                AP = gwp * 0.0025,
                EP = gwp * 0.00025,
                ODP = 0,
                POCP = gwp * 0.00008,
                HTP = gwp * 0.08,
                ADP = gwp * 8,
                Source = "ElectricityGridMix.json"
            };
        }

        public static EmissionFactor GetHeatingFactor()
        {
            // Typical natural gas boiler steam heat
            return new EmissionFactor
            {
                Name = "Steam/Heating (natural gas boiler)",
                CAS = "",
                GWP = 0.217, // kg CO2-eq/kWh
                AP = 0.00015,
                EP = 0.000015,
                ODP = 0,
                POCP = 0.00004,
                HTP = 0.003,
                ADP = 3.6,
                Source = "GREET 2023 estimate"
            };
        }

        public EmissionFactor GetCoolingFactor(string gridRegion)
        {
            var elec = GetElectricityFactor(gridRegion);
            // Cooling tower fans and pumps: fraction of electricity usage
            double coolingFraction = 0.02;
            // Each category is 2 percent of the electricity value for the same region, so the
            // default GWP of 0.475 becomes 0.0095.
            return new EmissionFactor
            {
                Name = "Cooling (cooling tower)",
                CAS = "",
                GWP = elec.GWP * coolingFraction,
                AP = elec.AP * coolingFraction,
                EP = elec.EP * coolingFraction,
                ODP = 0,
                POCP = elec.POCP * coolingFraction,
                HTP = elec.HTP * coolingFraction,
                ADP = elec.ADP * coolingFraction,
                Source = "Derived from electricity grid mix"
            };
        }

        public IEnumerable<string> GetAvailableRegions()
        {
            return _gridMix.Keys;
        }
    }
}
