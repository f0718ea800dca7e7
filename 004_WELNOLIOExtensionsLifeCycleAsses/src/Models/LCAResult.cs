/*
 * Holds the options and the output of a life-cycle assessment run. The options are the boundary
 * and allocation choices plus run settings. The output is impact totals and per-unit values, a
 * breakdown by unit operation, and the inventory used.
 */
using System.Collections.Generic;

namespace WELNOLIO.Extensions.LifeCycleAssessment.Models
{
    public enum SystemBoundary
    {
        CradleToGate,
        GateToGate,
    }

    public enum AllocationMethod
    {
        Mass,
        Economic,
        Energy,
    }

    public class LCASettings
    {
        public SystemBoundary Boundary { get; set; }
        public AllocationMethod Allocation { get; set; }
        /// <summary>
        /// The defaults are a one-kilogram functional unit, 8000 operating hours per year, the
        /// World Average grid region and no carbon tax, with all three impact sources included.
        /// </summary>
        public double FunctionalUnitKg { get; set; } = 1.0;
        public string ProductStreamName { get; set; } = "";
        public string GridMixRegion { get; set; } = "World Average";
        public double OperatingHoursPerYear { get; set; } = 8000.0;
        public double CarbonTaxPerTonneCO2 { get; set; } = 0.0;
        public bool IncludeUpstreamImpacts { get; set; } = true;
        public bool IncludeDirectEmissions { get; set; } = true;
        public bool IncludeUtilityEmissions { get; set; } = true;
    }

    public class LCAResult
    {
        /// <summary>
        /// Every collection starts empty rather than null, so callers can add or read without
        /// checks unless a setter replaces it with null.
        /// </summary>
        public Dictionary<ImpactCategoryType, double> TotalImpacts { get; set; } = new Dictionary<ImpactCategoryType, double>();
        public Dictionary<ImpactCategoryType, double> NormalizedImpacts { get; set; } = new Dictionary<ImpactCategoryType, double>();
        public List<UnitOpImpact> UnitOpBreakdown { get; set; } = new List<UnitOpImpact>();
        public List<InventoryItem> Inventory { get; set; } = new List<InventoryItem>();
        public string FunctionalUnit { get; set; }
        public double AnnualProductionFU { get; set; }
    }

    public class UnitOpImpact
    {
        public string Tag { get; set; }
        public string ObjectType { get; set; }
        public Dictionary<ImpactCategoryType, double> Impacts { get; set; } = new Dictionary<ImpactCategoryType, double>();
        /// <summary>
        /// The dominant category is kept as text rather than as an ImpactCategoryType.
        /// </summary>
        public string DominantCategory { get; set; }
    }
}
