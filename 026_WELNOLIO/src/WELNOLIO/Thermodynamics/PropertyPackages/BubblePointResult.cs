namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    /// <summary>
    /// Result type for an electrolyte bubble-point calculation.
    /// </summary>
    public sealed class BubblePointResult
    {
        /// <summary>Equilibrium temperature (K).</summary>
        public double Temperature { get; init; }
        /// <summary>Equilibrium pressure (Pa).</summary>
        public double Pressure { get; init; }
        /// <summary>Vapor phase mole fractions.</summary>
        public double[] VaporComposition { get; init; }
        /// <summary><c>true</c> when a usable (T, P) point was found; <c>false</c> on total failure.</summary>
        public bool Converged { get; init; }
        /// <summary>Human-readable diagnostic message.</summary>
        public string Message { get; init; } = "";
    }
}
