using System.Drawing;

namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger.Properties
{
    /// <summary>
    /// The images embedded from the Resources folder (blank placeholders for the missing originals).
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Load(string name)
        {
            var s = typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.UnitOperations.AdvancedHeatExchanger.Resources." + name + ".png");
            return s == null ? null : new Bitmap(s);
        }

        internal static Bitmap shell_and_tube => Load("shell_and_tube");

        internal static Bitmap icons8_shell_and_tube_heat_exchanger_100 => Load("icons8_shell_and_tube_heat_exchanger_100");
    }
}
