/*
 * Runs a per-unit-operation life cycle assessment whenever the host executes the extension for a
 * unit operation. Run first checks the supporter status and access level. It then lazily creates
 * the emission, utility and characterization data it keeps in fields across runs, skips material
 * and energy streams, and builds the inventory for the whole flowsheet with fixed settings. Only
 * the items tagged with this unit operation go to UnitOpLCAAnalyzers.Analyze. ReleaseResources
 * drops the cached data, which the next Run rebuilds.
 */
using System;
using System.Linq;
using WELNOLIO.Extensions.LifeCycleAssessment.Analysis;
using WELNOLIO.Extensions.LifeCycleAssessment.ImpactAssessment;
using WELNOLIO.Extensions.LifeCycleAssessment.Inventory;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Support;

namespace WELNOLIO.Extensions.LifeCycleAssessment
{
    /// <summary>
    /// Unit operation extension that automatically runs LCA analysis when a unit op executes.
    /// This implements IUnitOperationExtension - the per-unit-op LCA capability.
    /// </summary>
    public class LCAExtension : IUnitOperationExtension
    {
        /// <summary>
        /// Created on the first Run and reused on later runs; null after ReleaseResources, which
        /// makes the next Run recreate them.
        /// </summary>
        private EmissionFactorDatabase _efDb;
        private UtilityEmissions _utilEmissions;
        private CharacterizationFactors _charFactors;

        /// <summary>Default name for this extension instance</summary>
        public string Name { get; set; } = "Life Cycle Assessment";

        /// <summary>
        /// Description of what this extension does.
        /// </summary>
        public string Description { get; set; } = "Environmental impact assessment for all unit operations (CML 2001)";

        /// <summary>Author of this extension</summary>
        public string Author { get; set; } = "Alex Sample";

        /// <summary>Website for this extension</summary>
        public string Website { get; set; } = "https://supporters.example";

        /// <summary>
        /// Returns a fresh instance whose data fields start null, so it shares no cached data with
        /// this one.
        /// </summary>
        public IUnitOperationExtension NewInstance()
        {
            return new LCAExtension();
        }

        public void ReleaseResources()
        {
            _efDb = null;
            _utilEmissions = null;
            _charFactors = null;
        }

        public void Run(IUnitOperation UnitOperation)
        {
            // check Patreon subscription
            if (!Initialization.GetSupportStatus())
                throw new Exception("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");

            // Access levels below 3 are rejected after the support check, before any work is done.
            if (Initialization.GetAccessLevel() < 3)
                throw new Exception("You need a higher level WELNOLIO Patreon subscription to run this component. Go to https://supporters.example to upgrade your membership and try again.");

            if (_efDb == null)
            {
                _efDb = new EmissionFactorDatabase();
            }

            if (_utilEmissions == null)
            {
                _utilEmissions = new UtilityEmissions();
            }

            if (_charFactors == null)
            {
                _charFactors = new CharacterizationFactors();
            }

            var simObj = (ISimulationObject)UnitOperation;

            // Skip stream objects
            var objType = simObj.GraphicObject.ObjectType;
            // Material and energy streams return here, before the inventory is built, so no
            // analysis runs for them.
            if (objType == ObjectType.MaterialStream || objType == ObjectType.EnergyStream)
            {
                return;
            }

            // These settings are fixed here rather than read from the flowsheet, so per-unit
            // results always use 8000 operating hours, the world-average grid mix and no upstream
            // impacts.
            var settings = new LCASettings
            {
                OperatingHoursPerYear = 8000,
                GridMixRegion = "World Average",
                IncludeUpstreamImpacts = false,
                IncludeDirectEmissions = true,
                IncludeUtilityEmissions = true
            };

            // Build full inventory to extract this unit op's items
            var builder = new InventoryBuilder(_efDb, _utilEmissions);
            var fs = simObj.GetFlowsheet();
            // The inventory is built for the whole flowsheet on every run and then filtered by
            // tag; items from other unit operations are discarded.
            var items = builder.Build(fs, settings);
            var unitOpTag = simObj.GraphicObject.Tag;
            // Matching is by exact, case-sensitive string equality between the item's source tag
            // and this object's graphic tag.
            var unitOpInventory = items.Where(i => i.SourceUnitOp == unitOpTag).ToList();

            // A unit operation with no inventory items is left untouched; the analyzer is not
            // called.
            if (unitOpInventory.Count > 0)
            {
                UnitOpLCAAnalyzers.Analyze(
                    UnitOperation, unitOpInventory, _charFactors);
            }
        }
    }
}
