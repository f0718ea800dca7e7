using System.Drawing;

namespace WELNOLIO.UnitOperations.VaporCompressionChiller.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Load(string name)
        {
            var s = typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.UnitOperations.VaporCompressionChiller.Resources." + name + ".png");
            return s == null ? null : new Bitmap(s);
        }

        internal static Bitmap vapor_compression_chiller => Load("vapor_compression_chiller");

        internal static Bitmap air => Load("air");
    }
}
