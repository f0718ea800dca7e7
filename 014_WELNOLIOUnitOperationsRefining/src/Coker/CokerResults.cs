/*
 * Carries the outcome of a coker run: feed conditions, the CCR value used, inlet contaminants,
 * five product records, coke flow and quality, metals in coke and heater duty. Each
 * CokerProductResult groups one product's flow, yield and sulfur and nitrogen contents. Every
 * numeric field starts at zero, so an unfilled result reads as zero rather than failing.
 */
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.Coker
{
    /// <summary>
    /// Name has no default and is null unless set, as it is for the five instances in CokerResults.
    /// </summary>
    public class CokerProductResult
    {
        public string Name { get; set; }

        public double MassFlow { get; set; }

        public double MassYield { get; set; }

        public double SulfurWtPct { get; set; }

        public double NitrogenWtPct { get; set; }
    }

    public class CokerResults
    {
        public double FeedMassFlow { get; set; }

        public double FeedMolarFlow { get; set; }

        public double FeedTemperature { get; set; }

        public double FeedPressure { get; set; }

        /// <summary>
        /// FeedPNA and Inlet start as new objects, so they are not null on a freshly built result.
        /// </summary>
        public CutPNA FeedPNA { get; set; } = new CutPNA();

        public double CCRUsedWtPct { get; set; }

        public CutContaminants Inlet { get; set; } = new CutContaminants();

        /// <summary>
        /// Each product record gets its fixed display name here at construction.
        /// </summary>
        public CokerProductResult DryGas { get; set; } = new CokerProductResult { Name = "Dry Gas" };

        public CokerProductResult LPG { get; set; } = new CokerProductResult { Name = "LPG" };

        public CokerProductResult Naphtha { get; set; } = new CokerProductResult { Name = "Naphtha" };

        public CokerProductResult LGO { get; set; } = new CokerProductResult { Name = "LGO" };

        public CokerProductResult HGO { get; set; } = new CokerProductResult { Name = "HGO" };

        /// <summary>
        /// Coke is held in separate fields instead of a CokerProductResult, so it is not one of the
        /// five product records.
        /// </summary>
        public double CokeMassFlow { get; set; }

        public double CokeYield { get; set; }

        public double CokeSulfurWtPct { get; set; }

        public double CokeNitrogenWtPct { get; set; }

        public double MetalsNiInCokeKgPerS { get; set; }

        public double MetalsVInCokeKgPerS { get; set; }

        public double MetalsFeInCokeKgPerS { get; set; }

        public double MetalsNaInCokeKgPerS { get; set; }

        public double HeaterDuty { get; set; }
    }
}
