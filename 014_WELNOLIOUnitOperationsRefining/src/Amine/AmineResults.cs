/*
 * Holds one calculation's summary for the amine treater: feed and outlet mass flows in kg/s,
 * removed H2S and CO2 in kg/s, sweet gas sulfur wt%, circulation in L/s, and the aggregated inlet
 * contaminants.
 */
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.Amine
{
    public class AmineResults
    {
        public double FeedMassFlow { get; set; }
        public double FeedMolarFlow { get; set; }
        public double SweetGasMassFlow { get; set; }
        public double AcidGasMassFlow { get; set; }
        public double H2SRemovedKgPerS { get; set; }
        public double CO2RemovedKgPerS { get; set; }
        public double SweetGasSulfurWtPct { get; set; }
        public double AmineCirculationLPerS { get; set; }
        public CutContaminants Inlet { get; set; } = new CutContaminants();
    }
}
