// Stand-in for the host simulator: what the compressor and the expander share, as plug-ins read it after
// the host calculated them: power (kW), efficiencies (%), outlet temperature (K) and pressure (Pa),
// changes (K, Pa), pressure ratio, heads (m) and coefficients.
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public abstract class RotatingMachine : HostUnitOperation
    {
        public double DeltaQ { get; set; }
        public string CalcMode { get; set; } = "OutletPressure";
        public string ProcessPath { get; set; } = "Adiabatic";
        public double AdiabaticEfficiency { get; set; } = 75;
        public double PolytropicEfficiency { get; set; }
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
