// Stand-in for the host simulator: the cooler. Cools its inlet to OutletTemperature (K) with a pressure
// drop DeltaP (Pa); DeltaQ is the heat removed (kW, positive), DeltaT the temperature drop (K).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Cooler : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Cooler;

        public double OutletTemperature { get; set; } = 298.15;
        public double DeltaP { get; set; }
        public double? DeltaQ { get; set; }
        public double? DeltaT { get; set; }

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            var outlet = GetOutletMaterialStream(0);
            outlet.Assign(inlet);
            outlet.SetTemperature(OutletTemperature);
            outlet.SetPressure(inlet.GetPressure() - DeltaP);
            outlet.SetFlashSpec("PT");
            outlet.Calculate();
            DeltaT = inlet.GetTemperature() - OutletTemperature;
            DeltaQ = inlet.GetMassFlow() * (inlet.GetMassEnthalpy() - outlet.GetMassEnthalpy());
            SetEnergyStream(DeltaQ.Value);
        }
    }
}
