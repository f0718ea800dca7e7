/*
 * Exposes the assembly's embedded images and icons as properties that each read a manifest
 * resource stream by file name. Every property access builds a new Bitmap or Icon from a fresh
 * stream, so each caller gets its own object.
 */
using System.Drawing;

namespace WELNOLIO.Extensions.EquipmentDB.Properties
{
    /// <summary>
    /// The images and icons embedded from the Resources folder (blank placeholders for the missing
    /// originals).
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// The resource name is the fixed namespace prefix plus the file name, so "Pump.png" is
        /// looked up as "WELNOLIO.Extensions.EquipmentDB.Resources.Pump.png".
        /// </summary>
        private static System.IO.Stream Load(string file) =>
            typeof(Resources).Assembly.GetManifestResourceStream("WELNOLIO.Extensions.EquipmentDB.Resources." + file);

        internal static Bitmap Pump => new Bitmap(Load("Pump.png"));
        internal static Bitmap Compressor => new Bitmap(Load("Compressor.png"));
        internal static Bitmap Relief_Valve => new Bitmap(Load("Relief_Valve.png"));
        internal static Bitmap folder_page_white => new Bitmap(Load("folder_page_white.png"));
        internal static Bitmap save_16 => new Bitmap(Load("save_16.png"));
        internal static Bitmap arrow_up => new Bitmap(Load("arrow_up.png"));

        internal static Icon Pump1 => new Icon(Load("Pump1.ico"));
        internal static Icon Compressor1 => new Icon(Load("Compressor1.ico"));
        internal static Icon Relief_Valve1 => new Icon(Load("Relief_Valve1.ico"));
    }
}
