// Stand-in for the host simulator: one compound of a stream phase as property packages see it.
namespace WELNOLIO.Interfaces
{
    public interface ICompound
    {
        string Name { get; set; }
        double? MoleFraction { get; set; }
        double? MassFraction { get; set; }
        double? MolarFlow { get; set; }
        double? MassFlow { get; set; }
        double? ActivityCoeff { get; set; }
        double? FugacityCoeff { get; set; }
        double? PartialVolume { get; set; }
        double? PartialPressure { get; set; }
        ICompoundConstantProperties ConstantProperties { get; }
    }
}
