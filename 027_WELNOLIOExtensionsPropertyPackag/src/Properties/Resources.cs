using System.Drawing;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.ExUNIQUACFit.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static System.IO.Stream Load(string file) =>
            typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.Extensions.PropertyPackages.Electrolytes.ExUNIQUACFit.Resources." + file);

        internal static Bitmap Dumbbell => new Bitmap(Load("Dumbbell.png"));

        internal static Icon Dumbbell2 => new Icon(Load("Dumbbell2.ico"));
    }
}
