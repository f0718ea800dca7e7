// Stand-in for the host simulator: the expander (turbine), with the members plug-ins read after the host
// calculated it (RotatingMachine: power generated kW, outlet state, heads, efficiencies).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Expander : RotatingMachine
    {
        protected override ObjectType HostObjectType => ObjectType.Expander;
    }
}
