/*
 * Fills a capital cost case with its CAPEX and OPEX totals, writing each item's CalculatedValue
 * and the case totals in place. CAPEX starts from active equipment prices and adds direct items as
 * percentages of equipment cost, then indirect items as percentages of direct cost. OPEX reads
 * TotalCapitalCost, so CalculateCAPEX must run first. Fixed costs are taken from capital or from
 * the operation cost, variable costs from active raw materials and utilities, and miscellaneous
 * costs from their sum.
 */
using System.Linq;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Economics
{
    public static class ProductionCostCalculator
    {
        /// <summary>
        /// The Equipment, RawMaterials and Utilities entries are read by key, so they are expected
        /// to exist in their dictionaries.
        /// </summary>
        public static void CalculateCAPEX(CapitalCostCase ccase, double compositeCorrection)
        {
            double totalEquipmentCost = 0;
            foreach (var eq in ccase.Equipments.Values)
            {
                // Inactive equipment is left out. Each price is scaled by the correction and the
                // currency conversion factor.
                if (eq.Active)
                    totalEquipmentCost += eq.EffectivePrice * compositeCorrection * ccase.CurrencyConversionFactor;
            }
            ccase.DirectCapital["Equipment"].CalculatedValue = totalEquipmentCost;

            double directFactor = 1.0;
            double directFixed = 0;
            foreach (var item in ccase.DirectCapital.Values)
            {
                if (item.Name == "Equipments") continue;
                if (item.IsPercentage) directFactor += item.Value / 100.0;
                else directFixed += item.Value;
            }
            // Percentage items multiply equipment cost and fixed items are added. For example,
            // 1,000,000 of equipment with items at 40 and 20 percent plus 50,000 fixed gives
            // 1,650,000.
            double totalDC = totalEquipmentCost * directFactor + directFixed;
            ccase.TotalDirectCapital = totalDC;

            double indirectFactor = 0;
            double indirectFixed = 0;
            foreach (var item in ccase.IndirectCapital.Values)
            {
                if (item.IsPercentage) indirectFactor += item.Value / 100.0;
                else indirectFixed += item.Value;
            }
            // Indirect percentages apply to total direct capital, not to equipment cost alone.
            double totalIC = totalDC * indirectFactor + indirectFixed;
            ccase.TotalIndirectCapital = totalIC;
            ccase.TotalCapitalCost = totalDC + totalIC;
        }

        public static void CalculateOPEX(CapitalCostCase ccase, double compositeCorrectionMaterial,
            double compositeCorrectionUtility)
        {
            double tci = ccase.TotalCapitalCost;
            double operationCost = 0;

            foreach (var kvp in ccase.FixedCosts)
            {
                var item = kvp.Value;
                // Maintenance, Operation and any unlisted key take their percentage from total
                // capital cost.
                if (kvp.Key == "Maintenance")
                    item.CalculatedValue = item.IsPercentage ? tci * item.Value / 100.0 : item.Value;
                else if (kvp.Key == "Operation")
                {
                    item.CalculatedValue = item.IsPercentage ? tci * item.Value / 100.0 : item.Value;
                    // Laboratory, PlantOverheads and Supervision use this value, so they see it
                    // only if Operation is enumerated before them. Otherwise they are computed
                    // from 0.
                    operationCost = item.CalculatedValue;
                }
                else if (kvp.Key == "Laboratory" || kvp.Key == "PlantOverheads")
                    item.CalculatedValue = item.IsPercentage ? operationCost * item.Value / 100.0 : item.Value;
                else if (kvp.Key == "Supervision")
                    item.CalculatedValue = item.IsPercentage ? operationCost * item.Value / 100.0 : item.Value;
                else
                    item.CalculatedValue = item.IsPercentage ? tci * item.Value / 100.0 : item.Value;
            }
            ccase.TotalFixedCosts = ccase.FixedCosts.Values.Sum(x => x.CalculatedValue);

            double totalVariableMaterials = 0;
            foreach (var m in ccase.Materials.Values)
            {
                // Only active materials of the Raw usage type count toward variable materials.
                if (m.Active && m.MaterialType == MaterialUsageType.Raw)
                    totalVariableMaterials += m.PriceUSD * m.CorrectionFactor * compositeCorrectionMaterial;
            }
            ccase.VariableCosts["RawMaterials"].CalculatedValue = totalVariableMaterials;

            double totalUtilities = 0;
            foreach (var u in ccase.Utilities.Values)
            {
                if (u.Active)
                    totalUtilities += u.PriceUSD * u.CorrectionFactor * compositeCorrectionUtility;
            }
            ccase.VariableCosts["Utilities"].CalculatedValue = totalUtilities;

            // Only these two keys are recomputed, as percentages of raw materials. Other variable
            // entries keep their current CalculatedValue in the total.
            foreach (var kvp in ccase.VariableCosts)
            {
                var item = kvp.Value;
                if (kvp.Key == "OtherMaterials")
                    item.CalculatedValue = item.IsPercentage ? totalVariableMaterials * item.Value / 100.0 : item.Value;
                else if (kvp.Key == "ShippingAndPackaging")
                    item.CalculatedValue = item.IsPercentage ? totalVariableMaterials * item.Value / 100.0 : item.Value;
            }
            ccase.TotalVariableCosts = ccase.VariableCosts.Values.Sum(x => x.CalculatedValue);

            double totalOperating = ccase.TotalFixedCosts + ccase.TotalVariableCosts;

            foreach (var kvp in ccase.MiscCosts)
            {
                var item = kvp.Value;
                // Miscellaneous percentages apply to the sum of fixed and variable costs.
                item.CalculatedValue = item.IsPercentage ? totalOperating * item.Value / 100.0 : item.Value;
            }
            ccase.TotalMiscCosts = ccase.MiscCosts.Values.Sum(x => x.CalculatedValue);
            ccase.TotalOperatingCosts = ccase.TotalFixedCosts + ccase.TotalVariableCosts + ccase.TotalMiscCosts;
            // Production cost is set equal to operating cost. Capital charges are not included
            // here.
            ccase.TotalProductionCosts = ccase.TotalOperatingCosts;
        }
    }
}
