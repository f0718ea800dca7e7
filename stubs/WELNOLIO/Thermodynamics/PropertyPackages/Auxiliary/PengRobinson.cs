// Stand-in for the host simulator: the Peng-Robinson model's binary interaction parameters (kij per pair),
// zero until set. The stand-in's PR package computes as the ideal one.
using System;
using System.Collections.Generic;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
{
    [Serializable]
    public class PengRobinson
    {
        public Dictionary<string, Dictionary<string, PR_IPData>> InteractionParameters { get; set; } = CompoundTable.Pairs(() => new PR_IPData());
    }

    [Serializable]
    public class PR_IPData
    {
        public double kij;
    }
}
