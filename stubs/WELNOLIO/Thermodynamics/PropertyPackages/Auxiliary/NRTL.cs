// Stand-in for the host simulator: the NRTL model's binary parameters (per pair: A, B, C of both directions
// and alpha12), zero until set. The stand-in's NRTL package computes as the ideal one.
using System;
using System.Collections.Generic;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
{
    [Serializable]
    public class NRTL
    {
        public Dictionary<string, Dictionary<string, NRTL_IPData>> InteractionParameters { get; set; } = CompoundTable.Pairs(() => new NRTL_IPData());
    }

    [Serializable]
    public class NRTL_IPData
    {
        public double A12, A21, B12, B21, C12, C21, alpha12;
    }
}
