/*
 * Totals seven environmental impact categories over a list of inventory items and rescales them to
 * a functional unit. Calculate starts from the zero map of CreateEmptyImpacts, asks
 * CalculateItemImpact for each item and adds its values key by key. Raw-material and utility items
 * multiply their annual amount by the emission factor already attached to the item. Waste and
 * direct emissions are looked up in CharacterizationFactors by CAS or name. Normalize then scales
 * the totals by functional unit over annual production.
 */
using System.Collections.Generic;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;

namespace WELNOLIO.Extensions.LifeCycleAssessment.ImpactAssessment
{
    public static class ImpactCategoryCalculator
    {
        public static Dictionary<ImpactCategoryType, double> Calculate(
            IList<InventoryItem> inventory,
            CharacterizationFactors charFactors)
        {
            // Starting with all seven keys at zero lets the += below index any category without a
            // missing-key exception. An empty inventory returns this zero map unchanged.
            var totals = CreateEmptyImpacts();

            foreach (var item in inventory)
            {
                // Item results only carry keys from the same seven categories, so every key
                // already exists in totals.
                var itemImpacts = CalculateItemImpact(item, charFactors);
                foreach (var kvp in itemImpacts)
                    totals[kvp.Key] += kvp.Value;
            }

            return totals;
        }

        public static Dictionary<ImpactCategoryType, double> CalculateItemImpact(
            InventoryItem item, CharacterizationFactors charFactors)
        {
            // Every branch scales by the annual amount, so an item of 100 kg per year with a GWP
            // factor of 2.5 adds 250 to GWP.
            double amount = item.AnnualAmount;

            switch (item.FlowType)
            {
                case InventoryFlowType.RawMaterial:
                    if (item.MatchedFactor != null)
                    {
                        return new Dictionary<ImpactCategoryType, double>
                        {
                            { ImpactCategoryType.GWP, amount * item.MatchedFactor.GWP },
                            { ImpactCategoryType.AP, amount * item.MatchedFactor.AP },
                            { ImpactCategoryType.EP, amount * item.MatchedFactor.EP },
                            { ImpactCategoryType.ODP, amount * item.MatchedFactor.ODP },
                            { ImpactCategoryType.POCP, amount * item.MatchedFactor.POCP },
                            { ImpactCategoryType.HTP, amount * item.MatchedFactor.HTP },
                            { ImpactCategoryType.ADP, amount * item.MatchedFactor.ADP },
                        };
                    }
                    // An item with no attached factor, or a flow type not listed here such as
                    // Product, ends at the all-zero map below and adds nothing.
                    break;

                case InventoryFlowType.Waste:
                case InventoryFlowType.DirectEmission:
                    // The ?? falls back to the name only when CAS is null. An empty CAS string
                    // goes to Find, which returns no match, so the item scores zero.
                    var directImpact = charFactors.ComputeDirectEmissionImpact(
                        item.CAS ?? item.Name, amount);
                    directImpact[ImpactCategoryType.ADP] = 0; // direct emissions: no resource depletion
                    return directImpact;

                case InventoryFlowType.Electricity:
                case InventoryFlowType.Heating:
                case InventoryFlowType.Cooling:
                    if (item.MatchedFactor != null)
                    {
                        return new Dictionary<ImpactCategoryType, double>
                        {
                            { ImpactCategoryType.GWP, amount * item.MatchedFactor.GWP },
                            { ImpactCategoryType.AP, amount * item.MatchedFactor.AP },
                            { ImpactCategoryType.EP, amount * item.MatchedFactor.EP },
                            { ImpactCategoryType.ODP, amount * item.MatchedFactor.ODP },
                            { ImpactCategoryType.POCP, amount * item.MatchedFactor.POCP },
                            { ImpactCategoryType.HTP, amount * item.MatchedFactor.HTP },
                            { ImpactCategoryType.ADP, amount * item.MatchedFactor.ADP },
                        };
                    }
                    break;
            }

            return CreateEmptyImpacts();
        }

        public static Dictionary<ImpactCategoryType, double> Normalize(
            Dictionary<ImpactCategoryType, double> totalImpacts,
            double annualProductionKg,
            double functionalUnitKg)
        {
            // Zero or negative production returns zeros rather than dividing by it. Otherwise
            // scale is functional unit over production: 1 kg over 1,000,000 kg turns a GWP total
            // of 500,000 into 0.5. Only keys present in totalImpacts appear in the result.
            if (annualProductionKg <= 0) return CreateEmptyImpacts();
            double scale = functionalUnitKg / annualProductionKg;
            var normalized = new Dictionary<ImpactCategoryType, double>();
            foreach (var kvp in totalImpacts)
                normalized[kvp.Key] = kvp.Value * scale;
            return normalized;
        }

        public static Dictionary<ImpactCategoryType, double> CreateEmptyImpacts()
        {
            return new Dictionary<ImpactCategoryType, double>
            {
                { ImpactCategoryType.GWP, 0 },
                { ImpactCategoryType.AP, 0 },
                { ImpactCategoryType.EP, 0 },
                { ImpactCategoryType.ODP, 0 },
                { ImpactCategoryType.POCP, 0 },
                { ImpactCategoryType.HTP, 0 },
                { ImpactCategoryType.ADP, 0 },
            };
        }
    }
}
