using System.Drawing;

namespace WELNOLIO.UnitOperations.FiredHeater.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Load(string name)
        {
            var s = typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.UnitOperations.FiredHeater.Resources." + name + ".png");
            return s == null ? null : new Bitmap(s);
        }

        internal static Bitmap firedheater => Load("firedheater");

        internal static Bitmap fired_heater_icon_64px => Load("fired_heater_icon_64px");
    }
}
