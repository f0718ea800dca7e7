/*
 * Holds the outputs of one HCR model calculation: feed conditions, conversion, hydrogen
 * consumption, H2S and NH3 production, reactor duty, inlet contaminants and PNA, and a result for
 * each of the five product cuts. Numeric values start at zero, and every nested object is created
 * up front, so a new instance never has null members.
 */
using System.Linq;
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.HCR
{
    /// <summary>
    /// All computed outputs from the HCR model.
    /// </summary>
    public class HCRResults
    {
        // ---------------------------------------------------------------
        // INLET CONSTITUENTS
        // ---------------------------------------------------------------

        public double FeedMassFlow { get; set; } = 0.0;
        public double FeedMolarFlow { get; set; } = 0.0;
        public double FeedTemperature { get; set; } = 0.0;
        public double FeedPressure { get; set; } = 0.0;

        // ---------------------------------------------------------------
        // CONVERSION & OPERATING SUMMARY
        // ---------------------------------------------------------------

        public double Conversion { get; set; } = 0.0;
        public double H2ConsumptionKgPerS { get; set; } = 0.0;
        public double H2SProducedKgPerS { get; set; } = 0.0;
        public double NH3ProducedKgPerS { get; set; } = 0.0;

        // ---------------------------------------------------------------
        // DUTY
        // ---------------------------------------------------------------

        public double ReactorDuty { get; set; } = 0.0;

        // ---------------------------------------------------------------
        // MASS BALANCE
        // ---------------------------------------------------------------

        public CutContaminants Inlet { get; set; } = new CutContaminants();
        public CutPNA FeedPNA { get; set; } = new CutPNA();
        /// <summary>
        /// Each cut is created with its display name; assigning a new HCRProductResult here loses
        /// that name unless the caller sets it, because HCRProductResult has no default Name.
        /// </summary>
        public HCRProductResult LightEnds { get; set; } = new HCRProductResult() { Name = "Light Ends" };
        public HCRProductResult Naphtha  { get; set; } = new HCRProductResult() { Name = "Naphtha" };
        public HCRProductResult Kerosene { get; set; } = new HCRProductResult() { Name = "Kerosene" };
        public HCRProductResult Diesel   { get; set; } = new HCRProductResult() { Name = "Diesel" };
        public HCRProductResult UCO      { get; set; } = new HCRProductResult() { Name = "UCO" };

        /// <summary>
        /// Does nothing itself; all defaults come from the property initialisers, which run before
        /// this body.
        /// </summary>
        public HCRResults() { }
    }

    /// <summary>
    /// Result for a single hydrocracking product cut.
    /// </summary>
    public class HCRProductResult
    {
        public string Name { get; set; }
        public double MassFlow { get; set; }
        /// <summary>
        /// Stored separately from MassFlow; nothing in this class keeps the two consistent.
        /// </summary>
        public double MassYield { get; set; }

        /// <summary>Sulfur mass percent in product (wt%).</summary>
        public double SulfurWtPct { get; set; }

        /// <summary>Nitrogen mass percent in product (wt%).</summary>
        public double NitrogenWtPct { get; set; }
    }
}
