using System.Collections.Generic;
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.ShortcutCDU
{
    /// <summary>
    /// One entry per cut. Contaminants starts as a new instance, so it is non-null unless a caller
    /// assigns null.
    /// </summary>
    public class ShortcutCDUCutResult
    {
        public string Name { get; set; }
        public double MolarFlow { get; set; }   // mol/s
        public double MassFlow { get; set; }   // kg/s
        public double VolumeFlow { get; set; }   // m3/s (at stream conditions)
        public double Temperature { get; set; }   // K
        public double Pressure { get; set; }   // Pa
        public double AverageNBP { get; set; }   // K
        public CutContaminants Contaminants { get; set; } = new CutContaminants();
    }

    /// <summary>
    /// For EnergyBalanceDeviation, an H_in of 1000 kW with outputs summing to 990 kW gives -10 kW.
    /// </summary>
    public class ShortcutCDUResults
    {
        public double FeedMolarFlow { get; set; }    // mol/s
        public double FeedMassFlow { get; set; }    // kg/s
        public double FeedTemperature { get; set; } // K
        public double FeedPressure { get; set; }    // Pa
        /// <summary>
        /// Starts empty rather than null, so it can be iterated before any cut is added.
        /// </summary>
        public System.Collections.Generic.List<ShortcutCDUCutResult> Cuts { get; set; }
            = new System.Collections.Generic.List<ShortcutCDUCutResult>();

        /// <summary>Diagnostic: count of pseudocomponents.</summary>
        public int PseudocomponentCount { get; set; }

        /// <summary>Diagnostic: count of real (non-pseudo) compounds.</summary>
        public int RealCompoundCount { get; set; }

        /// <summary>
        /// Energy balance of the cut solver, Sum H_out - H_in (kW).
        /// </summary>
        public double EnergyBalanceDeviation { get; set; }
    }
}
