/*
 * Runs a plant-wide techno-economic analysis on a flowsheet and repackages its outcome as a flat
 * result object for callers. Analyze builds a fresh PlantWideTEA over a new EquipmentCostEngine
 * and an empty CapitalCostCase, runs the full analysis with the given settings, and renders a
 * markdown report from the same case and result. The headline figures and the report are then
 * written into the flowsheet's extra properties. After that, the active equipment, material and
 * utility entries of the case are copied into name-sorted item lists, and the returned
 * TEAApiResult also carries the settings and the raw TEAResult.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Analysis;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis
{
    public static class TEAApi
    {
        /// <summary>
        /// Uses a default-constructed TEASettings, so the outcome depends entirely on the defaults
        /// that class sets.
        /// </summary>
        public static TEAApiResult Analyze(IFlowsheet flowsheet)
        {
            return Analyze(flowsheet, new TEASettings());
        }

        public static TEAApiResult Analyze(IFlowsheet flowsheet, TEASettings settings)
        {
            // Both arguments are checked before any engine is built; a null raises
            // ArgumentNullException naming the parameter.
            if (flowsheet == null) throw new ArgumentNullException("flowsheet");
            if (settings == null) throw new ArgumentNullException("settings");

            PlantWideTEA engine = new PlantWideTEA(new EquipmentCostEngine());
            // A new case is made on every call, so nothing carries over between calls. This same
            // object goes to the analysis, the report and the property store, and its maps are
            // read below, so all of them must receive the one instance.
            CapitalCostCase ccase = new CapitalCostCase();
            TEAResult r = engine.RunFullAnalysis(flowsheet, ccase, settings);

            // The report is built after the run so that it reflects the finished result and case.
            string report = PlantWideTEA.GenerateReport(ccase, r, settings);
            // Properties are stored before the lists are built; any failure inside is swallowed,
            // so it never changes what this method returns.
            StoreFlowsheetProperties(flowsheet, r, ccase, report);

            List<TEAEquipmentItem> equipList = new List<TEAEquipmentItem>();
            // Inactive entries are skipped, and rows are ordered by Name; when no equipment is
            // associated, the type is an empty string rather than null.
            foreach (EquipmentMap em in ccase.Equipments.Values.Where(e => e.Active).OrderBy(e => e.Name))
            {
                equipList.Add(new TEAEquipmentItem
                {
                    Name = em.Name,
                    EquipmentType = em.AssociatedEquipment?.Name ?? "",
                    Capacity = em.BaseValue,
                    BasePriceUSD = em.PriceUSD,
                    CorrectedPriceUSD = em.EffectivePrice
                });
            }

            List<TEAMaterialItem> matList = new List<TEAMaterialItem>();
            // Material entries use the same Active filter and Name ordering as the equipment
            // entries above.
            foreach (MaterialStreamMap mm in ccase.Materials.Values.Where(m => m.Active).OrderBy(m => m.Name))
            {
                matList.Add(new TEAMaterialItem
                {
                    Name = mm.Name,
                    Type = mm.MaterialType == MatStreamType.RawMaterial ? "Raw Material" : "Product",
                    Material = mm.AssociatedMaterial?.Name ?? "",
                    MassFlowKgPerS = mm.BaseAmount,
                    UnitPricePerKg = mm.UnitPricePerKg,
                    AnnualCostUSD = mm.PriceUSD
                });
            }

            List<TEAUtilityItem> utilList = new List<TEAUtilityItem>();
            // Utility entries use the same Active filter and Name ordering; a missing associated
            // utility gives an empty UtilityType.
            foreach (UtilityMap um in ccase.Utilities.Values.Where(u => u.Active).OrderBy(u => u.Name))
            {
                utilList.Add(new TEAUtilityItem
                {
                    Name = um.Name,
                    UtilityType = um.AssociatedUtility?.Name ?? "",
                    AmountKW = um.BaseAmount,
                    UnitPrice = um.UnitPrice,
                    AnnualCostUSD = um.PriceUSD
                });
            }

            // Scalar figures come straight from the TEAResult; only the three item lists are
            // rebuilt from the case.
            return new TEAApiResult
            {
                NPVUSD = r.NPVUSD,
                IRR = r.IRR,
                PaybackPeriodYears = r.PaybackPeriodYears,
                ROI = r.ROI,
                ProductionCostPerKg = r.ProductionCostPerKg,
                ProductionCostPerTonne = r.ProductionCostPerTonne,
                TotalEquipmentCostUSD = r.TotalEquipmentCostUSD,
                TotalDirectCapitalUSD = r.TotalDirectCapitalUSD,
                TotalIndirectCapitalUSD = r.TotalIndirectCapitalUSD,
                TotalCapitalCostUSD = r.TotalCapitalCostUSD,
                WorkingCapitalUSD = r.WorkingCapitalUSD,
                TotalCapitalInvestmentUSD = r.TotalCapitalInvestmentUSD,
                AnnualFixedCostsUSD = r.AnnualFixedCostsUSD,
                AnnualVariableCostsUSD = r.AnnualVariableCostsUSD,
                AnnualMiscCostsUSD = r.AnnualMiscCostsUSD,
                AnnualOperatingCostsUSD = r.AnnualOperatingCostsUSD,
                AnnualRevenueUSD = r.AnnualRevenueUSD,
                Equipment = equipList,
                Materials = matList,
                Utilities = utilList,
                CashFlow = r.CashFlowTable,
                MarkdownReport = report,
                Settings = settings,
                InternalResult = r
            };
        }

        /// <summary>
        /// Publishes the results into the flowsheet's extra properties under TEA_-prefixed keys,
        /// overwriting any earlier values from a previous run. Keys are written one at a time, in
        /// the order shown.
        /// </summary>
        private static void StoreFlowsheetProperties(IFlowsheet flowsheet, TEAResult result, CapitalCostCase ccase, string report)
        {
            try
            {
                // If ExtraProperties does not implement IDictionary<string, object>, the cast
                // throws, the catch below absorbs it, and nothing is stored.
                var ep = (IDictionary<string, object>)flowsheet.ExtraProperties;
                ep["TEA_NPV_USD"] = result.NPVUSD;
                ep["TEA_IRR"] = result.IRR;
                ep["TEA_PaybackPeriod_Years"] = result.PaybackPeriodYears;
                ep["TEA_ROI"] = result.ROI;
                ep["TEA_ProductionCost_PerKg"] = result.ProductionCostPerKg;
                ep["TEA_ProductionCost_PerTonne"] = result.ProductionCostPerTonne;
                ep["TEA_TotalEquipmentCost_USD"] = result.TotalEquipmentCostUSD;
                ep["TEA_TotalDirectCapital_USD"] = result.TotalDirectCapitalUSD;
                ep["TEA_TotalIndirectCapital_USD"] = result.TotalIndirectCapitalUSD;
                ep["TEA_TotalCapitalCost_USD"] = result.TotalCapitalCostUSD;
                ep["TEA_WorkingCapital_USD"] = result.WorkingCapitalUSD;
                ep["TEA_TotalCapitalInvestment_USD"] = result.TotalCapitalInvestmentUSD;
                ep["TEA_AnnualFixedCosts_USD"] = result.AnnualFixedCostsUSD;
                ep["TEA_AnnualVariableCosts_USD"] = result.AnnualVariableCostsUSD;
                ep["TEA_AnnualMiscCosts_USD"] = result.AnnualMiscCostsUSD;
                ep["TEA_AnnualOperatingCosts_USD"] = result.AnnualOperatingCostsUSD;
                ep["TEA_AnnualRevenue_USD"] = result.AnnualRevenueUSD;
                // The indexer throws if the "RawMaterials" or "Utilities" key is absent. Since the
                // earlier keys are already written by then, such a failure leaves a partial set,
                // without the cost entries or the report.
                ep["TEA_RawMaterialsCost_USD"] = ccase.VariableCosts["RawMaterials"].CalculatedValue;
                ep["TEA_UtilitiesCost_USD"] = ccase.VariableCosts["Utilities"].CalculatedValue;
                ep["TEA_MarkdownReport"] = report;
            }
            catch { }
        }
    }

    /// <summary>
    /// Flat, settable container returned by Analyze. Its totals mirror the TEAResult, and its item
    /// lists hold only active entries.
    /// </summary>
    public class TEAApiResult
    {
        public double NPVUSD { get; set; }
        public double IRR { get; set; }
        public double PaybackPeriodYears { get; set; }
        public double ROI { get; set; }
        public double ProductionCostPerKg { get; set; }
        public double ProductionCostPerTonne { get; set; }
        public double TotalEquipmentCostUSD { get; set; }
        public double TotalDirectCapitalUSD { get; set; }
        public double TotalIndirectCapitalUSD { get; set; }
        public double TotalCapitalCostUSD { get; set; }
        public double WorkingCapitalUSD { get; set; }
        public double TotalCapitalInvestmentUSD { get; set; }
        public double AnnualFixedCostsUSD { get; set; }
        public double AnnualVariableCostsUSD { get; set; }
        public double AnnualMiscCostsUSD { get; set; }
        public double AnnualOperatingCostsUSD { get; set; }
        public double AnnualRevenueUSD { get; set; }
        public List<TEAEquipmentItem> Equipment { get; set; }
        public List<TEAMaterialItem> Materials { get; set; }
        public List<TEAUtilityItem> Utilities { get; set; }
        public List<CashFlowYear> CashFlow { get; set; }
        public string MarkdownReport { get; set; }
        public TEASettings Settings { get; set; }
        /// <summary>
        /// Gives access to the full engine result for any figure not copied into the properties
        /// above.
        /// </summary>
        public TEAResult InternalResult { get; set; }
    }

    /// <summary>
    /// One row per active equipment map: BasePriceUSD takes PriceUSD, and CorrectedPriceUSD takes
    /// EffectivePrice.
    /// </summary>
    public class TEAEquipmentItem
    {
        public string Name { get; set; }
        public string EquipmentType { get; set; }
        public double Capacity { get; set; }
        public double BasePriceUSD { get; set; }
        public double CorrectedPriceUSD { get; set; }
    }

    /// <summary>
    /// One row per active material map; Type is either "Raw Material" or "Product".
    /// </summary>
    public class TEAMaterialItem
    {
        public string Name { get; set; }
        public string Type { get; set; }
        public string Material { get; set; }
        public double MassFlowKgPerS { get; set; }
        public double UnitPricePerKg { get; set; }
        public double AnnualCostUSD { get; set; }
    }

    /// <summary>
    /// One row per active utility map; AmountKW takes BaseAmount, and AnnualCostUSD takes PriceUSD.
    /// </summary>
    public class TEAUtilityItem
    {
        public string Name { get; set; }
        public string UtilityType { get; set; }
        public double AmountKW { get; set; }
        public double UnitPrice { get; set; }
        public double AnnualCostUSD { get; set; }
    }
}
