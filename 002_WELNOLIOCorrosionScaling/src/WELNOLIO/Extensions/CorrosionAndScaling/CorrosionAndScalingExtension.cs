/*
 * Checks the caller's access level, then sends a unit operation to a corrosion/scaling analysis
 * routine chosen by its runtime type: pipe, advanced heat exchanger or heat exchanger. NewInstance
 * returns a new, separate extension object on each call, and ReleaseResources does nothing.
 */
using System;
using WELNOLIO.CorrosionScaling;
using WELNOLIO.Interfaces;
using WELNOLIO.Support;
using WELNOLIO.UnitOperations.AdvancedHeatExchanger;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.Extensions.CorrosionAndScaling
{
    public class CorrosionAndScalingExtension : IUnitOperationExtension
    {
        public string Name { get; set; } = "Corrosion/Scaling Analysis";
        public string Description { get; set; } = "Comprehensive Corrosion/Scaling Analysis Extension for Pipe Segment, Heat Exchangers, and Vessels";
        public string Author { get; set; } = "Jordan Example";
        public string Website { get; set; } = "https://membership.example";

        public IUnitOperationExtension NewInstance()
        {
            return new CorrosionAndScalingExtension();
        }

        public void ReleaseResources()
        {
        }

        public void Run(IUnitOperation UnitOperation)
        {
            // Any level below 2 throws before any analysis runs, so the analysis needs level 2 or
            // higher.
            if (Initialization.GetAccessLevel() < 2)
                throw new Exception("You need a higher level WELNOLIO Patreon subscription to run this component. Go to https://membership.example to upgrade your membership and try again.");

            if(UnitOperation is Pipe)
            {
                CorrosionScalingUOExtension.AnalyzePipeSegmentUO(UnitOperation as Pipe);
            }
            else if(UnitOperation is AdvancedHeatExchanger)
            {
                // This branch is tested before the plain heat exchanger branch, so an object that
                // matched both would take the advanced route.
                HeatExchangerAnalysis.AnalyzeAdvancedHXUO(UnitOperation as AdvancedHeatExchanger);
            }
            else if(UnitOperation is HeatExchanger)
            {
                // Any other unit type, or null, matches no branch and returns without analysis or
                // error.
                HeatExchangerAnalysis.AnalyzeHXUO(UnitOperation as HeatExchanger);
            }

        }
    }
}
