/*
 * Holds the integration's settings as a plain mutable object. Two flags switch each side on, and
 * the other properties carry its numeric and text inputs, most with defaults set by property
 * initializers.
 */
namespace WELNOLIO.Extensions.TEALCAIntegration
{
    /// <summary>
    /// Persisted settings for the TEA/LCA integration bridge.
    /// </summary>
    public class IntegrationSettings
    {
        /// <summary>
        /// Both enable flags have no initializer, so a freshly built instance has neither side
        /// switched on.
        /// </summary>
        public bool EnableTEA { get; set; }

        public bool EnableLCA { get; set; }

        // TEA settings
        public string ProductStreamName { get; set; } = "";

        public double OperatingHoursPerYear { get; set; } = 8000.0;

        public double DiscountRate { get; set; } = 0.10;

        public int PlantLifeYears { get; set; } = 20;

        public double TaxRate { get; set; } = 0.25;

        public int ConstructionPeriodYears { get; set; } = 2;

        public double WorkingCapitalFraction { get; set; } = 0.15;

        public int DepreciationYears { get; set; } = 10;

        /// <summary>
        /// Properties without an initializer start at the type default: zero for these doubles and
        /// 0 for the two integer properties further down.
        /// </summary>
        public double CarbonTaxPerTonneCO2 { get; set; }

        public double SalvageValueFraction { get; set; }

        public double ProductSellingPricePerKg { get; set; }

        public double AnnualProductionKgPerYear { get; set; }

        // LCA settings
        public double FunctionalUnitKg { get; set; } = 1.0;

        public string GridMixRegion { get; set; } = "World Average";

        public bool IncludeUpstreamImpacts { get; set; } = true;

        public bool IncludeDirectEmissions { get; set; } = true;

        public bool IncludeUtilityEmissions { get; set; } = true;

        public int Boundary { get; set; }

        public int Allocation { get; set; }

        /// <summary>
        /// The property initializers run before this empty body, so every instance made through it
        /// starts with the defaults listed above.
        /// </summary>
        public IntegrationSettings() { }
    }
}
