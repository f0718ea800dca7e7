// Stand-in for the host simulator: state and phase names the property packages use.
namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    public enum State { Liquid = 0, Vapor = 1, Solid = 2 }

    /// <summary>The root a cubic equation of state is solved for.</summary>
    public enum PhaseName { Liquid, Vapor }

    /// <summary>Phases of a stream; the number is the index in MaterialStream.Phases.</summary>
    public enum Phase { Mixture = 0, Liquid = 1, Vapor = 2, Liquid1 = 3, Liquid2 = 4, Liquid3 = 5, Aqueous = 6, Solid = 7 }
}
