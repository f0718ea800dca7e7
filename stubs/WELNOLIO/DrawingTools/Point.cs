// Stand-in for the host simulator: a point on the flowsheet drawing.
using System;

namespace WELNOLIO.DrawingTools.Point
{
    [Serializable]
    public class Point
    {
        public double X { get; set; }
        public double Y { get; set; }

        public Point() { }

        public Point(double x, double y) { X = x; Y = y; }
    }
}
