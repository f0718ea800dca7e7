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
        double Charge { get; set; }
        bool IsIon { get; set; }
        bool IsSalt { get; set; }
    }
}
