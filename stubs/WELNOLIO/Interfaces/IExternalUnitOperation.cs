// Stand-in for the host simulator: a unit operation that a plug-in assembly brings.
namespace WELNOLIO.Interfaces
{
    public interface IExternalUnitOperation : IUnitOperation
    {
        string Name { get; }
        string Description { get; }
        object ReturnInstance(string typename);
        void Draw(object g);
        void CreateConnectors();
        void PopulateEditorPanel(object container);
    }
}
