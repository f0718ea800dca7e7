/*
 * Plain result containers for a vapor-compression chiller: compressor sizing and thermodynamic
 * results per stage, heat exchanger sizing, and economizer flash splits. RefrigerantStatePoint is
 * the one shared building block, reused by StageResult and EconomizerResult. None of the types
 * hold shared state or need a call order, and the only behavior is the state point's text
 * formatting.
 */
using System;

namespace WELNOLIO.UnitOperations.VaporCompressionChiller
{
    public class CompressorSizingResult
    {
        public int StageNumber;
        public CompressorType Type;
        public double ActualVolumetricFlow;     // m³/s at suction
        public double MolarMass;                // kg/mol
        public double SuctionDensity;           // kg/m³
        public double PolytropicIndex;          // gamma
        public double PolytropicHead;           // J/kg
        public double PolytropicHeadMeters;     // m
        public double PolytropicEfficiency;
        public double SpecificSpeed;            // for centrifugal
        public double ClearanceRatio;           // for reciprocating
        public double VolumetricEfficiency;     // for reciprocating
        public double DisplacementVolume;       // m³/s
    }

    public class HeatExchangerSizingResult
    {
        public string Name;
        public HeatExchangerType Type;
        public double Duty;             // W
        public double LMTD;             // K
        public double U_refrigerant;    // W/m²·K
        public double U_processSide;    // W/m²·K
        public double U_overall;        // W/m²·K
        public bool U_overridden;
        public double Area;             // m²
        public double T_ref_in;         // K (refrigerant side)
        public double T_ref_out;        // K (refrigerant side)
        public double T_fluid_in;       // K (process side)
        public double T_fluid_out;      // K (process side)
        public double FoulingResistance; // m²·K/W
    }

    /// <summary>
    /// Because this is a struct, copying a state point into a local variable gives an independent
    /// copy, so editing that copy leaves the value stored in a StageResult or EconomizerResult
    /// unchanged.
    /// </summary>
    public struct RefrigerantStatePoint
    {
        public double Temperature;      // K
        public double Pressure;         // Pa
        public double Enthalpy;         // J/mol
        public double Entropy;          // J/mol/K
        public double VaporFraction;    // 0-1
        public double MolarVolume;      // m3/mol

        /// <summary>
        /// Converts the stored SI values for display: kelvin to Celsius by subtracting 273.15,
        /// pascals to bar by dividing by 100000, and joules to kilojoules by dividing by 1000.
        /// VaporFraction is printed unscaled. For example, 278.15 K and 350000 Pa print as
        /// "T=5.00°C  P=3.5000 bar".
        /// </summary>
        public override string ToString()
        {
            return string.Format("T={0:F2}°C  P={1:F4} bar  ",
                Temperature - 273.15, Pressure / 100000.0) +
                   string.Format("H={0:F2} kJ/mol  S={1:F4} kJ/mol/K  Q={2:F4}",
                Enthalpy / 1000.0, Entropy / 1000.0, VaporFraction);
        }
    }

    public class StageResult
    {
        public int StageNumber;
        public RefrigerantStatePoint Suction;
        public RefrigerantStatePoint DischargeIsentropic;
        public RefrigerantStatePoint DischargeActual;
        public double MolarFlowRate;
        public double IsentropicWork;
        public double ActualWork;
        public double ShaftPower;
        public double PressureRatio;
        public double IsentropicEfficiency;
    }

    public class EconomizerResult
    {
        public int Position;  // stage number
        public RefrigerantStatePoint InletLiquid;
        public RefrigerantStatePoint FlashVapor;
        public RefrigerantStatePoint FlashLiquid;
        public double VaporFractionFlash;
        public double MolarFlowIn;
        public double VaporFlowInjected;
        public double LiquidFlowOut;
    }
}
