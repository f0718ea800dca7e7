using System.Drawing;

namespace WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Load(string name)
        {
            var s = typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.Resources." + name + ".png");
            return s == null ? null : new Bitmap(s);
        }

        internal static Bitmap copper_bed_adsorber => Load("copper_bed_adsorber");
    }
}
