/*
 * Declares three options, Bare, SolidFin and SerratedFin, numbered 0 to 2 in order.
 */
namespace WELNOLIO.UnitOperations.FiredHeater.Enums
{
    public enum FinType
    {
        Bare,
        SolidFin,
        SerratedFin
    }
}
