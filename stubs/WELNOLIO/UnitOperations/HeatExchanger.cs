// Stand-in for the host simulator: the two-stream heat exchanger (inlet/outlet 0 hot, 1 cold), with the
// members plug-ins read after the host calculated it: duty (kW), area (m2), coefficient (W/(m2 K)),
// temperatures (K), pressure drops (Pa), temperature profiles along it (K) and its shell-and-tube
// geometry (Auxiliary.STHXProperties).
using System;
using System.Xml.Serialization;
using Newtonsoft.Json;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class HeatExchanger : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.HeatExchanger;
        protected override int InletCount => 2;
        protected override int OutletCount => 2;

        public double? Q { get; set; }
        /// <summary>The duty (kW): Q under the name some plug-ins read.</summary>
        [XmlIgnore, JsonIgnore]
        public double HeatDuty => Q.GetValueOrDefault();
        public double? Area { get; set; }
        public double? OverallCoefficient { get; set; }
        public double LMTD { get; set; }
        public string CalculationMode { get; set; } = "CalcBothTemp";
        public string FlowDir { get; set; } = "CounterCurrent";
        public double CorrectionFactorLMTD { get; set; } = 1;
        public double MITA { get; set; }
        public double CalculatedMITA { get; set; }
        public double LMTD_F { get; set; } = 1;
        /// <summary>Duty over the maximum heat exchange, 0-1.</summary>
        public double ThermalEfficiency { get; set; }
        public double MaxHeatExchange { get; set; }
        public double HotSideOutletTemperature { get; set; }
        public double ColdSideOutletTemperature { get; set; }
        public double HotSideTemperatureChange { get; set; }
        public double ColdSideTemperatureChange { get; set; }
        public double HotSidePressureDrop { get; set; }
        public double ColdSidePressureDrop { get; set; }
        public double[] TemperatureProfileHot { get; set; }
        public double[] TemperatureProfileCold { get; set; }
        public bool UseShellAndTubeGeometryInformation { get; set; }
        public STHXProperties STProperties { get; set; } = new STHXProperties();
    }
}
