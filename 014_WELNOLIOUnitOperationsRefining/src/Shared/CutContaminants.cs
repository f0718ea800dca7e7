namespace WELNOLIO.UnitOperations.Refining.Shared
{
    /// <summary>
    /// Bulk contaminant levels of a feed, cut or product, mass-weighted over its compounds
    /// (see <see cref="ContaminantAggregator"/>).
    /// </summary>
    public class CutContaminants
    {
        public double SulfurWtPct { get; set; }
        public double NitrogenWtPct { get; set; }
        public double MercaptanSulfurWtPct { get; set; }
        public double NiPpm { get; set; }
        public double VPpm { get; set; }
        public double FePpm { get; set; }
        public double NaPpm { get; set; }
        public double CCRWtPct { get; set; }
        public double AsphaltenesWtPct { get; set; }

        /// <summary>Total acid number, mg KOH/g.</summary>
        public double TAN { get; set; }
    }

    /// <summary>
    /// Paraffin / naphthene / aromatic mass fractions of a feed (see <see cref="FeedPNAAggregator"/>).
    /// Available is false when no feed compound carries PNA data.
    /// </summary>
    public class CutPNA
    {
        public bool Available { get; set; }
        public double xP { get; set; }
        public double xN { get; set; }
        public double xA { get; set; }
    }
}
