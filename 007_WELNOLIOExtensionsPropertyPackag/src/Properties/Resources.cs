using System.Drawing;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.ENRTLFit.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static System.IO.Stream Load(string file) =>
            typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.Extensions.PropertyPackages.Electrolytes.ENRTLFit.Resources." + file);

        internal static Icon Dumbbell => new Icon(Load("Dumbbell.ico"));

        internal static Bitmap Dumbbell2 => new Bitmap(Load("Dumbbell2.png"));
    }
}
