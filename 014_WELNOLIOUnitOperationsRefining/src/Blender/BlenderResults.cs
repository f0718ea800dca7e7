/*
 * Holds the figures one blender calculation produces: the number of connected inlets, total flows,
 * outlet temperature and pressure in SI units, and the pooled contaminant summary.
 */
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.Blender
{
    public class BlenderResults
    {
        public int InletsConnected { get; set; }

        public double TotalMassFlow { get; set; }

        public double TotalMolarFlow { get; set; }

        public double OutletTemperature { get; set; }

        public double OutletPressure { get; set; }

        public CutContaminants Pool { get; set; } = new CutContaminants();
    }
}
