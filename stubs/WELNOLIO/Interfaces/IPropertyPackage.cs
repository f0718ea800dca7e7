// Stand-in for the host simulator: a property package as flowsheet objects see it.
namespace WELNOLIO.Interfaces
{
    public interface IPropertyPackage
    {
        string Name { get; set; }
        string Tag { get; set; }
        string UniqueID { get; set; }
        string ComponentName { get; set; }
        void DisplayEditingForm();
        /// <summary>The package's model object (its binary parameters), or null.</summary>
        object GetModel();
        IFlashCalculationResult CalculateEquilibrium2(Enums.FlashCalculationType calctype, double val1, double val2, double initialestimate);
        /// <summary>Flash of a given composition; enthalpy J/mol, entropy J/(mol K).</summary>
        IFlashCalculationResult CalculateEquilibrium(Enums.FlashCalculationType calctype, double val1, double val2, double[] mixmolefrac, object constraints, double initialestimate);
        double AUX_Z(double[] Vx, double T, double P, Enums.PhaseName state);
    }

    public interface IFlashCalculationResult
    {
        double? CalculatedTemperature { get; set; }
        double? CalculatedPressure { get; set; }
        double? CalculatedEnthalpy { get; set; }
        double? CalculatedEntropy { get; set; }
        double GetVaporPhaseMoleFraction();
    }
}
