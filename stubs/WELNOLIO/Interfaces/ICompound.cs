// Stand-in for the host simulator: one compound of a stream phase (Thermodynamics.BaseClasses.Compound).
namespace WELNOLIO.Interfaces
{
    public interface ICompound
    {
        string Name { get; set; }
        ICompoundConstantProperties ConstantProperties { get; }
    }
}
