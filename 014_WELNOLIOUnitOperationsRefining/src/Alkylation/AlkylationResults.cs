/*
 * Holds the outcome of an alkylation solve as plain settable values, plus two CutContaminants
 * objects created up front so both inlet properties start non-null and can be read or filled
 * without a null check.
 */
namespace WELNOLIO.UnitOperations.Refining.Alkylation
{
    using WELNOLIO.UnitOperations.Refining.Shared;

    /// <summary>Results from the stoichiometric alkylation reactor solve.</summary>
    public class AlkylationResults
    {
        public double IsoButaneFeedMass { get; set; }

        public double OlefinFeedMass { get; set; }

        public double TotalFeedMass { get; set; }

        public double OlefinReactedMass { get; set; }

        public double AlkylateMassFlow { get; set; }

        public double PurgeMassFlow { get; set; }

        public double AlkylateRON { get; set; }

        public double CoolerDuty { get; set; }

        public double IsoButaneOlefinRatio { get; set; }

        public CutContaminants IsoButaneInlet { get; set; } = new CutContaminants();

        public CutContaminants OlefinInlet { get; set; } = new CutContaminants();
    }
}
