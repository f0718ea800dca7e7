// Stand-in for the host simulator: the drawing side of a flowsheet object, its connectors and connections.
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.Interfaces
{
    public interface IGraphicObject
    {
        string Name { get; set; }
        string Tag { get; set; }
        float X { get; set; }
        float Y { get; set; }
        int Width { get; set; }
        int Height { get; set; }
        int DrawMode { get; set; }
        bool Active { get; set; }
        bool Calculated { get; set; }
        ObjectType ObjectType { get; set; }
        ISimulationObject Owner { get; set; }
        List<IConnectionPoint> InputConnectors { get; set; }
        List<IConnectionPoint> OutputConnectors { get; set; }
        IConnectionPoint EnergyConnector { get; set; }
        void Draw(object g);
    }

    public interface IConnectionPoint
    {
        DrawingTools.Point.Point Position { get; set; }
        string ConnectorName { get; set; }
        ConType Type { get; set; }
        ConDir Direction { get; set; }
        bool IsAttached { get; set; }
        bool IsEnergyConnector { get; set; }
        bool Active { get; set; }
        IConnectorGraphicObject AttachedConnector { get; set; }
    }

    public interface IConnectorGraphicObject
    {
        IGraphicObject AttachedFrom { get; set; }
        IGraphicObject AttachedTo { get; set; }
        int AttachedFromConnectorIndex { get; set; }
        int AttachedToConnectorIndex { get; set; }
    }
}
