// Stand-in for the host simulator: the cooler. Cools its inlet to OutletTemperature (K) with a pressure
// drop DeltaP (Pa); DeltaQ is the heat removed (kW, positive), DeltaT the temperature drop (K).
// OutletVaporFraction is the outlet's vapour fraction; CalcMode and Eficiencia (%) hold what the host sets.
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Cooler : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Cooler;

        public double? OutletTemperature { get; set; } = 298.15;
        public double? DeltaP { get; set; }
        public string CalcMode { get; set; } = "OutletTemperature";
        public double Eficiencia { get; set; } = 100;
        public double OutletVaporFraction { get; set; }
        public double? DeltaQ { get; set; }
        public double? DeltaT { get; set; }

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            var outlet = GetOutletMaterialStream(0);
            outlet.Assign(inlet);
            outlet.SetTemperature(OutletTemperature.Value);
            outlet.SetPressure(inlet.GetPressure() - DeltaP.GetValueOrDefault());
            outlet.SetFlashSpec("PT");
            outlet.Calculate();
            DeltaT = inlet.GetTemperature() - OutletTemperature.Value;
            DeltaQ = inlet.GetMassFlow() * (inlet.GetMassEnthalpy() - outlet.GetMassEnthalpy());
            OutletVaporFraction = outlet.GetPhaseMolarFraction("Vapor");
            SetEnergyStream(DeltaQ.Value);
        }
    }
}
