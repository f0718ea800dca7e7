/*
 * Runs a plant-wide life cycle assessment on a flowsheet and packages the outcome for callers.
 * Analyze builds fresh emission, utility and characterization data, passes them to PlantWideLCA
 * for the analysis and the report, then writes a flat set of keyed values into the flowsheet's
 * ExtraProperties before converting the result into an LCAApiResult. The two conversion steps read
 * the same LCAResult independently. Both treat any category missing from a result dictionary as
 * zero. Both rank unit operations by global warming potential the same way, so the hotspots stored
 * on the flowsheet match the first entries of the returned contributions.
 */
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Extensions.LifeCycleAssessment.Analysis;
using WELNOLIO.Extensions.LifeCycleAssessment.ImpactAssessment;
using WELNOLIO.Extensions.LifeCycleAssessment.Inventory;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.LifeCycleAssessment
{
    /// <summary>
    /// Extension API for Life Cycle Assessment analysis of WELNOLIO flowsheets.
    /// </summary>
    public static class LCAApi
    {
        /// <summary>
        /// Execute a plant-wide LCA analysis on a flowsheet with default settings.
        /// </summary>
        /// <param name="flowsheet">The WELNOLIO flowsheet to analyze</param>
        /// <returns>LCA results with impact values and report</returns>
        public static LCAApiResult Analyze(IFlowsheet flowsheet)
        {
            // Delegates with a newly constructed LCASettings, so the defaults are whatever that
            // type's constructor sets.
            return Analyze(flowsheet, new LCASettings());
        }

        /// <summary>
        /// Execute a plant-wide LCA analysis on a flowsheet with custom settings.
        /// </summary>
        /// <param name="flowsheet">The WELNOLIO flowsheet to analyze</param>
        /// <param name="settings">LCA analysis settings</param>
        /// <returns>LCA results with impact values and report</returns>
        public static LCAApiResult Analyze(IFlowsheet flowsheet, LCASettings settings)
        {
            // Both arguments are checked before any data is built, so a null argument fails fast
            // with ArgumentNullException and leaves the flowsheet's ExtraProperties untouched.
            if (flowsheet == null)
                throw new System.ArgumentNullException("flowsheet");
            if (settings == null)
                throw new System.ArgumentNullException("settings");

            // The three data sources are created anew on every call and handed to one analyzer.
            // Nothing is cached between calls, unlike LCAExtension, which keeps its own copies
            // across runs.
            EmissionFactorDatabase efDb = new EmissionFactorDatabase();
            UtilityEmissions utilEmissions = new UtilityEmissions();
            CharacterizationFactors charFactors = new CharacterizationFactors();

            PlantWideLCA analyzer = new PlantWideLCA(efDb, utilEmissions, charFactors);
            // The report is generated from the finished result, so it must follow RunFullAnalysis;
            // both then feed the stored properties and the returned object.
            LCAResult result = analyzer.RunFullAnalysis(flowsheet, settings);

            string report = PlantWideLCA.GenerateReport(result, settings);

            // Store results in flowsheet ExtraProperties for cross-extension access
            StoreFlowsheetProperties(flowsheet, result, report);

            return ToApiResult(result, report, settings);
        }

        /// <summary>
        /// Publishes the result as individual keys in the flowsheet's ExtraProperties so other
        /// extensions can read them without referencing LCA types; each call overwrites the keys it
        /// writes.
        /// </summary>
        private static void StoreFlowsheetProperties(
            IFlowsheet flowsheet, LCAResult result, string report)
        {
            try
            {
                // Any exception in this block, including a failed cast of ExtraProperties to a
                // string-keyed dictionary, is discarded, so a problem here does not stop Analyze
                // from returning its result.
                var ep = (IDictionary<string, object>)flowsheet.ExtraProperties;
                ep["LCA_FunctionalUnit"] = result.FunctionalUnit;
                ep["LCA_AnnualProductionFU"] = result.AnnualProductionFU;

                foreach (var cat in ImpactCategoryInfo.All)
                {
                    // Keys are built from the enum name, e.g. category GWP yields LCA_GWP_Annual,
                    // LCA_GWP_PerFU and LCA_GWP_Unit; a category absent from either dictionary is
                    // stored as 0 rather than skipped.
                    string catName = cat.Type.ToString();
                    double annual, perFU;
                    annual = result.TotalImpacts.TryGetValue(cat.Type, out annual) ? annual : 0;
                    perFU = result.NormalizedImpacts.TryGetValue(cat.Type, out perFU) ? perFU : 0;
                    ep["LCA_" + catName + "_Annual"] = annual;
                    ep["LCA_" + catName + "_PerFU"] = perFU;
                    ep["LCA_" + catName + "_Unit"] = cat.Unit;
                }

                if (result.UnitOpBreakdown.Count > 0)
                {
                    // Ranks unit operations by their GWP, with a missing GWP counted as 0, and
                    // keeps at most three; with two unit operations only the Hotspot_1 and
                    // Hotspot_2 keys are written.
                    var top3 = result.UnitOpBreakdown
                        .OrderByDescending(u =>
                        {
                            double gwp; return u.Impacts.TryGetValue(ImpactCategoryType.GWP, out gwp) ? gwp : 0;
                        })
                        .Take(3)
                        .ToList();

                    for (int i = 0; i < top3.Count; i++)
                    {
                        // Hotspot numbers are 1-based, so the highest-GWP unit operation is stored
                        // under LCA_Hotspot_1_Name and LCA_Hotspot_1_GWP.
                        ep["LCA_Hotspot_" + (i + 1) + "_Name"] = top3[i].Tag;
                        double gwp; gwp = top3[i].Impacts.TryGetValue(ImpactCategoryType.GWP, out gwp) ? gwp : 0;
                        ep["LCA_Hotspot_" + (i + 1) + "_GWP"] = gwp;
                    }
                }

                ep["LCA_InventoryItemCount"] = result.Inventory.Count;
                ep["LCA_MarkdownReport"] = report;
            }
            catch { }
        }

        /// <summary>
        /// Converts the LCAResult into the public result: a per-category list, GWP-ranked
        /// contributions, a hotspot list, inventory counts by flow type and fixed per-category
        /// properties, each defaulting to 0 where a category is missing.
        /// </summary>
        private static LCAApiResult ToApiResult(
            LCAResult result, string report, LCASettings settings)
        {
            var impacts = new List<LCAImpactItem>();
            foreach (var cat in ImpactCategoryInfo.All)
            {
                // One item per entry of ImpactCategoryInfo.All, in that order, pairing the annual
                // total with the per-functional-unit value.
                double annual = result.TotalImpacts.TryGetValue(cat.Type, out annual) ? annual : 0;
                double perFU = result.NormalizedImpacts.TryGetValue(cat.Type, out perFU) ? perFU : 0;
                impacts.Add(new LCAImpactItem
                {
                    Category = cat.ShortName,
                    FullName = cat.Name,
                    Unit = cat.Unit,
                    TotalAnnual = annual,
                    PerFunctionalUnit = perFU
                });
            }

            // The plant's annual GWP is the denominator for every contribution percentage below.
            double totalGWP; totalGWP = result.TotalImpacts.TryGetValue(ImpactCategoryType.GWP, out totalGWP) ? totalGWP : 0;
            var contributions = new List<LCAContributionItem>();
            // Sorted descending by GWP, so the contributions list, and hence the hotspots taken
            // from it, runs from largest to smallest emitter. OrderByDescending is stable, so ties
            // keep the breakdown's order.
            foreach (var u in result.UnitOpBreakdown.OrderByDescending(u =>
            {
                double gwp; return u.Impacts.TryGetValue(ImpactCategoryType.GWP, out gwp) ? gwp : 0;
            }))
            {
                double gwp; gwp = u.Impacts.TryGetValue(ImpactCategoryType.GWP, out gwp) ? gwp : 0;
                // ContributionPercent is the unit's share of the plant total, e.g. 250 of 1000 kg
                // CO2-eq gives 25. It is 0 when the total is zero or negative, which avoids
                // dividing by zero. AllImpacts rekeys the impacts by enum name for callers that do
                // not use the enum.
                contributions.Add(new LCAContributionItem
                {
                    UnitOperation = u.Tag,
                    ObjectType = u.ObjectType,
                    GWP_kgCO2eq = gwp,
                    ContributionPercent = totalGWP > 0 ? (gwp / totalGWP) * 100.0 : 0,
                    DominantCategory = u.DominantCategory,
                    AllImpacts = u.Impacts.ToDictionary(
                        kvp => kvp.Key.ToString(), kvp => kvp.Value)
                });
            }

            // Because contributions is already ranked, its first three tags are the hotspots,
            // matching the LCA_Hotspot keys written to the flowsheet.
            var top3UnitOps = contributions.Take(3).Select(c => c.UnitOperation).ToList();

            var inventory = result.Inventory;
            // Items of a flow type not listed here are counted only in TotalItems, so the per-type
            // counts need not add up to it.
            var inventorySummary = new LCAInventorySummary
            {
                TotalItems = inventory.Count,
                RawMaterials = inventory.Count(i => i.FlowType == InventoryFlowType.RawMaterial),
                Products = inventory.Count(i => i.FlowType == InventoryFlowType.Product),
                Electricity = inventory.Count(i => i.FlowType == InventoryFlowType.Electricity),
                Heating = inventory.Count(i => i.FlowType == InventoryFlowType.Heating),
                Cooling = inventory.Count(i => i.FlowType == InventoryFlowType.Cooling),
                DirectEmissions = inventory.Count(i => i.FlowType == InventoryFlowType.DirectEmission)
            };

            // The plain category properties read per-functional-unit values from
            // NormalizedImpacts, while the _Annual ones read TotalImpacts; InternalResult exposes
            // the unconverted result as well.
            return new LCAApiResult
            {
                FunctionalUnit = result.FunctionalUnit,
                AnnualProductionFU = result.AnnualProductionFU,
                GWP = result.NormalizedImpacts.TryGetValue(ImpactCategoryType.GWP, out double gwpFU) ? gwpFU : 0.0,
                AP = result.NormalizedImpacts.TryGetValue(ImpactCategoryType.AP, out double ap) ? ap : 0.0,
                EP = result.NormalizedImpacts.TryGetValue(ImpactCategoryType.EP, out double ep) ? ep : 0.0,
                ODP = result.NormalizedImpacts.TryGetValue(ImpactCategoryType.ODP, out double odp) ? odp : 0.0,
                POCP = result.NormalizedImpacts.TryGetValue(ImpactCategoryType.POCP, out double pocp) ? pocp : 0.0,
                HTP = result.NormalizedImpacts.TryGetValue(ImpactCategoryType.HTP, out double htp) ? htp : 0.0,
                ADP = result.NormalizedImpacts.TryGetValue(ImpactCategoryType.ADP, out double adp) ? adp : 0.0,
                GWP_Annual = result.TotalImpacts.TryGetValue(ImpactCategoryType.GWP, out double gwpAnn) ? gwpAnn : 0.0,
                AP_Annual = result.TotalImpacts.TryGetValue(ImpactCategoryType.AP, out double apAnn) ? apAnn : 0.0,
                EP_Annual = result.TotalImpacts.TryGetValue(ImpactCategoryType.EP, out double epAnn) ? epAnn : 0.0,
                ODP_Annual = result.TotalImpacts.TryGetValue(ImpactCategoryType.ODP, out double odpAnn) ? odpAnn : 0.0,
                POCP_Annual = result.TotalImpacts.TryGetValue(ImpactCategoryType.POCP, out double pocpAnn) ? pocpAnn : 0.0,
                HTP_Annual = result.TotalImpacts.TryGetValue(ImpactCategoryType.HTP, out double htpAnn) ? htpAnn : 0.0,
                ADP_Annual = result.TotalImpacts.TryGetValue(ImpactCategoryType.ADP, out double adpAnn) ? adpAnn : 0.0,

                Impacts = impacts,
                Contributions = contributions,
                Hotspots = top3UnitOps,
                InventorySummary = inventorySummary,
                Inventory = result.Inventory,
                MarkdownReport = report,
                Settings = settings,
                InternalResult = result
            };
        }
    }
}
