using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.Refining.ShortcutCDU
{
    /// <summary>
    /// One cut inside the crude unit (light → heavy ordering). The cut's bottom TBP
    /// boundary is the previous cut's UpperTBP (or ZeroCut for the lightest), and its
    /// upper boundary is its own UpperTBP (or no upper boundary for the heaviest cut).
    /// </summary>
    public class CDUCutDefinition
    {
        /// <summary>
        /// Used as the outlet connector name and inside "Cut &lt;name&gt; &lt;suffix&gt;" property
        /// names. When one name plus a space begins another, lookups resolve to whichever comes
        /// first in the cut list.
        /// </summary>
        public string Name { get; set; } = "";

        // The cut's upper TBP cut point, in K. For the heaviest cut (the residue)
        // this value is ignored and there is no upper boundary.
        public double UpperTBP { get; set; } = 0.0;

        /// <summary>
        /// Pa. Set directly as the cut's outlet stream pressure.
        /// </summary>
        public double OutletPressure { get; set; } = 101325.0;

        // 0 = no setting; the outlet temperature is estimated from the cut's
        // TBP boundaries.
        public double OutletTemperature { get; set; } = 0.0;
    }

    /// <summary>
    /// Configuration of the Shortcut CDU. No reflux ratios: the cuts are apportioned
    /// purely by TBP overlap with smoothed edges.
    /// </summary>
    public class ShortcutCDUConfiguration
    {
        // Overlap-width parameter, K. 0 gives integer apportionment at every cut
        // point; 10-15 K is a reasonable default.
        public double OverlapK { get; set; } = 12.0;

        // Column pressures (Pa).
        public double TopPressure { get; set; } = 101325.0;
        public double BottomPressure { get; set; } = 101325.0;

        // Cuts ordered light → heavy.
        public List<CDUCutDefinition> Cuts { get; set; } = new List<CDUCutDefinition>();

        // Pseudocomponent cut over the whole feed. Both ends inclusive.
        public double ZeroCut { get; set; } = 400.0;
        public double FullCut { get; set; } = 1100.0;
    }
}
