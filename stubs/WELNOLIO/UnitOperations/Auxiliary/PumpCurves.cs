// Stand-in for the host simulator: performance curves of pumps and compressors (points of a quantity
// against flow, with their units), and a pump's set of head, efficiency and NPSHr curves.
using System;
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps
{
    public enum CurveType { Head, Efficiency, NPSHr }

    [Serializable]
    public class Curve
    {
        public Curve() { }

        public Curve(string id, string name, CurveType type)
        {
            ID = id;
            Name = name;
            CvType = type;
        }

        public string ID { get; set; } = "";
        public string Name { get; set; } = "";
        public CurveType CvType { get; set; }
        public bool Enabled { get; set; }
        public List<double> X { get; set; } = new List<double>();
        public List<double> Y { get; set; } = new List<double>();
        public string xunit { get; set; } = "";
        public string yunit { get; set; } = "";
    }

    [Serializable]
    public class CurveSet
    {
        public double ImpellerDiameter { get; set; }
        public string ImpellerDiameterUnit { get; set; } = "mm";
        /// <summary>rpm</summary>
        public double ImpellerSpeed { get; set; } = 1750;
        public Curve CurveHead { get; set; } = new Curve("HEAD", "Head", CurveType.Head);
        public Curve CurveEfficiency { get; set; } = new Curve("EFF", "Efficiency", CurveType.Efficiency);
        public Curve CurveNPSHr { get; set; } = new Curve("NPSH", "NPSHr", CurveType.NPSHr);
    }
}
