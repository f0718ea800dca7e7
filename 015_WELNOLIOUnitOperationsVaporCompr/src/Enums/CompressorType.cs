namespace WELNOLIO.UnitOperations.VaporCompressionChiller
{
    /// <summary>Compressor of a stage; the order is the Eto drop-down's (its index is cast).</summary>
    public enum CompressorType
    {
        Centrifugal,
        Reciprocating
    }
}
