// Stand-in for the host simulator: the hydroelectric turbine, with the members plug-ins read after the host
// calculated it (efficiency %, heads m, generated power kW, velocities m/s); the water flows through inlet 0.
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class HydroelectricTurbine : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.HydroelectricTurbine;

        public double Efficiency { get; set; }
        public double StaticHead { get; set; }
        public double TotalHead { get; set; }
        public double GeneratedPower { get; set; }
        public double InletVelocity { get; set; }
        public double OutletVelocity { get; set; }
    }
}
