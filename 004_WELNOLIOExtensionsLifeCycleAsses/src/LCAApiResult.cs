/*
 * Plain data holders for the outcome returned by LCAApi.Analyze, with no logic of their own.
 * LCAApiResult carries each fixed category twice, once per functional unit and once annual.
 * Alongside these it holds the per-category list, the GWP-ranked contributions, up to three
 * hotspot tags, the inventory counts and the full report. The smaller classes are the element
 * types of those lists and the inventory summary.
 */
using System.Collections.Generic;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;

namespace WELNOLIO.Extensions.LifeCycleAssessment
{
    /// <summary>
    /// Result of a plant-wide LCA analysis returned by the API.
    /// </summary>
    public class LCAApiResult
    {
        public string FunctionalUnit { get; set; }
        public double AnnualProductionFU { get; set; }

        /// <summary>
        /// Per-functional-unit values filled from the result's normalized impacts; 0 when the
        /// category is absent.
        /// </summary>
        public double GWP { get; set; }
        public double AP { get; set; }
        public double EP { get; set; }
        public double ODP { get; set; }
        public double POCP { get; set; }
        public double HTP { get; set; }
        public double ADP { get; set; }

        /// <summary>
        /// Annual plant totals for the same categories, filled from the result's total impacts; 0
        /// when absent.
        /// </summary>
        public double GWP_Annual { get; set; }
        public double AP_Annual { get; set; }
        public double EP_Annual { get; set; }
        public double ODP_Annual { get; set; }
        public double POCP_Annual { get; set; }
        public double HTP_Annual { get; set; }
        public double ADP_Annual { get; set; }

        public List<LCAImpactItem> Impacts { get; set; }
        public List<LCAContributionItem> Contributions { get; set; }
        /// <summary>
        /// Tags of at most three unit operations, in descending GWP order, taken from the front of
        /// Contributions.
        /// </summary>
        public List<string> Hotspots { get; set; }
        public LCAInventorySummary InventorySummary { get; set; }
        public List<InventoryItem> Inventory { get; set; }
        public string MarkdownReport { get; set; }
        public LCASettings Settings { get; set; }
        public LCAResult InternalResult { get; set; }
    }

    /// <summary>
    /// Impact value of one category, annual and per functional unit.
    /// </summary>
    public class LCAImpactItem
    {
        public string Category { get; set; }
        public string FullName { get; set; }
        public string Unit { get; set; }
        public double TotalAnnual { get; set; }
        public double PerFunctionalUnit { get; set; }
    }

    /// <summary>
    /// Contribution of one unit operation to the plant impacts.
    /// </summary>
    public class LCAContributionItem
    {
        public string UnitOperation { get; set; }
        public string ObjectType { get; set; }
        public double GWP_kgCO2eq { get; set; }
        /// <summary>
        /// Share of the plant's annual GWP in percent, or 0 when that total is not positive.
        /// </summary>
        public double ContributionPercent { get; set; }
        public string DominantCategory { get; set; }
        public Dictionary<string, double> AllImpacts { get; set; }
    }

    /// <summary>
    /// Number of inventory items by flow type.
    /// </summary>
    public class LCAInventorySummary
    {
        public int TotalItems { get; set; }
        public int RawMaterials { get; set; }
        public int Products { get; set; }
        public int Electricity { get; set; }
        public int Heating { get; set; }
        public int Cooling { get; set; }
        public int DirectEmissions { get; set; }
    }
}
