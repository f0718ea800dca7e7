// Stand-in for the host simulator: the cooler. It cools its inlet to OutletTemperature (K); its members and
// calculation are in HeaterCoolerBase.cs.
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Cooler : HeaterCoolerBase
    {
        protected override ObjectType HostObjectType => ObjectType.Cooler;

        protected override double Sign => -1;
    }
}
