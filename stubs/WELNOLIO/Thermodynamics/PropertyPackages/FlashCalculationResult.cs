// Stand-in for the host simulator: what CalculateEquilibrium2 returns.
using WELNOLIO.Interfaces;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    public class FlashCalculationResult : IFlashCalculationResult
    {
        public double? CalculatedTemperature { get; set; }
        public double? CalculatedPressure { get; set; }
        public double? CalculatedEnthalpy { get; set; }
        public double? CalculatedEntropy { get; set; }
        public double VaporPhaseMoleFraction { get; set; }
        public double[] VaporPhaseMoleFractions { get; set; }
        public double[] LiquidPhase1MoleFractions { get; set; }
        public double[] Kvalues { get; set; }

        public double GetVaporPhaseMoleFraction() => VaporPhaseMoleFraction;
    }
}
