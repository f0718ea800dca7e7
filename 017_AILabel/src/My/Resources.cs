// The project's My.Resources, written by hand in place of the missing resx: the three images are
// blank placeholder PNGs in Resources/, embedded in the assembly.
using System.Drawing;

namespace AILabel.My.Resources
{
    internal static class Resources
    {
        internal static Bitmap AI_24 => Load("AI_24");

        internal static Bitmap icons8_ai => Load("icons8_ai");

        internal static Bitmap AI => Load("AI");

        private static Bitmap Load(string name)
        {
            return new Bitmap(typeof(Resources).Assembly.GetManifestResourceStream("AILabel.Resources." + name + ".png"));
        }
    }
}
