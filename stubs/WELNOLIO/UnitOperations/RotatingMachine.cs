// Stand-in for the host simulator: what the compressor and the expander share, as plug-ins read it after
// the host calculated them: power (kW), efficiencies (%), outlet temperature (K) and pressure (Pa),
// changes (K, Pa), pressure ratio, heads (m) and coefficients; calculation mode and process path.
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public abstract class RotatingMachine : HostUnitOperation
    {
        public enum ProcessPathType { Adiabatic, Polytropic }
        public enum CalculationMode { OutletPressure, Curves }

        public double DeltaQ { get; set; }
        public CalculationMode CalcMode { get; set; }
        public ProcessPathType ProcessPath { get; set; }
        public double AdiabaticEfficiency { get; set; } = 75;
        public double PolytropicEfficiency { get; set; } = 75;
        public double POut { get; set; }
        public double OutletTemperature { get; set; }
        public double DeltaT { get; set; }
        public double DeltaP { get; set; }
        public double PressureRatio { get; set; } = double.NaN;
        public double AdiabaticHead { get; set; }
        public double PolytropicHead { get; set; }
        public double AdiabaticCoefficient { get; set; }
        public double PolytropicCoefficient { get; set; }
    }
}
