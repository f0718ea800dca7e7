/*
 * Runs clean-energy post-analysis on a unit operation for the host. Run first checks the support
 * status and requires an access level of at least 2, and throws if either check fails. It then
 * tests the unit operation's runtime type and passes it to the one matching static analysis class,
 * which writes its results into the unit's extra properties. A type with no match reaches the end
 * of Run and nothing happens.
 */
using System;
using WELNOLIO.Interfaces;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.Extensions.AdvancedCleanEnergies.Analysis;

namespace WELNOLIO.Extensions.AdvancedCleanEnergies
{
    public class AdvancedCleanEnergiesExtension : IUnitOperationExtension
    {
        public string Name { get; set; } = "Advanced Clean Energy Ops Analysis";

        public string Description { get; set; } = "Performance, efficiency and economic analysis for Hydroelectric Turbine, Solar Panel, Wind Turbine, Water Electrolyzer and PEM Fuel Cell unit operations";

        public string Author { get; set; } = "Sample Author";

        public string Website { get; set; } = "https://membership.example/simulator";

        /// <summary>
        /// Returns a new instance with the default metadata, so instances share no state.
        /// </summary>
        public IUnitOperationExtension NewInstance()
        {
            return new AdvancedCleanEnergiesExtension();
        }

        public void ReleaseResources()
        {
        }

        public void Run(IUnitOperation UnitOperation)
        {
            if (!WELNOLIO.Support.Initialization.GetSupportStatus())
                throw new Exception("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");

            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
                throw new Exception("You need a higher level WELNOLIO Patreon subscription to run this component. Go to https://membership.example/simulator to upgrade your membership and try again.");

            // The type tests run in this order and each returns right after dispatch, so a unit
            // matching more than one pattern goes only to the first match.
            if (UnitOperation is HydroelectricTurbine hydro)
            {
                HydroelectricAnalysis.Analyze(hydro);
                return;
            }

            if (UnitOperation is SolarPanel solar)
            {
                SolarPanelAnalysis.Analyze(solar);
                return;
            }

            if (UnitOperation is WindTurbine wind)
            {
                WindTurbineAnalysis.Analyze(wind);
                return;
            }

            if (UnitOperation is WaterElectrolyzer electrolyzer)
            {
                WaterElectrolyzerAnalysis.Analyze(electrolyzer);
                return;
            }

            if (UnitOperation is PEMFuelCellUnitOpBase fuelCell)
                PEMFuelCellAnalysis.Analyze(fuelCell);
        }
    }
}
