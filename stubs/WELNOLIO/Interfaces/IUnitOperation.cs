// Stand-in for the host simulator: what a unit operation offers the host beyond any flowsheet object.
// UnitOpBaseClass implements it, so a plug-in that names IExternalUnitOperation need not repeat these.
namespace WELNOLIO.Interfaces
{
    public interface IUnitOperation : ISimulationObject
    {
        string Prefix { get; }
        bool IsPremium { get; }
    }
}
