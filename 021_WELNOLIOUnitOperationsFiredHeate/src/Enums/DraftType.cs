/*
 * Declares three options, Natural, Forced and Induced, numbered 0 to 2 by declaration order.
 */
namespace WELNOLIO.UnitOperations.FiredHeater.Enums
{
    public enum DraftType
    {
        Natural,
        Forced,
        Induced
    }
}
