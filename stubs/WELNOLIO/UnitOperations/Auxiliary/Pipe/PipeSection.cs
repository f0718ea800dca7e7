// Stand-in for the host simulator: one section of a pipe's profile (lengths m, diameter m, roughness m)
// and the results the host's calculation keeps for each increment along it.
using System;
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.UnitOperations.Auxiliary.Pipe
{
    [Serializable]
    public class PipeSection
    {
        /// <summary>Length of one segment, m.</summary>
        public double Comprimento { get; set; }
        /// <summary>Number of such segments.</summary>
        public int Quantidade { get; set; } = 1;
        /// <summary>Elevation change, m.</summary>
        public double Elevacao { get; set; }
        /// <summary>Internal diameter, m.</summary>
        public double DI { get; set; }
        /// <summary>Wall roughness, m.</summary>
        public double PipeWallRugosity { get; set; }
        public List<PipeResults> Results { get; set; } = new List<PipeResults>();
    }

    /// <summary>The state at the start of one increment (K, Pa, m/s).</summary>
    [Serializable]
    public class PipeResults
    {
        public double? Temperature_Initial { get; set; }
        public double? Pressure_Initial { get; set; }
        public double? LiqVel { get; set; }
        public double? VapVel { get; set; }
        public double Wall_Temperature { get; set; }
        public string FlowRegime { get; set; } = "";
    }
}
