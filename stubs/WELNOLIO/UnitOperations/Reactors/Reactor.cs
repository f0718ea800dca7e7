// Stand-in for the host simulator: what the host's reactors share (one inlet; outlets 0 liquid/mixture,
// 1 vapour), with the members plug-ins read after the host calculated them: mode, reaction set, changes
// (Pa, K, kW), outlet temperature (K), the heat-exchange (coolant) settings and results of the CSTR and
// PFR (m2, K, kg/s, J/(kg K), m, W/(m2 K)) and the conversions per compound (0-1).
using System;
using System.Collections.Generic;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public abstract class Reactor : HostUnitOperation
    {
        protected override int OutletCount => 2;

        public OperationMode ReactorOperationMode { get; set; } = OperationMode.Adiabatic;
        public string ReactionSetID { get; set; } = "DefaultSet";
        public string ReactionSetName { get; set; } = "";
        public double? DeltaP { get; set; }
        public double? DeltaT { get; set; }
        public double? DeltaQ { get; set; }
        public double OutletTemperature { get; set; }
        public Dictionary<string, double> ComponentConversions { get; set; } = new Dictionary<string, double>();

        public string HeatExchangeCoolantFlowDirection { get; set; } = "CounterCurrent";
        public string HeatExchangeAreaCalculationMode { get; set; } = "Specified";
        public double HeatExchangeArea { get; set; }
        public double CoolantMassFlowRate { get; set; }
        public double CoolantSpecificHeat { get; set; } = 4184;
        public double CoolantInletTemperature { get; set; }
        public double CoolantOutletTemperature { get; set; }
        public bool UseUtilityStream { get; set; }
        public double CalculatedHeatExchangeArea { get; set; }
        public double OverallHeatTransferCoefficient { get; set; }
        public bool UseWallProperties { get; set; }
        public string WallMaterial { get; set; } = "Carbon Steel";
        public double WallThickness { get; set; }
        public double InternalHTC { get; set; }
        public double ExternalHTC { get; set; }
        public bool CalculateInternalHTC { get; set; }
        public bool CalculateExternalHTC { get; set; }
        public double JacketDiameter { get; set; }
        public double CalculatedOverallHTC { get; set; }
        public double CalculatedInternalHTC { get; set; }
        public double CalculatedExternalHTC { get; set; }

        /// <summary>C of the jacketed stirred-vessel correlation Nu = C Re^(2/3) Pr^(1/3) (mu/mu_w)^0.14:
        /// paddle 0.36 (Chilton, Drew and Jebens), flat-blade turbine 0.54, pitched-blade turbine 0.53,
        /// propeller 0.54, anchor 0.36 (Uhl; Perry's Handbook).</summary>
        public static double GetImpellerNusseltConstant(ImpellerType impeller)
        {
            switch (impeller)
            {
                case ImpellerType.FlatBladeTurbine: return 0.54;
                case ImpellerType.PitchedBladeTurbine: return 0.53;
                case ImpellerType.Propeller: return 0.54;
                default: return 0.36;
            }
        }
    }
}
