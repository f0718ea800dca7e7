// Stand-in for the host simulator: the heater. Heats its inlet to OutletTemperature (K) with a pressure
// drop DeltaP (Pa); DeltaQ is the heat added (kW), DeltaT the temperature rise (K).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Heater : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Heater;

        public double OutletTemperature { get; set; } = 298.15;
        public double DeltaP { get; set; }
        public double? DeltaQ { get; set; }
        public double? DeltaT { get; set; }

        /// <summary>1 here; -1 in the cooler, whose DeltaQ and DeltaT count the heat removed and the drop.</summary>
        protected virtual double Sign => 1;

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            var outlet = GetOutletMaterialStream(0);
            outlet.Assign(inlet);
            outlet.SetTemperature(OutletTemperature);
            outlet.SetPressure(inlet.GetPressure() - DeltaP);
            outlet.SetFlashSpec("PT");
            outlet.Calculate();
            DeltaT = Sign * (OutletTemperature - inlet.GetTemperature());
            DeltaQ = Sign * inlet.GetMassFlow() * (outlet.GetMassEnthalpy() - inlet.GetMassEnthalpy());
            SetEnergyStream(DeltaQ.Value);
        }
    }
}
