/*
 * Carries the outcome of an incremental exchanger calculation: total duty, shell and tube pressure
 * drops, effective U, LMTD, F and film coefficients, plus per-increment profile arrays.
 */
namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger
{
    public class IncrementalResult
    {
        public double TotalDuty = 0.0;
        /// <summary>
        /// Profile arrays stay null until assigned.
        /// </summary>
        public double[] TemperatureProfileHot = null;
        public double[] TemperatureProfileCold = null;
        public double[] DutyProfile = null;
        public double[] VaporFractionProfileHot = null;
        public double[] VaporFractionProfileCold = null;
        public double PressureDropShell = 0.0;
        public double PressureDropTube = 0.0;

        public double EffectiveU = 0.0;
        public double EffectiveLMTD = 0.0;
        public double EffectiveF = 0.0;
        public double ShellSideCoefficient = 0.0;
        public double TubeSideCoefficient = 0.0;
    }
}
