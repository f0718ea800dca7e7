namespace WELNOLIO.UnitOperations.VaporCompressionChiller
{
    /// <summary>What fixes the evaporator: its saturation temperature or its pressure.</summary>
    public enum EvaporatorSpec
    {
        Temperature,
        Pressure
    }
}
