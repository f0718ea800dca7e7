// Stand-in for the host simulator: how much of one compound the component separator sends to its
// specified outlet (a percentage of the inlet or a flow, in SpecUnit).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations.Auxiliary
{
    [Serializable]
    public class ComponentSeparationSpec
    {
        public string ComponentID { get; set; } = "";
        /// <summary>"PercentInletMassFlow", "PercentInletMolarFlow", "CompoundMassFlow" or "CompoundMolarFlow".</summary>
        public string SepSpec { get; set; } = "PercentInletMassFlow";
        public double SpecValue { get; set; }
        public string SpecUnit { get; set; } = "%";
    }
}
