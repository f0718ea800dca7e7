// Stand-in for the host simulator: one connector of a graphic object, and the line that joins two of them.
using System;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.Drawing.SkiaSharp.GraphicObjects
{
    [Serializable]
    public class ConnectionPoint : IConnectionPoint
    {
        public DrawingTools.Point.Point Position { get; set; } = new DrawingTools.Point.Point();
        public string ConnectorName { get; set; } = "";
        public ConType Type { get; set; }
        public ConDir Direction { get; set; } = ConDir.Right;
        public bool IsAttached { get; set; }
        public bool IsEnergyConnector { get; set; }
        public bool Active { get; set; } = true;
        public IConnectorGraphicObject AttachedConnector { get; set; }
    }

    [Serializable]
    public class ConnectorGraphic : IConnectorGraphicObject
    {
        public IGraphicObject AttachedFrom { get; set; }
        public IGraphicObject AttachedTo { get; set; }
        public int AttachedFromConnectorIndex { get; set; }
        public int AttachedToConnectorIndex { get; set; }
    }
}
