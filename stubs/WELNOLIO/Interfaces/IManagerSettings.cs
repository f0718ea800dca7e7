// Stand-in for the host simulator: the convergence assistant's settings as the host and the providers read
// them (the add-in implements them).
namespace WELNOLIO.Interfaces
{
    public interface IManagerSettings
    {
        enum AssistanceLevels { Off, Basic, Advanced }

        AssistanceLevels AssistanceLevel { get; set; }
        string HomeDirectory { get; set; }
        bool StoreDataInLocalDatabase { get; set; }
        bool EnablePhaseEnvelopeEnhancements { get; set; }
        bool PTFlashEnable { get; set; }
        bool PHFlashEnable { get; set; }
        bool PVFlashEnable { get; set; }
        bool TVFlashEnable { get; set; }
        bool PSFlashEnable { get; set; }
        bool GibbsReactorEnable { get; set; }
        bool EquilibriumReactorEnable { get; set; }
        bool EnableSolutionProvider1 { get; set; }
        bool EnableSolutionProvider2 { get; set; }
        bool EnableSolutionProvider3 { get; set; }
        bool EnableSolutionProvider4 { get; set; }
        int ProcessDataNumberOfPoints { get; set; }
        int ProcessDataDeltaPercentage { get; set; }
        int ModelTrainingIterations { get; set; }
        int PTFlashTrainThreshold { get; set; }
        int PHFlashTrainThreshold { get; set; }
        int PSFlashTrainThreshold { get; set; }
        int PVFlashTrainThreshold { get; set; }
        int TVFlashTrainThreshold { get; set; }
    }
}
