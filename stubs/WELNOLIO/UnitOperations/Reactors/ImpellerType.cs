// Stand-in for the host simulator: the stirred-tank reactor's impeller.
namespace WELNOLIO.UnitOperations.Reactors
{
    public enum ImpellerType { Paddle, FlatBladeTurbine, PitchedBladeTurbine, Propeller, Anchor }
}
