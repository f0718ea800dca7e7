// Stand-in for the host simulator: the AI-assisted convergence API. The solver asks a provider for an estimate
// of a flash or reactor result (a request) or for a phase envelope; a provider answers null when it has none.
using System.Collections.Generic;

namespace WELNOLIO.Interfaces
{
    public interface IAIAssistedSolutionProvider
    {
        IConvergenceHelperResponse GetSolutionEstimate(IConvergenceHelperRequest request);
        IPhaseEnvelopeResult GetPhaseEnvelope(IPhaseEnvelopeRequest request);
    }

    public enum ConvergenceHelperRequestType
    {
        TPFlash, PHFlash, PVFlash, TVFlash, PSFlash, Gibbs, Yields, ConversionReactor, EquilibriumReactor,
        TwoPhaseTPVFEstimate, VaporTPFEstimate, VaporPFEstimate
    }

    /// <summary>What the solver knows: K, Pa, kJ/kg, kJ/(kg K); compound flows normalised to a sum of 1;
    /// ModelName is the property package's name.</summary>
    public interface IConvergenceHelperRequest
    {
        ConvergenceHelperRequestType RequestType { get; }
        string ModelName { get; }
        string[] CompoundNames { get; }
        double[] MixtureMolarFlows { get; }
        double? Temperature { get; }
        double? Pressure { get; }
        double? MassEnthalpy { get; }
        double? MassEntropy { get; }
        double VaporMolarFraction { get; }
    }

    public interface IConvergenceHelperResponse { }

    public interface IPhaseEnvelopeRequest
    {
        string ModelName { get; }
        IEnumerable<string> CompoundNames { get; }
        double[] MolarComposition { get; }
    }

    public interface IPhaseEnvelopeResult { }
}
