// Stand-in for the host simulator: the compressor. Raises its gas inlet to OutletPressure (Pa) at an
// adiabatic efficiency (%): the isentropic enthalpy rise (PS flash) divided by the efficiency;
// DeltaQ is the power (kW). Results: POut (Pa), OutletTemperature (K), DeltaT (K), DeltaP (Pa),
// PressureRatio, AdiabaticHead (m); the other members (RotatingMachine) hold what the host sets. Also
// holds its speed (rpm), type and performance curves per speed (not used by this calculation).
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Compressor : RotatingMachine
    {
        protected override ObjectType HostObjectType => ObjectType.Compressor;

        public double OutletPressure { get; set; } = 101325;
        public double Speed { get; set; }
        public string EquipType { get; set; } = "";
        /// <summary>Curves by speed (rpm), each by its id ("HEAD", "EFF").</summary>
        public Dictionary<int, Dictionary<string, Curve>> Curves { get; set; } = new Dictionary<int, Dictionary<string, Curve>>();

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            var ideal = (MaterialStream)inlet.Clone();
            ideal.SetPressure(OutletPressure);
            ideal.SetMassEntropy(inlet.GetMassEntropy());
            ideal.SetFlashSpec("PS");
            ideal.Calculate();
            double dhIdeal = ideal.GetMassEnthalpy() - inlet.GetMassEnthalpy();
            double dh = dhIdeal / (AdiabaticEfficiency / 100.0);
            DeltaQ = inlet.GetMassFlow() * dh;
            var outlet = FlashOutlet(OutletPressure, inlet.GetMassEnthalpy() + dh);
            POut = OutletPressure;
            OutletTemperature = outlet.GetTemperature();
            DeltaT = OutletTemperature - inlet.GetTemperature();
            DeltaP = OutletPressure - inlet.GetPressure();
            PressureRatio = OutletPressure / inlet.GetPressure();
            AdiabaticHead = dhIdeal * 1000 / 9.80665;
            SetEnergyStream(DeltaQ);
        }
    }
}
