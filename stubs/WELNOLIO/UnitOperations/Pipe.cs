// Stand-in for the host simulator: the pipe segment, with the members plug-ins read after the host
// calculated it: its profile of sections (Auxiliary/Pipe), heat exchanged (kW), pressure drops (Pa),
// temperature change (K) and its settings.
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.Pipe;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Pipe : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Pipe;

        public double? DeltaQ { get; set; }
        public double? DeltaP { get; set; }
        public double? DeltaT { get; set; }
        public double PressureDrop_Friction { get; set; }
        public double PressureDrop_Static { get; set; }
        /// <summary>What the calculation holds fixed ("Length", "OutletPressure", "OutletTemperature").</summary>
        public string Specification { get; set; } = "Length";
        /// <summary>The flow correlation by name.</summary>
        public string SelectedFlowPackage { get; set; } = "Beggs and Brill";
        public bool CalculateEquilibrium { get; set; } = true;
        public bool CalculateHeatBalance { get; set; } = true;
        public PipeProfile Profile { get; set; } = new PipeProfile();
    }

    [Serializable]
    public class PipeProfile
    {
        public Dictionary<int, PipeSection> Sections { get; set; } = new Dictionary<int, PipeSection>();
    }
}
