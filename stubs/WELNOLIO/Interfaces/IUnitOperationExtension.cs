// Stand-in for the host simulator: a per-unit-operation extension (run on one unit operation).
namespace WELNOLIO.Interfaces
{
    public interface IUnitOperationExtension
    {
        string Name { get; set; }
        string Description { get; set; }
        string Author { get; set; }
        string Website { get; set; }
        IUnitOperationExtension NewInstance();
        void ReleaseResources();
        void Run(IUnitOperation UnitOperation);
    }
}
