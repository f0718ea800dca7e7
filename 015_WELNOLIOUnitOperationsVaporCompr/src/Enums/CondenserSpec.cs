namespace WELNOLIO.UnitOperations.VaporCompressionChiller
{
    /// <summary>What fixes the condenser: its saturation temperature, its pressure, or the cooling
    /// inlet temperature plus an approach.</summary>
    public enum CondenserSpec
    {
        FixedTemperature,
        FixedPressure,
        ApproachDeltaT
    }
}
