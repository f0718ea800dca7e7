// Stand-in for the host simulator: the heater. It heats its inlet to OutletTemperature (K); its members and
// calculation are in HeaterCoolerBase.cs.
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Heater : HeaterCoolerBase
    {
        protected override ObjectType HostObjectType => ObjectType.Heater;

        protected override double Sign => 1;
    }
}
