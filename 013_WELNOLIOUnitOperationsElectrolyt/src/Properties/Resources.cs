using System.Drawing;

namespace WELNOLIO.UnitOperations.ElectrolyteOps.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Load(string name)
        {
            var s = typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.UnitOperations.ElectrolyteOps.Resources." + name + ".png");
            return s == null ? null : new Bitmap(s);
        }

        internal static Bitmap ion_exchange => Load("ion_exchange");

        internal static Bitmap neutralization_reactor => Load("neutralization_reactor");

        internal static Bitmap precipitation_reactor => Load("precipitation_reactor");

        internal static Bitmap reverse_osmosis => Load("reverse_osmosis");
    }
}
