namespace EquilibriumSolver
{
    /// <summary>
    /// One species' equilibrium outcome; unassigned numeric properties read zero.
    /// </summary>
    public class SpeciesResult
    {
        /// Species name or chemical formula
        public string Name { set; get; } = "";
        public Phase Phase { set; get; }
        /// Equilibrium molality (mol/kg water)
        public double Molality { set; get; }
        /// Equilibrium amount (mol)
        public double Amount { set; get; }
        /// Equilibrium amount (mol)
        public double Moles { set; get; }
        /// Equilibrium mole fraction
        public double MoleFraction { set; get; }
        /// Equilibrium activity
        public double Activity { set; get; }
        /// Natural logarithm of the activity coefficient
        public double LogGamma { set; get; }
        /// <summary>
        /// Whether the species is present at equilibrium; false unless set.
        /// </summary>
        public bool Present { set; get; }
    }
}
