using System.Drawing;

namespace WELNOLIO.UnitOperations.ZeoliteAdsorber.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Load(string name)
        {
            var s = typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.UnitOperations.ZeoliteAdsorber.Resources." + name + ".png");
            return s == null ? null : new Bitmap(s);
        }

        internal static Bitmap zeolite_adsorber => Load("zeolite_adsorber");
    }
}
