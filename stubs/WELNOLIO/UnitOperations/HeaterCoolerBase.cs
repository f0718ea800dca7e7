// Stand-in for the host simulator: what the heater and the cooler share. Brings the inlet to
// OutletTemperature (K) with a pressure drop DeltaP (Pa); DeltaQ (kW) and DeltaT (K) count the heat
// added and the rise for the heater, the heat removed and the drop for the cooler (Sign).
// OutletVaporFraction is the outlet's vapour fraction; CalcMode and Eficiencia (%) hold what the host sets.
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public abstract class HeaterCoolerBase : HostUnitOperation
    {
        public double? OutletTemperature { get; set; } = 298.15;
        public double? DeltaP { get; set; }
        public string CalcMode { get; set; } = "OutletTemperature";
        public double Eficiencia { get; set; } = 100;
        public double OutletVaporFraction { get; set; }
        public double? DeltaQ { get; set; }
        public double? DeltaT { get; set; }

        /// <summary>1 for the heater, -1 for the cooler.</summary>
        protected abstract double Sign { get; }

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            var outlet = GetOutletMaterialStream(0);
            outlet.Assign(inlet);
            outlet.SetTemperature(OutletTemperature.Value);
            outlet.SetPressure(inlet.GetPressure() - DeltaP.GetValueOrDefault());
            outlet.SetFlashSpec("PT");
            outlet.Calculate();
            DeltaT = Sign * (OutletTemperature.Value - inlet.GetTemperature());
            DeltaQ = Sign * inlet.GetMassFlow() * (outlet.GetMassEnthalpy() - inlet.GetMassEnthalpy());
            OutletVaporFraction = outlet.GetPhaseMolarFraction("Vapor");
            SetEnergyStream(DeltaQ.Value);
        }
    }
}
