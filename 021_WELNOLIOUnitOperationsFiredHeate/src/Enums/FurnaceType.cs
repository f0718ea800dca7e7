/*
 * Declares three furnace layouts with underlying values 0 to 2 in declaration order.
 */
namespace WELNOLIO.UnitOperations.FiredHeater.Enums
{
    public enum FurnaceType
    {
        VerticalCylindricalUpfired,
        BoxHorizontal,
        BoxVertical
    }
}
