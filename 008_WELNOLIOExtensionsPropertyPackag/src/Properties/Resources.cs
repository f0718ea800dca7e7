using System.Drawing;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static System.IO.Stream Load(string file) =>
            typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram.Resources." + file);

        internal static Bitmap Test_Tube => new Bitmap(Load("Test_Tube.png"));

        internal static Icon Test_Tube1 => new Icon(Load("Test_Tube1.ico"));
    }
}
