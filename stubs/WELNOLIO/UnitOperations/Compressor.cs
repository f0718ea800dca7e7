// Stand-in for the host simulator: the compressor. Raises its gas inlet to OutletPressure (Pa) at an
// adiabatic efficiency (%): the isentropic enthalpy rise (PS flash) divided by the efficiency;
// DeltaQ is the power (kW). Also holds its speed (rpm), type, process path, polytropic efficiency (%),
// calculation mode and performance curves per speed (not used by this calculation).
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Compressor : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Compressor;

        public double OutletPressure { get; set; } = 101325;
        public double AdiabaticEfficiency { get; set; } = 75;
        public double PolytropicEfficiency { get; set; } = 75;
        public enum ProcessPathType { Adiabatic, Polytropic }
        public ProcessPathType ProcessPath { get; set; }
        public enum CalculationMode { OutletPressure, Curves }
        public CalculationMode CalcMode { get; set; }
        public double Speed { get; set; }
        public string EquipType { get; set; } = "";
        /// <summary>Curves by speed (rpm), each by its id ("HEAD", "EFF").</summary>
        public Dictionary<int, Dictionary<string, Curve>> Curves { get; set; } = new Dictionary<int, Dictionary<string, Curve>>();
        public double DeltaQ { get; set; }

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            var ideal = (MaterialStream)inlet.Clone();
            ideal.SetPressure(OutletPressure);
            ideal.SetMassEntropy(inlet.GetMassEntropy());
            ideal.SetFlashSpec("PS");
            ideal.Calculate();
            double dh = (ideal.GetMassEnthalpy() - inlet.GetMassEnthalpy()) / (AdiabaticEfficiency / 100.0);
            DeltaQ = inlet.GetMassFlow() * dh;
            FlashOutlet(OutletPressure, inlet.GetMassEnthalpy() + dh);
            SetEnergyStream(DeltaQ);
        }
    }
}
