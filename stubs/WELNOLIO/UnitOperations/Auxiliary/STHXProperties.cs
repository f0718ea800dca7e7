// Stand-in for the host simulator: the shell-and-tube geometry of the host's heat exchanger (sizes in mm).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations.Auxiliary
{
    [Serializable]
    public class STHXProperties
    {
        /// <summary>Which stream the tubes carry: 0 cold, 1 hot.</summary>
        public int Tube_Fluid { get; set; }
        public double Tube_Di { get; set; } = 15.75;
        public double Tube_De { get; set; } = 19.05;
        public double Tube_Roughness { get; set; } = 0.045;
        public int Tube_NumberPerShell { get; set; } = 100;
        public double Shell_Di { get; set; } = 500;
        public double Shell_Roughness { get; set; } = 0.045;
        public int Shell_NumberOfShellsInSeries { get; set; } = 1;
    }
}
