// Stand-in for the host simulator: the component separator (one inlet, two outlets), with the members
// plug-ins read: the outlet its specs refer to, the specs per compound and the energy imbalance (kW).
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class ComponentSeparator : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.ComponentSeparator;
        protected override int OutletCount => 2;

        public int SpecifiedStreamIndex { get; set; }
        public Dictionary<string, ComponentSeparationSpec> ComponentSepSpecs { get; set; } = new Dictionary<string, ComponentSeparationSpec>();
        public double EnergyImb { get; set; }
    }
}
