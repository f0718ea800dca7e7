/*
 * Holds three settable strings with no validation: a fluid name, a CAS ID and an identifier.
 */
namespace WELNOLIO.AI.ConvergenceAssistant
{
    public class ThermoPackFluidIdentifier
    {
        public string FluidName { get; set; }
        public string CASID { get; set; }
        public string FluidIdentifier { get; set; }
    }
}
