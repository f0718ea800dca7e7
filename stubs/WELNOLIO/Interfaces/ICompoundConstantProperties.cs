// Stand-in for the host simulator: constant data of one compound (Thermodynamics.BaseClasses.ConstantProperties).
namespace WELNOLIO.Interfaces
{
    public interface ICompoundConstantProperties
    {
        string Name { get; set; }
        string CAS_Number { get; set; }
        string Formula { get; set; }
        double Molar_Weight { get; set; }
        double Critical_Temperature { get; set; }
        double Critical_Pressure { get; set; }
        double Acentric_Factor { get; set; }
        double Normal_Boiling_Point { get; set; }
        /// <summary>1 for a pseudocomponent (petroleum fraction), else 0.</summary>
        int IsPF { get; set; }
        int Charge { get; set; }
        bool IsHydratedSalt { get; set; }
        double TemperatureOfFusion { get; set; }
        double EnthalpyOfFusionAtTf { get; set; }
        double IG_Gibbs_Energy_of_Formation_25C { get; set; }
        System.Collections.IDictionary Elements { get; }
        bool IsIon { get; set; }
        bool IsSalt { get; set; }
    }
}
