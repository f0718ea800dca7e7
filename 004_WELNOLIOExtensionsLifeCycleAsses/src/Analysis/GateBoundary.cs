using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;

namespace WELNOLIO.Extensions.LifeCycleAssessment.Analysis
{
    /// <summary>
    /// System boundary enforcement.
    /// Removes direct emission credit from the plant-wide impact calculation.
    /// </summary>
    public static class GateBoundary
    {
        /// <summary>
        /// CradleToGate returns the same list instance unchanged; every other boundary returns a
        /// new list.
        /// </summary>
        public static List<InventoryItem> Apply(List<InventoryItem> inventory, SystemBoundary boundary)
        {
            if (boundary == SystemBoundary.CradleToGate)
                return inventory;

            // Other boundaries: remove direct emission items
            // but keep raw materials, products, energy
            var filtered = new List<InventoryItem>();
            foreach (var item in inventory)
            {
                // Direct emissions keep their amounts but lose their factor, so characterization
                // gives them no impact while they stay countable in the report.
                if (item.FlowType == InventoryFlowType.DirectEmission)
                {
                    // Keep as non-characterized for traceability, but don't apply emission factor
                    filtered.Add(new InventoryItem
                    {
                        Name = item.Name,
                        CAS = item.CAS,
                        FlowType = item.FlowType,
                        FlowRate = item.FlowRate,
                        AnnualAmount = item.AnnualAmount,
                        SourceUnitOp = item.SourceUnitOp,
                        MatchedFactor = null // Clear factor
                    });
                }
                else
                {
                    // Non-emission items are the same object references as in the input list, not
                    // copies.
                    filtered.Add(item);
                }
            }

            return filtered;
        }
    }
}
