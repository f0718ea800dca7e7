/*
 * Turns a solved flowsheet into a list of life-cycle inventory items: material inputs, products,
 * utility demands (electricity, heating, cooling) and direct emissions. Each item carries a rate
 * and an annual amount scaled by the operating hours. Build is the entry point. It walks every
 * simulation object once, sending feed streams to AddCompoundItems, every non-stream object to
 * AnalyzeBioOpEnergy, external unit operations to AnalyzeExternalEnergy and the other built-in
 * operations to GetDuty. A second pass in AddReactorEmissions then adds gases from reactor outlets
 * and fired heater results. Most values are read through dynamic member access inside empty catch
 * blocks, so a missing property yields no item rather than an error, and the settings filter whole
 * flow types only after everything is collected.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;

namespace WELNOLIO.Extensions.LifeCycleAssessment.Inventory
{
    /// <summary>
    /// Holds only the two lookup dependencies in readonly fields, and each Build call starts from a
    /// fresh list, so no inventory state is carried between calls.
    /// </summary>
    public class InventoryBuilder
    {
        /// <summary>
        /// Queried by CAS number and compound name for feed compounds and for chemicals estimated
        /// from unit operations (hydrogen, sulfuric acid, sodium hydroxide, ethanol); product and
        /// direct emission items get no factor from it.
        /// </summary>
        private readonly EmissionFactorDatabase _efDb;
        /// <summary>
        /// Used only at the start of Build, which asks it for the electricity and cooling factors
        /// of the grid region; the heating factor comes from a static method that takes no region.
        /// </summary>
        private readonly UtilityEmissions _utilEmissions;

        /// <summary>
        /// Neither dependency is checked for null here. _utilEmissions gives Build its utility
        /// factors.
        /// </summary>
        public InventoryBuilder(EmissionFactorDatabase efDb, UtilityEmissions utilEmissions)
        {
            _efDb = efDb;
            _utilEmissions = utilEmissions;
        }

        /// <summary>
        /// Builds the plant inventory: feed streams as raw materials, product streams as one
        /// Product item per stream (named by its tag), utilities of the unit operations and the
        /// direct emissions. The include flags and the boundary drop whole flow types at the end;
        /// Gate-to-Gate leaves out the upstream (raw material) items.
        /// </summary>
        public List<InventoryItem> Build(IFlowsheet flowsheet, LCASettings settings)
        {
            // Items are appended in object order, so the first pass keeps each object's items
            // together, and the reactor gas emissions are appended after them.
            var inventory = new List<InventoryItem>();
            // Every annual amount below is a rate times these hours; per-second mass rates are
            // first multiplied by 3600, while power and duty rates are multiplied by the hours
            // directly.
            double hours = settings.OperatingHoursPerYear;
            // The three utility factors are fetched once per Build and shared by every utility
            // item, so all units in one inventory use the same region's factors.
            var elecFactor = _utilEmissions.GetElectricityFactor(settings.GridMixRegion);
            var heatFactor = UtilityEmissions.GetHeatingFactor();
            var coolFactor = _utilEmissions.GetCoolingFactor(settings.GridMixRegion);

            // Iteration follows the order of the SimulationObjects dictionary values; only the
            // order of items in the result depends on it.
            foreach (var obj in flowsheet.SimulationObjects.Values)
            {
                var type = obj.GraphicObject.ObjectType;
                string tag = obj.GraphicObject.Tag;
                // This branch ends with continue in every case, so streams never reach the unit
                // operation code below.
                if (type == ObjectType.MaterialStream)
                {
                    // Feed: no inlet, connected outlet. Product: connected inlet, no outlet.
                    bool hasIn = obj.GraphicObject.InputConnectors[0].IsAttached;
                    // Both reads assume the stream has at least one inlet and one outlet
                    // connector. A stream attached on both sides, or on neither, falls through
                    // both branches and adds nothing.
                    bool hasOut = obj.GraphicObject.OutputConnectors[0].IsAttached;
                    var ms = (IMaterialStream)obj;
                    if (!hasIn && hasOut)
                        AddCompoundItems(inventory, ms, tag, InventoryFlowType.RawMaterial, hours);
                    else if (hasIn && !hasOut)
                    {
                        // Only phase index 0 is read for the mass flow; a null value becomes zero
                        // and is then dropped by the threshold below.
                        double flow = ms.Phases[0].Properties.massflow.GetValueOrDefault();
                        // A product item gets no MatchedFactor, and its annual amount uses the
                        // same per-second conversion as raw materials, e.g. 0.5 × 3600 × 8000 h =
                        // 14,400,000.
                        if (flow >= 1e-12)
                            inventory.Add(new InventoryItem
                            {
                                Name = tag,
                                FlowType = InventoryFlowType.Product,
                                FlowRate = flow,
                                AnnualAmount = flow * 3600.0 * hours,
                                SourceUnitOp = tag
                            });
                    }
                    continue;
                }
                // Energy streams add no item and are not passed to the bio or external analysis.
                if (type == ObjectType.EnergyStream) continue;

                // Runs for every non-stream object, including external ones. Its branches match on
                // the CLR class name, so objects of other classes pass through without adding
                // items. It has no try here; its dynamic reads catch their own exceptions.
                AnalyzeBioOpEnergy(obj, tag, obj.GetType().Name, inventory, hours, elecFactor, heatFactor, coolFactor);
                if (type == ObjectType.External)
                {
                    // Any exception from the display-name analysis is swallowed. Items added
                    // before the failing read stay in the list, and the object then skips the
                    // built-in duty code through continue.
                    try { AnalyzeExternalEnergy(obj, tag, inventory, hours, elecFactor, heatFactor, coolFactor); } catch { }
                    continue;
                }

                // Built-in unit operations: shaft work is electricity, heater/cooler duties are
                // heating or cooling by their sign (kW, so kWh per operating hour).
                double duty;
                // A failed cast to the unit operation class skips the object. GetDuty returns 0
                // for types it does not list, and the next check skips those too.
                try { duty = GetDuty((IUnitOperation)obj, type); } catch { continue; }
                // Duties at or below 1e-10 in magnitude produce no utility item.
                if (Math.Abs(duty) <= 1e-10) continue;
                InventoryFlowType flowType;
                EmissionFactor factor;
                // Only compressors, pumps, heaters and coolers yield items here; heat exchanger,
                // expander and pipe duties returned by GetDuty reach the final else and add
                // nothing.
                if (type == ObjectType.Compressor || type == ObjectType.Pump)
                { flowType = InventoryFlowType.Electricity; factor = elecFactor; }
                else if (type == ObjectType.Heater || type == ObjectType.Cooler)
                {
                    // The meaning of the sign flips between the two types. Heater +50 gives true
                    // == true, so Heating; Heater −50 gives Cooling; Cooler +30 gives false ==
                    // true, which is false, so Cooling; Cooler −30 gives false == false, so
                    // Heating.
                    bool heating = (type == ObjectType.Heater) == (duty > 0);
                    flowType = heating ? InventoryFlowType.Heating : InventoryFlowType.Cooling;
                    factor = heating ? heatFactor : coolFactor;
                }
                else continue;
                // The item stores only the magnitude, so the flow type alone carries the
                // direction, e.g. a duty of −120 over 8000 h gives 120 and 960,000.
                double q = Math.Abs(duty);
                inventory.Add(new InventoryItem
                {
                    Name = $"{tag} - {flowType}",
                    FlowType = flowType,
                    FlowRate = q,
                    AnnualAmount = q * hours,
                    SourceUnitOp = tag,
                    MatchedFactor = factor
                });
            }

            // Runs after the first pass, so its direct emissions go through the same filter below.
            // It walks the objects again and shares no state with the loop above.
            AddReactorEmissions(inventory, flowsheet, hours);

            // Raw materials survive only when upstream impacts are enabled and the boundary is
            // Cradle-to-Gate. This also removes raw materials estimated from unit operations, such
            // as consumed hydrogen or pretreatment chemicals.
            bool upstream = settings.IncludeUpstreamImpacts && settings.Boundary == SystemBoundary.CradleToGate;
            // Product items match none of the conditions and are never removed. Filtering happens
            // after collection, so every utility and emission read still runs even when its flow
            // type is excluded.
            inventory.RemoveAll(i =>
                (i.FlowType == InventoryFlowType.RawMaterial && !upstream) ||
                (i.FlowType == InventoryFlowType.DirectEmission && !settings.IncludeDirectEmissions) ||
                ((i.FlowType == InventoryFlowType.Electricity || i.FlowType == InventoryFlowType.Heating ||
                  i.FlowType == InventoryFlowType.Cooling) && !settings.IncludeUtilityEmissions));
            return inventory;
        }

        /// <summary>
        /// Add a compound-level inventory item for a material stream.
        /// </summary>
        private void AddCompoundItems(List<InventoryItem> inventory, IMaterialStream ms, string streamTag, InventoryFlowType flowType, double hoursPerYear)
        {
            // Only phase 0 compounds are listed. Each compound with a mass flow of at least 1e-12
            // becomes its own item, so a feed with three present compounds yields three items.
            foreach (var compound in ms.Phases[0].Compounds.Values)
            {
                var flow = compound.MassFlow.GetValueOrDefault();
                if (flow < 1e-12) continue;

                string cas = "";
                // A failing CAS read leaves an empty string, which is passed to the lookup as is,
                // together with the compound name.
                try { cas = compound.ConstantProperties.CAS_Number; } catch { }

                // The lookup runs per compound and per stream, so the same compound fed in two
                // streams is looked up twice and appears as two items named by their stream tags.
                var ef = _efDb.Find(cas, compound.Name);
                inventory.Add(new InventoryItem
                {
                    Name = $"{streamTag} - {compound.Name}",
                    CAS = cas,
                    FlowType = flowType,
                    FlowRate = flow,
                    AnnualAmount = flow * 3600.0 * hoursPerYear,
                    SourceUnitOp = streamTag,
                    MatchedFactor = ef
                });
            }
        }

        /// <summary>
        /// Scan reactor objects and add direct emission entries for combustion gases in their product streams.
        /// </summary>
        private void AddReactorEmissions(List<InventoryItem> inventory, IFlowsheet flowsheet, double hoursPerYear)
        {
            // Combustion gases
            var combustionCAS = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
            {
                "124-38-9",   // CO2
                "630-08-0",   // CO
                "11104-93-1", // NOx
                "7446-09-5",  // SO2
                "74-82-8",    // CH4
                "10024-97-2"  // N2O
            };

            // Second pass over all objects. Streams are not filtered out first, but they match no
            // branch below, keep isReactor false and are skipped.
            foreach (var obj in flowsheet.SimulationObjects.Values)
            {
                var type = obj.GraphicObject.ObjectType;
                // The class name is checked before the ObjectType, so the four bio reactors skip
                // the outlet scan whatever their ObjectType is.
                string objType = obj.GetType().Name;

                bool isReactor = false;

                // Check if this is a bioreactor, anaerobic digester, pretreatment reactor, or CFB fast pyrolysis reactor
                if (objType == "Reactor_BioReactor" ||
                    objType == "Reactor_AnaerobicDigester" ||
                    objType == "Reactor_Pretreatment" ||
                    objType == "Reactor_CFBFastPyrolysis")
                {
                    // Handled by AnalyzeBioOpEnergy — skip combustion gas scan
                    continue;
                }
                else if (type == ObjectType.RCT_Conversion ||
                         type == ObjectType.RCT_Equilibrium ||
                         type == ObjectType.RCT_Gibbs ||
                         type == ObjectType.RCT_GibbsReaktoro ||
                         type == ObjectType.RCT_CSTR ||
                         type == ObjectType.RCT_PFR)
                {
                    isReactor = true;
                }
                else if (type == ObjectType.External)
                {
                    // External unit operations: check DisplayName for reactor templates
                    string displayName = obj.GetDisplayName() ?? "";
                    // Display names must match exactly, including case. The outlet streams of
                    // these two external templates are scanned like those of built-in reactors.
                    if (displayName == "Neutralization Reactor" ||
                        displayName == "Precipitation Reactor")
                    {
                        isReactor = true;
                    }
                    // Fired Heater — read combustion gas results
                    else if (displayName == "Fired Heater")
                    {
                        // Fired heaters report emissions from their own results, not by scanning
                        // outlets. A failure there is swallowed, and the object then skips the
                        // scan because isReactor stays false.
                        try { AddFiredHeaterEmissions(inventory, obj, hoursPerYear); } catch { }
                    }
                }

                if (!isReactor) continue;

                // Scan the attached product streams
                string reactorTag = obj.GraphicObject.Tag;
                // One try covers all outlets of this reactor. An exception on one outlet, such as
                // a connected name missing from the dictionary, stops the scan of the rest while
                // keeping items already added.
                try
                {
                    foreach (var oc in obj.GraphicObject.OutputConnectors)
                    {
                        if (!oc.IsAttached) continue;
                        // The connector chain is followed to the attached object's name, which is
                        // the key into SimulationObjects.
                        var outObj = flowsheet.SimulationObjects[oc.AttachedConnector.AttachedTo.Name];
                        if (outObj.GraphicObject.ObjectType != ObjectType.MaterialStream) continue;

                        var outStream = (IMaterialStream)outObj;
                        foreach (var compound in outStream.Phases[0].Compounds.Values)
                        {
                            string cas = "";
                            try { cas = compound.ConstantProperties.CAS_Number; } catch { }

                            // The set compares case-insensitively. A compound whose CAS could not
                            // be read carries an empty string, which is not in the set, so it is
                            // skipped.
                            if (!combustionCAS.Contains(cas)) continue;

                            // Every matching gas in an outlet counts in full as a direct emission,
                            // e.g. 0.2 kg/s over 8000 h gives 0.2 × 3600 × 8000 = 5,760,000. These
                            // items carry no MatchedFactor, and a gas present in several outlets
                            // gives one item per outlet.
                            double flow = compound.MassFlow.GetValueOrDefault();
                            if (flow < 1e-12) continue;

                            inventory.Add(new InventoryItem
                            {
                                Name = $"{reactorTag} - {compound.Name} (direct emission)",
                                CAS = cas,
                                FlowType = InventoryFlowType.DirectEmission,
                                FlowRate = flow,
                                AnnualAmount = flow * 3600.0 * hoursPerYear,
                                SourceUnitOp = reactorTag
                            });
                        }
                    }
                }
                catch { }
            }
        }

        /// <summary>
        /// Returns the duty of a built-in unit operation, selected by its object type.
        /// </summary>
        private static double GetDuty(IUnitOperation uo, ObjectType objType)
        {
            // Each cast follows the object type. An object whose ObjectType and class disagree
            // throws InvalidCastException, which Build catches to skip the object. Null duties on
            // the nullable properties become 0.
            switch (objType)
            {
                case ObjectType.Heater: return ((UnitOperations.UnitOperations.Heater)uo).DeltaQ.GetValueOrDefault();
                case ObjectType.Cooler: return ((UnitOperations.UnitOperations.Cooler)uo).DeltaQ.GetValueOrDefault();
                case ObjectType.HeatExchanger: return ((UnitOperations.UnitOperations.HeatExchanger)uo).Q.GetValueOrDefault();
                // Compressor and expander duties are returned as read, with no null default.
                case ObjectType.Compressor: return ((UnitOperations.UnitOperations.Compressor)uo).DeltaQ;
                case ObjectType.Expander: return ((UnitOperations.UnitOperations.Expander)uo).DeltaQ;
                case ObjectType.Pump: return ((UnitOperations.UnitOperations.Pump)uo).DeltaQ.GetValueOrDefault();
                case ObjectType.Pipe: return ((UnitOperations.UnitOperations.Pipe)uo).DeltaQ.GetValueOrDefault();
                // Types not listed return 0, which Build's near-zero check discards.
                default: return 0;
            }
        }

        /// <summary>
        /// Generate utility and emission inventory items for external unit operations, selected by display name.
        /// </summary>
        private void AnalyzeExternalEnergy(ISimulationObject obj, string tag,
            List<InventoryItem> inventory, double hoursPerYear,
            EmissionFactor elecFactor, EmissionFactor heatFactor, EmissionFactor coolFactor)
        {
            // Dispatch is on the exact display name, so any other name falls through the switch
            // and adds nothing. Null is mapped to an empty string, which matches no case.
            string typeName = obj.GetDisplayName() ?? "";
            // Members are read late-bound through dynamic. A missing member or failed cast throws
            // at run time and is caught either locally or by Build's catch.
            dynamic d = obj;

            switch (typeName)
            {
                case "Fired Heater":
                {
                    // This read has no local try, so a failure ends the method before any item is
                    // added. The magnitude is divided by 1000, e.g. 2,500,000 gives a rate of
                    // 2500.
                    double q = Math.Abs((double)d.Results.TotalDutyAbsorbed) / 1000.0;
                    if (q > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Heating",
                            FlowType = InventoryFlowType.Heating,
                            FlowRate = q,
                            AnnualAmount = q * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = heatFactor
                        });
                    }
                    break;
                }

                case "Advanced Heat Exchanger":
                {
                    // Unlike the fired heater, the sign is kept: a positive Q is recorded as
                    // heating and a negative one as cooling with its magnitude, e.g. Q = −400,000
                    // gives a cooling rate of 400.
                    double qKw = (double)d.Q / 1000.0;
                    if (Math.Abs(qKw) > 1e-10)
                    {
                        if (qKw > 0)
                        {
                            inventory.Add(new InventoryItem
                            {
                                Name = $"{tag} - Heating",
                                FlowType = InventoryFlowType.Heating,
                                FlowRate = qKw,
                                AnnualAmount = qKw * hoursPerYear,
                                SourceUnitOp = tag,
                                MatchedFactor = heatFactor
                            });
                        }
                        else
                        {
                            inventory.Add(new InventoryItem
                            {
                                Name = $"{tag} - Cooling",
                                FlowType = InventoryFlowType.Cooling,
                                FlowRate = Math.Abs(qKw),
                                AnnualAmount = Math.Abs(qKw) * hoursPerYear,
                                SourceUnitOp = tag,
                                MatchedFactor = coolFactor
                            });
                        }
                    }
                    break;
                }

                case "Vapor Compression Chiller":
                {
                    // The magnitude of the shaft power, divided by 1000, becomes the single
                    // electricity item for the chiller.
                    double power = Math.Abs((double)d.TotalShaftPower) / 1000.0;
                    if (power > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Compressor Electricity",
                            FlowType = InventoryFlowType.Electricity,
                            FlowRate = power,
                            AnnualAmount = power * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = elecFactor
                        });
                    }
                    break;
                }

                case "Zeolite Adsorber":
                {
                    // PSA feed compression
                    double compressionKw = 0;
                    // From this case on, each read sits in its own try with a zero default, so a
                    // missing result yields no item instead of ending the method.
                    try { compressionKw = Math.Abs((double)d.Results.CompressionPower) / 1000.0; } catch { }
                    if (compressionKw > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - PSA Compression Electricity",
                            FlowType = InventoryFlowType.Electricity,
                            FlowRate = compressionKw,
                            AnnualAmount = compressionKw * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = elecFactor
                        });
                    }
                    break;
                }

                case "Falling Film Evaporator":
                {
                    double heatFF = 0;
                    // HeatLoad is used as read, without the division by 1000 applied to most other
                    // duties in this method.
                    try { heatFF = Math.Abs((double)d.HeatLoad); } catch { }
                    if (heatFF > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Heating",
                            FlowType = InventoryFlowType.Heating,
                            FlowRate = heatFF,
                            AnnualAmount = heatFF * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = heatFactor
                        });
                    }
                    break;
                }

                case "Reverse Osmosis Unit":
                {
                    double pumpKw = 0;
                    // EnergyConsumption is divided by 1000 like the other power reads and gives
                    // one electricity item.
                    try { pumpKw = Math.Abs((double)d.Results.EnergyConsumption) / 1000.0; } catch { }
                    if (pumpKw > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Pump Electricity",
                            FlowType = InventoryFlowType.Electricity,
                            FlowRate = pumpKw,
                            AnnualAmount = pumpKw * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = elecFactor
                        });
                    }
                    break;
                }

                case "Neutralization Reactor":
                {
                    double duty = 0;
                    // The signed duty chooses the direction as for the heat exchanger: positive is
                    // heating, negative is cooling. A missing duty stays 0 and adds nothing.
                    try { duty = (double)d.Results.HeatDuty; } catch { }
                    double dKw = duty / 1000.0;
                    if (Math.Abs(dKw) > 1e-10)
                    {
                        if (dKw > 0)
                        {
                            inventory.Add(new InventoryItem
                            {
                                Name = $"{tag} - Heating",
                                FlowType = InventoryFlowType.Heating,
                                FlowRate = dKw,
                                AnnualAmount = dKw * hoursPerYear,
                                SourceUnitOp = tag,
                                MatchedFactor = heatFactor
                            });
                        }
                        else
                        {
                            inventory.Add(new InventoryItem
                            {
                                Name = $"{tag} - Cooling",
                                FlowType = InventoryFlowType.Cooling,
                                FlowRate = Math.Abs(dKw),
                                AnnualAmount = Math.Abs(dKw) * hoursPerYear,
                                SourceUnitOp = tag,
                                MatchedFactor = coolFactor
                            });
                        }
                    }
                    break;
                }

                case "Hydrodesulfurizer (Shortcut)":
                {
                    double h2 = 0;
                    // Hydrogen use is a per-second mass rate, so its annual amount gets the extra
                    // 3600 factor, e.g. 0.01 × 3600 × 8000 = 288,000. As a RawMaterial it is later
                    // removed unless upstream impacts are included at Cradle-to-Gate.
                    try { h2 = Math.Abs((double)d.Results.H2ConsumptionKgPerS); } catch { }
                    if (h2 > 1e-12)
                    {
                        // The factor is looked up by a fixed CAS and name, and the hydrocracker
                        // case uses the same pair.
                        var h2ef = _efDb.Find("1333-74-0", "Hydrogen");
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Hydrogen (consumed)",
                            CAS = "1333-74-0",
                            FlowType = InventoryFlowType.RawMaterial,
                            FlowRate = h2,
                            AnnualAmount = h2 * 3600.0 * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = h2ef
                        });
                    }
                    break;
                }

                case "Hydrocracker (Shortcut)":
                {
                    double h2 = 0;
                    try { h2 = Math.Abs((double)d.Results.H2ConsumptionKgPerS); } catch { }
                    if (h2 > 1e-12)
                    {
                        var h2ef = _efDb.Find("1333-74-0", "Hydrogen");
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Hydrogen (consumed)",
                            CAS = "1333-74-0",
                            FlowType = InventoryFlowType.RawMaterial,
                            FlowRate = h2,
                            AnnualAmount = h2 * 3600.0 * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = h2ef
                        });
                    }

                    // Also report reactor heat absorbed (cooling)
                    double duty = 0;
                    // The magnitude of the reactor duty is recorded as cooling whatever its sign.
                    try { duty = (double)d.Results.ReactorDuty; } catch { }
                    double dKw = Math.Abs(duty) / 1000.0;
                    if (dKw > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Reactor Cooling (exothermic)",
                            FlowType = InventoryFlowType.Cooling,
                            FlowRate = dKw,
                            AnnualAmount = dKw * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = coolFactor
                        });
                    }
                    break;
                }

                case "Catalytic Reformer (Shortcut)":
                case "Isomerization (Shortcut)":
                case "Delayed Coker (Shortcut)":
                {
                    double duty = 0;
                    // These three templates share one result member, and its magnitude is recorded
                    // as heating whatever its sign.
                    try { duty = (double)d.Results.HeaterDuty; } catch { }
                    double dKw = Math.Abs(duty) / 1000.0;
                    if (dKw > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Fired Heater",
                            FlowType = InventoryFlowType.Heating,
                            FlowRate = dKw,
                            AnnualAmount = dKw * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = heatFactor
                        });
                    }
                    break;
                }

                case "Fluid Catalytic Cracker (Shortcut)":
                {
                    // Report CO2 and SO2 from coke combustion in the regenerator
                    double coke = 0;
                    // The coke flow gates both emissions; if it cannot be read it stays 0 and
                    // neither item is added. Trace: 0.2 kg/s of coke gives 0.2 × 0.85 × 44/12 ≈
                    // 0.623 kg/s of CO2.
                    try { coke = Math.Abs((double)d.Results.CokeMassFlow); } catch { }
                    if (coke > 1e-12)
                    {
                        double regenCO2 = coke * 0.85 * (44.0 / 12.0); // assume 85% converted in regenerator
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - CO2 (regenerator coke combustion)",
                            CAS = "124-38-9",
                            FlowType = InventoryFlowType.DirectEmission,
                            FlowRate = regenCO2,
                            AnnualAmount = regenCO2 * 3600.0 * hoursPerYear,
                            SourceUnitOp = tag
                        });
                    }
                    double so2 = 0;
                    // The percentage becomes a fraction, and values at or below 1e-6 add no item.
                    // Trace: 0.2 kg/s of coke at 1.5 wt% gives 0.015, then 0.2 × 0.015 × 2 = 0.006
                    // kg/s of SO2.
                    try { so2 = (double)d.Results.CokeSulfurWtPct / 100.0; } catch { }
                    if (coke > 1e-12 && so2 > 0.000001)
                    {
                        double regenSO2 = coke * so2 * 2.0;
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - SO2 (regenerator)",
                            CAS = "7446-09-5",
                            FlowType = InventoryFlowType.DirectEmission,
                            FlowRate = regenSO2,
                            AnnualAmount = regenSO2 * 3600.0 * hoursPerYear,
                            SourceUnitOp = tag
                        });
                    }
                    break;
                }

                case "Alkylation (Shortcut)":
                {
                    double cooling = 0;
                    // Only the cooler duty is read, and its magnitude divided by 1000 becomes one
                    // cooling item.
                    try { cooling = (double)d.Results.CoolerDuty; } catch { }
                    double cKw = Math.Abs(cooling) / 1000.0;
                    if (cKw > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Reactor Cooling",
                            FlowType = InventoryFlowType.Cooling,
                            FlowRate = cKw,
                            AnnualAmount = cKw * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = coolFactor
                        });
                    }
                    break;
                }

                case "Claus SRU (Shortcut)":
                {
                    // Tail gas SO2 leakage
                    double recovery = 1.0;
                    // The default recovery of 1.0 means that a missing result gives zero leakage
                    // and no item.
                    try { recovery = (double)d.Results.RecoveryFraction; } catch { }

                    double h2sFed = 0;
                    // If the feed rate cannot be read it stays 0, which also yields no item.
                    try { h2sFed = Math.Abs((double)d.Results.H2SFedMolPerS) * 0.034; } catch { }

                    // A recovery above 1 is clamped to zero leakage. Trace: 10 mol/s gives 10 ×
                    // 0.034 = 0.34, then × 32/34 = 0.32; a recovery of 0.97 leaves 0.03, giving
                    // 0.0096, and the factor of 2 below gives 0.0192 kg/s.
                    double so2AtTail = h2sFed * (32.0 / 34.0) * Math.Max(0, 1.0 - recovery);
                    if (so2AtTail > 1e-12)
                    {
                        double so2Kgs = so2AtTail * 2.0;
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - SO2 (tail gas)",
                            CAS = "7446-09-5",
                            FlowType = InventoryFlowType.DirectEmission,
                            FlowRate = so2Kgs,
                            AnnualAmount = so2Kgs * 3600.0 * hoursPerYear,
                            SourceUnitOp = tag
                        });
                    }
                    break;
                }

                case "Amine Treater (Shortcut)":
                {
                    // Pump power for amine circulation
                    double pumpKw = 0;
                    try
                    {
                        // pumpKw holds the circulation rate as read; the power comes from the next
                        // line, e.g. 5 L/s gives 10.
                        pumpKw = Math.Abs((double)d.Results.AmineCirculationLPerS);
                    }
                    catch { }
                    double pumpPower = pumpKw * 2.0; // rough 2 kW per L/s
                    if (pumpPower > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Circulation Pump",
                            FlowType = InventoryFlowType.Electricity,
                            FlowRate = pumpPower,
                            AnnualAmount = pumpPower * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = elecFactor
                        });
                    }
                    break;
                }

                case "Shortcut CDU":
                {
                    double feedFlow = 0;
                    // The furnace load is feed rate times 300, e.g. 50 kg/s gives 15,000; a feed
                    // rate that cannot be read stays 0 and adds no item.
                    try { feedFlow = Math.Abs((double)d.Results.FeedMassFlow); } catch { }
                    // Rough estimate: crude heating ~ 300 kJ/kg for fired heater
                    double furnaceKw = feedFlow * 300.0;
                    if (furnaceKw > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Crude Furnace",
                            FlowType = InventoryFlowType.Heating,
                            FlowRate = furnaceKw,
                            AnnualAmount = furnaceKw * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = heatFactor
                        });
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// Generate inventory items for bioprocessing, cellular agriculture, and biomass objects.
        /// Reads the objects' properties dynamically.
        /// </summary>
        private void AnalyzeBioOpEnergy(ISimulationObject obj, string tag, string typeName,
            List<InventoryItem> inventory, double hoursPerYear,
            EmissionFactor elecFactor, EmissionFactor heatFactor, EmissionFactor coolFactor)
        {
            // ---- BioReactor: temperature control ----
            if (typeName == "Reactor_BioReactor")
            {
                // typeName is the class name passed in by Build. The blocks below are independent
                // ifs, and each name matches at most one of them. For the bioreactor, a positive
                // duty is heating and a negative one is cooling with its magnitude.
                double duty = 0;
                try { duty = (double)((dynamic)obj).Result_Q_duty_kW; } catch { }
                if (Math.Abs(duty) > 1e-10)
                {
                    if (duty > 0)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Fermentation Heating",
                            FlowType = InventoryFlowType.Heating,
                            FlowRate = duty,
                            AnnualAmount = duty * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = heatFactor
                        });
                    }
                    else
                    {
                        double cKw = Math.Abs(duty);
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Fermentation Cooling",
                            FlowType = InventoryFlowType.Cooling,
                            FlowRate = cKw,
                            AnnualAmount = cKw * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = coolFactor
                        });
                    }
                }

                // Agitation/aeration power
                double vol = 0;
                // Electricity is taken as 1.0 per unit of volume, e.g. Volume 20 gives 20 and
                // 160,000 over 8000 h. Volumes at or below 1e-6 add nothing.
                try { vol = (double)((dynamic)obj).Volume; } catch { }
                if (vol > 0.000001)
                {
                    double agitationPowerKw = vol * 1.0; // 1 kW/m3
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Agitation/Aeration Electricity",
                        FlowType = InventoryFlowType.Electricity,
                        FlowRate = agitationPowerKw,
                        AnnualAmount = agitationPowerKw * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = elecFactor
                    });
                }
            }

            // ---- AnaerobicDigester: heating + electricity + CO2 ----
            if (typeName == "Reactor_AnaerobicDigester")
            {
                double duty = 0;
                try { duty = (double)((dynamic)obj).Result_Q_duty_kW; } catch { }
                // Only a positive duty is recorded; unlike the bioreactor, a negative digester
                // duty adds no cooling item.
                if (duty > 1e-10)
                {
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Digester Heating",
                        FlowType = InventoryFlowType.Heating,
                        FlowRate = duty,
                        AnnualAmount = duty * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = heatFactor
                    });
                }

                // CO2 from digester: direct emission (biogenic)
                double co2 = 0;
                // The CO2 rate is a per-second mass rate, so it gets the 3600 factor. It is a
                // DirectEmission and is dropped when direct emissions are excluded.
                try { co2 = Math.Abs((double)((dynamic)obj).Result_CO2_kgs); } catch { }
                if (co2 > 1e-12)
                {
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - CO2 (biogenic, digestion)",
                        CAS = "124-38-9",
                        FlowType = InventoryFlowType.DirectEmission,
                        FlowRate = co2,
                        AnnualAmount = co2 * 3600.0 * hoursPerYear,
                        SourceUnitOp = tag
                    });
                }

                // Electricity for mixing + pumps, proportional to volume
                double volume = 0;
                try { volume = (double)((dynamic)obj).Volume; } catch { }
                if (volume > 0.000001)
                {
                    // Mixing power is 0.2 per unit of volume, e.g. Volume 500 gives 100. The
                    // variable holds a rate, which is multiplied by the hours for the annual
                    // amount.
                    double elecKwH = volume * 0.2;
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Mixing Electricity",
                        FlowType = InventoryFlowType.Electricity,
                        FlowRate = elecKwH,
                        AnnualAmount = elecKwH * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = elecFactor
                    });
                }
            }

            // ---- Pretreatment: inputs + heating ----
            if (typeName == "Reactor_Pretreatment")
            {
                string pretreatment = "DiluteAcid";
                // Technology is read first, and PretreatmentType only if that read throws. If both
                // fail, the default DiluteAcid stays, which also selects the acid item below.
                try { pretreatment = ((dynamic)obj).Technology.ToString(); } catch
                {
                    try { pretreatment = ((dynamic)obj).PretreatmentType.ToString(); } catch { }
                }

                // Heating: biomass-specific heat demand (kJ/kg biomass → kW)
                double heatPerKg = 500.0; // default DiluteAcid
                // SteamExplosion adds heating only. Names outside these four keep the 500 default
                // and match none of the chemical branches below.
                switch (pretreatment)
                {
                    case "SteamExplosion": heatPerKg = 1500.0; break;
                    case "DiluteAcid": heatPerKg = 500.0; break;
                    case "Alkaline": heatPerKg = 300.0; break;
                    case "Organosolv": heatPerKg = 800.0; break;
                }

                double totalFeedFlow = 0;
                // Sums the magnitudes of all attached inlet stream flows. If a lookup or cast
                // fails, the sum keeps what was added before the failure.
                try
                {
                    var fs = obj.GetFlowsheet();
                    foreach (var ic in obj.GraphicObject.InputConnectors)
                        if (ic.IsAttached)
                        {
                            var ms = (IMaterialStream)fs.SimulationObjects[ic.AttachedConnector.AttachedFrom.Name];
                            totalFeedFlow += Math.Abs(ms.Phases[0].Properties.massflow.GetValueOrDefault());
                        }
                }
                catch { }

                // Trace: 2 kg/s of feed with SteamExplosion gives 2 × 1500 = 3000 as the heating
                // rate.
                double heatKw = totalFeedFlow * heatPerKg;
                if (heatKw > 1e-10)
                {
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Pretreatment Heating ({pretreatment})",
                        FlowType = InventoryFlowType.Heating,
                        FlowRate = heatKw,
                        AnnualAmount = heatKw * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = heatFactor
                    });
                }

                // DiluteAcid: sulfuric acid consumption (1% of feed)
                if (pretreatment == "DiluteAcid" && totalFeedFlow > 1e-12)
                {
                    // With 2 kg/s of feed, the acid rate is 0.02 kg/s, annualized with 3600 ×
                    // hours.
                    double acidKgS = totalFeedFlow * 0.01; // 1% of feed as H2SO4
                    var acidEf = _efDb.Find("7664-93-9", "Sulfuric acid");
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Sulfuric acid (pretreatment)",
                        CAS = "7664-93-9",
                        FlowType = InventoryFlowType.RawMaterial,
                        FlowRate = acidKgS,
                        AnnualAmount = acidKgS * 3600.0 * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = acidEf
                    });
                }

                // Alkaline: sodium hydroxide consumption
                if (pretreatment == "Alkaline" && totalFeedFlow > 1e-12)
                {
                    // Caustic is 2% of feed, e.g. 2 kg/s gives 0.04 kg/s.
                    double caustic = totalFeedFlow * 0.02;
                    var caEf = _efDb.Find("1310-73-2", "Sodium hydroxide");
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Sodium hydroxide (pretreatment)",
                        CAS = "1310-73-2",
                        FlowType = InventoryFlowType.RawMaterial,
                        FlowRate = caustic,
                        AnnualAmount = caustic * 3600.0 * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = caEf
                    });
                }

                // Organosolv: ethanol solvent make-up
                if (pretreatment == "Organosolv" && totalFeedFlow > 1e-12)
                {
                    // The two factors give 0.025 of the feed, e.g. 2 kg/s gives 0.05 kg/s of
                    // ethanol.
                    double etOH = totalFeedFlow * 0.5 * 0.05; // ethanol 50% of feed, 5% makeup
                    var etoEf = _efDb.Find("64-17-5", "Ethanol");
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Ethanol make-up (solvent)",
                        CAS = "64-17-5",
                        FlowType = InventoryFlowType.RawMaterial,
                        FlowRate = etOH,
                        AnnualAmount = etOH * 3600.0 * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = etoEf
                    });
                }
            }

            // ---- UnitOp_CellLysis: electricity by lysis technique ----
            if (typeName == "UnitOp_CellLysis")
            {
                string lysisTech = "HighPressureHomogenizer";
                // As with pretreatment, LysisTech is the fallback read, and
                // HighPressureHomogenizer stays if both reads fail. A technique not matched below
                // adds nothing.
                try { lysisTech = ((dynamic)obj).Technology.ToString(); } catch
                {
                    try { lysisTech = ((dynamic)obj).LysisTech.ToString(); } catch { }
                }

                double massFlow = 0;
                // The feed flow is summed the same way as for pretreatment, keeping a partial sum
                // if a lookup fails.
                try
                {
                    var fs = obj.GetFlowsheet();
                    foreach (var ic in obj.GraphicObject.InputConnectors)
                        if (ic.IsAttached)
                        {
                            var ms = (IMaterialStream)fs.SimulationObjects[ic.AttachedConnector.AttachedFrom.Name];
                            massFlow += Math.Abs(ms.Phases[0].Properties.massflow.GetValueOrDefault());
                        }
                }
                catch { }

                if (lysisTech == "HighPressureHomogenizer")
                {
                    double passes = 2.0;
                    try { passes = (double)((dynamic)obj).Passes; } catch { }
                    double pressure = 80.0; // bar
                    try { pressure = (double)((dynamic)obj).Pressure; } catch { }

                    // With the defaults of 2 passes and a pressure of 80, specificPower is 0.0005
                    // × 2 × 80 = 0.08. A 1 kg/s feed then gives 1 × 0.08 × 3600 = 288 as the
                    // electricity rate.
                    double specificPower = 0.0005 * passes * pressure;
                    double elecKwH = massFlow * specificPower * 3600.0;

                    if (elecKwH > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Homogenizer Electricity",
                            FlowType = InventoryFlowType.Electricity,
                            FlowRate = elecKwH,
                            AnnualAmount = elecKwH * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = elecFactor
                        });
                    }
                }
                else if (lysisTech == "BeadMill")
                {
                    // A 1 kg/s feed gives 1 × 0.1 × 3600 = 360.
                    double elecKwH = massFlow * 0.1 * 3600.0; // 0.1 kWh/kg
                    if (elecKwH > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Bead Mill Electricity",
                            FlowType = InventoryFlowType.Electricity,
                            FlowRate = elecKwH,
                            AnnualAmount = elecKwH * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = elecFactor
                        });
                    }
                }
                else if (lysisTech == "Ultrasound")
                {
                    double ultraWmL = 0.5;
                    try { ultraWmL = (double)((dynamic)obj).Ultrasound_PowerDensity_WmL; } catch { }
                    // The two factors of 1000 cancel, so the rate equals feed flow times power
                    // density, e.g. 1 kg/s at the default 0.5 gives 0.5.
                    double elecKwH = (massFlow * 1000.0) * ultraWmL / 1000.0; // kW
                    if (elecKwH > 1e-10)
                    {
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - Ultrasound Electricity",
                            FlowType = InventoryFlowType.Electricity,
                            FlowRate = elecKwH,
                            AnnualAmount = elecKwH * hoursPerYear,
                            SourceUnitOp = tag,
                            MatchedFactor = elecFactor
                        });
                    }
                }
            }

            // ---- BiogasUpgrader: electricity + heating + CH4 slip ----
            if (typeName == "UnitOp_BiogasUpgrader")
            {
                string upgrade = "Amine";
                // The default is Amine, so a Technology that cannot be read selects the Amine
                // factors below.
                try { upgrade = ((dynamic)obj).Technology.ToString(); } catch { }

                double feedMassFlow = 0;
                // The feed rate comes from the object's result member. Only if that read throws
                // does it fall back to the total mass flow of the first inlet stream.
                try { feedMassFlow = (double)((dynamic)obj).Result_FeedMass_kgs; } catch
                {
                    try
                    {
                        var fs = obj.GetFlowsheet();
                        var ic = obj.GraphicObject.InputConnectors[0];
                        if (ic.IsAttached)
                        {
                            var ms = (IMaterialStream)fs.SimulationObjects[ic.AttachedConnector.AttachedFrom.Name];
                            feedMassFlow = Math.Abs(ms.Phases[0].Properties.massflow.GetValueOrDefault());
                        }
                    }
                    catch { }
                }

                // These defaults apply only to a readable technology name outside the four cases.
                double elecFactorKwhPerKg = 0.25;
                double heatFactorKwhPerKg = 0;
                switch (upgrade)
                {
                    case "WaterScrubbing": elecFactorKwhPerKg = 0.25; heatFactorKwhPerKg = 0; break;
                    case "Amine": elecFactorKwhPerKg = 0.15; heatFactorKwhPerKg = 0.6; break;
                    case "PSA": elecFactorKwhPerKg = 0.30; heatFactorKwhPerKg = 0; break;
                    case "MembraneSeparation": elecFactorKwhPerKg = 0.20; heatFactorKwhPerKg = 0; break;
                }

                // Trace for Amine with 0.1 kg/s of feed: electricity 0.1 × 0.15 × 3600 = 54 and
                // heat 0.1 × 0.6 × 3600 = 216. The other listed cases have zero heat and add no
                // heating item.
                double elecKwS = feedMassFlow * elecFactorKwhPerKg;
                double heatKwS = feedMassFlow * heatFactorKwhPerKg;
                double elecKwH = elecKwS * 3600.0;
                double heatKwH = heatKwS * 3600.0;

                if (elecKwH > 1e-10)
                {
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Upgrader Electricity ({upgrade})",
                        FlowType = InventoryFlowType.Electricity,
                        FlowRate = elecKwH,
                        AnnualAmount = elecKwH * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = elecFactor
                    });
                }
                if (heatKwH > 1e-10)
                {
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Regenerator Heating ({upgrade})",
                        FlowType = InventoryFlowType.Heating,
                        FlowRate = heatKwH,
                        AnnualAmount = heatKwH * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = heatFactor
                    });
                }

                // CH4 slip from upgrading losses
                double ch4LossFrac = 0;
                try { ch4LossFrac = (double)((dynamic)obj).CH4LossFraction; } catch { }

                double offgasMass = 0;
                try { offgasMass = (double)((dynamic)obj).Result_OffgasMass_kgs; } catch { }

                // The offgas result only gates the item; the slip itself is computed from the
                // feed. Trace: a loss fraction of 0.02 with 0.1 kg/s of feed gives 0.02 × 0.1 ×
                // 0.6 = 0.0012 kg/s.
                if (ch4LossFrac > 0.000001 && offgasMass > 1e-12)
                {
                    // Estimate the slip as 60% of the loss fraction applied to the feed
                    double ch4Slip = (ch4LossFrac * feedMassFlow * 0.6);
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - CH4 Slip (upgrading losses)",
                        CAS = "74-82-8",
                        FlowType = InventoryFlowType.DirectEmission,
                        FlowRate = ch4Slip,
                        AnnualAmount = ch4Slip * 3600.0 * hoursPerYear,
                        SourceUnitOp = tag
                    });
                }
            }

            // ---- PyrolysisReactor ----
            if (typeName == "Reactor_CFBFastPyrolysis")
            {
                // The sand mode decides between an external heating item and a char combustor CO2
                // item. Any other mode string adds neither, but the electricity items below still
                // apply.
                string sandMode = "External";
                try { sandMode = ((dynamic)obj).SandMode.ToString(); } catch { }

                double feedMassFlow = 0;
                try
                {
                    var fs = obj.GetFlowsheet();
                    var ic = obj.GraphicObject.InputConnectors[0];
                    if (ic.IsAttached)
                    {
                        var ms = (IMaterialStream)fs.SimulationObjects[ic.AttachedConnector.AttachedFrom.Name];
                        string biomassCmp = "";
                        try { biomassCmp = (string)((dynamic)obj).BiomassCompound; } catch { }
                        // If the named biomass compound is present in phase 0 of the first inlet
                        // stream, only its flow counts; otherwise the stream's total mass flow is
                        // used.
                        if (!string.IsNullOrEmpty(biomassCmp) && ms.Phases[0].Compounds.ContainsKey(biomassCmp))
                            feedMassFlow = Math.Abs(ms.Phases[0].Compounds[biomassCmp].MassFlow.GetValueOrDefault());
                        else
                            feedMassFlow = Math.Abs(ms.Phases[0].Properties.massflow.GetValueOrDefault());
                    }
                }
                catch { }

                double duty = 0;
                try { duty = Math.Abs((double)((dynamic)obj).Result_PyrolysisDuty_kW); } catch { }

                // The magnitude of the duty becomes heating only in External mode; a duty that
                // cannot be read stays 0.
                if (sandMode == "External" && duty > 1e-10)
                {
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Pyrolysis Heating (external sand loop)",
                        FlowType = InventoryFlowType.Heating,
                        FlowRate = duty,
                        AnnualAmount = duty * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = heatFactor
                    });
                }

                if (sandMode == "InternalCharCombustor" && feedMassFlow > 1e-12)
                {
                    double charYield = 0;
                    try { charYield = (double)((dynamic)obj).Result_CharYield_wfrac; } catch { }
                    if (charYield > 0.000001)
                    {
                        // Trace: 1 kg/s of feed at a char yield of 0.15 gives 1 × 0.15 × 3.12 =
                        // 0.468 kg/s of CO2.
                        double combCO2 = feedMassFlow * charYield * 3.12;
                        inventory.Add(new InventoryItem
                        {
                            Name = $"{tag} - CO2 (biogenic, char combustor)",
                            CAS = "124-38-9",
                            FlowType = InventoryFlowType.DirectEmission,
                            FlowRate = combCO2,
                            AnnualAmount = combCO2 * 3600.0 * hoursPerYear,
                            SourceUnitOp = tag
                        });
                    }
                }

                // Carrier gas blower electricity
                if (feedMassFlow > 1e-12)
                {
                    // A 1 kg/s feed gives 1 × 0.05 × 3600 = 180.
                    double elecKwH = feedMassFlow * 0.05 * 3600.0; // 0.05 kWh/kg
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Carrier Gas Blower Electricity",
                        FlowType = InventoryFlowType.Electricity,
                        FlowRate = elecKwH,
                        AnnualAmount = elecKwH * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = elecFactor
                    });
                }

                // Sand circulation
                double sandKgs = 0;
                try { sandKgs = Math.Abs((double)((dynamic)obj).Result_SandCirculation_kgps); } catch { }
                if (sandKgs > 1e-12)
                {
                    // A sand rate of 50 kg/s gives 50 × 0.02 × 3600 = 3600.
                    double elecKwH = sandKgs * 0.02 * 3600.0;
                    inventory.Add(new InventoryItem
                    {
                        Name = $"{tag} - Sand Circulation Electricity",
                        FlowType = InventoryFlowType.Electricity,
                        FlowRate = elecKwH,
                        AnnualAmount = elecKwH * hoursPerYear,
                        SourceUnitOp = tag,
                        MatchedFactor = elecFactor
                    });
                }
            }
        }

        /// <summary>
        /// For Fired Heaters, read the CO2, SO2 and NOx mass flows from the draft and emissions results.
        /// </summary>
        private static void AddFiredHeaterEmissions(List<InventoryItem> inventory, ISimulationObject obj, double hoursPerYear)
        {
            dynamic d = obj;
            string tag = obj.GraphicObject.Tag;

            // This read has no local try. If it fails, the exception reaches the caller's catch
            // and no emission item is added.
            dynamic ds = d.Results.DraftAndEmissions;

            double co2kgs = 0, so2kgs = 0, noxKgs = 0;
            // Each gas is read separately, so one missing value does not stop the others. Values
            // are used as read, without Math.Abs, so only values above 1e-12 produce items.
            try { co2kgs = (double)ds.CO2MassFlow; } catch { }
            try { so2kgs = (double)ds.SO2MassFlow; } catch { }
            try { noxKgs = (double)ds.NOxMassFlow; } catch { }

            // Each flow is treated as a per-second rate and annualized with 3600 × hours, e.g.
            // 0.05 × 3600 × 8000 = 1,440,000. No emission factor is attached.
            if (co2kgs > 1e-12)
            {
                inventory.Add(new InventoryItem
                {
                    Name = $"{tag} - CO2 (combustion)",
                    CAS = "124-38-9",
                    FlowType = InventoryFlowType.DirectEmission,
                    FlowRate = co2kgs,
                    AnnualAmount = co2kgs * 3600.0 * hoursPerYear,
                    SourceUnitOp = tag
                });
            }

            if (so2kgs > 1e-12)
            {
                inventory.Add(new InventoryItem
                {
                    Name = $"{tag} - SO2 (combustion)",
                    CAS = "7446-09-5",
                    FlowType = InventoryFlowType.DirectEmission,
                    FlowRate = so2kgs,
                    AnnualAmount = so2kgs * 3600.0 * hoursPerYear,
                    SourceUnitOp = tag
                });
            }

            if (noxKgs > 1e-12)
            {
                inventory.Add(new InventoryItem
                {
                    Name = $"{tag} - NOx (combustion)",
                    CAS = "11104-93-1",
                    FlowType = InventoryFlowType.DirectEmission,
                    FlowRate = noxKgs,
                    AnnualAmount = noxKgs * 3600.0 * hoursPerYear,
                    SourceUnitOp = tag
                });
            }
        }
    }
}
