using System.Collections.Generic;
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.ShortcutCDU
{
    /// <summary>
    /// Per-cut numerical output of the Shortcut CDU. No stage profile: each cut's
    /// flow is determined by the apportionment alone.
    /// </summary>
    public class ShortcutCDUCutResult
    {
        public string Name { get; set; } = "";
        /// <summary>
        /// mol/s: the sum of this cut's apportioned compound flows.
        /// </summary>
        public double MolarFlow { get; set; } = 0.0;
        /// <summary>
        /// kg/s: computed from the compound flows and molar weights.
        /// </summary>
        public double MassFlow { get; set; } = 0.0;
        public double VolumeFlow { get; set; } = 0.0;
        // Outlet temperature set on the cut stream (K): the specified value, or the
        // estimate from the cut's boundaries when no value is specified.
        public double Temperature { get; set; } = 0.0;
        /// <summary>
        /// Pa: the cut definition's OutletPressure.
        /// </summary>
        public double Pressure { get; set; } = 0.0;
        // Average NBP (K) of the cut, derived from the per-compound NBPs by mole-basis
        // weighting.
        public double AverageNBP { get; set; } = 0.0;
        public CutContaminants Contaminants { get; set; } = new CutContaminants();
    }

    /// <summary>
    /// Rebuilt from scratch on every Calculate. Not persisted, and discarded by DeCalculate.
    /// </summary>
    public class ShortcutCDUResults
    {
        public double FeedMolarFlow { get; set; } = 0.0;
        public double FeedMassFlow { get; set; } = 0.0;
        public double FeedTemperature { get; set; } = 0.0;
        public double FeedPressure { get; set; } = 0.0;
        /// <summary>
        /// Counts compounds with IsPF == 1. All other compounds go into RealCompoundCount.
        /// </summary>
        public int PseudocomponentCount { get; set; } = 0;
        public int RealCompoundCount { get; set; } = 0;
        public List<ShortcutCDUCutResult> Cuts { get; set; } = new List<ShortcutCDUCutResult>();
        // Outlet heat flow minus feed heat flow; informational only.
        public double EnergyBalanceDeviation { get; set; } = 0.0;
    }
}
