// Stand-in for the host simulator: the water electrolyzer, with the members plug-ins read after the host
// calculated it (voltages V, current A, waste heat kW, efficiency %, electron transfer mol/s); water in at
// inlet 0, the hydrogen product at outlet 0.
using System;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class WaterElectrolyzer : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.WaterElectrolyzer;

        public double Voltage { get; set; }
        public int NumberOfCells { get; set; } = 1;
        public double CellVoltage { get; set; }
        public double Current { get; set; }
        public double WasteHeat { get; set; }
        public double Efficiency { get; set; }
        public double ElectronTransfer { get; set; }
        public double ReversibleVoltage { get; set; }
        public double ThermoNeutralVoltage { get; set; }
    }
}
