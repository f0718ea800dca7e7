// Stand-in for the host simulator: the UNIQUAC model's binary parameters (per pair: A, B, C of both
// directions), zero until set. The stand-in's UNIQUAC package computes as the ideal one.
using System;
using System.Collections.Generic;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
{
    [Serializable]
    public class UNIQUAC
    {
        public Dictionary<string, Dictionary<string, UNIQUAC_IPData>> InteractionParameters { get; set; } = CompoundTable.Pairs(() => new UNIQUAC_IPData());
    }

    [Serializable]
    public class UNIQUAC_IPData
    {
        public double A12, A21, B12, B21, C12, C21;
    }
}
