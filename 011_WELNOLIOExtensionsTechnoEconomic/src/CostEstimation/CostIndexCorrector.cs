/*
 * Scales a cost from one index base to another, then applies a location factor. For example, 1000
 * with a base index of 500, a current index of 550 and a factor of 1.2 gives 1000 × 1.1 × 1.2 =
 * 1320.
 */
namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation
{
    public static class CostIndexCorrector
    {
        public const double CEPCI_2010 = 550.8;
        public const double CEPCI_2006 = 478.6;
        public const double CEPCI_1998 = 389.5;
        public const double CEPCI_2004 = 444.2;

        public const double IPC_2010 = 148.0;
        public const double IPC_1998 = 100.0;
        public const double IPC_2004 = 119.6;

        public static double CorrectCost(double baseCost, double currentIndex, double baseIndex, double locationFactor = 1.0)
        {
            // A zero or negative base index returns the cost unchanged, so the location factor is
            // not applied either.
            if (baseIndex <= 0) return baseCost;
            return baseCost * (currentIndex / baseIndex) * locationFactor;
        }
    }
}
