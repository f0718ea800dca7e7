/*
 * Plain data classes for cost table rows (equipment, materials, utilities) and for mapping records
 * that tie a flowsheet object, by name string, to one of those rows with amounts, correction
 * factors and prices. Strings default to empty and correction factors to 1.0, so a new mapping
 * leaves prices unscaled until a factor is set. EffectivePrice is the only computed member.
 */
namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Models
{
    /// <summary>
    /// A, B and N are the coefficients that EquipmentCostEngine.GetEquipmentPrice evaluates as A +
    /// B·size^N. The file loader fills SizeMin and SizeMax but leaves UserDefinedExpression false
    /// and UserExpression empty.
    /// </summary>
    public class Equipment
    {
        public string Name { get; set; } = "";
        public string EquipType { get; set; } = "";
        public string UnitsForSize { get; set; } = "";
        public double SizeMin { get; set; }
        public double SizeMax { get; set; }
        public double A { get; set; }
        public double B { get; set; }
        public double N { get; set; }
        public string Note { get; set; } = "";
        public bool UserDefinedExpression { get; set; }
        public string UserExpression { get; set; } = "";
    }

    public class Material
    {
        public string Name { get; set; } = "";
        public string CostUnit { get; set; } = "";
        public double CostPounds { get; set; }
        public double CostDollars { get; set; }
    }

    public class Utility
    {
        public string Name { get; set; } = "";
        public double Price { get; set; }
        public string Units { get; set; } = "";
    }

    public class CostItem
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public bool IsPercentage { get; set; }
        public double Value { get; set; }
        public double CalculatedValue { get; set; }
    }

    public class EquipmentMap
    {
        public string ID { get; set; } = "";
        public string Name { get; set; } = "";
        public bool Active { get; set; }
        public string AssociatedFlowsheetObject { get; set; } = "";
        /// <summary>
        /// This holds the matched table row itself rather than a copy of its values, so later edits
        /// to that row show through here.
        /// </summary>
        public Equipment AssociatedEquipment { get; set; }
        public string CapacityUnit { get; set; } = "";
        public double BaseValue { get; set; }
        public string CapacityType { get; set; } = "";
        public double CorrectionFactor { get; set; } = 1.0;
        public double PriceUSD { get; set; }
        public double? OverridePrice { get; set; }
        /// <summary>
        /// A set override wins even when it is zero. Otherwise the result is PriceUSD ×
        /// CorrectionFactor, for example 10,000 × 1.15 = 11,500.
        /// </summary>
        public double EffectivePrice => OverridePrice ?? PriceUSD * CorrectionFactor;
        public string Comments { get; set; } = "";
    }

    public class EquipmentCostEntry
    {
        public Equipment MatchedEquipment { get; set; }
        public double BaseValue { get; set; }
        public string Suffix { get; set; } = "";
        public string CapacityUnit { get; set; } = "";
        public string Comments { get; set; } = "";
    }

    public class MaterialStreamMap
    {
        public string ID { get; set; } = "";
        public string Name { get; set; } = "";
        public bool Active { get; set; }
        public string AssociatedFlowsheetObject { get; set; } = "";
        /// <summary>
        /// Like AssociatedEquipment, this refers to a loaded table row. Unlike EquipmentMap, this
        /// class has no computed effective price.
        /// </summary>
        public Material AssociatedMaterial { get; set; }
        public int MaterialType { get; set; }
        public string MainComponent { get; set; } = "";
        public double BaseAmount { get; set; }
        public double CorrectionFactor { get; set; } = 1.0;
        public double UnitPricePerKg { get; set; }
        public double PriceUSD { get; set; }
        public string Comments { get; set; } = "";
    }

    public class UtilityMap
    {
        public string ID { get; set; } = "";
        public string Name { get; set; } = "";
        public bool Active { get; set; }
        public string AssociatedFlowsheetObject { get; set; } = "";
        public Utility AssociatedUtility { get; set; }
        public double BaseAmount { get; set; }
        public double UnitPrice { get; set; }
        /// <summary>
        /// CorrectionFactor defaults to 1.0 here too, but no property combines it with PriceUSD.
        /// </summary>
        public double CorrectionFactor { get; set; } = 1.0;
        public double PriceUSD { get; set; }
        public string Comments { get; set; } = "";
    }
}
