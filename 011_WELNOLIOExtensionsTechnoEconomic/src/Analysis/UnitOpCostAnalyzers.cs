/*
 * Estimates the purchase cost of simulated unit operations and records the results on each unit.
 * The estimate starts by deriving one capacity figure per unit, such as power, area, volume, shell
 * weight or throughput, from its simulated results, geometry or feed stream. It then asks the cost
 * engine for matching equipment and a price at that capacity, multiplies the price by a composite
 * correction factor, and writes the figures plus a Markdown summary into the unit's
 * ExtraProperties under keys built as "TEA_" + tag + suffix. Analyze is the entry point and sends
 * six bio-process class names to AnalyzeBioOpCost, External objects to AnalyzeExternalCost and
 * everything else through a switch on the graphic object type. GetCostEntries works separately,
 * splitting columns and air coolers into several sub-entries for a selection dialog without
 * writing any properties.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.CompilerServices;
using Microsoft.CSharp.RuntimeBinder;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.Reactors;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.SharedClasses.UnitOperations;
namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Analysis
{
    /// <summary>
    /// The class holds no fields, so its methods work only from their arguments and can be called
    /// in any order. Calling Analyze again on the same unit overwrites the same keys rather than
    /// adding new ones.
    /// </summary>
    public static class UnitOpCostAnalyzers
    {
        // ================================================================
        // CAPACITY EXTRACTORS
        // ================================================================

        /// <summary>
        /// Analyze a unit operation for cost estimation.
        /// Extracts capacity parameter and finds matching cost data.
        /// Sets ExtraProperties on the UO for UI or serialization.
        /// </summary>
        public static void Analyze(IUnitOperation uo, EquipmentCostEngine engine, double compositeCorrectionEquipment)
        {
            // Any exception from the casts, the engine or the dictionary writes lands in the outer
            // catch, which stores its message under "TEA_Error". Properties already written before
            // the failure stay in place.
            try
            {
                // Every unit operation passed in is treated as an ISimulationObject. If one is
                // not, the InvalidCastException goes to the outer catch and nothing is priced.
                var simObj = (ISimulationObject)uo;
                var objType = simObj.GraphicObject.ObjectType;
                // The tag is part of every key written below. Each unit keeps its own
                // ExtraProperties, so the keys only need to be distinct within one unit's
                // dictionary.
                var tag = simObj.GraphicObject.Tag;

                // Skip non-equipment (material streams, energy streams)
                if (objType == ObjectType.MaterialStream || objType == ObjectType.EnergyStream) return;

                // WELNOLIO's GetType().Name for TypeName mapping
                string typeName = uo.GetType().Name;

                // --- Bio-process unit operations (handled by dedicated helpers) ---
                if (typeName == "Reactor_BioReactor" || typeName == "Reactor_AnaerobicDigester" ||
                    typeName == "Reactor_Pretreatment" || typeName == "UnitOp_CellLysis" ||
                    typeName == "UnitOp_BiogasUpgrader" || typeName == "Reactor_CFBFastPyrolysis")
                {
                    // These units are matched on their exact runtime class name before the
                    // ObjectType switch. A subclass or a differently named class falls through to
                    // the switch instead and is priced by object type.
                    AnalyzeBioOpCost(uo, simObj, tag, typeName, engine, compositeCorrectionEquipment);
                    return;
                }

                // Extract the capacity parameter based on equipment type
                double capacityParam = 0;
                // Capacity stays at 0 when a try block below swallows an exception or the feed is
                // unattached. This path has no zero-capacity check, unlike the External and bio
                // paths, so it still goes on to price and record a capacity of 0.
                string capacityUnit = "";
                string comments = "";

                // Each case sets the capacity figure, the unit label and the note text together.
                // The label is only recorded and shown in the report; nothing in this method
                // converts between units.
                switch (objType)
                {
                    case ObjectType.Compressor:
                    {
                        var comp = (WELNOLIO.UnitOperations.UnitOperations.Compressor)uo;
                        // Taking the absolute value makes the sign of DeltaQ irrelevant, so duty
                        // in either direction is costed the same way.
                        capacityParam = Math.Abs(comp.DeltaQ); // kW
                        capacityUnit = "kW";
                        comments = $"Power = {capacityParam:N1} kW";
                        break;
                    }
                    case ObjectType.Expander:
                    {
                        var exp = (WELNOLIO.UnitOperations.UnitOperations.Expander)uo;
                        // The expander is handled like the compressor: the magnitude of DeltaQ,
                        // labelled kW, becomes the capacity.
                        capacityParam = Math.Abs(exp.DeltaQ); // kW
                        capacityUnit = "kW";
                        comments = $"Power = {capacityParam:N1} kW";
                        break;
                    }
                    case ObjectType.Heater:
                    {
                        var heater = (WELNOLIO.UnitOperations.UnitOperations.Heater)uo;
                        double duty = Math.Abs(heater.DeltaQ.GetValueOrDefault()); // kW
                        double dt = Math.Abs(heater.DeltaT.GetValueOrDefault()); // K
                        // The area is duty / (U·ΔT), with U fixed at 0.3 and the unit's DeltaT
                        // used as the temperature difference. For example, 150 kW over 50 K gives
                        // 150 / (0.3 × 50) = 10 m². A null or zero DeltaT gives an area of 0
                        // instead of dividing by zero.
                        capacityParam = dt > 0 ? duty / (0.3 * dt) : 0; // Heat exchanger area: Q/(U*DT)
                        capacityUnit = "m2";
                        // The {0.3} placeholder prints the constant into the note, formatted with
                        // the current culture's decimal separator.
                        comments = $"Estimated HX area = {capacityParam:N1} m2 (Q/{0.3}*DT)";
                        break;
                    }
                    case ObjectType.Cooler:
                    {
                        var cooler = (WELNOLIO.UnitOperations.UnitOperations.Cooler)uo;
                        double duty = Math.Abs(cooler.DeltaQ.GetValueOrDefault());
                        double dt = Math.Abs(cooler.DeltaT.GetValueOrDefault());
                        // This uses the same formula as the heater, so 60 kW over a 20 K change
                        // gives 60 / 6 = 10 m².
                        capacityParam = dt > 0 ? duty / (0.3 * dt) : 0;
                        capacityUnit = "m2";
                        comments = $"Estimated HX area = {capacityParam:N1} m2 (Q/{0.3}*DT)";
                        break;
                    }
                    case ObjectType.HeatExchanger:
                    {
                        var hx = (WELNOLIO.UnitOperations.UnitOperations.HeatExchanger)uo;
                        // An unset area becomes 0 through GetValueOrDefault and is priced at 0.
                        capacityParam = Math.Abs(hx.Area.GetValueOrDefault());
                        capacityUnit = "m2";
                        comments = $"Heat exchange area = {capacityParam:N1} m2";
                        break;
                    }
                    case ObjectType.Pump:
                    {
                        // A missing connector, a stream name that is not in the flowsheet, or an
                        // attached object that is not a material stream all end in the empty catch
                        // and leave the capacity at 0.
                        try
                        {
                            var pumpFlowsheet = simObj.GetFlowsheet();
                            // Only the first inlet connector counts, so a pump with several inlets
                            // is sized on one feed.
                            var pumpInput = simObj.GraphicObject.InputConnectors[0];
                            if (pumpInput.IsAttached)
                            {
                                // The upstream stream is found by using its name as the key into
                                // the flowsheet's SimulationObjects.
                                var feedMS = (IMaterialStream)pumpFlowsheet.SimulationObjects[pumpInput.AttachedConnector.AttachedFrom.Name];
                                // The ×1000 together with the L/s label treats the first phase's
                                // volumetric flow as m³/s, so 0.002 gives 2 L/s. A null flow gives
                                // 0.
                                capacityParam = feedMS.Phases[0].Properties.volumetric_flow.GetValueOrDefault() * 1000; // L/s
                                capacityUnit = "L/s";
                                comments = $"Flow rate = {capacityParam:N2} L/s";
                            }
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.Filter:
                    {
                        var filter = (WELNOLIO.UnitOperations.UnitOperations.Filter)uo;
                        // The filter's TotalFilterArea is used directly, with its magnitude
                        // labelled m².
                        capacityParam = Math.Abs(filter.TotalFilterArea); // m2
                        capacityUnit = "m2";
                        comments = $"Filter area = {capacityParam:N1} m2";
                        break;
                    }
                    case ObjectType.Tank:
                    {
                        var tank = (WELNOLIO.UnitOperations.UnitOperations.Tank)uo;
                        // The volume is taken as stored, with only its sign removed.
                        capacityParam = Math.Abs(tank.Volume); // m3
                        capacityUnit = "m3";
                        comments = $"Volume = {capacityParam:N2} m3";
                        break;
                    }
                    case ObjectType.RCT_CSTR:
                    {
                        var cstr = (WELNOLIO.UnitOperations.Reactors.Reactor_CSTR)uo;
                        // The CSTR volume is used as the capacity. The PFR case below does the
                        // same.
                        capacityParam = Math.Abs(cstr.Volume); // m3
                        capacityUnit = "m3";
                        comments = $"Volume = {capacityParam:N2} m3";
                        break;
                    }
                    case ObjectType.RCT_PFR:
                    {
                        var pfr = (WELNOLIO.UnitOperations.Reactors.Reactor_PFR)uo;
                        capacityParam = Math.Abs(pfr.Volume); // m3
                        capacityUnit = "m3";
                        comments = $"Volume = {capacityParam:N2} m3";
                        break;
                    }
                    case ObjectType.RCT_Conversion:
                    case ObjectType.RCT_Equilibrium:
                    case ObjectType.RCT_Gibbs:
                    {
                        // No geometry is read for these three reactor types, so they all price at
                        // a fixed 1 m³. The note tells the user to tune the cost through the
                        // correction factor.
                        capacityParam = 1; // Default 1 m3 for small reactors
                        capacityUnit = "m3";
                        comments = "Default volume = 1 m3 (adjust correction factor)";
                        break;
                    }
                    case ObjectType.Vessel:
                    {
                        // Estimate weight from geometry
                        try
                        {
                            // The order matters: the sizer first loads the geometry from the
                            // simulation object, and only then is the weight estimated from it.
                            // Any failure leaves the capacity at 0.
                            var sizer = new VesselSizer();
                            sizer.CalculateFromVessel(simObj);
                            capacityParam = sizer.EstimateWeight(); // kg
                            capacityUnit = "kg";
                            comments = $"Estimated weight = {capacityParam:N0} kg";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.DistillationColumn:
                    case ObjectType.AbsorptionColumn:
                    case ObjectType.ReboiledAbsorber:
                    case ObjectType.RefluxedAbsorber:
                    {
                        // Estimate shell weight from column geometry
                        try
                        {
                            // Only the column shell is priced here. Condenser and reboiler entries
                            // come only from GetCostEntries.
                            var colSizer = new VesselSizer();
                            colSizer.CalculateFromVessel(simObj);
                            capacityParam = colSizer.EstimateWeight(); // kg
                            capacityUnit = "kg";
                            comments = $"Estimated shell weight = {capacityParam:N0} kg";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.ShortcutColumn:
                    {
                        // Estimate shell weight from diameter x height
                        try
                        {
                            var sc = (WELNOLIO.UnitOperations.UnitOperations.ShortcutColumn)uo;
                            double D = sc.EstimatedDiameter;
                            double H = sc.EstimatedHeight;
                            // The sizing is used only when both estimates are real and positive.
                            // Otherwise the else branch uses a flat 500 kg shell.
                            if (!double.IsNaN(D) && !double.IsNaN(H) && D > 0 && H > 0)
                            {
                                // Wall thickness is 5 mm plus 2 mm per metre of diameter, and 7850
                                // is the steel density in kg/m³. For example, D = 2 m and H = 20 m
                                // give a thickness of 0.009 m, a lateral area of π × 2 × 20 ≈
                                // 125.66 m², and a weight of about 125.66 × 0.009 × 7850 ≈ 8,878
                                // kg.
                                double shellTh = 0.005 + D * 0.002;
                                // This is the weight of the cylindrical wall only; nothing is
                                // added for heads or internals.
                                capacityParam = Math.PI * D * H * shellTh * 7850;
                                capacityUnit = "kg";
                                comments = $"Estimated shell weight = {capacityParam:N0} kg (D={D:N2}m, H={H:N2}m)";
                            }
                            else { capacityParam = 500; capacityUnit = "kg"; comments = "Default shell weight = 500 kg (no column sizing available)"; }
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.Valve:
                    {
                        try
                        {
                            // The valve is sized exactly like the pump, on the first feed's
                            // volumetric flow in L/s, and it also stays at 0 when the feed cannot
                            // be resolved.
                            var valveFlowsheet = simObj.GetFlowsheet();
                            var valveInput = simObj.GraphicObject.InputConnectors[0];
                            if (valveInput.IsAttached)
                            {
                                var feedMS = (IMaterialStream)valveFlowsheet.SimulationObjects[valveInput.AttachedConnector.AttachedFrom.Name];
                                capacityParam = feedMS.Phases[0].Properties.volumetric_flow.GetValueOrDefault() * 1000; // L/s
                                capacityUnit = "L/s";
                                comments = $"Flow rate = {capacityParam:N2} L/s";
                            }
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.Pipe:
                    {
                        try
                        {
                            // A failed cast or an empty or missing profile leaves the length at 0
                            // through the catch below.
                            var pipe = (WELNOLIO.UnitOperations.UnitOperations.Pipe)uo;
                            // Calculate total length from profile sections
                            double totalLength = 0;
                            foreach (var section in pipe.Profile.Sections.Values)
                            {
                                // Each section adds Comprimento × Quantidade. For example,
                                // sections of (10, 3) and (5, 2) total 30 + 10 = 40 m.
                                totalLength += section.Comprimento * section.Quantidade;
                            }
                            capacityParam = totalLength; // m
                            capacityUnit = "m";
                            comments = $"Total pipe length = {capacityParam:N1} m";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.OrificePlate:
                    {
                        // Estimate cross-sectional area from orifice diameter
                        try
                        {
                            var op = (WELNOLIO.UnitOperations.UnitOperations.OrificePlate)uo;
                            double d = op.OrificeDiameter; // m
                            // The circle area is π/4 · d². For example, d = 0.05 m gives about
                            // 0.0019635 m², which is why the note uses four decimals.
                            capacityParam = Math.PI / 4 * d * d; // m2
                            capacityUnit = "m2";
                            comments = $"Orifice area = {capacityParam:N4} m2 (d={d:N3} m)";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.ComponentSeparator:
                    case ObjectType.SolidSeparator:
                    {
                        // Separators: use feed volumetric flow
                        try
                        {
                            // Both separator types are sized on the volumetric flow of the first
                            // feed, using the same lookup and ×1000 conversion as the pump.
                            var splFlowsheet = simObj.GetFlowsheet();
                            var splInput = simObj.GraphicObject.InputConnectors[0];
                            if (splInput.IsAttached)
                            {
                                var feedStream = splFlowsheet.SimulationObjects[splInput.AttachedConnector.AttachedFrom.Name];
                                var feedMS = (IMaterialStream)feedStream;
                                capacityParam = feedMS.Phases[0].Properties.volumetric_flow.GetValueOrDefault() * 1000;
                                capacityUnit = "L/s";
                                comments = $"Flow rate = {capacityParam:N2} L/s";
                            }
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.WindTurbine:
                    case ObjectType.HydroelectricTurbine:
                    {
                        // Power unit operations: GeneratedPower (kW)
                        try
                        {
                            // The dynamic access resolves GeneratedPower at run time. A type
                            // without that member, or with a value that will not cast to double,
                            // throws and leaves the capacity at 0.
                            double power = Math.Abs((double)((dynamic)uo).GeneratedPower);
                            capacityParam = power;
                            capacityUnit = "kW";
                            comments = $"Generated power = {capacityParam:N1} kW";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.SolarPanel:
                    {
                        try
                        {
                            // The total area is the area of one panel times the panel count. For
                            // example, 1.6 m² × 20 panels gives 32 m².
                            double panelArea = (double)((dynamic)uo).PanelArea; // m2
                            // The count is cast to int, so a non-integer value from the dynamic
                            // member is converted or throws into the catch.
                            int panels = (int)((dynamic)uo).NumberOfPanels;
                            capacityParam = panelArea * panels;
                            capacityUnit = "m2";
                            comments = $"Total panel area = {capacityParam:N1} m2";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.WaterElectrolyzer:
                    {
                        try
                        {
                            double voltage = (double)((dynamic)uo).Voltage;
                            double current = (double)((dynamic)uo).Current;
                            // Volts times amps gives watts, and dividing by 1000 gives kW. For
                            // example, 2 V × 5,000 A = 10,000 W, which is 10 kW.
                            capacityParam = Math.Abs(voltage * current) / 1000; // W to kW
                            capacityUnit = "kW";
                            comments = $"Power = {capacityParam:N1} kW";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.PEMFC_Amphlett:
                    {
                        try
                        {
                            // The fuel cell is sized on the magnitude of its generated power, read
                            // dynamically like the turbines.
                            double genPow = Math.Abs((double)((dynamic)uo).GeneratedPower);
                            capacityParam = genPow;
                            capacityUnit = "kW";
                            comments = $"Generated power = {capacityParam:N1} kW";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.AirCooler2:
                    {
                        try
                        {
                            // The magnitude of the dynamic HeatLoad becomes the capacity, labelled
                            // kW without conversion.
                            double q = Math.Abs((double)((dynamic)uo).HeatLoad);
                            capacityParam = q;
                            capacityUnit = "kW";
                            comments = $"Heat load = {capacityParam:N1} kW";
                        }
                        catch { }
                        break;
                    }
                    case ObjectType.RCT_GibbsReaktoro:
                    {
                        // As with the other equilibrium-type reactors, this uses a fixed 1 m³
                        // because no geometry is read.
                        capacityParam = 1; // Default 1 m3
                        capacityUnit = "m3";
                        comments = "Default volume = 1 m3 (adjust correction factor)";
                        break;
                    }
                    case ObjectType.External:
                    {
                        try
                        {
                            // External units are identified by display name inside the helper,
                            // which does its own pricing and writes its own properties. Its
                            // exceptions are swallowed here, so they never reach the outer catch
                            // and never set "TEA_Error".
                            AnalyzeExternalCost(uo, simObj, tag, engine, compositeCorrectionEquipment);
                        }
                        catch { }

                        // Returning here skips the shared pricing block below, so the External
                        // case is not priced twice.
                        return;
                    }
                    // Unlisted object types get no TEA properties. Keys written by an earlier run
                    // are never removed, so they stay in the dictionary.
                    default:
                        // Equipment types without capacity extractors are not priced
                        return;
                }

                // Find matching equipment
                var matchedEquipment = engine.GetEquipment(simObj);
                // The matched equipment may be null. The name and sub-type below are read
                // null-safely, while the price for a null match depends on the engine.
                double basePrice = engine.GetEquipmentPrice(matchedEquipment, capacityParam);
                // The base price is scaled by the composite factor. For example, 50,000 × 1.8 =
                // 90,000.
                double correctedPrice = basePrice * compositeCorrectionEquipment;

                // With no match, the type reads "Unknown" and the sub-type is empty.
                string equipType = matchedEquipment?.Name ?? "Unknown";
                string subType = matchedEquipment?.EquipType ?? "";

                // Set ExtraProperties
                IDictionary<string, object> props = ((BaseClass)uo).ExtraProperties;
                // Prices are rounded to cents, while the capacity below keeps four decimals so
                // that small areas such as orifices stay visible.
                props["TEA_" + tag + "_Price_USD"] = Math.Round(correctedPrice, 2);
                props["TEA_" + tag + "_BasePrice_USD"] = Math.Round(basePrice, 2);
                // TrimEnd drops the " - " separator when the sub-type is empty, so ("Pump", "")
                // becomes "Pump". It also strips any trailing spaces or hyphens that belong to the
                // name itself.
                props["TEA_" + tag + "_EquipmentType"] = (equipType + " - " + subType).TrimEnd(' ', '-');
                props["TEA_" + tag + "_CapacityParam"] = Math.Round(capacityParam, 4);
                props["TEA_" + tag + "_CapacityUnit"] = capacityUnit;
                props["TEA_" + tag + "_Comments"] = comments;

                // Generate Markdown report
                var report = BuildReport(tag, equipType, subType, capacityParam, capacityUnit,
                    basePrice, correctedPrice, comments);
                // The report is stored as a plain string beside the numeric keys and repeats the
                // same figures.
                props["TEA_" + tag + "_MarkdownReport"] = report;
            }
            catch (Exception ex)
            {
                // The write is wrapped in its own try because the failure may have been this very
                // BaseClass cast, and a second exception must not escape. The "TEA_Error" key has
                // no tag, so it holds only the latest message for the unit.
                try
                {
                    ((IDictionary<string, object>)((BaseClass)uo).ExtraProperties)["TEA_Error"] = ex.Message;
                }
                catch { }
            }
        }

        // ================================================================
        // AUTO-DISCOVERY: Build cost entries for equipment selection dialog
        // ================================================================

        /// <summary>
        /// Returns cost entries for a unit operation, suitable for the equipment selection dialog.
        /// Columns and air coolers return multiple entries; other UOs return none.
        /// </summary>
        public static List<EquipmentCostEntry> GetCostEntries(ISimulationObject obj, EquipmentCostEngine engine)
        {
            // The list is returned even after an exception, so entries added before the failure
            // are kept.
            var entries = new List<EquipmentCostEntry>();
            var objType = obj.GraphicObject.ObjectType;

            // --- Multi-entry UOs ---

            if (objType == ObjectType.ShortcutColumn)
            {
                try
                {
                    // The shell estimate repeats the formula used in Analyze, including the 500 kg
                    // default. A change to one should be mirrored in the other so that both
                    // figures agree.
                    var sc = (WELNOLIO.UnitOperations.UnitOperations.ShortcutColumn)obj;
                    double D = sc.EstimatedDiameter;
                    double H = sc.EstimatedHeight;
                    double capacityParam;
                    string capacityUnit, comments;
                    if (!double.IsNaN(D) && !double.IsNaN(H) && D > 0 && H > 0)
                    {
                        double shellTh = 0.005 + D * 0.002;
                        capacityParam = Math.PI * D * H * shellTh * 7850;
                        capacityUnit = "kg";
                        comments = $"Estimated shell weight = {capacityParam:N0} kg (D={D:N2}m, H={H:N2}m)";
                    }
                    else { capacityParam = 500; capacityUnit = "kg"; comments = "Default shell weight = 500 kg (no column sizing available)"; }
                    // Find does an exact name match and yields null when the engine has no
                    // "Separator" entry. The entry is still added, just without matched equipment.
                    entries.Add(new EquipmentCostEntry
                    {
                        Suffix = "Shell",
                        BaseValue = capacityParam,
                        CapacityUnit = capacityUnit,
                        Comments = comments,
                        MatchedEquipment = engine.Equipments.Find(x => x.Name == "Separator")
                    });
                    // Duties at or below 1e-10 are treated as zero, so no condenser entry is
                    // created. For example, 600 kW / 15 gives a 40 m² condenser.
                    double qc = Math.Abs(sc.m_Qc);
                    if (qc > 1e-10)
                    {
                        double area = qc / 15.0;
                        entries.Add(new EquipmentCostEntry
                        {
                            Suffix = "Condenser",
                            BaseValue = area,
                            CapacityUnit = "m2",
                            Comments = string.Format("Estimated area = {0:N1} m2 (from duty {1:N1} kW, U·ΔT ≈ 15 kW/m²)", area, qc),
                            MatchedEquipment = engine.Equipments.Find(x => x.Name == "Heat Exchanger")
                        });
                    }
                    {
                        // The extra braces only scope the locals. The reboiler uses a lower duty
                        // per area, so 500 kW / 10 gives 50 m².
                        double qb = Math.Abs(sc.m_Qb);
                        if (qb > 1e-10)
                        {
                            double area = qb / 10.0;
                            entries.Add(new EquipmentCostEntry
                            {
                                Suffix = "Reboiler",
                                BaseValue = area,
                                CapacityUnit = "m2",
                                Comments = string.Format("Estimated area = {0:N1} m2 (from duty {1:N1} kW, U·ΔT ≈ 10 kW/m²)", area, qb),
                                MatchedEquipment = engine.Equipments.Find(x => x.Name == "Heat Exchanger")
                            });
                        }
                    }
                }
                catch { }
                // Shortcut columns return here, so they never reach the rigorous-column branch
                // below.
                return entries;
            }

            // --- Rigorous columns: shell + condenser + reboiler ---
            if (objType == ObjectType.DistillationColumn || objType == ObjectType.AbsorptionColumn ||
                objType == ObjectType.ReboiledAbsorber || objType == ObjectType.RefluxedAbsorber)
            {
                try
                {
                    // The cast needs a Column-derived object. Any other object throws, and the
                    // catch then returns an empty list.
                    var col = (WELNOLIO.UnitOperations.UnitOperations.Column)obj;

                    // Shell / internals
                    var vSizer = new VesselSizer();
                    // Geometry is loaded before the weight is estimated, in the same order as in
                    // Analyze.
                    vSizer.CalculateFromVessel(obj);
                    double shellWeight = vSizer.EstimateWeight();
                    entries.Add(new EquipmentCostEntry
                    {
                        Suffix = "Shell",
                        BaseValue = shellWeight,
                        CapacityUnit = "kg",
                        Comments = string.Format("Estimated shell weight = {0:N0} kg", shellWeight),
                        MatchedEquipment = engine.Equipments.Find(x => x.Name == "Separator")
                    });

                    // Condenser
                    double qc = Math.Abs(col.CondenserDuty);
                    // A column without a condenser, or with a zero duty, gets no condenser entry.
                    if (qc > 1e-10)
                    {
                        // For example, 1,200 kW gives 80 m².
                        double area = qc / 15.0; // U*DT = 800-2000 W/m2K, DT = 30 K → ~15 kW/m2
                        entries.Add(new EquipmentCostEntry
                        {
                            Suffix = "Condenser",
                            BaseValue = area,
                            CapacityUnit = "m2",
                            Comments = string.Format("Estimated area = {0:N1} m2 (from duty {1:N1} kW, U·ΔT ≈ 15 kW/m²)", area, qc),
                            MatchedEquipment = engine.Equipments.Find(x => x.Name == "Heat Exchanger")
                        });
                    }

                    // Reboiler
                    double qb = Math.Abs(col.ReboilerDuty);
                    if (qb > 1e-10)
                    {
                        // For example, 400 kW gives 40 m². The reboiler entry is skipped when its
                        // duty is zero.
                        double area = qb / 10.0; // U*DT = 400-1000 W/m2K, DT = 30 K → ~10 kW/m2
                        entries.Add(new EquipmentCostEntry
                        {
                            Suffix = "Reboiler",
                            BaseValue = area,
                            CapacityUnit = "m2",
                            Comments = string.Format("Estimated area = {0:N1} m2 (from duty {1:N1} kW, U·ΔT ≈ 10 kW/m²)", area, qb),
                            MatchedEquipment = engine.Equipments.Find(x => x.Name == "Heat Exchanger")
                        });
                    }
                }
                catch { }
                // Columns return shell, condenser and reboiler, or fewer when a duty is zero or a
                // step throws.
                return entries;
            }

            // --- Air cooler: cooler + fan ---
            if (objType == ObjectType.AirCooler2)
            {
                try
                {
                    // Cooler equipment = air cooler
                    dynamic airCooler = obj;
                    // HeatLoad is read through dynamic binding. A missing member throws before any
                    // entry is added, so the list comes back empty.
                    double duty = Math.Abs((double)airCooler.HeatLoad);
                    if (duty > 1e-10)
                    {
                        entries.Add(new EquipmentCostEntry
                        {
                            Suffix = "Cooler",
                            BaseValue = duty,
                            CapacityUnit = "kW",
                            Comments = string.Format("Heat load = {0:N1} kW", duty),
                            MatchedEquipment = engine.Equipments.Find(x => x.Name == "Air Cooler") ?? engine.Equipments.Find(x => x.Name == "Heat Exchanger")
                        });
                    }
                    // Fan
                    // A missing ElectricalPowerLoad throws into the catch after the cooler entry
                    // is already added, so the list then holds only the cooler.
                    double power = Math.Abs((double)airCooler.ElectricalPowerLoad);
                    if (power > 1e-10)
                    {
                        // The fan is matched to the first engine entry whose name contains
                        // "Compressor". That check is case-sensitive, so the order of the engine's
                        // list decides which entry wins.
                        entries.Add(new EquipmentCostEntry
                        {
                            Suffix = "Fan",
                            BaseValue = power,
                            CapacityUnit = "kW",
                            Comments = string.Format("Fan power = {0:N1} kW", power),
                            MatchedEquipment = engine.Equipments.Find(x => x.Name.Contains("Compressor"))
                        });
                    }
                }
                catch { }
                return entries;
            }

            // Every other object type gets an empty list.
            return entries;
        }

        // ================================================================
        // HELPER: External equipment cost analysis
        // ================================================================

        /// <summary>
        /// Analyzes External unit operations by extracting their capacity
        /// parameter and matching equipment from the cost engine.
        /// </summary>
        private static void AnalyzeExternalCost(IUnitOperation uo, ISimulationObject simObj,
            string tag, EquipmentCostEngine engine, double compositeCorrectionEquipment)
        {
                // A null display name becomes empty, which falls to the default case and returns
                // without writing anything.
                string displayName = simObj.GetDisplayName() ?? "";
                dynamic o = uo;
                double capacityParam = 0;
                string capacityUnit = "";
                string comments = "";

                // Matching is on exact display text, so a renamed or differently worded unit falls
                // to the default case and is not priced.
                switch (displayName)
                {
                    // --- Fired Heater (FHFT) ---
                    case "Fired Heater":
                    {
                        // TotalDutyAbsorbed is treated as watts. For example, 2,500,000 W becomes
                        // 2,500 kW.
                        double duty = Math.Abs((double)o.Results.TotalDutyAbsorbed) / 1000; // W to kW
                        capacityParam = duty;
                        capacityUnit = "kW";
                        comments = $"Duty absorbed = {duty:N1} kW";
                        break;
                    }

                    // --- Advanced Heat Exchanger (AHT) ---
                    case "Advanced Heat Exchanger":
                    {
                        // Members missing on the dynamic object throw out of this method. The
                        // caller swallows that, so the unit is simply left unpriced.
                        double area = Math.Abs((double)o.Area);
                        capacityParam = area;
                        capacityUnit = "m2";
                        comments = $"Heat exchange area = {area:N1} m2";
                        break;
                    }

                    // --- Vapor Compression Chiller ---
                    case "Vapor Compression Chiller":
                    {
                        // The shaft power goes from W to kW, so 75,000 W becomes 75 kW.
                        double shaftPower = Math.Abs((double)o.TotalShaftPower) / 1000; // W to kW
                        capacityParam = shaftPower;
                        capacityUnit = "kW";
                        comments = $"Compressor shaft power = {shaftPower:N1} kW";
                        break;
                    }

                    // --- Zeolite Adsorber (ZAD) ---
                    case "Zeolite Adsorber":
                    {
                        double mass = 0;
                        // When the nested member path is missing, the mass defaults to 100 kg
                        // instead of aborting.
                        try { mass = Math.Abs((double)o.Config.Bed.AdsorbentMass); } catch { mass = 100; }
                        capacityParam = mass;
                        capacityUnit = "kg";
                        comments = $"Adsorbent mass = {mass:N0} kg";
                        break;
                    }

                    // --- Copper Bed Hg Adsorber (CBH) ---
                    case "Copper Bed Hg Adsorber":
                    {
                        double mass = 0;
                        // The same fallback applies here: a missing SorbentMass becomes 100 kg.
                        try { mass = Math.Abs((double)o.Config.Bed.SorbentMass); } catch { mass = 100; }
                        capacityParam = mass;
                        capacityUnit = "kg";
                        comments = $"Sorbent mass = {mass:N0} kg";
                        break;
                    }

                    // --- Restriction Orifice (ROE) ---
                    case "Restriction Orifice":
                    {
                        // No Abs is needed because the diameter is squared, and a zero diameter
                        // gives an area of 0, which the guard below rejects.
                        double d = (double)o.OrificeDiameter;
                        double area = Math.PI / 4 * d * d;
                        capacityParam = area;
                        capacityUnit = "m2";
                        comments = $"Orifice area = {area:N4} m2";
                        break;
                    }

                    // --- Falling Film Evaporator (FEE) ---
                    case "Falling Film Evaporator":
                    {
                        // The inner diameter comes in mm and is divided by 1000. The area is
                        // π·d·L·n, so 25 mm, 6 m and 100 tubes give π × 0.025 × 6 × 100 ≈ 47.1 m².
                        double tubeDi = (double)o.Tube_Di / 1000; // mm to m
                        double tubeLen = (double)o.Tube_Length;
                        int tubes = (int)o.Tube_NumberPerShell;
                        double area = Math.PI * tubeDi * tubeLen * tubes;
                        capacityParam = area;
                        capacityUnit = "m2";
                        comments = $"Tube area = {area:N1} m2";
                        break;
                    }

                    // --- Reverse Osmosis Unit (ROU) ---
                    case "Reverse Osmosis Unit":
                    {
                        double area = 0;
                        // A missing MembraneArea defaults to 10 m².
                        try { area = Math.Abs((double)o.Config.MembraneArea); } catch { area = 10; }
                        capacityParam = area;
                        capacityUnit = "m2";
                        comments = $"Membrane area = {area:N1} m2";
                        break;
                    }

                    // --- Neutralization Reactor (NRE) / Precipitation Reactor (PCP) ---
                    case "Neutralization Reactor":
                    case "Precipitation Reactor":
                    {
                        // These are reactors; use default volume parameter
                        capacityParam = 1; // Default 1 m3 volume
                        capacityUnit = "m3";
                        comments = "Default volume = 1 m3 (adjust correction factor)";
                        break;
                    }

                    // --- Ion Exchange Unit (IEU) ---
                    case "Ion Exchange Unit":
                    {
                        double vol = 0;
                        // A missing BedVolume defaults to 1 m³.
                        try { vol = Math.Abs((double)o.Config.BedVolume); } catch { vol = 1; }
                        capacityParam = vol;
                        capacityUnit = "m3";
                        comments = $"Bed volume = {vol:N2} m3";
                        break;
                    }

                    // --- Shortcut catalytic reactors ---
                    case "Hydrocracker (Shortcut)":
                    case "Alkylation (Shortcut)":
                    case "Hydrodesulfurizer (Shortcut)":
                    case "Catalytic Reformer (Shortcut)":
                    case "Isomerization (Shortcut)":
                    {
                        // The mass flow appears only in the note text; the volume comes from the
                        // volumetric flow.
                        double m = GetFeedMassFlow(simObj);
                        double lhsv = 1.0; // 1/h default, from config
                        try { lhsv = (double)o.Config.LHSV; } catch {}
                        // A zero or negative LHSV is reset to 1 per hour, so the division below
                        // can never be by zero or give a negative volume.
                        if (lhsv <= 0) lhsv = 1.0;
                        double feedVolM3s = 0;
                        try { feedVolM3s = GetFeedVolumeFlow(simObj); } catch {}
                        // The hourly feed volume is divided by the LHSV, with a floor of 1 m³. For
                        // example, 0.01 m³/s × 3600 = 36 m³/h, and an LHSV of 2 gives 18 m³. An
                        // unresolvable feed gives the 1 m³ floor.
                        double volM3 = Math.Max(1, (feedVolM3s * 3600) / lhsv);
                        capacityParam = volM3;
                        capacityUnit = "m3";
                        comments = $"Estimated reactor volume = {volM3:N2} m3 (feed {m:N3} kg/s, LHSV {lhsv:N2} 1/h)";
                        break;
                    }

                    // --- Shortcut: DelayedCoker / FCC ---
                    case "Delayed Coker (Shortcut)":
                    case "Fluid Catalytic Cracker (Shortcut)":
                    {
                        double m = GetFeedMassFlow(simObj);
                        // kg/s × 3600 gives kg/h, with a floor of 100. For example, 5 kg/s becomes
                        // 18,000 kg/h.
                        double thrPerDay = Math.Max(100, m * 3600);
                        capacityParam = thrPerDay;
                        capacityUnit = "kg/h";
                        comments = $"Feed throughput = {thrPerDay:N0} kg/h";
                        break;
                    }

                    // --- Shortcut: AmineTreater ---
                    case "Amine Treater (Shortcut)":
                    {
                        // Estimate column weight from feed volumetric flow (treat like a column)
                        double feedVolM3s = 0;
                        try { feedVolM3s = GetFeedVolumeFlow(simObj); } catch {}
                        // For example, 0.05 m³/s × 120 s gives 6 m³. The floor of 1 m³ applies
                        // when the feed is zero or unresolvable.
                        double volM3 = Math.Max(1, feedVolM3s * 120); // ~2 min residence
                        // Column shell weight estimate: ~157 kg/m3 of vessel (density * wall thickness factor)
                        double shellWeight = Math.Max(500, volM3 * 157);
                        capacityParam = shellWeight;
                        capacityUnit = "kg";
                        comments = $"Estimated column shell weight = {shellWeight:N0} kg";
                        break;
                    }

                    // --- Shortcut: ClausSRU ---
                    case "Claus SRU (Shortcut)":
                    {
                        double sRateKgS = 0;
                        try { sRateKgS = Math.Abs((double)o.Results.SulfurMassFlow); } catch {}
                        // 86.4 converts kg/s to tonnes per day, since 86,400 s / 1,000 kg. For
                        // example, 0.1 kg/s gives 8.64 t/day.
                        double dailyT = sRateKgS * 86.4;
                        // The 0.5 t/day floor keeps a unit with missing or zero sulfur flow priced
                        // instead of being skipped.
                        capacityParam = Math.Max(0.5, dailyT);
                        capacityUnit = "t/day S";
                        comments = $"Sulfur production = {capacityParam:N2} tonne/day";
                        break;
                    }

                    // --- Shortcut: ProductBlender ---
                    case "Product Blender (Shortcut)":
                    {
                        // All attached inlets are summed, because a blender takes several feeds.
                        double totalMass = GetTotalInletMassFlow(simObj);
                        // For example, two feeds of 1 kg/s each give 7,200 kg/h. The floor is 10
                        // kg/h.
                        double thrPerDay = Math.Max(10, totalMass * 3600);
                        capacityParam = thrPerDay;
                        capacityUnit = "kg/h";
                        comments = $"Total blend throughput = {thrPerDay:N0} kg/h";
                        break;
                    }

                    // --- Shortcut: CDU ---
                    case "Shortcut CDU":
                    {
                        double crudeMassFlow = 0;
                        // When the unit's own results lack FeedMassFlow, the mass flow of the
                        // first feed stream is used instead.
                        try { crudeMassFlow = (double)o.Results.FeedMassFlow; } catch { crudeMassFlow = GetFeedMassFlow(simObj); }
                        double crudeKgH = Math.Max(1000, crudeMassFlow * 3600);
                        // Shell weight estimate: roughly 2 kg of steel per kg/h of crude
                        double shellWeight = Math.Max(5000, crudeKgH * 2.0);
                        capacityParam = shellWeight;
                        capacityUnit = "kg";
                        comments = $"Estimated CDU shell weight = {shellWeight:N0} kg (crude {crudeKgH:N0} kg/h)";
                        break;
                    }

                    default:
                        return;
                }

                // Only cases without a floor can reach zero here, such as a zero duty, area or
                // diameter. Those units are left without any TEA properties.
                if (capacityParam <= 0) return;

                Models.Equipment matchedEquipment;
                // The shortcut units pick their cost curve by a name search. All other display
                // names rely on the engine's own lookup below.
                switch (displayName)
                {
                    case "Hydrodesulfurizer (Shortcut)":
                    case "Hydrocracker (Shortcut)":
                    case "Catalytic Reformer (Shortcut)":
                    case "Isomerization (Shortcut)":
                    case "Delayed Coker (Shortcut)":
                    case "Alkylation (Shortcut)":
                    case "Fluid Catalytic Cracker (Shortcut)":
                    case "Claus SRU (Shortcut)":
                        // This takes the first engine entry whose name contains "Reactor",
                        // ignoring case, and falls back to "Separator" when there is none. The
                        // Claus unit is priced on the reactor curve too.
                        matchedEquipment = engine.Equipments.Find(x => x.Name.IndexOf("Reactor", StringComparison.OrdinalIgnoreCase) >= 0)
                            ?? engine.Equipments.Find(x => x.Name == "Separator");
                        break;
                    case "Amine Treater (Shortcut)":
                    case "Shortcut CDU":
                        matchedEquipment = engine.Equipments.Find(x => x.Name == "Separator");
                        break;
                    case "Product Blender (Shortcut)":
                        matchedEquipment = engine.Equipments.Find(x => x.Name.IndexOf("Tank", StringComparison.OrdinalIgnoreCase) >= 0)
                            ?? engine.Equipments.Find(x => x.Name == "Separator");
                        break;
                    default:
                        // A null here sends the lookup to GetEquipment below.
                        matchedEquipment = null;
                        break;
                }

                // The engine's own lookup is also used when a name search above finds nothing.
                if (matchedEquipment == null)
                    matchedEquipment = engine.GetEquipment(simObj);
                double basePrice = engine.GetEquipmentPrice(matchedEquipment, capacityParam);
                // The composite factor is applied the same way as in Analyze.
                double correctedPrice = basePrice * compositeCorrectionEquipment;

                string equipType = matchedEquipment?.Name ?? "Unknown";
                string subType = matchedEquipment?.EquipType ?? "";

                // Set ExtraProperties
                IDictionary<string, object> props = ((BaseClass)uo).ExtraProperties;
                props["TEA_" + tag + "_Price_USD"] = Math.Round(correctedPrice, 2);
                props["TEA_" + tag + "_BasePrice_USD"] = Math.Round(basePrice, 2);
                // The keys and their formatting match Analyze, so readers of ExtraProperties see
                // the same layout for every path.
                props["TEA_" + tag + "_EquipmentType"] = (equipType + " - " + subType).TrimEnd(' ', '-');
                props["TEA_" + tag + "_CapacityParam"] = Math.Round(capacityParam, 4);
                props["TEA_" + tag + "_CapacityUnit"] = capacityUnit;
                props["TEA_" + tag + "_Comments"] = comments;

                // Generate Markdown report
                var report = BuildReport(tag, equipType, subType, capacityParam, capacityUnit,
                    basePrice, correctedPrice, comments);
                // The report for External units is built with the same BuildReport call as in
                // Analyze.
                props["TEA_" + tag + "_MarkdownReport"] = report;
        }

        private static void AnalyzeBioOpCost(IUnitOperation uo, ISimulationObject simObj,
            string tag, string typeName, EquipmentCostEngine engine, double compositeCorrectionEquipment)
        {
            // Each dynamic read below sits in its own try with a default, so one missing member
            // only falls back to that default.
            dynamic o = uo;
            double capacityParam = 0;
            string capacityUnit = "";
            string comments = "";
            // This category selects the name search used after the switch.
            string equipmentTypeName = "Reactor"; // default

            switch (typeName)
            {
                case "Reactor_BioReactor":
                {
                    double vol = 1.0;
                    // The volume has a floor of 0.1 m³ and defaults to 1 m³ when Volume is
                    // missing.
                    try { vol = Math.Max(0.1, (double)o.Volume); } catch { }
                    capacityParam = vol;
                    capacityUnit = "m3";
                    string bioOp = "Continuous";
                    // The enum's ToString value goes into the note only.
                    try { bioOp = ((object)o.OperationMode).ToString(); } catch { }
                    string kinModel = "Monod";
                    try { kinModel = ((object)o.KineticModel).ToString(); } catch { }
                    comments = $"Stirred-tank bioreactor, {bioOp} mode, {kinModel} kinetics, V = {vol:N2} m3";
                    equipmentTypeName = "Reactor";
                    break;
                }
                case "Reactor_AnaerobicDigester":
                {
                    double vol = 10.0;
                    // The digester volume defaults to 10 m³ and has a floor of 1 m³.
                    try { vol = Math.Max(1.0, (double)o.Volume); } catch { }
                    capacityParam = vol;
                    capacityUnit = "m3";
                    string digModel = "BlackBox";
                    // DigesterModelType is tried first, then ModelType, and the default text is
                    // kept when both are missing.
                    try { digModel = ((object)o.DigesterModelType).ToString(); } catch { try { digModel = ((object)o.ModelType).ToString(); } catch { } }
                    double hrtDays = 20.0;
                    // HRT is treated as seconds and shown in days, so 1,728,000 s becomes 20 days.
                    // It appears only in the note.
                    try { hrtDays = (double)o.HRT / 86400.0; } catch { }
                    comments = $"Anaerobic digester, {digModel} model, V = {vol:N1} m3, HRT ≈ {hrtDays:N1} days";
                    equipmentTypeName = "Reactor";
                    break;
                }
                case "Reactor_Pretreatment":
                {
                    double vol = 1.0;
                    // This uses the same floor and default as the bioreactor: at least 0.1 m³, and
                    // 1 m³ when Volume is missing.
                    try { vol = Math.Max(0.1, (double)o.Volume); } catch { }
                    capacityParam = vol;
                    capacityUnit = "m3";
                    string pType = "DiluteAcid";
                    // Technology is tried first, then PretreatmentType.
                    try { pType = ((object)o.Technology).ToString(); } catch { try { pType = ((object)o.PretreatmentType).ToString(); } catch { } }
                    double resTime = 600.0;
                    // ResidenceTime_s is tried first, then ResidenceTime. The value is only shown
                    // in the note.
                    try { resTime = (double)o.ResidenceTime_s; } catch { try { resTime = (double)o.ResidenceTime; } catch { } }
                    comments = $"Pretreatment reactor, {pType}, V = {vol:N2} m3, t_res = {resTime:N0} s";
                    equipmentTypeName = "Reactor";
                    break;
                }
                case "UnitOp_CellLysis":
                {
                    double feedKgS = GetFeedMassFlow(simObj);
                    // Cell lysis is sized on throughput. For example, 0.5 kg/s gives 1,800 kg/h,
                    // with a floor of 1 kg/h.
                    double thrKgH = Math.Max(1, feedKgS * 3600);
                    capacityParam = thrKgH;
                    capacityUnit = "kg/h";
                    string lysisTech = "HighPressureHomogenizer";
                    try { lysisTech = ((object)o.Technology).ToString(); } catch { try { lysisTech = ((object)o.LysisTech).ToString(); } catch { } }
                    comments = $"Cell lysis, {lysisTech}, feed = {thrKgH:N0} kg/h";
                    // The technology text decides the cost curve: the two mechanical methods use
                    // the compressor search, and every other value uses the tank search.
                    if (lysisTech == "HighPressureHomogenizer" || lysisTech == "BeadMill")
                        equipmentTypeName = "Compressor";
                    else
                        equipmentTypeName = "Tank";
                    break;
                }
                case "UnitOp_BiogasUpgrader":
                {
                    double feedKgS = GetFeedMassFlow(simObj);
                    // The upgrader uses the same throughput sizing as cell lysis and is matched as
                    // a "Separator".
                    double thrKgH = Math.Max(1, feedKgS * 3600);
                    capacityParam = thrKgH;
                    capacityUnit = "kg/h";
                    string techName = "Amine";
                    try { techName = ((object)o.Technology).ToString(); } catch { }
                    comments = $"Biogas upgrader, {techName}, feed = {thrKgH:N0} kg/h";
                    equipmentTypeName = "Separator";
                    break;
                }
                case "Reactor_CFBFastPyrolysis":
                {
                    double riserH = 8.0, riserD = 0.5;
                    try { riserH = (double)o.RiserHeight_m; } catch {}
                    try { riserD = (double)o.RiserDiameter_m; } catch {}
                    // The riser is a cylinder of volume π(D/2)²H, so the defaults of D = 0.5 m and
                    // H = 8 m give about 1.571 m³.
                    double riserVol = Math.PI * (riserD / 2) * (riserD / 2) * riserH;
                    string sandMode = "External";
                    try { sandMode = ((object)o.SandMode).ToString(); } catch {}
                    // Internal dry char combustor adds cost: multiply riser volume by ~1.3
                    double volMult = sandMode == "InternalCharCombustor" ? 1.3 : 1.0;
                    // With the combustor, 1.571 × 1.3 ≈ 2.042 m³. The floor of 0.5 m³ covers very
                    // small risers.
                    capacityParam = Math.Max(0.5, riserVol * volMult);
                    capacityUnit = "m3";
                    comments = $"CFB fast pyrolysis riser (D={riserD:N2} m, H={riserH:N1} m, V={riserVol:N2} m3); sand mode = {sandMode}" + (volMult > 1.0 ? " (includes char combustor allowance)" : "");
                    equipmentTypeName = "Reactor";
                    break;
                }
                default:
                    break;
            }

            // A non-positive capacity means no TEA properties are written for the unit.
            if (capacityParam <= 0) return;

            // Find matching equipment from the engine
            Models.Equipment matchedEquipment = null;
            // Every category except "Separator" falls back to a fixed-name entry when its name
            // search fails. The "Compressor" category falls back to "Pump".
            switch (equipmentTypeName)
            {
                case "Reactor":
                    matchedEquipment = engine.Equipments.Find(x => x.Name.IndexOf("Reactor", StringComparison.OrdinalIgnoreCase) >= 0)
                        ?? engine.Equipments.Find(x => x.Name == "Separator");
                    break;
                case "Separator":
                    matchedEquipment = engine.Equipments.Find(x => x.Name == "Separator");
                    break;
                case "Tank":
                    matchedEquipment = engine.Equipments.Find(x => x.Name.IndexOf("Tank", StringComparison.OrdinalIgnoreCase) >= 0)
                        ?? engine.Equipments.Find(x => x.Name == "Separator");
                    break;
                case "Compressor":
                    matchedEquipment = engine.Equipments.Find(x => x.Name.IndexOf("Compressor", StringComparison.OrdinalIgnoreCase) >= 0)
                        ?? engine.Equipments.Find(x => x.Name == "Pump");
                    break;
            }

            // This final fallback uses the engine's own lookup for the simulation object.
            if (matchedEquipment == null)
                matchedEquipment = engine.GetEquipment(simObj);
            double basePrice = engine.GetEquipmentPrice(matchedEquipment, capacityParam);
            double correctedPrice = basePrice * compositeCorrectionEquipment;

            string equipType = matchedEquipment?.Name ?? "Unknown";
            string subType = matchedEquipment?.EquipType ?? "";

            // The key layout matches the other two pricing paths.
            IDictionary<string, object> extraProps = ((BaseClass)uo).ExtraProperties;
            extraProps["TEA_" + tag + "_Price_USD"] = Math.Round(correctedPrice, 2);
            extraProps["TEA_" + tag + "_BasePrice_USD"] = Math.Round(basePrice, 2);
            extraProps["TEA_" + tag + "_EquipmentType"] = (equipType + " - " + subType).TrimEnd(' ', '-');
            extraProps["TEA_" + tag + "_CapacityParam"] = Math.Round(capacityParam, 4);
            extraProps["TEA_" + tag + "_CapacityUnit"] = capacityUnit;
            extraProps["TEA_" + tag + "_Comments"] = comments;

            var report = BuildReport(tag, equipType, subType, capacityParam, capacityUnit,
                basePrice, correctedPrice, comments);
            extraProps["TEA_" + tag + "_MarkdownReport"] = report;
        }

        // ================================================================
        // HELPER: Build Markdown Report
        // ================================================================

        private static string BuildReport(string tag, string equipType, string subType,
            double capacity, string unit, double basePrice, double correctedPrice, string comments)
        {
            // The report is a two-column Markdown table whose Sub-Type row is left out when the
            // sub-type is empty.
            var sb = new StringBuilder();
            sb.AppendLine($"# TEA — Equipment Cost: {tag}");
            sb.AppendLine();
            sb.AppendLine($"| Parameter | Value |");
            sb.AppendLine($"|---|---|");
            sb.AppendLine($"| Equipment Type | {equipType} |");
            if (!string.IsNullOrEmpty(subType))
                sb.AppendLine($"| Sub-Type | {subType} |");
            // The N4 and N0 formats follow the current culture, so separators in the report vary
            // by locale.
            sb.AppendLine($"| Capacity Parameter | {capacity:N4} {unit} |");
            sb.AppendLine($"| Base Price (2010 USD) | ${basePrice:N0} |");
            sb.AppendLine($"| Corrected Price | **${correctedPrice:N0}** |");
            sb.AppendLine($"| Notes | {comments} |");
            sb.AppendLine();
            sb.AppendLine("*Generated by WELNOLIO Techno-Economic Analysis Extension*");
            return sb.ToString();
        }

        // ============== SIMULATION-DATA HELPERS ==============

        private static double GetFeedMassFlow(ISimulationObject simObj)
        {
            // The feed mass flow is the absolute first-phase mass flow of the stream on the first
            // inlet. An unattached inlet or any exception gives 0, which callers then floor.
            try
            {
                var fs = simObj.GetFlowsheet();
                var inp = simObj.GraphicObject.InputConnectors[0];
                if (!inp.IsAttached) return 0;
                // Callers multiply this value by 3600 to get kg/h, so they treat it as kg/s.
                return Math.Abs(((IMaterialStream)fs.SimulationObjects[inp.AttachedConnector.AttachedFrom.Name]).Phases[0].Properties.massflow.GetValueOrDefault());
            } catch { return 0; }
        }

        private static double GetFeedVolumeFlow(ISimulationObject simObj)
        {
            // This returns the first inlet's volumetric flow, with the same 0-on-failure rule as
            // GetFeedMassFlow.
            try
            {
                var fs = simObj.GetFlowsheet();
                var inp = simObj.GraphicObject.InputConnectors[0];
                if (!inp.IsAttached) return 0;
                return Math.Abs(((IMaterialStream)fs.SimulationObjects[inp.AttachedConnector.AttachedFrom.Name]).Phases[0].Properties.volumetric_flow.GetValueOrDefault());
            } catch { return 0; }
        }

        private static double GetTotalInletMassFlow(ISimulationObject simObj)
        {
            // The total starts at 0 and grows only from inlets whose material stream resolves.
            double total = 0;
            try
            {
                var fs = simObj.GetFlowsheet();
                foreach (var inp in simObj.GraphicObject.InputConnectors)
                {
                    if (!inp.IsAttached) continue;
                    // The per-inlet try lets one unresolvable inlet be skipped without losing the
                    // flows already summed.
                    try { var ms = (IMaterialStream)fs.SimulationObjects[inp.AttachedConnector.AttachedFrom.Name]; total += Math.Abs(ms.Phases[0].Properties.massflow.GetValueOrDefault()); } catch {}
                }
            } catch {}
            // This returns 0 when no inlet is attached or readable.
            return total;
        }
    }
}
