using WELNOLIO.Interfaces;

namespace WELNOLIO.AI.ConvergenceAssistant.Classes
{
    /// <summary>
    /// An estimate for the solver: phase flows per unit of feed, K-values (y/x) and, where the request
    /// leaves it open, the temperature (K) or pressure (Pa).
    /// </summary>
    public class ConvergenceHelperResponse : IConvergenceHelperResponse
    {
        public double[] VaporMolarFlows { get; set; }
        public double[] Liquid1MolarFlows { get; set; }
        public double[] KValuesVL1 { get; set; }
        public double Temperature { get; set; }
        public double Pressure { get; set; }
    }
}
