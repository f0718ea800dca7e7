// Stand-in for the host simulator: the stream mixer (six inlets, one outlet), with the member plug-ins
// read (how the outlet pressure is chosen).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Mixer : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Mixer;
        protected override int InletCount => 6;

        public string PressureCalculation { get; set; } = "Minimum";
    }
}
