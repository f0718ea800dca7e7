// Stand-in for the host simulator: the Wilson model's binary parameters, per pair { A12, A21 }, zero until
// set. The stand-in's Wilson package computes as the ideal one.
using System;
using System.Collections.Generic;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Thermodynamics
{
    [Serializable]
    public class WilsonModel
    {
        public Dictionary<string, Dictionary<string, double[]>> BIPs { get; set; } = CompoundTable.Pairs(() => new double[2]);
    }
}
