// Stand-in for the host simulator: the pump. Raises its liquid inlet to OutletPressure (Pa) at an
// efficiency (%); DeltaQ is the power (kW) = mass flow x pressure rise / density / efficiency.
// Results: Pout (Pa), OutletTemperature (K), DeltaT (K), DeltaP (Pa); NPSH (m) is what the host sets.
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
        public double Efficiency { get; set; } = 75;
        /// <summary>The efficiency (%) under its other name.</summary>
        public double Eficiencia { get => Efficiency; set => Efficiency = value; }
        public enum CalculationMode { OutletPressure, Curves }
        public CalculationMode CalcMode { get; set; }
        public string PumpType { get; set; } = "";
        public CurveSet PumpCurveSet { get; set; } = new CurveSet();
        public double? DeltaQ { get; set; }
        public double Pout { get; set; }
        public double OutletTemperature { get; set; }
        public double DeltaT { get; set; }
        public double DeltaP { get; set; }
        public double? NPSH { get; set; }

        public override void Calculate(object args = null)
        {
            var inlet = GetInletMaterialStream(0);
            double m = inlet.GetMassFlow();
            double rho = inlet.Phases[0].Properties.density.GetValueOrDefault();
            if (rho <= 0) throw new InvalidOperationException(Name + ": inlet density unknown.");
            DeltaQ = m * (OutletPressure - inlet.GetPressure()) / rho / (Efficiency / 100) / 1000.0;
            var outlet = FlashOutlet(OutletPressure, inlet.GetMassEnthalpy() + DeltaQ.Value / m);
            Pout = OutletPressure;
            OutletTemperature = outlet.GetTemperature();
            DeltaT = OutletTemperature - inlet.GetTemperature();
            DeltaP = OutletPressure - inlet.GetPressure();
            SetEnergyStream(DeltaQ.Value);
        }
    }
}
