/*
 * Holds one cost case as a mutable set of settings, totals and named cost items, and computes
 * nothing itself. The constructor seeds five dictionaries with CostItem entries under fixed string
 * keys. The equipment, material and utility maps start empty for callers to fill. Totals, index
 * values and composite correction factors are plain properties that keep their defaults until a
 * caller assigns them, so code that reads a total must run after the code that sets it.
 */
using System;
using System.Collections.Generic;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Models
{
    public class CapitalCostCase
    {

        #region IO fields

        public string Name { get; set; } = "MyReport";

        public string Description { get; set; } = "";

        /// <summary>
        /// The initializer runs for each instance at construction, so every new case stamps the
        /// local time it was created rather than sharing one value.
        /// </summary>
        public DateTime ReferenceDate { get; set; } = DateTime.Now;

        public int BaseCurrency { get; set; } = 138;

        public int CostIndex { get; set; } = 0;

        public int BaseLocation { get; set; } = 0;

        public double CurrencyConversionFactor { get; set; } = 1.0;

        /// <summary>
        /// This class only stores the totals from here down, so a freshly built case reports zero
        /// for each until something assigns it.
        /// </summary>
        public double TotalDirectCapital { get; set; } = 0.0d;

        public double TotalIndirectCapital { get; set; } = 0.0d;

        public double TotalCapitalCost { get; set; } = 0.0d;

        public double TotalFixedCosts { get; set; } = 0.0d;

        public double TotalVariableCosts { get; set; } = 0.0d;

        public double TotalMiscCosts { get; set; } = 0.0d;

        public double TotalOperatingCosts { get; set; } = 0.0d;

        public double TotalProductionCosts { get; set; } = 0.0d;

        public double CurrentCorrectionIndexValue { get; set; } = 806.9d;

        public bool CorrectValues { get; set; } = true;

        /// <summary>
        /// These maps start empty and are keyed by string. Assigning through the indexer replaces
        /// an entry under the same key, while Add throws on a duplicate key.
        /// </summary>
        public Dictionary<string, EquipmentMap> Equipments { get; set; } = new Dictionary<string, EquipmentMap>();

        public Dictionary<string, MaterialStreamMap> Materials { get; set; } = new Dictionary<string, MaterialStreamMap>();

        public Dictionary<string, UtilityMap> Utilities { get; set; } = new Dictionary<string, UtilityMap>();

        /// <summary>
        /// The constructor fills this dictionary, so replacing it through the setter discards those
        /// seeded entries.
        /// </summary>
        public Dictionary<string, CostItem> DirectCapital { get; set; } = new Dictionary<string, CostItem>();

        public Dictionary<string, CostItem> IndirectCapital { get; set; } = new Dictionary<string, CostItem>();

        public Dictionary<string, CostItem> FixedCosts { get; set; } = new Dictionary<string, CostItem>();

        public Dictionary<string, CostItem> VariableCosts { get; set; } = new Dictionary<string, CostItem>();

        public Dictionary<string, CostItem> MiscCosts { get; set; } = new Dictionary<string, CostItem>();

        #endregion

        #region CEPCI Values and correction factors

        /// <summary>
        /// The year-named index pairs are independent settable values with defaults; nothing in
        /// this class combines them or derives one from another.
        /// </summary>
        public double CEPCI_2010 { get; set; } = 550.8;

        public double IPC_2010 { get; set; } = 148.0;

        public double CEPCI_1998 { get; set; } = 389.5;

        public double IPC_1998 { get; set; } = 100.0;

        public double CEPCI_2004 { get; set; } = 444.2;

        public double IPC_2004 { get; set; } = 119.6;

        /// <summary>
        /// Correction factors default to 1.0 and, like the index values, are only held here.
        /// </summary>
        public double LocationFactor { get; set; } = 1.0d;

        public double CompositeCorrectionEquipment { get; set; } = 1.0d;

        public double CompositeCorrectionUtility { get; set; } = 1.0d;

        public double CompositeCorrectionMaterial { get; set; } = 1.0d;

        #endregion

        public CapitalCostCase()
        {
            // Keys are identifiers distinct from the display Name (key "Equipment", Name
            // "Equipments"), so lookups must use the key. Entries created without IsPercentage or
            // Value keep whatever defaults CostItem gives them.
            DirectCapital["Equipment"] = new CostItem { Name = "Equipments" };
            DirectCapital["EquipmentErection"] = new CostItem { Name = "Equipment Erection", IsPercentage = true, Value = 45 };
            DirectCapital["Piping"] = new CostItem { Name = "Piping", IsPercentage = true, Value = 70 };
            DirectCapital["Instrumentation"] = new CostItem { Name = "Instrumentation", IsPercentage = true, Value = 20 };
            DirectCapital["Electrical"] = new CostItem { Name = "Electrical", IsPercentage = true, Value = 10 };
            DirectCapital["ProcessBuildings"] = new CostItem { Name = "Process Buildings", IsPercentage = true, Value = 15 };
            DirectCapital["Utilities"] = new CostItem { Name = "Utilities", IsPercentage = true, Value = 50 };
            DirectCapital["Storages"] = new CostItem { Name = "Storages", IsPercentage = true, Value = 15 };
            DirectCapital["SitePreparation"] = new CostItem { Name = "Site Preparation", IsPercentage = true, Value = 5 };
            DirectCapital["AuxiliaryBuildings"] = new CostItem { Name = "Auxiliary Buildings", IsPercentage = true, Value = 15 };

            IndirectCapital["DesignAndEngineering"] = new CostItem { Name = "Design and Engineering", IsPercentage = true, Value = 30 };
            IndirectCapital["ContractorFee"] = new CostItem { Name = "Contractor Fee", IsPercentage = true, Value = 5 };
            IndirectCapital["Contingency"] = new CostItem { Name = "Contingency", IsPercentage = true, Value = 10 };

            FixedCosts["Maintenance"] = new CostItem { Name = "Maintenance", IsPercentage = true, Value = 10 };
            FixedCosts["Operation"] = new CostItem { Name = "Operation", IsPercentage = true, Value = 15 };
            FixedCosts["Laboratory"] = new CostItem { Name = "Laboratory", IsPercentage = true, Value = 3 };
            // Supervision is the only fixed-cost entry with IsPercentage off, and its Value is
            // 50000.0. The other eight fixed-cost entries have the flag on and small values
            // between 1 and 50.
            FixedCosts["Supervision"] = new CostItem { Name = "Supervision", IsPercentage = false, Value = 50000.0 };
            FixedCosts["PlantOverheads"] = new CostItem { Name = "Plant Overheads", IsPercentage = true, Value = 50 };
            FixedCosts["CapitalCharges"] = new CostItem { Name = "Capital Charges", IsPercentage = true, Value = 10 };
            FixedCosts["RatesTaxes"] = new CostItem { Name = "Rates Taxes", IsPercentage = true, Value = 2 };
            FixedCosts["Insurance"] = new CostItem { Name = "Insurance", IsPercentage = true, Value = 1 };
            FixedCosts["LicensingFees"] = new CostItem { Name = "Licensing Fees", IsPercentage = true, Value = 1 };

            // RawMaterials and Utilities are created bare, unlike the flagged entries beside them.
            // "Utilities" is also a DirectCapital key, but the two dictionaries are separate, so
            // these are distinct objects.
            VariableCosts["RawMaterials"] = new CostItem { Name = "Raw Materials" };
            VariableCosts["OtherMaterials"] = new CostItem { Name = "Other Materials", IsPercentage = true, Value = 10 };
            VariableCosts["Utilities"] = new CostItem { Name = "Utilities" };
            VariableCosts["ShippingAndPackaging"] = new CostItem { Name = "Shipping and Packaging", IsPercentage = true, Value = 0 };

            // SalesExpenses starts at 0 with the flag on and ResearchAndDevelopment at 0 with it
            // off, so GeneralOverhead is the only misc entry with a non-zero default.
            MiscCosts["SalesExpenses"] = new CostItem { Name = "Sales Expenses", IsPercentage = true, Value = 0 };
            MiscCosts["GeneralOverhead"] = new CostItem { Name = "General Overhead", IsPercentage = true, Value = 10 };
            MiscCosts["ResearchAndDevelopment"] = new CostItem { Name = "Research and Development", IsPercentage = false, Value = 0 };
        }

    }

}
