// Stand-in for the host simulator: the cooler. The heater's work (Heater.cs), cooling its inlet to
// OutletTemperature (K) with a pressure drop DeltaP (Pa); DeltaQ is the heat removed (kW, positive),
// DeltaT the temperature drop (K).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Cooler : Heater
    {
        protected override ObjectType HostObjectType => ObjectType.Cooler;

        protected override double Sign => -1;
    }
}
