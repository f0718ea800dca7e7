// Stand-in for the host simulator: the pipe segment, with the members plug-ins read: heat exchanged (kW)
// and its profile of sections (length m, count).
using System;
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Pipe : UnitOpBaseClass
    {
        public double? DeltaQ { get; set; }
        public PipeProfile Profile { get; set; } = new PipeProfile();
    }

    [Serializable]
    public class PipeProfile
    {
        public Dictionary<int, PipeSection> Sections { get; set; } = new Dictionary<int, PipeSection>();
    }

    [Serializable]
    public class PipeSection
    {
        /// <summary>Length of one segment, m.</summary>
        public double Comprimento { get; set; }
        /// <summary>Number of such segments.</summary>
        public int Quantidade { get; set; } = 1;
    }
}
