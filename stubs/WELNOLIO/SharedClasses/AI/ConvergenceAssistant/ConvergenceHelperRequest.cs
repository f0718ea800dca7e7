// Stand-in for the host simulator: the requests the solver makes of the convergence assistant, and the solver
// data the Manager records (a request with the converged result).
using System.Collections.Generic;
using WELNOLIO.Interfaces;

namespace WELNOLIO.SharedClasses.AI.ConvergenceAssistant
{
    public class ConvergenceHelperRequest : IConvergenceHelperRequest
    {
        public ConvergenceHelperRequestType RequestType { get; set; }
        public string ModelName { get; set; } = "";
        public string[] CompoundNames { get; set; } = new string[0];
        public double[] MixtureMolarFlows { get; set; } = new double[0];
        public double? Temperature { get; set; }
        public double? Pressure { get; set; }
        public double? MassEnthalpy { get; set; }
        public double? MassEntropy { get; set; }
        public double VaporMolarFraction { get; set; }
    }

    public class PhaseEnvelopeRequest : IPhaseEnvelopeRequest
    {
        public string ModelName { get; set; } = "";
        public IEnumerable<string> CompoundNames { get; set; } = new string[0];
        public double[] MolarComposition { get; set; } = new double[0];
    }

    /// <summary>One converged flash: its request and result (K, Pa; flows per unit of feed).</summary>
    public class SolverData
    {
        public ConvergenceHelperRequest Request { get; set; }
        public double Temperature { get; set; }
        public double Pressure { get; set; }
        public double VaporMolarFraction { get; set; }
        public double[] VaporMolarFlows { get; set; }
        public double[] Liquid1MolarFlows { get; set; }
        public double[] KValuesVL1 { get; set; }
    }
}
