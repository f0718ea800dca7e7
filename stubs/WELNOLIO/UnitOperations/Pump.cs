// Stand-in for the host simulator: the pump. Raises its liquid inlet to OutletPressure (Pa) at an
// efficiency (0-1); DeltaQ is the power (kW) = mass flow x pressure rise / density / efficiency.
// Also holds its type, calculation mode and performance curves (not used by this calculation).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Pump : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Pump;

        public double OutletPressure { get; set; } = 101325;
        public double Efficiency { get; set; } = 0.75;
        /// <summary>The efficiency in percent.</summary>
        public double Eficiencia { get => Efficiency * 100.0; set => Efficiency = value / 100.0; }
        public enum CalculationMode { OutletPressure, Curves }
        public CalculationMode CalcMode { get; set; }
        public string PumpType { get; set; } = "";
        public CurveSet PumpCurveSet { get; set; } = new CurveSet();
        public double? DeltaQ { get; set; }

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            double m = inlet.GetMassFlow();
            double rho = inlet.Phases[0].Properties.density.GetValueOrDefault();
            if (rho <= 0) throw new InvalidOperationException(Name + ": inlet density unknown.");
            DeltaQ = m * (OutletPressure - inlet.GetPressure()) / rho / Efficiency / 1000.0;
            FlashOutlet(OutletPressure, inlet.GetMassEnthalpy() + DeltaQ.Value / m);
            SetEnergyStream(DeltaQ.Value);
        }
    }
}
