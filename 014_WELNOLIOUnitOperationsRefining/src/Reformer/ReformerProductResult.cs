namespace WELNOLIO.UnitOperations.Refining.Reformer
{
    /// <summary>
    /// Mass flow, mass yield and contaminant levels of a single product stream.
    /// </summary>
    public class ReformerProductResult
    {
        /// <summary>Product name (H2, Light ends, Reformate, ...).</summary>
        public string Name { get; set; }

        /// <summary>Mass flow rate (kg/s).</summary>
        public double MassFlow { get; set; }

        /// <summary>Mass yield relative to the total feed (fraction).</summary>
        public double MassYield { get; set; }

        /// <summary>Sulfur content (wt%).</summary>
        public double SulfurWtPct { get; set; }

        /// <summary>Nitrogen content (wt%).</summary>
        public double NitrogenWtPct { get; set; }
    }
}
