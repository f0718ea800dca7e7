/*
 * Classifies a species as solvent, cation or anion within the ElectrolyteNRTL namespace.
 */
namespace ElectrolyteNRTL
{
    public enum SpeciesType
    {
        Solvent,
        Cation,
        Anion
    }
}
