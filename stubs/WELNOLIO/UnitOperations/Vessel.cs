// Stand-in for the host simulator: the gas-liquid separator vessel (six inlets; outlets 0 vapour,
// 1 liquid, 2 second liquid), with the members plug-ins read: orientation, flash overrides (K, Pa),
// sizes (diameter and length or height, m; H horizontal, V vertical), modes and duty (kW).
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Vessel : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.Vessel;
        protected override int InletCount => 6;
        protected override int OutletCount => 3;

        /// <summary>"Horizontal" or "Vertical".</summary>
        public string SelectedEquipmentType { get; set; } = "Vertical";
        public bool OverrideT { get; set; }
        public bool OverrideP { get; set; }
        public double FlashTemperature { get; set; }
        public double FlashPressure { get; set; }
        public double DH { get; set; }
        public double AH { get; set; }
        public double DV { get; set; }
        public double AV { get; set; }
        public string CalculationMode { get; set; } = "Flash";
        public string PressureCalculation { get; set; } = "Minimum";
        public double? DeltaQ { get; set; }
    }
}
