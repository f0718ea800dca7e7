namespace WELNOLIO.CorrosionScaling.Models
{
    /// <summary>
    /// Extensions to CorrosionResult for unit conversions.
    /// </summary>
    public static class CorrosionResultExtensions
    {
        /// <summary>Velocity (m/s).</summary>
        public static double Velocity_Ms(this CorrosionResult r)
        {
            // Returns the stored value unchanged. It is only an alternate name used by
            // GenerateWarnings.
            return r.Velocity_ms;
        }
    }
}
