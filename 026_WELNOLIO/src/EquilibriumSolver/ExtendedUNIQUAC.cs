/*
 * Defines the choice of activity model, shared physical constants and the contract an activity
 * engine meets. Calculate takes aqueous species, temperature and kilograms of water and returns
 * one value per string key, and IonicStrength reduces species to a single number on a
 * per-kilogram-of-water basis. The ExtendedUNIQUAC namespace carries its own species
 * classification.
 */
using System.Collections.Generic;

namespace EquilibriumSolver
{
    public enum ActivityModel
    {
        ENRTL,
        ExtendedUNIQUAC
    }

    public static class PhysConst
    {
        /// <summary>
        /// R is in J/(mol·K); Rgas is the same constant in cm³·bar/(mol·K), 100 times larger, and
        /// Mwater is the molar mass of water in kg/mol.
        /// </summary>
        public const double R = 8.314462;
        public const double Nav = 6.02214076e23;
        public const double e = 1.602176634e-19;
        public const double eps0 = 8.854187817e-12;
        public const double Mwater = 0.018015;
        public const double Rgas = 83.14462;
    }

    public interface IActivityEngine
    {
        Dictionary<string, double> Calculate(List<ChemSpecies> aqueous, double T, double kgWater);
        double IonicStrength(IEnumerable<ChemSpecies> species, double kgWater);
    }
}

namespace ExtendedUNIQUAC
{
    public enum SpeciesType { Water, Cation, Anion, NonElectrolyte }
}
