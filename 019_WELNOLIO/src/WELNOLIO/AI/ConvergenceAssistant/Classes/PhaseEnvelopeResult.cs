using System.Collections.Generic;
using WELNOLIO.Interfaces;

namespace WELNOLIO.AI.ConvergenceAssistant.Classes
{
    /// <summary>
    /// Bubble and dew lines of a phase envelope (K, Pa) and its critical points as (T, P, V).
    /// </summary>
    public class PhaseEnvelopeResult : IPhaseEnvelopeResult
    {
        public double[] BubblePressures { get; set; }
        public double[] BubbleTemperatures { get; set; }
        public double[] DewPressures { get; set; }
        public double[] DewTemperatures { get; set; }
        public List<double[]> CriticalPoints { get; set; }
    }
}
