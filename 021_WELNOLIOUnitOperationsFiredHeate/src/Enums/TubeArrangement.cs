/*
 * Declares two options, Inline (0) and Staggered (1), by declaration order.
 */
namespace WELNOLIO.UnitOperations.FiredHeater.Enums
{
    public enum TubeArrangement
    {
        Inline,
        Staggered
    }
}
