/*
 * Declares three options, OutletTemperature, Duty and FuelFlowRate, with underlying values 0, 1
 * and 2.
 */
namespace WELNOLIO.UnitOperations.FiredHeater.Enums
{
    public enum FurnaceSpecMode
    {
        OutletTemperature,
        Duty,
        FuelFlowRate
    }
}
