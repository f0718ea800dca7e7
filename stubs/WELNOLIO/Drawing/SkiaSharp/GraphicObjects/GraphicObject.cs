// Stand-in for the host simulator: the graphic object of a flowsheet object. It draws what its owner
// draws (IExternalUnitOperation.Draw) or, for the host's own objects, a plain box.
using System;
using System.Collections.Generic;
using SkiaSharp;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.Drawing.SkiaSharp.GraphicObjects
{
    [Serializable]
    public class GraphicObject : IGraphicObject
    {
        public string Name { get; set; } = "";
        public string Tag { get; set; } = "";
        public float X { get; set; }
        public float Y { get; set; }
        public int Width { get; set; } = 20;
        public int Height { get; set; } = 20;
        public int DrawMode { get; set; }
        public bool Active { get; set; } = true;
        public bool Calculated { get; set; }
        public ObjectType ObjectType { get; set; } = ObjectType.External;
        public ISimulationObject Owner { get; set; }
        public List<IConnectionPoint> InputConnectors { get; set; } = new List<IConnectionPoint>();
        public List<IConnectionPoint> OutputConnectors { get; set; } = new List<IConnectionPoint>();
        public IConnectionPoint EnergyConnector { get; set; } = new ConnectionPoint { Type = ConType.ConEn, IsEnergyConnector = true, ConnectorName = "Energy" };

        public virtual void Draw(object g)
        {
            if (Owner is IExternalUnitOperation ext) { ext.Draw(g); return; }
            var canvas = (SKCanvas)g;
            using (var paint = new SKPaint { Color = SKColors.Black, IsStroke = true, StrokeWidth = 1 })
                canvas.DrawRect(new SKRect(X, Y, X + Width, Y + Height), paint);
        }
    }
}
