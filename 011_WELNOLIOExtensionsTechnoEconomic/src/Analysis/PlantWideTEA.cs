/*
 * Builds a plant-wide cost and economics picture from a simulated flowsheet. Unit operations
 * become equipment entries, and material and energy streams become priced material and utility
 * entries. Each annual price is mass or energy flow × unit price × operating hours × 3600.
 * RunFullAnalysis drives the sequence: it first refreshes the correction factors, then maps or
 * re-prices the entries, then hands the case to the CAPEX and OPEX calculators. It then adds
 * revenue and carbon tax and passes the totals to the cash-flow analysis. GenerateReport renders a
 * finished case and result as Markdown tables with a cumulative cash-flow chart.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Economics;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Analysis
{
    /// <summary>
    /// Plant-wide techno-economic analysis of a flowsheet: maps unit operations and
    /// streams to cost entries and computes capital, operating and economic results.
    /// </summary>
    public class PlantWideTEA
    {
        /// <summary>
        /// Supplies equipment lookups and prices, the material and utility catalogues and the
        /// location factors used by every mapping and factor step below.
        /// </summary>
        private readonly EquipmentCostEngine _engine;

        public PlantWideTEA(EquipmentCostEngine engine)
        {
            _engine = engine;
        }

        /// <summary>
        /// Maps all unit operations in the flowsheet to equipment TEA map entries.
        /// </summary>
        public void MapEquipments(IFlowsheet flowsheet, CapitalCostCase ccase, double compositeCorrectionEquipment)
        {
            // Mapping rebuilds the equipment table from scratch, so any grid edits held in
            // ccase.Equipments are discarded each time this runs.
            ccase.Equipments.Clear();

            foreach (var so in flowsheet.SimulationObjects.Values)
            {
                // Material and energy streams are handled by MapStreams; every other simulation
                // object is treated as a unit operation here.
                var objType = so.GraphicObject.ObjectType;
                if (objType == ObjectType.MaterialStream || objType == ObjectType.EnergyStream)
                    continue;

                // Step 1: Get all cost entries via UnitOpCostAnalyzers
                var costEntries = UnitOpCostAnalyzers.GetCostEntries(so, _engine);

                // When the analyzers return one or more entries, each one gets its own row and the
                // legacy fallback below is skipped by the continue.
                if (costEntries.Count > 0)
                {
                    // Create a separate TEA map entry for each cost item
                    string unitName = so.GetDisplayName() + " - " + so.GraphicObject.Tag;
                    foreach (var entry in costEntries)
                    {
                        // Keys combine the object name and entry suffix, e.g. "P-101|Motor". Two
                        // entries with the same suffix on one object would write the same key, and
                        // the later one would replace the earlier.
                        string mapId = so.Name + "|" + entry.Suffix;
                        var em = new EquipmentMap
                        {
                            ID = mapId,
                            Name = unitName + " (" + entry.Suffix + ")",
                            Active = entry.MatchedEquipment != null,
                            AssociatedFlowsheetObject = so.Name,
                            BaseValue = entry.BaseValue,
                            CapacityUnit = entry.CapacityUnit,
                            CapacityType = CapacityTypeFromUnit(entry.CapacityUnit),
                            AssociatedEquipment = entry.MatchedEquipment,
                            Comments = entry.Comments
                        };
                        // Calculate and store price from the attached equipment object
                        em.PriceUSD = _engine.GetEquipmentPrice(em.AssociatedEquipment, entry.BaseValue);
                        // The indexer assigns rather than adds, so a repeated key overwrites
                        // instead of throwing.
                        ccase.Equipments[mapId] = em;
                    }

                    // Still run the analyzer on the unit operation
                    try { UnitOpCostAnalyzers.Analyze((IUnitOperation)so, _engine, compositeCorrectionEquipment); } catch { }
                    // The cast to IUnitOperation and any analyzer error are swallowed, so a
                    // failing object still keeps the rows just created.
                    continue;
                }

                // Step 2: No cost entries — fall back to legacy Analyze path
                try { UnitOpCostAnalyzers.Analyze((IUnitOperation)so, _engine, compositeCorrectionEquipment); } catch { }

                // Fallback path: one row per object, keyed by the plain object name, with sizing
                // read from per-tag extra properties.
                var eqMap = new EquipmentMap
                {
                    ID = so.Name,
                    Name = so.GetDisplayName() + " - " + so.GraphicObject.Tag,
                    Active = true,
                    AssociatedFlowsheetObject = so.Name
                };

                // Defaults used when the cast to BaseClass fails or a property is absent: zero
                // capacity, empty unit and no price.
                double baseValue = 0;
                string capacityUnit = "";
                try
                {
                    IDictionary<string, object> props = ((BaseClass)so).ExtraProperties;
                    string tag = so.GraphicObject.Tag;
                    // Property keys are built from the graphic tag. For tag "E-1", the capacity is
                    // read from "TEA_E-1_CapacityParam".
                    if (props.ContainsKey("TEA_" + tag + "_CapacityParam"))
                        baseValue = Convert.ToDouble(props["TEA_" + tag + "_CapacityParam"]);
                    if (props.ContainsKey("TEA_" + tag + "_BasePrice_USD"))
                        eqMap.PriceUSD = Convert.ToDouble(props["TEA_" + tag + "_BasePrice_USD"]);
                    if (props.ContainsKey("TEA_" + tag + "_CapacityUnit"))
                        capacityUnit = props["TEA_" + tag + "_CapacityUnit"]?.ToString() ?? "";
                }
                catch { }

                // These are assigned after the try block so that a partial read still stores
                // whatever values were parsed before an exception.
                eqMap.BaseValue = baseValue;
                eqMap.CapacityUnit = capacityUnit;
                eqMap.CapacityType = CapacityTypeFromUnit(capacityUnit);

                // Matched equipment is looked up from the engine, whatever the extra properties
                // said.
                eqMap.AssociatedEquipment = _engine.GetEquipment(so);

                // Active only when matched equipment exists
                eqMap.Active = (eqMap.AssociatedEquipment != null);

                // A positive stored base price takes precedence. The engine price is only computed
                // when no positive price was read and equipment was matched.
                if (eqMap.PriceUSD <= 0 && eqMap.AssociatedEquipment != null)
                    eqMap.PriceUSD = _engine.GetEquipmentPrice(eqMap.AssociatedEquipment, baseValue);

                ccase.Equipments[so.Name] = eqMap;
            }
        }

        /// <summary>Derive capacity type label from the capacity unit string.</summary>
        internal static string CapacityTypeFromUnit(string unit)
        {
            // Matching ignores case and surrounding blanks, so " KW " and "kW" both give "Duty". A
            // null or unrecognised unit yields the empty string.
            switch ((unit ?? "").Trim().ToLower())
            {
                case "kw": case "mw": case "w": return "Duty";
                case "m2":                       return "Area";
                case "m3":                       return "Volume";
                case "m":                        return "Length";
                case "kg":                       return "Weight";
                case "l/s":                      return "Flow Rate";
                default:                         return "";
            }
        }

        /// <summary>
        /// Maps material streams and utility streams to material/utility TEA map entries.
        /// </summary>
        public void MapStreams(IFlowsheet flowsheet, CapitalCostCase ccase, TEASettings settings)
        {
            // Both stream tables are cleared together, so calling this discards any previous
            // stream mapping, including edited prices.
            ccase.Materials.Clear();
            ccase.Utilities.Clear();

            foreach (var so in flowsheet.SimulationObjects.Values)
            {
                if (so.GraphicObject.ObjectType == ObjectType.MaterialStream)
                {
                    // Only the first phase is read, both for the total mass flow and for the
                    // compound list.
                    var stream = (IMaterialStream)so;
                    var mmMap = new MaterialStreamMap
                    {
                        ID = so.Name,
                        Name = so.GetDisplayName() + " - " + so.GraphicObject.Tag,
                        AssociatedFlowsheetObject = so.Name,
                        BaseAmount = stream.Phases[0].Properties.massflow.GetValueOrDefault()
                    };

                    // Sorting compounds by descending mass flow makes the heaviest compound the
                    // main component. For example, flows water 3, ethanol 1 give "water".
                    var sortedCompounds = stream.Phases[0].Compounds.Values
                        .OrderByDescending(x => x.MassFlow.GetValueOrDefault()).ToList();
                    if (sortedCompounds.Count > 0)
                        mmMap.MainComponent = sortedCompounds[0].Name;

                    foreach (var compound in sortedCompounds)
                    {
                        // The first catalogue material whose name contains the compound name,
                        // compared case-insensitively, is taken. Because compounds are visited
                        // heaviest first, the heaviest compound that has any match decides the
                        // price.
                        var mat = _engine.Materials.FirstOrDefault(
                            m => m.Name.ToLower().Contains(compound.Name.ToLower()));
                        if (mat != null)
                        {
                            mmMap.AssociatedMaterial = mat;
                            // The per-kg price is stored separately so that RunFullAnalysis can
                            // re-price the stream later without searching again.
                            mmMap.UnitPricePerKg = mat.CostDollars;
                            // Use mass flow, scaled to a year of operation
                            mmMap.PriceUSD = mmMap.BaseAmount * mat.CostDollars
                                * settings.OperatingHoursPerYear * 3600;
                            // Stopping at the first match keeps lighter compounds from overwriting
                            // the price.
                            break;
                        }
                    }

                    mmMap.Comments = string.Format("Mass flow: {0:N4} kg/s", mmMap.BaseAmount);

                    // Raw Material: connected outlet, no inlet (feed stream into process)
                    bool isRawMaterial = (!so.GraphicObject.InputConnectors[0].IsAttached &&
                                          so.GraphicObject.OutputConnectors[0].IsAttached);
                    // Product: connected inlet, no outlet (product stream leaving process)
                    bool isProduct = (so.GraphicObject.InputConnectors[0].IsAttached &&
                                      !so.GraphicObject.OutputConnectors[0].IsAttached);

                    // Streams connected on both sides, or on neither side, fall through both
                    // branches. Active and MaterialType are then left unset here.
                    if (isRawMaterial)
                    {
                        mmMap.Active = true;
                        // MaterialType 0 marks a raw material and 1 a product; the revenue loop in
                        // RunFullAnalysis counts only active rows with type 1.
                        mmMap.MaterialType = 0;
                    }
                    else if (isProduct)
                    {
                        mmMap.Active = true;
                        mmMap.MaterialType = 1;
                    }

                    ccase.Materials[so.Name] = mmMap;
                }
                else if (so.GraphicObject.ObjectType == ObjectType.EnergyStream)
                {
                    double es = 0;
                    // A missing or unconvertible property leaves the energy amount at 0 instead of
                    // failing the whole mapping.
                    try { es = Convert.ToDouble(so.GetPropertyValue("PROP_ES_0", null)); } catch { }

                    var utMap = new UtilityMap
                    {
                        ID = so.Name,
                        Name = so.GetDisplayName() + " - " + so.GraphicObject.Tag,
                        AssociatedFlowsheetObject = so.Name,
                        BaseAmount = es,
                        Comments = string.Format("Energy flow: {0:N2} kW", es)
                    };

                    // Every energy stream is priced with the first catalogue utility whose name
                    // contains "electric". Without such a utility, price and unit price stay
                    // unset.
                    var elec = _engine.Utilities.FirstOrDefault(u => u.Name.ToLower().Contains("electric"));
                    if (elec != null)
                    {
                        utMap.AssociatedUtility = elec;
                        utMap.UnitPrice = elec.Price;
                        // The absolute value is used for pricing, so a negative reading still
                        // costs money. For example, −50 at 0.0001 per unit and 8000 h gives 50 ×
                        // 0.0001 × 8000 × 3600 = 144,000.
                        utMap.PriceUSD = Math.Abs(es) * elec.Price
                                         * settings.OperatingHoursPerYear * 3600;
                    }

                    // Activation, unlike pricing, needs a strictly positive amount together with a
                    // free inlet and an attached outlet.
                    bool isEnergyUtility = (!so.GraphicObject.InputConnectors[0].IsAttached &&
                                            so.GraphicObject.OutputConnectors[0].IsAttached && es > 0);
                    if (isEnergyUtility) utMap.Active = true;

                    ccase.Utilities[so.Name] = utMap;
                }
            }
        }

        /// <summary>Recalculate cost indices and location factors.</summary>
        public void UpdateFactors(CapitalCostCase ccase)
        {
            // BaseLocation is an index into LocationFactors. Use it directly.
            double lf = ccase.BaseLocation < _engine.LocationFactors.Count
                ? _engine.LocationFactors[ccase.BaseLocation].Factor
                : 1.0;
            // A BaseLocation index beyond the list falls back to a factor of 1.0.
            ccase.LocationFactor = lf;

            // CostIndex 0 selects the CEPCI reference values; any other value selects the IPC
            // ones. Equipment, utilities and materials each use their own reference value.
            double idxEquip = ccase.CostIndex == 0 ? ccase.CEPCI_2010 : ccase.IPC_2010;
            double idxUtil  = ccase.CostIndex == 0 ? ccase.CEPCI_2004 : ccase.IPC_2004;
            double idxMat   = ccase.CostIndex == 0 ? ccase.CEPCI_1998 : ccase.IPC_1998;

            if (ccase.CorrectValues)
            {
                // Each factor scales by current index ÷ reference index × location. For example,
                // 600 / 550 × 1.1 = 1.2.
                ccase.CompositeCorrectionEquipment = ccase.CurrentCorrectionIndexValue / idxEquip * lf;
                ccase.CompositeCorrectionUtility   = ccase.CurrentCorrectionIndexValue / idxUtil  * lf;
                ccase.CompositeCorrectionMaterial  = ccase.CurrentCorrectionIndexValue / idxMat   * lf;
            }
            else
            {
                // With correction off, all three factors are neutral, so prices pass through
                // unchanged.
                ccase.CompositeCorrectionEquipment = 1;
                ccase.CompositeCorrectionUtility   = 1;
                ccase.CompositeCorrectionMaterial  = 1;
            }
        }

        /// <summary>
        /// Run the complete TEA and return an economic result.
        /// </summary>
        public TEAResult RunFullAnalysis(IFlowsheet flowsheet, CapitalCostCase ccase, TEASettings settings)
        {
            // 1. Update cost correction factors
            UpdateFactors(ccase);

            // 2. Map equipments and streams, unless already mapped (edits made in the grids stay); a
            // map already made is priced again from the current flows and operating hours
            if (ccase.Equipments.Count == 0) MapEquipments(flowsheet, ccase, ccase.CompositeCorrectionEquipment);
            // Only when both stream tables are empty are they remapped. If just one is empty, the
            // re-pricing branch runs and nothing new is mapped.
            if (ccase.Materials.Count == 0 && ccase.Utilities.Count == 0) MapStreams(flowsheet, ccase, settings);
            else
            {
                // Re-pricing keeps the stored UnitPricePerKg, including a user-edited one, and
                // only refreshes the flow.
                foreach (var m in ccase.Materials.Values)
                {
                    // If the object no longer exists or is not a material stream, the previous
                    // BaseAmount is kept and priced again.
                    try { m.BaseAmount = ((IMaterialStream)flowsheet.SimulationObjects[m.AssociatedFlowsheetObject]).Phases[0].Properties.massflow.GetValueOrDefault(); } catch { }
                    // Annual price is kg/s × $/kg × hours × 3600 s. For example, 2 × 0.5 × 8000 ×
                    // 3600 = 28,800,000.
                    m.PriceUSD = m.BaseAmount * m.UnitPricePerKg * settings.OperatingHoursPerYear * 3600;
                }
                foreach (var u in ccase.Utilities.Values)
                {
                    // Utility amounts are refreshed the same way, and a failed lookup keeps the
                    // old amount.
                    try { u.BaseAmount = Convert.ToDouble(flowsheet.SimulationObjects[u.AssociatedFlowsheetObject].GetPropertyValue("PROP_ES_0", null)); } catch { }
                    // Unlike MapStreams, this step does not touch Active, so activation chosen in
                    // the grids survives.
                    u.PriceUSD = Math.Abs(u.BaseAmount) * u.UnitPrice * settings.OperatingHoursPerYear * 3600;
                }
            }

            // 3. CAPEX
            ProductionCostCalculator.CalculateCAPEX(ccase, ccase.CompositeCorrectionEquipment);

            // 4. OPEX
            ProductionCostCalculator.CalculateOPEX(
                ccase,
                ccase.CompositeCorrectionMaterial,
                ccase.CompositeCorrectionUtility);

            // 5. Economics
            double workingCapital    = ccase.TotalCapitalCost * settings.WorkingCapitalFraction;
            // Working capital is a fraction of total capital cost. For example, 10,000,000 × 0.15
            // = 1,500,000, giving an investment of 11,500,000.
            double totalCapitalInvestment = ccase.TotalCapitalCost + workingCapital;

            // Annual revenue
            double annualRevenue = 0;
            // Revenue comes only from active product rows. Raw materials and unclassified streams
            // contribute nothing.
            foreach (var mat in ccase.Materials.Values)
            {
                if (!mat.Active || mat.MaterialType != 1) continue; // only ACTIVE products
                // A product with a positive stored price uses it scaled by its correction factor.
                // Otherwise its flow is priced at the global selling price when that is set.
                if (mat.PriceUSD > 0)
                    // Price already includes OperatingHours; do NOT scale further
                    annualRevenue += mat.PriceUSD * mat.CorrectionFactor;
                else if (settings.ProductSellingPricePerKg > 0)
                    // Fallback estimate: mass-flow × selling price × OperatingHours × seconds
                    annualRevenue += mat.BaseAmount * settings.ProductSellingPricePerKg
                                     * settings.OperatingHoursPerYear * 3600;
            }
            // Whole-plant fallback: when no product produced revenue, the selling price is
            // multiplied by the annual production setting. For example, 1.2 $/kg × 5,000,000 kg =
            // 6,000,000.
            if (annualRevenue <= 0 && settings.ProductSellingPricePerKg > 0 &&
                settings.AnnualProductionKgPerYear > 0)
                annualRevenue = settings.ProductSellingPricePerKg * settings.AnnualProductionKgPerYear;

            // Carbon tax: sum GWP (kg CO2eq/s) × OperatingHours × CarbonTaxPerTonneCO2
            double totalCarbonCosts = 0;
            // Carbon cost is summed only when a positive tax is set. Objects without the LCA
            // property, or whose cast or conversion fails, are skipped.
            if (settings.CarbonTaxPerTonneCO2 > 0)
            {
                foreach (var so in flowsheet.SimulationObjects.Values)
                {
                    try
                    {
                        IDictionary<string, object> props = ((BaseClass)so).ExtraProperties;
                        string tag = so.GraphicObject.Tag;
                        // Keys follow the tag pattern. For tag "R-1" the code reads
                        // "LCA_R-1_GWP_kgCO2eq".
                        if (props.ContainsKey("LCA_" + tag + "_GWP_kgCO2eq"))
                        {
                            double gwp = Convert.ToDouble(props["LCA_" + tag + "_GWP_kgCO2eq"]);
                            // kg/s × hours × 3600 gives kg per year, and ÷ 1000 converts to
                            // tonnes. For example, 0.5 × 8000 × 3600 / 1000 = 14,400 t, which at
                            // 50 per tonne costs 720,000.
                            totalCarbonCosts += gwp * settings.OperatingHoursPerYear * 3600 / 1000.0
                                                * settings.CarbonTaxPerTonneCO2;
                        }
                    }
                    catch { }
                }
            }
            // Carbon tax is added to operating cost and passed to the cash-flow analysis. It is
            // not written back into the case totals.
            double totalCostOperation = ccase.TotalOperatingCosts + totalCarbonCosts;

            // 6. NPV / IRR / Payback / Cash Flow
            var result = CashFlowAnalysis.RunAnalysis(
                totalCapitalInvestment,
                workingCapital,
                annualRevenue,
                totalCostOperation,
                settings);

            // This read needs DirectCapital to contain an "Equipment" item after CalculateCAPEX;
            // otherwise the dictionary indexer throws.
            result.TotalEquipmentCostUSD   = ccase.DirectCapital["Equipment"].CalculatedValue;
            result.TotalDirectCapitalUSD   = ccase.TotalDirectCapital;
            result.TotalIndirectCapitalUSD = ccase.TotalIndirectCapital;
            result.TotalCapitalCostUSD     = ccase.TotalCapitalCost;
            result.AnnualFixedCostsUSD     = ccase.TotalFixedCosts;
            result.AnnualVariableCostsUSD  = ccase.TotalVariableCosts;
            result.AnnualMiscCostsUSD      = ccase.TotalMiscCosts;

            // Working capital, investment, revenue, NPV, IRR and the cash-flow table in the result
            // come from CashFlowAnalysis. The lines above add only the case totals.
            return result;
        }

        /// <summary>
        /// Generates a Markdown report string from a completed TEA run.
        /// </summary>
        public static string GenerateReport(CapitalCostCase ccase, TEAResult result, TEASettings settings)
        {
            // Monetary figures in the tables are formatted with the current culture, so separators
            // follow the running locale.
            var sb = new System.Text.StringBuilder();
            sb.AppendLine("# Techno-Economic Analysis Report");
            sb.AppendLine();

            // --- Equipment Costs ---
            sb.AppendLine("## Equipment Costs");
            sb.AppendLine();
            sb.AppendLine("| Equipment | Type | Property | Sizing | Units | Base Price (USD) | Corrected (USD) | Override (USD) | Effective (USD) |");
            sb.AppendLine("|---|---|---|---:|---|---:|---:|---:|---:|");
            // Inactive equipment rows are left out of the report table, matching what an unmatched
            // row contributes.
            foreach (var em in ccase.Equipments.Values)
            {
                if (!em.Active) continue;
                var equipName = em.AssociatedEquipment?.Name ?? "—";
                string overStr = em.OverridePrice.HasValue ? string.Format("${0:N0}", em.OverridePrice.Value) : "—";
                // The Corrected column is the base price × the row correction factor. Effective
                // shows the row's EffectivePrice, which reflects the override column when one is
                // present.
                sb.AppendLine(string.Format("| {0} | {1} | {2} | {3:N4} | {4} | ${5:N0} | ${6:N0} | {7} | ${8:N0} |",
                    em.Name, equipName, em.CapacityType, em.BaseValue, em.CapacityUnit,
                    em.PriceUSD, em.PriceUSD * em.CorrectionFactor, overStr, em.EffectivePrice));
            }
            sb.AppendLine();

            // --- CAPEX Summary ---
            sb.AppendLine("## Capital Cost Summary (CAPEX)");
            sb.AppendLine();
            sb.AppendLine("| Item | Value (USD) |");
            sb.AppendLine("|---|---|");
            sb.AppendLine(string.Format("| Total Equipment Cost | ${0:N0} |", result.TotalEquipmentCostUSD));
            sb.AppendLine(string.Format("| Total Direct Capital | ${0:N0} |", result.TotalDirectCapitalUSD));
            sb.AppendLine(string.Format("| Total Indirect Capital | ${0:N0} |", result.TotalIndirectCapitalUSD));
            sb.AppendLine(string.Format("| **Total Capital Cost** | **${0:N0}** |", result.TotalCapitalCostUSD));
            // The working capital fraction is shown as a whole percentage. For example, 0.15
            // prints as "15%".
            sb.AppendLine(string.Format("| Working Capital ({0:F0}%) | ${1:N0} |", settings.WorkingCapitalFraction * 100, result.WorkingCapitalUSD));
            sb.AppendLine(string.Format("| **Total Capital Investment** | **${0:N0}** |", result.TotalCapitalInvestmentUSD));
            sb.AppendLine();

            // --- OPEX Summary ---
            sb.AppendLine("## Operating Cost Summary (OPEX)");
            sb.AppendLine();
            sb.AppendLine("| Item | Annual Cost (USD) |");
            sb.AppendLine("|---|---|");
            sb.AppendLine(string.Format("| Fixed Costs | ${0:N0} |", result.AnnualFixedCostsUSD));
            sb.AppendLine(string.Format("| Variable Costs | ${0:N0} |", result.AnnualVariableCostsUSD));
            sb.AppendLine(string.Format("| Misc Costs | ${0:N0} |", result.AnnualMiscCostsUSD));
            sb.AppendLine(string.Format("| **Total Operating Costs** | **${0:N0}** |", result.AnnualOperatingCostsUSD));
            sb.AppendLine(string.Format("| Annual Revenue | ${0:N0} |", result.AnnualRevenueUSD));
            sb.AppendLine();

            // --- Economic Indicators ---
            sb.AppendLine("## Economic Indicators");
            sb.AppendLine();
            sb.AppendLine("| Indicator | Value |");
            sb.AppendLine("|---|---|");
            sb.AppendLine(string.Format("| **NPV** | **${0:N0}** |", result.NPVUSD));
            // IRR and ROI are held as fractions and printed as percentages. For example, 0.1234
            // prints as "12.34%".
            sb.AppendLine(string.Format("| **IRR** | **{0:F2}%** |", result.IRR * 100));
            sb.AppendLine(string.Format("| **Payback Period** | **{0}** |",
                result.PaybackPeriodYears >= 0 ? string.Format("{0:F1} years", result.PaybackPeriodYears) : "N/A"));
            sb.AppendLine(string.Format("| ROI | {0:F2}% |", result.ROI * 100));
            // The production cost row appears only when a positive cost per kg was computed.
            if (result.ProductionCostPerKg > 0)
                sb.AppendLine(string.Format("| Production Cost | ${0:F4}/kg (${1:F2}/t) |",
                    result.ProductionCostPerKg, result.ProductionCostPerTonne));
            sb.AppendLine();

            // --- Cash Flow (Mermaid xychart + table) ---
            sb.AppendLine("## Cash Flow");
            sb.AppendLine();
            // The chart is emitted only when the table has rows; the table header below is always
            // written.
            if (result.CashFlowTable.Count > 0)
            {
                // Mermaid chart of cumulative cash flow in MM$
                var cfLabels = new System.Collections.Generic.List<string>();
                var cfValues = new System.Collections.Generic.List<string>();
                foreach (var row in result.CashFlowTable)
                {
                    cfLabels.Add(string.Format("\"{0}\"", row.Year));
                    // Chart values use the invariant culture so that the decimal separator is
                    // always a period, whatever the locale. For example, −12,345,678 becomes
                    // "-12.35" MM$.
                    cfValues.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:F2}", row.CumulativeCashFlow / 1e6));
                }
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("  title \"Cumulative Cash Flow [MM$]\"");
                sb.AppendLine("  x-axis [" + string.Join(", ", cfLabels) + "]");
                sb.AppendLine("  line [" + string.Join(", ", cfValues) + "]");
                sb.AppendLine("```");
                sb.AppendLine();
            }
            sb.AppendLine("| Year | Revenue | OPEX | Depreciation | Tax | Net CF | Cumulative CF |");
            sb.AppendLine("|---|---|---|---|---|---|---|");
            // One table row is written per cash-flow year, in the order held by the result.
            foreach (var row in result.CashFlowTable)
                sb.AppendLine(string.Format("| {0} | ${1:N0} | ${2:N0} | ${3:N0} | ${4:N0} | ${5:N0} | ${6:N0} |",
                    row.Year, row.Revenue, row.OperatingCost, row.Depreciation, row.Tax, row.CashFlow, row.CumulativeCashFlow));
            sb.AppendLine();
            sb.AppendLine("---");
            sb.AppendLine("*Generated by WELNOLIO Techno-Economic Analysis Extension*");

            return sb.ToString();
        }
    }
}
