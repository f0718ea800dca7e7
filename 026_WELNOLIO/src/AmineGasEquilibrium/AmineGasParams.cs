/*
 * Enumerations naming the amine solvents and the acid gas, or both gases, for amine equilibrium
 * work.
 */
namespace AmineGasEquilibrium
{
    public enum AmineType { MEA, DEA, MDEA }
    public enum AcidGasType { CO2, H2S, Both }
}
