namespace WELNOLIO.UnitOperations.VaporCompressionChiller
{
    /// <summary>Evaporator or condenser type ("Shell &amp; Tube", "Plate &amp; Frame", "Air-Cooled" in the
    /// Eto drop-down, by index; by name in the Windows Forms editor).</summary>
    public enum HeatExchangerType
    {
        ShellAndTube,
        Plate,
        AirCooled
    }
}
