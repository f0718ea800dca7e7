// Stand-in for the host simulator: the compressor. Raises its gas inlet to OutletPressure (Pa) at an
// adiabatic efficiency (0-1): the isentropic enthalpy rise (PS flash) divided by the efficiency;
// DeltaQ is the power (kW).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Compressor : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Compressor;

        public double OutletPressure { get; set; } = 101325;
        public double AdiabaticEfficiency { get; set; } = 0.75;
        public double DeltaQ { get; set; }

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            var ideal = (MaterialStream)inlet.Clone();
            ideal.SetPressure(OutletPressure);
            ideal.SetMassEntropy(inlet.GetMassEntropy());
            ideal.SetFlashSpec("PS");
            ideal.Calculate();
            double dh = (ideal.GetMassEnthalpy() - inlet.GetMassEnthalpy()) / AdiabaticEfficiency;
            DeltaQ = inlet.GetMassFlow() * dh;
            FlashOutlet(OutletPressure, inlet.GetMassEnthalpy() + dh);
            SetEnergyStream(DeltaQ);
        }
    }
}
