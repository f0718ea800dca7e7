/*
 * Runs a whole-plant life cycle assessment over a flowsheet and turns the result into a markdown
 * report. RunFullAnalysis builds an inventory with InventoryBuilder and passes it through
 * GateBoundary.Apply, which keeps the list unchanged for CradleToGate and otherwise copies
 * direct-emission items with their matched factor cleared. Annual totals, functional-unit figures
 * and the per-unit-op breakdown are all computed from that filtered list. GenerateReport is static
 * and reads only the LCAResult and settings, so it expects a result that RunFullAnalysis has
 * already filled.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;
using WELNOLIO.Extensions.LifeCycleAssessment.Inventory;
using WELNOLIO.Extensions.LifeCycleAssessment.ImpactAssessment;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.LifeCycleAssessment.Analysis
{
    /// <summary>
    /// Whole-plant Life Cycle Assessment entry point.
    /// Chains inventory building, system boundary application, impact calculation,
    /// functional-unit normalization and per-unit-op breakdown.
    /// </summary>
    public class PlantWideLCA
    {
        /// <summary>
        /// Shared by every run: the first two build each run's inventory, and the characterization
        /// factors drive every impact calculation and the per-unit-op analyzers.
        /// </summary>
        private readonly EmissionFactorDatabase _efDb;
        private readonly UtilityEmissions _utilEmissions;
        private readonly CharacterizationFactors _charFactors;

        /// <summary>
        /// Stores the three collaborators as given, with no null checks.
        /// </summary>
        public PlantWideLCA(EmissionFactorDatabase efDb, UtilityEmissions utilEmissions,
            CharacterizationFactors charFactors)
        {
            _efDb = efDb;
            _utilEmissions = utilEmissions;
            _charFactors = charFactors;
        }

        /// <summary>
        /// Run full plant-wide LCA: build inventory, compute impacts, per-unit-op breakdown,
        /// normalize to functional unit.
        /// </summary>
        public LCAResult RunFullAnalysis(IFlowsheet flowsheet, LCASettings settings)
        {
            var result = new LCAResult();

            // Build inventory
            var builder = new InventoryBuilder(_efDb, _utilEmissions);
            var inventory = builder.Build(flowsheet, settings);

            // Apply system boundary
            inventory = GateBoundary.Apply(inventory, settings.Boundary);

            // The stored inventory is the boundary-filtered list, so the report's item counts
            // still include direct emissions even when their factors were cleared.
            result.Inventory = inventory;

            // Total environmental impacts
            result.TotalImpacts = ImpactCategoryCalculator.Calculate(inventory, _charFactors);

            // Resolve annual production (FU denominator) from the product stream named in settings,
            // falling back to the heaviest product stream.
            var products = inventory
                .Where(i => i.FlowType == InventoryFlowType.Product)
                .ToList();
            // Stays zero if no product stream exists, which makes AnnualProductionFU zero as well.
            double annualProduction = 0;
            string productName = "";
            if (!string.IsNullOrEmpty(settings.ProductStreamName))
            {
                // First product whose name equals the configured stream name, ignoring case.
                var match = products.FirstOrDefault(p =>
                    p.Name.Equals(settings.ProductStreamName, StringComparison.OrdinalIgnoreCase));
                if (match != null)
                {
                    annualProduction = match.AnnualAmount;
                    productName = match.Name;
                }
            }
            // Also taken when the named stream is missing or has a non-positive amount. Example:
            // named "Ethanol" at 0 kg/yr, products Ethanol 0 and Water 5000, so Water is used.
            if (annualProduction <= 0 && products.Count > 0)
            {
                // Fall back to the heaviest product stream
                var main = products.OrderByDescending(p => p.AnnualAmount).First();
                annualProduction = main.AnnualAmount;
                productName = main.Name;
            }
            // Example: 2,000,000 kg/yr with a 1000 kg unit gives 2000 functional units per year.
            result.AnnualProductionFU = annualProduction / settings.FunctionalUnitKg;
            // Yields a label such as "1000 kg Ethanol", with no product name when none was found.
            result.FunctionalUnit = $"{settings.FunctionalUnitKg} kg {productName}";

            // Normalize
            result.NormalizedImpacts = ImpactCategoryCalculator.Normalize(
                result.TotalImpacts, annualProduction, settings.FunctionalUnitKg);

            // Per-unit-op breakdown
            result.UnitOpBreakdown = BuildUnitOpBreakdown(inventory, flowsheet, settings);

            // Run per-unit-op analyzers
            foreach (var kvp in flowsheet.SimulationObjects)
            {
                var unitOp = kvp.Value;
                // Streams are skipped so that only unit operations reach the analyzers.
                if (unitOp.GraphicObject.ObjectType == WELNOLIO.Interfaces.Enums.GraphicObjects.ObjectType.MaterialStream ||
                    unitOp.GraphicObject.ObjectType == WELNOLIO.Interfaces.Enums.GraphicObjects.ObjectType.EnergyStream)
                    continue;

                // A throwing analyzer, or a failed cast to IUnitOperation, is ignored so the
                // remaining unit ops still run; nothing from this call is stored in result.
                try
                {
                    UnitOpLCAAnalyzers.Analyze((IUnitOperation)unitOp, inventory, _charFactors);
                }
                catch { }
            }

            return result;
        }

        /// <summary>
        /// Builds one entry per source unit operation from its utility and emission items, plus a leading
        /// upstream entry for raw materials.
        /// </summary>
        private List<UnitOpImpact> BuildUnitOpBreakdown(
            List<InventoryItem> inventory,
            IFlowsheet flowsheet,
            LCASettings settings)
        {
            // One entry per source tag, plus an optional upstream entry that ends up first.
            var breakdown = new List<UnitOpImpact>();

            // Group inventory items by source unit op; raw materials go to the upstream entry below
            var grouped = inventory
                .Where(i => !string.IsNullOrEmpty(i.SourceUnitOp) && i.FlowType != InventoryFlowType.Product &&
                            i.FlowType != InventoryFlowType.RawMaterial)
                .GroupBy(i => i.SourceUnitOp);

            foreach (var group in grouped)
            {
                // Each group's impacts are computed from that unit op's utility and emission items
                // alone.
                var impacts = ImpactCategoryCalculator.Calculate(group.ToList(), _charFactors);

                // Get unit op type from flowsheet
                string objectType = "";
                // objectType stays empty when no simulation object has a matching tag or the
                // lookup throws.
                try
                {
                    var obj = flowsheet.SimulationObjects.Values
                        .FirstOrDefault(o => o.GraphicObject.Tag == group.Key);
                    if (obj != null)
                        objectType = obj.GraphicObject.ObjectType.ToString();
                }
                catch { }

                // Picks the category with the largest positive value; ties keep the earlier one,
                // and "GWP" remains when every value is zero or negative. Example: GWP 120 and AP
                // 300 gives AP.
                string dominant = "GWP";
                double maxImpact = 0;
                foreach (var kvp in impacts)
                {
                    if (kvp.Value > maxImpact) { maxImpact = kvp.Value; dominant = kvp.Key.ToString(); }
                }

                breakdown.Add(new UnitOpImpact
                {
                    Tag = group.Key,
                    ObjectType = objectType,
                    Impacts = impacts,
                    DominantCategory = dominant
                });
            }

            // Add upstream (raw materials) as a special entry
            var rawMatItems = inventory.Where(i => i.FlowType == InventoryFlowType.RawMaterial).ToList();
            // Raw materials are pooled into a single entry and inserted at index 0 only when any
            // exist; its dominant category is fixed rather than computed.
            if (rawMatItems.Count > 0)
            {
                var upstreamImpacts = ImpactCategoryCalculator.Calculate(rawMatItems, _charFactors);
                breakdown.Insert(0, new UnitOpImpact
                {
                    Tag = "Upstream (Raw Materials)",
                    ObjectType = "Feed Streams",
                    Impacts = upstreamImpacts,
                    DominantCategory = "GWP"
                });
            }

            return breakdown;
        }

        /// <summary>
        /// Generate a GUI-friendly markdown report with hotspot analysis and mermaid charts.
        /// </summary>
        public static string GenerateReport(LCAResult result, LCASettings settings)
        {
            var sb = new StringBuilder();
            sb.AppendLine("# Life Cycle Assessment Report — WELNOLIO");
            sb.AppendLine();
            sb.AppendLine("## Goal & Scope");
            sb.AppendLine();
            sb.AppendLine("- **Functional unit:** " + result.FunctionalUnit);
            sb.AppendLine($"- **System boundary:** {settings.Boundary}");
            sb.AppendLine("- **Grid mix region:** " + settings.GridMixRegion);
            sb.AppendLine($"- **Allocation method:** {settings.Allocation}");
            sb.AppendLine($"- **Operating hours:** {settings.OperatingHoursPerYear} h/yr");
            sb.AppendLine();

            sb.AppendLine("## Impact Assessment Results");
            sb.AppendLine();
            sb.AppendLine("| Category | Total (annual) | Per Functional Unit | Unit |");
            sb.AppendLine("|---|---|---|---|");
            // Every known category gets a row, showing 0 where a value is missing.
            foreach (var cat in ImpactCategoryInfo.All)
            {
                double total = result.TotalImpacts.TryGetValue(cat.Type, out var t) ? t : 0;
                double norm = result.NormalizedImpacts.TryGetValue(cat.Type, out var n) ? n : 0;
                sb.AppendLine($"| {cat.Name} | {total:G4} | {norm:G4} | {cat.Unit} |");
            }
            sb.AppendLine();

            // Per-unit-op breakdown with percentages
            if (result.UnitOpBreakdown.Count > 0)
            {
                sb.AppendLine("## Contribution Analysis (GWP)");
                sb.AppendLine();

                // Percentages below are shares of plant-wide GWP; breakdown entries exclude
                // products and items with no source tag, so they need not add up to 100%.
                double totalGwp = result.TotalImpacts.TryGetValue(ImpactCategoryType.GWP, out var tg) ? tg : 0;
                sb.AppendLine("| Unit Operation | Type | GWP (kg CO2-eq/yr) | Contribution |");
                sb.AppendLine("|---|---|---|---|");

                foreach (var u in result.UnitOpBreakdown
                    .OrderByDescending(u => u.Impacts.TryGetValue(ImpactCategoryType.GWP, out var v) ? v : 0))
                {
                    double gwp = u.Impacts.TryGetValue(ImpactCategoryType.GWP, out var v2) ? v2 : 0;
                    // Zero when total GWP is not positive. Example: 250 of 1000 gives 25.0%.
                    double pct = totalGwp > 0 ? (gwp / totalGwp * 100) : 0;
                    sb.AppendLine($"| {u.Tag} | {u.ObjectType} | {gwp:G4} | {pct:F1}% |");
                }
                sb.AppendLine();

                // Mermaid pie chart
                sb.AppendLine("## GWP Contribution Chart");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("pie title GWP Contribution by Unit Operation");
                // Only the eight largest contributors are charted, and non-positive ones are
                // skipped. Invariant formatting keeps the decimal point a period so the chart
                // parses in any culture.
                foreach (var u in result.UnitOpBreakdown
                    .OrderByDescending(u => u.Impacts.TryGetValue(ImpactCategoryType.GWP, out var v) ? v : 0)
                    .Take(8))
                {
                    double gwp = u.Impacts.TryGetValue(ImpactCategoryType.GWP, out var v) ? v : 0;
                    if (gwp > 0)
                        sb.AppendLine(FormattableString.Invariant($"    \"{u.Tag}\" : {gwp:F1}"));
                }
                sb.AppendLine("```");
                sb.AppendLine();

                // Hotspot identification: top 3 unit ops
                sb.AppendLine("## Hotspot Identification");
                sb.AppendLine();
                // The three largest GWP contributors, or fewer when the breakdown is shorter;
                // unlike the chart, these are not filtered by sign.
                var hotspots = result.UnitOpBreakdown
                    .OrderByDescending(u => u.Impacts.TryGetValue(ImpactCategoryType.GWP, out var v) ? v : 0)
                    .Take(3)
                    .ToList();

                for (int i = 0; i < hotspots.Count; i++)
                {
                    double gwp = hotspots[i].Impacts.TryGetValue(ImpactCategoryType.GWP, out var v) ? v : 0;
                    double pct = totalGwp > 0 ? gwp / totalGwp * 100 : 0;
                    sb.AppendLine($"{i + 1}. **{hotspots[i].Tag}** ({hotspots[i].ObjectType}) — {pct:F1}% of total GWP");
                }
                sb.AppendLine();
            }

            // Counts only the flow types listed here; any other type is included only in the
            // total.
            sb.AppendLine("## Life Cycle Inventory Summary");
            sb.AppendLine();
            sb.AppendLine($"- Total inventory items: {result.Inventory.Count}");
            sb.AppendLine($"- Raw materials: {result.Inventory.Count(i => i.FlowType == InventoryFlowType.RawMaterial)}");
            sb.AppendLine($"- Products: {result.Inventory.Count(i => i.FlowType == InventoryFlowType.Product)}");
            sb.AppendLine($"- Energy (electricity): {result.Inventory.Count(i => i.FlowType == InventoryFlowType.Electricity)}");
            sb.AppendLine($"- Energy (heating): {result.Inventory.Count(i => i.FlowType == InventoryFlowType.Heating)}");
            sb.AppendLine($"- Energy (cooling): {result.Inventory.Count(i => i.FlowType == InventoryFlowType.Cooling)}");
            sb.AppendLine($"- Direct emissions: {result.Inventory.Count(i => i.FlowType == InventoryFlowType.DirectEmission)}");
            sb.AppendLine();
            sb.AppendLine("---");
            sb.AppendLine("*Generated by WELNOLIO Life Cycle Assessment Extension (CML 2001 baseline)*");

            return sb.ToString();
        }
    }
}
