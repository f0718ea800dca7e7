/*
 * Holds user-set blender options: inlet count and the outlet pressure mode, "Min" by default.
 */
namespace WELNOLIO.UnitOperations.Refining.Blender
{
    public class BlenderConfiguration
    {
        public int NumberOfInlets { get; set; } = 4;

        public string PressureMode { get; set; } = "Min";
    }
}
