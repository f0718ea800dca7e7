/*
 * Simulates a vapor-compression chiller as a flowsheet unit operation. It reads user settings from
 * a string dictionary and solves a 1–3 stage refrigerant cycle per unit of evaporator flow. It
 * then scales that cycle to the duty taken from the process stream and writes both outlet streams.
 * Calculate validates connections and settings, resolves the refrigerant property package and the
 * evaporator and condenser pressures, builds state points in ComputeCycleStages and scales them in
 * ScaleResults; only then does it size compressors and heat exchangers from the stored results,
 * which read InterstagePressures and the duties. The calculated outputs are kept in properties
 * marked to be ignored by XML and JSON serialization, and DeCalculate clears them. The remaining
 * members draw the flowsheet icon, build the editor forms and expose properties to the flowsheet
 * grid and to cloning.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using System.Xml.Serialization;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UI.Shared;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.VaporCompressionChiller.Editors;
using WELNOLIO.UnitOperations.VaporCompressionChiller.Shared;
using Eto.Forms;
using Newtonsoft.Json;
using SkiaSharp;
using XMLSerializer;

namespace WELNOLIO.UnitOperations.VaporCompressionChiller
{
    /// <summary>
    /// Vapor-Compression Refrigeration Chiller.
    /// Calculates a multi-stage (1–3) single-flow VCC cycle with optional
    /// economizers, isentropic compressors, and HX sizing.
    ///
    /// Flowsheet connections (in placement order):
    ///   [0] Input  : Process Stream In  (material — process fluid to be cooled)
    ///   [1] Input  : Cooling Fluid In   (material — utility / condenser cooling fluid)
    ///   [2] Input  : Shaft Power In     (energy   — optional, given the total shaft power)
    ///   [0] Output : Process Stream Out (material — state after cooling)
    ///   [1] Output : Cooling Fluid Out  (material — heated cooling fluid out)
    /// </summary>
    public class VaporCompressionChillerUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        #region Fields & Properties — User-Configurable Inputs

        /// <summary>
        /// Always true: the property has only a getter and its initializer sets true.
        /// </summary>
        public bool IsPremium { get; }

            = true;

        /// <summary>
        /// Generic parameter dictionary holding the unit's settings as invariant-culture strings.
        /// </summary>
        public Dictionary<string, object> Parameters { get; set; } = new Dictionary<string, object>();

        /// <summary>Number of intercooled stages (1, 2, or 3)</summary>
        public int NumberOfStages
        {
            // Stored as an invariant string and parsed as a double; the cast truncates, so a
            // stored "2.9" reads as 2. With no stored value the default 1.0 gives one stage.
            get => (int)GetParameterValue("NumberOfStages", 1.0);
            // Clamps to 1..3 before storing: 0 or a negative value becomes 1, and 5 becomes 3.
            // Values put into Parameters directly skip this clamp, which is why
            // ValidateConnections checks the range again.
            set => SetParameterValue("NumberOfStages", Math.Min(3, Math.Max(1, value)));
        }

        /// <summary>Isentropic efficiency per stage (0–1), length NumberOfStages</summary>
        public double[] IsentropicEfficiencies
        {
            get
            {
                // Builds a fresh three-element array on every get, whatever NumberOfStages is.
                // Changing an element of the result therefore changes nothing stored, and callers
                // must assign the array back, as the editor handlers do. Each absent key falls
                // back to 0.75.
                return new double[] {
                    GetParameterValue("IsentropicEfficiency_1", 0.75),
                    GetParameterValue("IsentropicEfficiency_2", 0.75),
                    GetParameterValue("IsentropicEfficiency_3", 0.75)
                };
            }
            set
            {
                // Only as many keys as the array has elements are written: a one-element array
                // updates stage 1 and leaves stages 2 and 3 as they were. Elements past the third
                // are ignored.
                if (value.Length >= 1) SetParameterValue("IsentropicEfficiency_1", value[0]);
                if (value.Length >= 2) SetParameterValue("IsentropicEfficiency_2", value[1]);
                if (value.Length >= 3) SetParameterValue("IsentropicEfficiency_3", value[2]);
            }
        }

        /// <summary>Mechanical efficiency per stage (0–1)</summary>
        public double[] MechanicalEfficiencies
        {
            get
            {
                // Same pattern as the isentropic getter: a new three-element array per call, with
                // each absent entry defaulting to 0.95.
                return new double[] {
                    GetParameterValue("MechanicalEfficiency_1", 0.95),
                    GetParameterValue("MechanicalEfficiency_2", 0.95),
                    GetParameterValue("MechanicalEfficiency_3", 0.95)
                };
            }
            set
            {
                if (value.Length >= 1) SetParameterValue("MechanicalEfficiency_1", value[0]);
                if (value.Length >= 2) SetParameterValue("MechanicalEfficiency_2", value[1]);
                if (value.Length >= 3) SetParameterValue("MechanicalEfficiency_3", value[2]);
            }
        }

        /// <summary>
        /// Bitmask of economizer positions.
        ///   bit 0 (0x01) = economizer after compressor stage 1
        ///   bit 1 (0x02) = economizer after compressor stage 2
        /// </summary>
        public int EconomizerMask
        {
            // The mask is stored as a double string and truncated back to int; the cycle code
            // tests only bits 0 and 1.
            get => (int)GetParameterValue("EconomizerMask", 0.0);
            set => SetParameterValue("EconomizerMask", value);
        }

        /// <summary>Returns true if an economizer exists after compressor stage N (1-based)</summary>
        public bool HasEconomizerAfterStage(int stage)
        {
            // Stage N maps to bit N−1, so stage 1 tests 0x01 and stage 2 tests 0x02. Example: mask
            // 3 makes both calls true, and mask 2 makes only the stage-2 call true.
            int bit = 1 << (stage - 1);
            return (EconomizerMask & bit) != 0;
        }

        /// <summary>Evaporator specification: Temperature or Pressure</summary>
        public EvaporatorSpec EvaporatorSpecification
        {
            // The enum is stored as its integer value. With nothing stored, the cast of 0 gives
            // the first member, which the editor lists as Temperature.
            get => (EvaporatorSpec)(int)GetParameterValue("EvaporatorSpec", 0.0);
            set => SetParameterValue("EvaporatorSpec", (int)value);
        }

        /// <summary>Evaporator temperature [K] — used when Evaporator Specification = Temperature</summary>
        public double EvaporatorTemperature
        {
            // Default 258.15 K, which is −15 °C.
            get => GetParameterValue("EvaporatorTemperature", 258.15);
            set => SetParameterValue("EvaporatorTemperature", value);
        }

        /// <summary>Evaporator pressure [Pa] — used when Evaporator Specification = Pressure</summary>
        public double EvaporatorPressure
        {
            // Default 200000 Pa, which is 2 bar.
            get => GetParameterValue("EvaporatorPressure", 200000.0);
            set => SetParameterValue("EvaporatorPressure", value);
        }

        /// <summary>Condenser specification</summary>
        public CondenserSpec CondenserSpecification
        {
            // Stored integer 0 is the first member; the editor lists the options in the order
            // Fixed Temperature, Fixed Pressure, Approach DeltaT.
            get => (CondenserSpec)(int)GetParameterValue("CondenserSpec", 0.0);
            set => SetParameterValue("CondenserSpec", (int)value);
        }

        /// <summary>Condenser saturation temperature [K] — used when CondenserSpec = FixedTemperature</summary>
        public double CondenserTemperature
        {
            // Default 318.15 K, which is 45 °C.
            get => GetParameterValue("CondenserTemperature", 318.15);
            set => SetParameterValue("CondenserTemperature", value);
        }

        /// <summary>Condenser pressure [Pa] — used when CondenserSpec = FixedPressure</summary>
        public double CondenserPressure
        {
            // Default 1200000 Pa, which is 12 bar; ResolveCondenserPressure returns it unchanged
            // for the fixed-pressure case.
            get => GetParameterValue("CondenserPressure", 1200000.0);
            set => SetParameterValue("CondenserPressure", value);
        }

        /// <summary>Condenser approach temperature ΔT [K] — used when CondenserSpec = ApproachDeltaT</summary>
        public double CondenserApproachDeltaT
        {
            // Added to the cooling fluid inlet temperature to get the condensing temperature;
            // ValidateConnections requires it to be positive when this spec is active.
            get => GetParameterValue("CondenserApproachDeltaT", 5.0);
            set => SetParameterValue("CondenserApproachDeltaT", value);
        }

        /// <summary>Compressor types per stage</summary>
        public CompressorType[] CompressorTypes
        {
            get
            {
                // Each stage type is stored as an int. The editor offers index 0 as Centrifugal
                // and 1 as Reciprocating, and CalcCompressorSizing treats every type other than
                // Centrifugal with the reciprocating model.
                return new CompressorType[] {
                    (CompressorType)(int)GetParameterValue("CompressorType_1", 0.0),
                    (CompressorType)(int)GetParameterValue("CompressorType_2", 0.0),
                    (CompressorType)(int)GetParameterValue("CompressorType_3", 0.0)
                };
            }
            set
            {
                if (value.Length >= 1) SetParameterValue("CompressorType_1", (int)value[0]);
                if (value.Length >= 2) SetParameterValue("CompressorType_2", (int)value[1]);
                if (value.Length >= 3) SetParameterValue("CompressorType_3", (int)value[2]);
            }
        }

        /// <summary>Clearance ratios for reciprocating compressors</summary>
        public double[] ClearanceRatios
        {
            get
            {
                // Read only by the reciprocating branch of CalcCompressorSizing, where it enters
                // the volumetric efficiency.
                return new double[] {
                    GetParameterValue("ClearanceRatio_1", 0.05),
                    GetParameterValue("ClearanceRatio_2", 0.05),
                    GetParameterValue("ClearanceRatio_3", 0.05)
                };
            }
            set
            {
                if (value.Length >= 1) SetParameterValue("ClearanceRatio_1", value[0]);
                if (value.Length >= 2) SetParameterValue("ClearanceRatio_2", value[1]);
                if (value.Length >= 3) SetParameterValue("ClearanceRatio_3", value[2]);
            }
        }

        /// <summary>Compressor speeds [rpm]</summary>
        public double[] CompressorSpeeds
        {
            get
            {
                // Read only by the centrifugal branch of CalcCompressorSizing, where it is divided
                // by 60 to give revolutions per second.
                return new double[] {
                    GetParameterValue("CompressorSpeed_1", 3000.0),
                    GetParameterValue("CompressorSpeed_2", 3000.0),
                    GetParameterValue("CompressorSpeed_3", 3000.0)
                };
            }
            set
            {
                if (value.Length >= 1) SetParameterValue("CompressorSpeed_1", value[0]);
                if (value.Length >= 2) SetParameterValue("CompressorSpeed_2", value[1]);
                if (value.Length >= 3) SetParameterValue("CompressorSpeed_3", value[2]);
            }
        }

        /// <summary>Heat exchanger type for evaporator</summary>
        public HeatExchangerType EvaporatorHXType
        {
            // Recorded in the sizing result and shown in the report; the area calculation does not
            // depend on it.
            get => (HeatExchangerType)(int)GetParameterValue("EvaporatorHXType", 0.0);
            set => SetParameterValue("EvaporatorHXType", (int)value);
        }

        /// <summary>Heat exchanger type for condenser</summary>
        public HeatExchangerType CondenserHXType
        {
            get => (HeatExchangerType)(int)GetParameterValue("CondenserHXType", 0.0);
            set => SetParameterValue("CondenserHXType", (int)value);
        }

        /// <summary>
        /// Override overall U-value for evaporator [W/m²K].
        /// If 0 or negative — auto-calculated from correlations.
        /// </summary>
        public double EvaporatorU_Override
        {
            // CalcEvaporatorSizing uses this value as U when it is above zero, and the
            // series-resistance result otherwise.
            get => GetParameterValue("EvaporatorU_Override", 0.0);
            set => SetParameterValue("EvaporatorU_Override", value);
        }

        /// <summary>
        /// Override overall U-value for condenser [W/m²K].
        /// If 0 or negative — auto-calculated from correlations.
        /// </summary>
        public double CondenserU_Override
        {
            get => GetParameterValue("CondenserU_Override", 0.0);
            set => SetParameterValue("CondenserU_Override", value);
        }

        /// <summary>Fouling resistance, evaporator [m²K/W]</summary>
        public double EvaporatorFoulingResistance
        {
            // Added as a series resistance inside 1/U in CalcEvaporatorSizing; the default is
            // 0.0002 m²K/W.
            get => GetParameterValue("EvaporatorFoulingResistance", 0.0002);
            set => SetParameterValue("EvaporatorFoulingResistance", value);
        }

        /// <summary>Fouling resistance, condenser [m²K/W]</summary>
        public double CondenserFoulingResistance
        {
            get => GetParameterValue("CondenserFoulingResistance", 0.0002);
            set => SetParameterValue("CondenserFoulingResistance", value);
        }

        /// <summary>
        /// Override process-side convection coefficient, evaporator [W/m²K].
        /// If 0 or negative — a default of 2000 W/m²K is used.
        /// </summary>
        public double EvaporatorProcessSideH_Override
        {
            get => GetParameterValue("EvaporatorProcessSideH_Override", 0.0);
            set => SetParameterValue("EvaporatorProcessSideH_Override", value);
        }

        /// <summary>Override cooling-side convection coefficient, condenser [W/m²K].</summary>
        public double CondenserCoolingSideH_Override
        {
            // When this is zero or negative, CalcCondenserSizing picks 80 or 4000 W/m²K from the
            // cooling fluid density.
            get => GetParameterValue("CondenserCoolingSideH_Override", 0.0);
            set => SetParameterValue("CondenserCoolingSideH_Override", value);
        }

        /// <summary>
        /// Tag of the property package used for refrigerant thermodynamics.
        /// The flowsheet refrigerant can differ from the process fluid property package.
        /// </summary>
        public string RefrigerantPropertyPackage
        {
            // Matched case-insensitively against property package tags in
            // ResolveRefrigerantPropertyPackage; a blank value selects the flowsheet's first
            // package.
            get => GetStringParameter("RefrigerantPropertyPackage", "");
            set => SetStringParameter("RefrigerantPropertyPackage", value);
        }

        /// <summary>
        /// Refrigerant composition: component name → mole fraction.
        /// Must match the flowsheet compound list.  Deserialized from "Compound:Value;..." format.
        /// </summary>
        public Dictionary<string, double> RefrigerantComposition
        {
            get
            {
                // The dictionary is rebuilt from the stored string on every get, so edits to the
                // returned object persist only after it is assigned back.
                string raw = GetStringParameter("RefrigerantComposition", "");
                var comp = new Dictionary<string, double>();
                // A blank or absent string yields an empty dictionary, which ValidateConnections
                // rejects.
                if (string.IsNullOrWhiteSpace(raw)) return comp;
                // Example: "Propane:0.6;Butane:0.4" parses to two entries. A pair without exactly
                // one colon, or with a number that does not parse, is skipped, and a repeated name
                // keeps its last value.
                foreach (string pair in raw.Split(';'))
                {
                    var parts = pair.Split(':');
                    if (parts.Length == 2 && double.TryParse(parts[1],
                        System.Globalization.NumberStyles.Float,
                        System.Globalization.CultureInfo.InvariantCulture,
                        out double val))
                        comp[parts[0]] = val;
                }
                return comp;
            }
            set
            {
                // Writes "Name:value;" per entry with invariant formatting and then trims the
                // trailing semicolon, so {A: 0.5, B: 0.5} is stored as "A:0.5;B:0.5".
                var sb = new System.Text.StringBuilder();
                foreach (var kv in value)
                    sb.Append(kv.Key + ":" + kv.Value.ToString(
                        System.Globalization.CultureInfo.InvariantCulture) + ";");
                SetStringParameter("RefrigerantComposition", sb.ToString().TrimEnd(';'));
            }
        }

        #endregion

        #region Fields & Properties — Calculated Outputs (not wired into Parameters)

        /// <summary>
        /// Every result property in this region carries XmlIgnore and JsonIgnore, so results come
        /// from Calculate rather than from saved data. DeCalculate resets each of them.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public List<CompressorSizingResult> CompressorSizing { get; private set; } = new List<CompressorSizingResult>();

        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public List<StageResult> StageResults { get; private set; } = new List<StageResult>();

        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public List<EconomizerResult> EconomizerResults { get; private set; } = new List<EconomizerResult>();

        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public HeatExchangerSizingResult EvaporatorSizing { get; private set; }

        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public HeatExchangerSizingResult CondenserSizing { get; private set; }

        /// <summary>Total shaft power of all compressors in the cascade [W]</summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public double TotalShaftPower { get; private set; }

        /// <summary>Evaporator heat duty [W]</summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public double EvaporatorDuty { get; private set; }

        /// <summary>Condenser heat rejection duty [W]</summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public double CondenserDuty { get; private set; }

        /// <summary>Coefficient of performance (COP = EvaporatorDuty / TotalShaftPower)</summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public double COP { get; private set; }

        /// <summary>Refrigerant molar flow rate [mol/s]</summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public double RefrigerantMolarFlow { get; private set; }

        /// <summary>Pressure at each interstage junction [Pa], length = NumberOfStages + 1</summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public double[] InterstagePressures { get; private set; } = new double[0];

        /// <summary>State points at all cycle junctions</summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public RefrigerantStatePoint[] StatePoints { get; private set; } = new RefrigerantStatePoint[0];

        #endregion

        #region Parameter Helpers

        /// <summary>
        /// All numeric settings go through here. The stored object is turned into text and parsed
        /// with the invariant culture, so an absent key or text that does not parse yields the
        /// given default instead of an exception.
        /// </summary>
        private double GetParameterValue(string key, double defaultVal)
        {
            if (Parameters.ContainsKey(key) &&
                double.TryParse(Parameters[key].ToString(),
                    System.Globalization.NumberStyles.Float,
                    System.Globalization.CultureInfo.InvariantCulture,
                    out double v))
                return v;
            return defaultVal;
        }

        private void SetParameterValue(string key, double value)
        {
            // Always stores invariant-culture text (0.75 becomes "0.75"), so GetParameterValue
            // reads it back the same way under any UI culture.
            Parameters[key] = value.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }

        private string GetStringParameter(string key, string defaultVal)
        {
            // Returns the stored object's text form, or the default when the key is absent.
            return Parameters.ContainsKey(key) ? Parameters[key].ToString() : defaultVal;
        }

        private void SetStringParameter(string key, string value)
        {
            Parameters[key] = value;
        }

        #endregion

        #region IExternalUnitOperation

        /// <summary>
        /// The explicit interface members give the name and description through
        /// IExternalUnitOperation; the overrides below return the same text to the base class.
        /// </summary>
        string IExternalUnitOperation.Name => "Vapor Compression Chiller";

        string IExternalUnitOperation.Description => "Multi-stage vapor-compression refrigeration cycle (1-3 stages, economizers, equipment sizing)";

        public string Prefix => "VCC-";

        public override bool MobileCompatible => false;

        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Exchangers;

        public override string GetDisplayName() => "Vapor Compression Chiller";

        public override string GetDisplayDescription() => "Multi-stage vapor-compression refrigeration cycle (1-3 stages, economizers, equipment sizing)";

        /// <summary>
        /// The getter always reflects GetDisplayDescription and the empty setter discards
        /// assignments, so the description cannot be changed.
        /// </summary>
        public override string ComponentDescription
        {
            get => GetDisplayDescription();
            set { }
        }


        /// <summary>
        /// Both dimensions default to 64 units; CreateConnectors and the drawing methods scale
        /// everything from the actual width and height.
        /// </summary>
        public override double GetPreferredGraphicObjectWidth() => 64.0;
        public override double GetPreferredGraphicObjectHeight() => 64.0;

        #endregion

        #region Connected Streams

        private MaterialStream GetProcessIn()
        {
            // Connector index 0 is the process inlet in the layout built by CreateConnectors.
            // Returns null when nothing is attached, or when the attached object is not a
            // MaterialStream, because the lookup uses the as operator.
            if (!GraphicObject.InputConnectors[0].IsAttached) return null;
            return this.FlowSheet.SimulationObjects[GraphicObject.InputConnectors[0].AttachedConnector.AttachedFrom.Name] as MaterialStream;
        }

        private MaterialStream GetCoolingFluidIn()
        {
            if (!GraphicObject.InputConnectors[1].IsAttached) return null;
            return this.FlowSheet.SimulationObjects[GraphicObject.InputConnectors[1].AttachedConnector.AttachedFrom.Name] as MaterialStream;
        }

        private MaterialStream GetProcessOut()
        {
            if (!GraphicObject.OutputConnectors[0].IsAttached) return null;
            // Output connectors find the downstream object through AttachedTo, while inputs use
            // AttachedFrom; the object's name is the key into the flowsheet's simulation objects.
            return this.FlowSheet.SimulationObjects[GraphicObject.OutputConnectors[0].AttachedConnector.AttachedTo.Name] as MaterialStream;
        }

        private MaterialStream GetCoolingFluidOut()
        {
            if (!GraphicObject.OutputConnectors[1].IsAttached) return null;
            return this.FlowSheet.SimulationObjects[GraphicObject.OutputConnectors[1].AttachedConnector.AttachedTo.Name] as MaterialStream;
        }

        #endregion

        #region Calculate

        public override void Calculate(object args = null)
        {
            // Runs first, so every later step can rely on four attached connectors, a defined
            // composition, 1–3 stages, valid inlet states and efficiencies in (0, 1].
            ValidateConnections();

            // The four streams are fetched once here and passed explicitly to every later step.
            var processIn  = GetProcessIn();
            var coolingIn  = GetCoolingFluidIn();
            var processOut = GetProcessOut();
            var coolingOut = GetCoolingFluidOut();

            // Resolve refrigerant property package from flowsheet
            var refPP = ResolveRefrigerantPropertyPackage();

            // ─── Determine operating pressures ───
            double P_evap = ResolveEvaporatorPressure(refPP);
            // The cooling inlet is needed only for the approach-ΔT spec, where the condensing
            // temperature is the cooling fluid inlet temperature plus the approach.
            double P_cond = ResolveCondenserPressure(refPP, coolingIn);

            // The resolvers fall back to fixed pressures when a flash returns no value, but they
            // can still return a user value or a flash result that is non-positive or not finite.
            // These checks stop the run before any state point is computed.
            if (P_evap <= 0 || double.IsNaN(P_evap) || double.IsInfinity(P_evap))
                throw new Exception(
                    $"VaporCompressionChiller: Resolved evaporator pressure is invalid ({P_evap} Pa). " +
                    "Check evaporator specification and refrigerant composition.");
            if (P_cond <= 0 || double.IsNaN(P_cond) || double.IsInfinity(P_cond))
                throw new Exception(
                    $"VaporCompressionChiller: Resolved condenser pressure is invalid ({P_cond} Pa). " +
                    "Check condenser specification and refrigerant composition.");
            // Compression needs a positive lift: with P_cond ≤ P_evap each stage pressure ratio
            // would be 1 or below. The message prints both pressures in bar, so 200000 Pa shows as
            // 2.0000.
            if (P_cond <= P_evap)
                throw new Exception(
                    $"VaporCompressionChiller: Condenser pressure must be greater than evaporator pressure. " +
                    $"P_evap = {P_evap / 1e5:F4} bar, P_cond = {P_cond / 1e5:F4} bar.");

            // Already range-checked by ValidateConnections; read once so every step below uses the
            // same stage count.
            int N = NumberOfStages;

            // ─── Intermediate pressures (equal compression ratios between stages) ───
            InterstagePressures = ComputeInterstagePressures(P_evap, P_cond, N);

            // ─── Evaporator outlet state (saturated vapor) ───
            var pt1 = CalcSaturatedVapor(refPP, P_evap);

            // ─── Condenser outlet state (saturated liquid) ───
            var ptCondLiq = CalcSaturatedLiquid(refPP, P_cond);

            // ─── Build cycle state points ───
            // Evaporator outlet, suction/discharge of each stage,
            // condenser outlet and evaporator inlet (after expansion).
            var (stages, econs, states) = ComputeCycleStages(refPP, pt1, ptCondLiq, P_evap, P_cond, N);

            // Stored before scaling. ScaleResults modifies these same stage and economizer objects
            // below, so the properties end up holding scaled flows and powers.
            StageResults      = stages;
            EconomizerResults = econs;
            StatePoints       = states;

            // ─── Calculate refrigerant flow ───
            double h_evap_in  = pt1.Enthalpy;

            // PROCESS side: the process stream we chill must lose heat equal to evaporator duty
            double h_proc_in  = processIn.GetMassEnthalpy();
            // If the outlet temperature cannot be read, the inlet value is returned. The duty is then
            // zero and the "not being cooled" check below throws.
            double h_proc_out = CalcProcessOutletEnthalpy(processIn, processOut);

            // GetMassFlow is in kg/s and the enthalpies are in kJ/kg, so the product is in kW and
            // ×1000 gives W. Example: 2 kg/s losing 10 kJ/kg gives 20000 W.
            double Q_evap_total = processIn.GetMassFlow() * 1000.0 * (h_proc_in - h_proc_out); // kg/s × kJ/kg → W

            // Reject early if process stream is not cooling or if duty is invalid
            if (Q_evap_total <= 0)
                throw new Exception(
                    $"VaporCompressionChiller: Process stream is not being cooled (outlet enthalpy >= inlet enthalpy). " +
                    $"Check process stream specifications.");

            // Refrigerant flow from evaporator energy balance
            // Note: economizer only reduces cold-section refrigerant flow, not evaporator duty.
            double ref_dh    = h_evap_in - StatePoints[StatePoints.Length - 1].Enthalpy; // specific evap enthalpy drop per mol refrigerant
            // The last state point is the expanded refrigerant entering the evaporator, so ref_dh
            // is the refrigerant enthalpy gain across the evaporator per mole. A non-positive
            // value would make the flow zero, negative or infinite.
            if (ref_dh <= 0)
                throw new Exception(
                    $"VaporCompressionChiller: Refrigerant evaporator specific duty is " +
                    $"non-positive ({ref_dh:F1} J/mol). Check evaporator/condenser conditions.");

            // The evaporator duty divided by the per-mole refrigerant duty gives the evaporator
            // flow. Example: 20000 W over 15000 J/mol gives about 1.333 mol/s.
            double refFlow_evap = Q_evap_total / ref_dh;

            // Scale all refrigerant flows
            ScaleResults(stages, econs, refFlow_evap);
            // This is the evaporator flow, not the larger flow through the stages that follow an
            // economizer.
            RefrigerantMolarFlow = refFlow_evap;

            EvaporatorDuty   = Q_evap_total;
            // The stages already hold scaled shaft power at this point, so the sum is the total
            // for the actual refrigerant flow.
            TotalShaftPower  = stages.Sum(s => s.ShaftPower);
            // Energy balance over the whole cycle: heat rejected at the condenser equals heat
            // taken up in the evaporator plus shaft work. Example: 20000 W plus 6000 W gives 26000
            // W and a COP of about 3.33.
            CondenserDuty    = EvaporatorDuty + TotalShaftPower;
            COP              = EvaporatorDuty / TotalShaftPower;

            // ─── Set output streams ───
            SetProcessOutlet(processIn, processOut, h_proc_out);
            // The condenser duty passed here raises the cooling fluid enthalpy. This call must
            // come before CalcCondenserSizing, which reads the cooling outlet temperature.
            SetCoolingFluidOutlet(coolingIn, coolingOut, CondenserDuty);
            // An energy stream joined at "Shaft Power In" carries the total shaft power (W to kW).
            var shaftPowerIn = this.GetInletEnergyStream(2);
            // Null when no energy stream is joined at input 2; the shaft power is then only
            // reported.
            if (shaftPowerIn != null) shaftPowerIn.EnergyFlow = TotalShaftPower / 1000;

            // ─── Size compressors ───
            CompressorSizing = CalcCompressorSizing(refPP, stages);

            // ─── Size heat exchangers ───
            EvaporatorSizing   = CalcEvaporatorSizing(processIn, processOut,
                                    pt1, StatePoints[StatePoints.Length - 1]);
            // The condenser's refrigerant inlet is the last stage's actual discharge, and its
            // outlet is the saturated liquid at P_cond.
            CondenserSizing    = CalcCondenserSizing(coolingIn, coolingOut,
                                    ptCondLiq, stages.Last().DischargeActual);

            // Writes the text report last, after every result and sizing object has been set.
            AppendResults();
        }

        #endregion

        #region Cycle Calculation

        /// <summary>
        /// Compute all compressor stages and economizer stages for the given cycle definition.
        /// </summary>
        private (List<StageResult> stages, List<EconomizerResult> econs, RefrigerantStatePoint[] states)
            ComputeCycleStages(
                IPropertyPackage refPP,
                RefrigerantStatePoint pt1,
                RefrigerantStatePoint ptCondLiq,
                double P_evap, double P_cond, int N)
        {
            // All state points are computed per unit of evaporator refrigerant flow; Calculate
            // later multiplies the flows and powers by the real flow through ScaleResults.
            var stages = new List<StageResult>();
            var econs  = new List<EconomizerResult> ();
            // State points are stored in this order: evaporator outlet, the suction and discharge
            // of each stage, then condenser liquid and evaporator inlet, so N stages give 2N + 3
            // points. Example for N = 2: [evap out, suc1, dis1, suc2, dis2, cond liquid, evap in].
            var sp     = new List<RefrigerantStatePoint> { pt1 };

            double[] etaIs = IsentropicEfficiencies;
            double[] etaMs = MechanicalEfficiencies;

            // The final expansion to P_evap starts from this state. It is replaced by the first
            // economizer's saturated liquid when any economizer is placed.
            RefrigerantStatePoint condInlet = ptCondLiq;
            // Relative flow through the current stage, where 1.0 means the evaporator flow; each
            // economizer's vapor injection raises it.
            double accumulatedFlow = 1.0;

            // Stage k compresses from InterstagePressures[k−1] to InterstagePressures[k]; the
            // array has N + 1 entries, so stage N ends at P_cond.
            for (int stage = 1; stage <= N; stage++)
            {
                double Ps = InterstagePressures[stage - 1];
                double Pd = InterstagePressures[stage];
                double etaIs_stage = etaIs[stage - 1];
                double etaM_stage  = etaMs[stage - 1];

                // Inlet state to this compressor stage
                RefrigerantStatePoint suction;
                if (stage == 1)
                {
                    suction = pt1;
                }
                else if (HasEconomizerAfterStage(stage - 1))
                {
                    // Mix flash vapor from previous economizer with compressor discharge
                    var econ = econs.Last();
                    // Adiabatic mixing of the previous stage's discharge (sp.Last() is that
                    // discharge) with the economizer flash vapor, weighted by flow. Example: flow
                    // 1.0 at enthalpy h_d mixed with 0.2 of vapor at h_v gives (h_d + 0.2·h_v) /
                    // 1.2, and the next stage then carries 1.2.
                    double m_old = accumulatedFlow;
                    double m_vap = econ.VaporFractionFlash;    // mole fraction of vapor leaving flash = flow of vapor
                    double h_mix = (m_old * sp.Last().Enthalpy + m_vap * econ.FlashVapor.Enthalpy)
                                  / (m_old + m_vap);
                    accumulatedFlow = m_old + m_vap;
                    // A PH flash at the suction pressure turns the mixed enthalpy into a full
                    // state, including the entropy that the isentropic step needs.
                    suction = CalcStateFromPH(refPP, Ps, h_mix);
                }
                else
                {
                    suction = sp.Last();
                }
                // Added for stage 1 as well, which makes the stage-1 suction a second copy of the
                // evaporator outlet.
                sp.Add(suction);

                // Isentropic discharge
                RefrigerantStatePoint dischargeIs = CalcIsentropicDischarge(refPP, suction, Pd);

                // Enthalpy rise (isentropic)
                double h_is_rise = dischargeIs.Enthalpy - suction.Enthalpy;

                // Actual enthalpy rise
                double h_actual_rise = h_is_rise / etaIs_stage;

                // Actual discharge enthalpy
                double h_discharge_actual = suction.Enthalpy + h_actual_rise;

                // The actual discharge lies at the isentropic rise divided by the stage efficiency
                // above suction. Example: a rise of 3000 with efficiency 0.75 puts it 4000 above
                // the suction enthalpy.
                var dischargeActual = CalcStateFromPH(refPP, Pd, h_discharge_actual);
                sp.Add(dischargeActual);

                // Stage record
                var sr = new StageResult
                {
                    StageNumber          = stage,
                    Suction              = suction,
                    DischargeIsentropic  = dischargeIs,
                    DischargeActual      = dischargeActual,
                    MolarFlowRate        = accumulatedFlow,
                    IsentropicWork       = h_is_rise,
                    ActualWork           = h_actual_rise,
                    ShaftPower           = h_actual_rise * accumulatedFlow / etaM_stage,
                    PressureRatio        = Pd / Ps,
                    IsentropicEfficiency = etaIs_stage
                };
                // ShaftPower here is per unit of evaporator flow: rise × relative flow /
                // mechanical efficiency. Example: 4000 × 1.2 / 0.95 ≈ 5052.6.
                stages.Add(sr);

                // Economizer placement: after this stage if bit is set and not the last
                if (stage < N && HasEconomizerAfterStage(stage))
                {
                    // Economizers sit only between stages: with N = 1 none is placed, with N = 2
                    // only bit 0 counts, and bit 1 takes effect only with N = 3. Each economizer
                    // works at this stage's discharge pressure.
                    double P_econ = InterstagePressures[stage];
                    // The liquid reaching this economizer comes from the one above it (after the
                    // next stage), else from the condenser, and is throttled isenthalpically to the
                    // interstage pressure. Its vapour fraction is the vapour flow injected per
                    // unit of evaporator flow.
                    var inletLiquid = stage + 1 < N && HasEconomizerAfterStage(stage + 1)
                        ? CalcSaturatedLiquid(refPP, InterstagePressures[stage + 1]) : ptCondLiq;
                    // Isenthalpic throttling of that liquid; the resulting vapor fraction is the
                    // vapor injected ahead of the next stage.
                    var econPt = CalcFlash(refPP, inletLiquid, P_econ);

                    // Flows here are per unit of evaporator flow: the injected vapor equals the
                    // flash vapor fraction and the liquid out is its complement, and ScaleResults
                    // scales both later. Vapor and liquid leaving are taken as saturated at the
                    // economizer pressure.
                    var econ = new EconomizerResult
                    {
                        Position           = stage,
                        InletLiquid        = inletLiquid,
                        FlashVapor         = CalcSaturatedVapor(refPP, P_econ),
                        FlashLiquid        = CalcSaturatedLiquid(refPP, P_econ),
                        VaporFractionFlash = econPt.VaporFraction,
                        MolarFlowIn        = accumulatedFlow,
                        VaporFlowInjected  = econPt.VaporFraction,
                        LiquidFlowOut      = 1.0 - econPt.VaporFraction
                    };
                    // Economizers are added in ascending stage order, so econs.Last() in the next
                    // loop pass is the one just placed.
                    econs.Add(econ);
                    // The final expansion starts from the saturated liquid of the lowest economizer
                    // (the first one placed), not from the condenser outlet.
                    if (econs.Count == 1) condInlet = econ.FlashLiquid;
                }
            }

            // Condenser outlet: flash down to P_evap
            var target = CalcFlash(refPP, condInlet, P_evap);
            // ptCondLiq is stored even when an economizer moved the start of the expansion, so the
            // second-to-last point is always the condenser outlet.
            sp.Add(ptCondLiq);
            // The last point, which Calculate reads as the evaporator inlet for the duty balance
            // and CalcEvaporatorSizing uses for the refrigerant inlet temperature.
            sp.Add(target);

            return (stages, econs, sp.ToArray());
        }

        /// <summary>
        /// Turns per-unit values into absolute ones by multiplying by the evaporator molar flow.
        /// IsentropicWork and ActualWork stay specific. Running this twice on the same lists would
        /// scale them a second time, so Calculate calls it once.
        /// </summary>
        private void ScaleResults(List<StageResult> stages, List<EconomizerResult> econs,
                                  double refFlow_evap)
        {
            foreach (var s in stages)
            {
                s.MolarFlowRate *= refFlow_evap;
                s.ShaftPower    *= refFlow_evap;
            }
            foreach (var e in econs)
            {
                e.MolarFlowIn       *= refFlow_evap;
                e.VaporFlowInjected *= refFlow_evap;
                e.LiquidFlowOut     *= refFlow_evap;
            }
        }

        #endregion

        #region Pressure Calculations

        /// <summary>
        /// Compute intermediate pressures using equal compression ratios between N stages.
        /// Returns array of length N+1: [P_evap, P_1, P_2, ..., P_{N-1}, P_cond]
        /// </summary>
        private double[] ComputeInterstagePressures(double P_evap, double P_cond, int N)
        {
            // The returned array has N + 1 entries, with the evaporator and condenser pressures
            // fixed at the two ends.
            var P = new double[N + 1];
            P[0] = P_evap;
            P[N] = P_cond;

            // Each stage gets the same ratio, the N-th root of the overall ratio. Example: 2 bar
            // to 12 bar with N = 2 gives √6 ≈ 2.449 and a middle pressure of about 4.899 bar; with
            // N = 3 the ratio is about 1.817 and the middle pressures are about 3.634 and 6.604
            // bar.
            double pr = Math.Pow(P_cond / P_evap, 1.0 / N);
            // For N = 1 the loop does not run and the array is just [P_evap, P_cond].
            for (int i = 1; i < N; i++)
                P[i] = P_evap * Math.Pow(pr, i);

            return P;
        }

        private double ResolveEvaporatorPressure(IPropertyPackage pp)
        {
            // A pressure spec is returned as stored; ValidateConnections has already required it
            // to be positive.
            if (EvaporatorSpecification == EvaporatorSpec.Pressure)
                return EvaporatorPressure;

            // Temperature-based → need saturation pressure
            double T_evap = EvaporatorTemperature;
            double[] comp = GetRefrigerantCompositionArray();

            // First tries the bubble point (vapor fraction 0) at the evaporator temperature. 1e5
            // Pa is the initial guess and also the result when the flash returns no pressure.
            try
            {
                var flash = pp.CalculateEquilibrium(
                    FlashCalculationType.TemperatureVaporFraction, T_evap, 0, comp, null, 100000.0);
                return flash.CalculatedPressure ?? 100000.0;
            }
            catch
            {
                // Fallback: dew-point pressure at T_evap
                var flash2 = pp.CalculateEquilibrium(
                    FlashCalculationType.TemperatureVaporFraction, T_evap, 1, comp, null, 100000.0);
                return flash2.CalculatedPressure ?? 100000.0;
            }
        }

        private double ResolveCondenserPressure(IPropertyPackage pp, MaterialStream coolingIn)
        {
            double[] comp = GetRefrigerantCompositionArray();

            // Every branch returns either a fixed value or a bubble-point pressure; 1.2e6 Pa
            // serves as the initial guess and as the fallback when a flash returns no pressure.
            switch (CondenserSpecification)
            {
                case CondenserSpec.FixedPressure:
                    return CondenserPressure;

                case CondenserSpec.FixedTemperature:
                    double Tcond = CondenserTemperature;
                    var flash1 = pp.CalculateEquilibrium(
                        FlashCalculationType.TemperatureVaporFraction, Tcond, 0, comp, null, 1200000.0);
                    return flash1.CalculatedPressure ?? 1200000.0;

                case CondenserSpec.ApproachDeltaT:
                    // Example: cooling water at 303.15 K with a 5 K approach leads to a
                    // bubble-point flash at 308.15 K.
                    double Tfluid = coolingIn.GetTemperature() + CondenserApproachDeltaT;
                    var flash2 = pp.CalculateEquilibrium(
                        FlashCalculationType.TemperatureVaporFraction, Tfluid, 0, comp, null, 1200000.0);
                    return flash2.CalculatedPressure ?? 1200000.0;

                // Reached only for an integer stored outside the enum; the condenser switch in
                // ValidateConnections has no default case and lets such a value through to here.
                default:
                    throw new Exception("Unknown CondenserSpec.");
            }
        }

        #endregion

        #region Refrigerant Property Calculations

        private RefrigerantStatePoint CalcSaturatedVapor(IPropertyPackage pp, double P)
        {
            double[] comp = GetRefrigerantCompositionArray();
            // A dew-point flash (vapor fraction 1) at P gives the saturation temperature; 300 K is
            // the guess and also the fallback when no temperature comes back.
            var flash = pp.CalculateEquilibrium(
                FlashCalculationType.PressureVaporFraction, P, 1, comp, null, 300.0);
            double T = flash.CalculatedTemperature ?? 300.0;
            // The state is then evaluated by a PT flash at that temperature, and the vapor
            // fraction is set to 1.0 instead of being taken from a flash.
            return CalcStateFromTP(pp, T, P, 1.0);
        }

        private RefrigerantStatePoint CalcSaturatedLiquid(IPropertyPackage pp, double P)
        {
            double[] comp = GetRefrigerantCompositionArray();
            // Bubble-point counterpart of CalcSaturatedVapor: vapor fraction 0, the same 300 K
            // guess and fallback, and a stored vapor fraction of 0.0.
            var flash = pp.CalculateEquilibrium(
                FlashCalculationType.PressureVaporFraction, P, 0, comp, null, 300.0);
            double T = flash.CalculatedTemperature ?? 300.0;
            return CalcStateFromTP(pp, T, P, 0.0);
        }

        /// <summary>Get enthalpy/entropy from T and P</summary>
        private RefrigerantStatePoint CalcStateFromTP(
            IPropertyPackage pp, double T, double P, double Q)
        {
            double[] comp = GetRefrigerantCompositionArray();
            // Only enthalpy and entropy come from this flash, and absent values become 0;
            // temperature, pressure and the given vapor fraction are copied into the result.
            var flash = pp.CalculateEquilibrium(
                FlashCalculationType.PressureTemperature, P, T, comp, null, 0);
            return new RefrigerantStatePoint
            {
                Temperature    = T,
                Pressure       = P,
                Enthalpy       = flash.CalculatedEnthalpy ?? 0,
                Entropy        = flash.CalculatedEntropy   ?? 0,
                VaporFraction  = Q
            };
        }

        /// <summary>Get T, Q from P and H</summary>
        private RefrigerantStatePoint CalcStateFromPH(
            IPropertyPackage pp, double P, double H_target)
        {
            double[] comp = GetRefrigerantCompositionArray();
            // PH flash used for compressor discharge, mixing and throttling. The enthalpy is kept
            // exactly as requested so the energy balances close, while temperature, entropy and
            // vapor fraction come from the flash.
            var flash = pp.CalculateEquilibrium(
                FlashCalculationType.PressureEnthalpy, P, H_target, comp, null, 300);
            return new RefrigerantStatePoint
            {
                Temperature   = flash.CalculatedTemperature ?? 300,
                Pressure      = P,
                Enthalpy      = H_target,
                Entropy       = flash.CalculatedEntropy ?? 0,
                VaporFraction = flash.GetVaporPhaseMoleFraction()
            };
        }

        /// <summary>
        /// Compute isentropic discharge state from suction state and discharge pressure.
        /// </summary>
        private RefrigerantStatePoint CalcIsentropicDischarge(
            IPropertyPackage pp,
            RefrigerantStatePoint suction,
            double P_dis)
        {
            double[] comp = GetRefrigerantCompositionArray();
            double S_suc = suction.Entropy;

            // Entropy is held at the suction value, with the suction temperature as the starting
            // guess. If the flash returns no enthalpy, the suction enthalpy is kept, which makes
            // that stage's isentropic rise zero.
            var flash = pp.CalculateEquilibrium(
                FlashCalculationType.PressureEntropy,
                P_dis, S_suc, comp, null,
                suction.Temperature); // initial guess

            return new RefrigerantStatePoint
            {
                Temperature   = flash.CalculatedTemperature ?? suction.Temperature,
                Pressure      = P_dis,
                Enthalpy      = flash.CalculatedEnthalpy ?? suction.Enthalpy,
                Entropy       = S_suc,
                VaporFraction = flash.GetVaporPhaseMoleFraction()
            };
        }

        /// <summary>Throttle (isenthalpic) from saturated liquid at high P to lower P</summary>
        private RefrigerantStatePoint CalcFlash(
            IPropertyPackage pp,
            RefrigerantStatePoint liquidIn,
            double P_target)
        {
            // Throttling keeps enthalpy, so the state after the valve is a PH flash at the lower
            // pressure with the inlet enthalpy.
            return CalcStateFromPH(pp, P_target, liquidIn.Enthalpy);
        }

        /// <summary>
        /// Returns the process fluid's enthalpy at the outlet stream's temperature (the target);
        /// if it cannot be read, the process inlet enthalpy is used.
        /// </summary>
        private double CalcProcessOutletEnthalpy(MaterialStream processIn, MaterialStream processOut)
        {
            // The outlet stream's temperature is read as the target, so the process outlet must
            // carry a temperature before the chiller runs.
            try
            {
                return processIn.GetMassEnthalpyAt(processOut.Phases[0].Properties.temperature.Value, true);  // specific enthalpy [kJ/kg]
            }
            catch
            {
                return processIn.GetMassEnthalpy();
            }
        }

        #endregion

        #region Stream Setting

        private void SetProcessOutlet(MaterialStream processIn,
                                       MaterialStream processOut,
                                       double H_out)
        {
            // Outlet pressure equals inlet pressure.
            double P_out = processIn.GetPressure();
            // The process outlet is set at the inlet pressure; no pressure drop is modeled.
            if (P_out <= 0 || double.IsNaN(P_out) || double.IsInfinity(P_out))
                throw new Exception(
                    $"VaporCompressionChiller: Process outlet pressure is invalid ({P_out} Pa).");
            if (double.IsNaN(H_out) || double.IsInfinity(H_out))
                throw new Exception(
                    $"VaporCompressionChiller: Process outlet enthalpy is invalid ({H_out} kJ/kg).");

            // Composition and molar flow are copied unchanged and only the enthalpy changes. The
            // PH flash spec makes the stream's own Calculate derive the outlet temperature and
            // phases from pressure and enthalpy.
            processOut.SetOverallMolarComposition(processIn.GetOverallComposition());
            processOut.SetMolarFlow(processIn.GetMolarFlow());
            processOut.SetPressure(P_out);
            processOut.SetMassEnthalpy(H_out);
            processOut.SetFlashSpec("PH");
            processOut.Calculate();
        }

        private void SetCoolingFluidOutlet(MaterialStream coolingIn,
                                            MaterialStream coolingOut,
                                            double Q_cond)
        {
            // Outlet pressure equals inlet pressure.
            double P_out = coolingIn.GetPressure();
            if (P_out <= 0 || double.IsNaN(P_out) || double.IsInfinity(P_out))
                throw new Exception(
                    $"VaporCompressionChiller: Cooling fluid outlet pressure is invalid ({P_out} Pa).");

            // The enthalpy is specific (kJ/kg), so the duty is divided by mass flow below, not by
            // the molar flow checked here.
            double hIn = coolingIn.GetMassEnthalpy();       // kJ/kg
            double m_dot = coolingIn.GetMolarFlow();        // mol/s
            if (m_dot <= 0 || double.IsNaN(m_dot) || double.IsInfinity(m_dot))
                throw new Exception(
                    $"VaporCompressionChiller: Cooling fluid molar flow is invalid ({m_dot} mol/s).");

            // The outlet enthalpy is the inlet value plus duty over mass flow. Example: Q_cond = 60 000 W
            // and 2 kg/s add 30 kJ/kg to the inlet value. The flow check above keeps this
            // division finite.
            double H_out = hIn + Q_cond / 1000.0 / coolingIn.GetMassFlow();
            if (double.IsNaN(H_out) || double.IsInfinity(H_out))
                throw new Exception(
                    $"VaporCompressionChiller: Cooling fluid outlet enthalpy is invalid ({H_out} kJ/kg). " +
                    $"Q_cond = {Q_cond:F0} W, flow = {m_dot:F4} mol/s.");

            // Same copy-and-flash sequence as the process outlet: composition, flow and pressure
            // unchanged, a new enthalpy, then a PH flash.
            coolingOut.SetOverallMolarComposition(coolingIn.GetOverallComposition());
            coolingOut.SetMolarFlow(coolingIn.GetMolarFlow());
            coolingOut.SetPressure(P_out);
            coolingOut.SetMassEnthalpy(H_out);
            coolingOut.SetFlashSpec("PH");
            coolingOut.Calculate();
        }

        #endregion

        #region Utility Methods

        /// <summary>
        /// Maps the name→fraction dictionary onto the flowsheet compound order that the property
        /// package flashes expect, so the array always has one slot per flowsheet compound.
        /// </summary>
        private double[] GetRefrigerantCompositionArray()
        {
            var comp = RefrigerantComposition;
            var compounds = this.FlowSheet.SelectedCompounds.Values.ToList();
            double[] arr = new double[compounds.Count];

            foreach (var kv in comp)
            {
                // Names are matched ignoring case, and names not in the flowsheet are dropped. Two
                // keys that differ only by case land in the same slot, and the later one wins.
                int idx = compounds.FindIndex(c => string.Equals(c.Name, kv.Key, StringComparison.OrdinalIgnoreCase));
                if (idx >= 0)
                    arr[idx] = kv.Value;
            }

            // Normalizes the fractions to sum to 1. Example: {A: 3, B: 1} becomes 0.75 and 0.25.
            // If nothing matched, the all-zero array is returned as it is.
            double sum = arr.Sum();
            if (sum > 0)
                for (int i = 0; i < arr.Length; i++)
                    arr[i] /= sum;

            return arr;
        }

        private IPropertyPackage ResolveRefrigerantPropertyPackage()
        {
            // A blank name returns the first package in the flowsheet's collection; First throws
            // if the flowsheet has none.
            string propPack = RefrigerantPropertyPackage;
            if (string.IsNullOrWhiteSpace(propPack))
                return this.FlowSheet.PropertyPackages.Values.First();

            // Find by tag
            foreach (var pp in this.FlowSheet.PropertyPackages.Values)
            {
                // Tags are compared case-insensitively and the first match wins; when nothing
                // matches, the exception below is thrown.
                if (string.Equals(pp.Tag, propPack, StringComparison.OrdinalIgnoreCase))
                    return pp;
            }

            throw new Exception(
                $"VaporCompressionChiller: Property package '{propPack}' not found in flowsheet.");
        }

        private void ValidateConnections()
        {
            // Connector checks come first because GetProcessIn and GetCoolingFluidIn below rely on
            // attached connectors.
            if (!GraphicObject.InputConnectors[0].IsAttached)
                throw new Exception("VaporCompressionChiller: Process inlet stream not connected.");
            if (!GraphicObject.InputConnectors[1].IsAttached)
                throw new Exception("VaporCompressionChiller: Cooling fluid inlet stream not connected.");
            if (!GraphicObject.OutputConnectors[0].IsAttached)
                throw new Exception("VaporCompressionChiller: Process outlet stream not connected.");
            if (!GraphicObject.OutputConnectors[1].IsAttached)
                throw new Exception("VaporCompressionChiller: Cooling fluid outlet stream not connected.");

            // Reachable only with a value stored around the clamping setter, such as one placed
            // straight into Parameters.
            int N = NumberOfStages;
            if (N < 1 || N > 3)
                throw new Exception($"VaporCompressionChiller: NumberOfStages must be 1, 2, or 3. Got {N}.");

            // Only presence is checked here, not whether any name matches a flowsheet compound.
            if (RefrigerantComposition == null || RefrigerantComposition.Count == 0)
                throw new Exception("VaporCompressionChiller: Refrigerant composition not defined.");

            // ── Stream state validation (inlet streams must be at real operating conditions) ──
            var processIn = GetProcessIn();   // already validated as attached above

            // Process inlet must have a valid temperature > 0 K and finite pressure.
            if (processIn != null)
            {
                // These checks run only when the getter returned a MaterialStream; for an attached
                // object of another type it returns null and they are skipped.
                double Tproc = processIn.GetTemperature();
                if (Tproc <= 0 || double.IsNaN(Tproc) || double.IsInfinity(Tproc))
                    throw new Exception(
                        $"VaporCompressionChiller: Process inlet temperature is invalid ({Tproc} K).");
                double Pproc = processIn.GetPressure();
                if (Pproc <= 0 || double.IsNaN(Pproc) || double.IsInfinity(Pproc))
                    throw new Exception(
                        $"VaporCompressionChiller: Process inlet pressure is invalid ({Pproc} Pa).");
                // A positive mass flow keeps the evaporator duty from being zero, which Calculate
                // would otherwise reject with a less specific message.
                double mProc = processIn.GetMassFlow();
                if (mProc <= 0 || double.IsNaN(mProc) || double.IsInfinity(mProc))
                    throw new Exception(
                        $"VaporCompressionChiller: Process inlet mass flow must be positive (got {mProc} kg/s).");
            }

            var coolingIn = GetCoolingFluidIn();   // already validated as attached above

            // Cooling fluid inlet must have valid temperature and pressure.
            if (coolingIn != null)
            {
                double Tcool = coolingIn.GetTemperature();
                if (Tcool <= 0 || double.IsNaN(Tcool) || double.IsInfinity(Tcool))
                    throw new Exception(
                        $"VaporCompressionChiller: Cooling fluid inlet temperature is invalid ({Tcool} K).");
                double Pcool = coolingIn.GetPressure();
                if (Pcool <= 0 || double.IsNaN(Pcool) || double.IsInfinity(Pcool))
                    throw new Exception(
                        $"VaporCompressionChiller: Cooling fluid inlet pressure is invalid ({Pcool} Pa).");
                // The cooling side's molar flow is checked here and again in
                // SetCoolingFluidOutlet.
                double mCool = coolingIn.GetMolarFlow();
                if (mCool <= 0 || double.IsNaN(mCool) || double.IsInfinity(mCool))
                    throw new Exception(
                        $"VaporCompressionChiller: Cooling fluid molar flow must be positive (got {mCool} mol/s).");
            }

            // Evaporator specification validation
            if (EvaporatorSpecification == EvaporatorSpec.Temperature)
            {
                // Only the active evaporator value is checked; the inactive one is not.
                double Tevap = EvaporatorTemperature;
                if (Tevap <= 0 || double.IsNaN(Tevap) || double.IsInfinity(Tevap))
                    throw new Exception(
                        $"VaporCompressionChiller: Evaporator temperature must be positive (got {Tevap} K).");
            }
            else // Pressure
            {
                double Pevap = EvaporatorPressure;
                if (Pevap <= 0 || double.IsNaN(Pevap) || double.IsInfinity(Pevap))
                    throw new Exception(
                        $"VaporCompressionChiller: Evaporator pressure must be positive (got {Pevap} Pa).");
            }

            // Condenser specification validation
            switch (CondenserSpecification)
            {
                // No default branch: an unknown spec value passes here and is rejected in
                // ResolveCondenserPressure.
                case CondenserSpec.FixedTemperature:
                {
                    double Tcond = CondenserTemperature;
                    if (Tcond <= 0 || double.IsNaN(Tcond) || double.IsInfinity(Tcond))
                        throw new Exception(
                            $"VaporCompressionChiller: Condenser temperature must be positive (got {Tcond} K).");
                    break;
                }
                case CondenserSpec.FixedPressure:
                {
                    double Pcond = CondenserPressure;
                    if (Pcond <= 0 || double.IsNaN(Pcond) || double.IsInfinity(Pcond))
                        throw new Exception(
                            $"VaporCompressionChiller: Condenser pressure must be positive (got {Pcond} Pa).");
                    break;
                }
                case CondenserSpec.ApproachDeltaT:
                {
                    double appDT = CondenserApproachDeltaT;
                    if (appDT <= 0 || double.IsNaN(appDT) || double.IsInfinity(appDT))
                        throw new Exception(
                            $"VaporCompressionChiller: Condenser approach ΔT must be positive (got {appDT} K).");
                    break;
                }
            }

            // Efficiency range validation
            var isEta = IsentropicEfficiencies;
            var meEta = MechanicalEfficiencies;
            // Only the first N stages are checked, so unused stage efficiencies may hold any
            // value. Efficiencies must lie in (0, 1]; zero would make the actual work and the
            // shaft power infinite.
            for (int i = 0; i < N; i++)
            {
                if (isEta[i] <= 0 || isEta[i] > 1.0 || double.IsNaN(isEta[i]))
                    throw new Exception(
                        $"VaporCompressionChiller: Isentropic efficiency for stage {i + 1} must be between 0 and 1 (got {isEta[i]}).");
                if (meEta[i] <= 0 || meEta[i] > 1.0 || double.IsNaN(meEta[i]))
                    throw new Exception(
                        $"VaporCompressionChiller: Mechanical efficiency for stage {i + 1} must be between 0 and 1 (got {meEta[i]}).");
            }
        }

        #endregion

        #region Compressor Sizing

        /// <summary>
        /// Works from the already scaled stage results, so the volumetric flows are absolute
        /// values.
        /// </summary>
        private List<CompressorSizingResult> CalcCompressorSizing(
            IPropertyPackage refPP,
            List<StageResult> stages)
        {
            var results = new List<CompressorSizingResult>();
            var types   = CompressorTypes;
            var clRatios = ClearanceRatios;
            var speeds  = CompressorSpeeds;

            // Refrigerant composition as fraction vector
            double[] comp = GetRefrigerantCompositionArray();

            // Approximate molar mass of refrigerant [kg/mol]
            double MW_ref = CalcMixtureMolarMass(comp);

            foreach (var stage in stages)
            {
                // Stage numbers are 1-based, so idx picks the matching element of the
                // three-element type, clearance and speed arrays.
                int idx = stage.StageNumber - 1;
                RefrigerantStatePoint suc   = stage.Suction;
                RefrigerantStatePoint disAct = stage.DischargeActual;

                // Suction volumetric flow
                double Z        = refPP.AUX_Z(comp, suc.Temperature, suc.Pressure, PhaseName.Vapor);
                double R_univ   = 8.314; // J/(mol·K)
                double v_suc    = Z * R_univ * suc.Temperature / suc.Pressure; // m³/mol
                double Q_suc    = stage.MolarFlowRate * v_suc; // m³/s (mol flow × specific volume)

                // Suction density is the ideal-gas value P/(R·T)·MW without Z, while the
                // volumetric flow above includes Z.
                var sizing = new CompressorSizingResult
                {
                    StageNumber        = stage.StageNumber,
                    Type               = types[idx],
                    ActualVolumetricFlow = Q_suc,
                    MolarMass          = MW_ref,
                    SuctionDensity     = suc.Pressure / (R_univ * suc.Temperature) * MW_ref
                };

                double T1 = suc.Temperature;
                double T2s = stage.DischargeIsentropic.Temperature;
                double T2a = disAct.Temperature;
                // The polytropic index below is clamped. Example: PR 2.449 with T2s/T1 = 1.2 gives
                // ln 2.449 / ln 1.2 + 1 ≈ 5.91, which lies outside 1.05–1.8, so 1.3 is used.
                double PR  = stage.PressureRatio;

                // Polytropic index from the isentropic discharge temperature
                double n_poly = Math.Log(PR) / Math.Log(T2s / T1) + 1.0;
                // Clamp to reasonable range
                if (n_poly < 1.05 || n_poly > 1.8) n_poly = 1.3;

                // Polytropic efficiency: η_p = [(n-1)/n × ln(PR)] / ln(T2a/T1)
                double etaP = (n_poly - 1.0) / n_poly * Math.Log(PR) / Math.Log(T2a / T1);
                // Outside (0, 1] the polytropic efficiency falls back to 98 % of the stage
                // isentropic efficiency; 0.75 gives 0.735.
                if (etaP <= 0 || etaP > 1.0) etaP = stage.IsentropicEfficiency * 0.98;

                // Efficiency-corrected exponent m = η_p·n/(n-1) and index n_p = m/(m-1)
                double m_poly = etaP * n_poly / (n_poly - 1.0);
                // Example: n = 1.3 and η_p = 0.8 give m ≈ 3.467 and a corrected index of about
                // 1.405. That index drives both the work and the volumetric efficiency.
                double n_corr = m_poly / (m_poly - 1.0);

                // Polytropic work per unit mass (J/kg)
                double Wp    = R_univ * T1 / MW_ref * m_poly
                               * (Math.Pow(PR, (n_corr - 1.0) / n_corr) - 1.0);

                // Polytropic head (m)
                double Hp    = Wp / 9.80665; // m

                // PolytropicHead holds the specific work in J/kg, and PolytropicHeadMeters holds
                // the same value divided by standard gravity. AppendResults prints the first
                // divided by 1000 as kJ/kg.
                sizing.PolytropicIndex = n_corr;
                sizing.PolytropicHead  = Wp;
                sizing.PolytropicHeadMeters = Hp;
                sizing.PolytropicEfficiency = etaP;

                // Each stage sets the fields of one branch only: centrifugal stages get
                // SpecificSpeed, and every other type gets the clearance, volumetric efficiency
                // and displacement.
                if (types[idx] == CompressorType.Centrifugal)
                {
                    // Specific speed Ns = N_rpm/60 × sqrt(Q) / H^0.75
                    double N_rps  = speeds[idx] / 60.0;
                    // Example: 3000 rpm is 50 rev/s. With 0.0129 m³/s and a head of 2000 m the
                    // result is 50 × 0.1136 / 299.1 ≈ 0.019.
                    double Ns     = N_rps * Math.Sqrt(Q_suc) / Math.Pow(Hp, 0.75);
                    sizing.SpecificSpeed = Ns;
                }
                else
                {
                    // Reciprocating volumetric efficiency
                    // η_v = 1 + C - C × (p_d/p_s)^(1/n)
                    double c   = clRatios[idx];
                    // Example: clearance 0.05, PR 2.449 and index 1.405 give 2.449^(1/1.405) ≈
                    // 1.892, so η_v ≈ 1.05 − 0.0946 ≈ 0.955.
                    double eta_v = 1.0 + c - c * Math.Pow(PR, 1.0 / n_corr);
                    // Clamped to 0.5–0.99, so the displacement Q/η_v stays bounded even for high
                    // ratios or large clearances.
                    eta_v = Math.Max(0.5, Math.Min(eta_v, 0.99));

                    // Required displacement volume
                    double V_disp = Q_suc / eta_v;

                    sizing.ClearanceRatio             = c;
                    sizing.VolumetricEfficiency       = eta_v;
                    sizing.DisplacementVolume         = V_disp;
                }

                results.Add(sizing);
            }

            return results;
        }

        #endregion

        #region Heat Exchanger Sizing

        /// <summary>
        /// Counter-current layout: the hot end pairs the process inlet with the refrigerant outlet,
        /// and the cold end pairs the process outlet with the refrigerant inlet.
        /// </summary>
        private HeatExchangerSizingResult CalcEvaporatorSizing(
            MaterialStream processIn,
            MaterialStream processOut,
            RefrigerantStatePoint refOut,   // evaporator outlet (at P_evap)
            RefrigerantStatePoint refIn)     // evaporator inlet (after expansion)
        {
            // Reads the EvaporatorDuty set by Calculate, so this runs after the energy balance.
            double Q = EvaporatorDuty;

            double T_ref_in  = refIn.Temperature;
            double T_ref_out = refOut.Temperature;
            double T_fluid_in  = processIn.GetTemperature();
            double T_fluid_out = processOut.GetTemperature();

            // Determine flow arrangement (counter-flow assumed: fluid in at cold end)
            double dT1 = T_fluid_in  - T_ref_out;   // hot end
            double dT2 = T_fluid_out - T_ref_in;    // cold end
            // Example: process 285 K → 280 K against refrigerant entering at 258 K and leaving at
            // 258.15 K gives end differences of 26.85 K and 22 K and an LMTD of about 24.3 K.
            double LMTD = CalcLMTD(dT1, dT2);

            // Estimate U-value
            double Mw_mol = CalcMixtureMolarMass(GetRefrigerantCompositionArray()) * 1000.0; // g/mol
            // The reduced pressure is the evaporator pressure (the first interstage entry) over a
            // mole-weighted critical pressure. It is clamped to 0.001–0.99 so that −log10 of it
            // stays positive and finite.
            double P_crit_ref = EstimateCriticalPressure();
            double Pr_evap    = InterstagePressures[0] / P_crit_ref;
            Pr_evap           = Math.Max(0.001, Math.Min(Pr_evap, 0.99));

            // h_ref (nucleate boiling): Cooper correlation with heat flux q = h·LMTD,
            // solved for h (exponent 1/0.33)
            double h_ref  = Math.Pow(55.0 * Math.Pow(Pr_evap, 0.12) * Math.Pow(-Math.Log10(Pr_evap), -0.55)
                                     * Math.Pow(Mw_mol, -0.5) * Math.Pow(Math.Abs(LMTD), 0.67),
                                     3.0303030303030303);
            // The boiling coefficient is bounded to 500–15000 W/m²K, whatever the correlation
            // returns.
            h_ref         = Math.Max(500.0, Math.Min(h_ref, 15000.0));

            // Process-side convection coefficient: user override or default value
            double h_proc;
            double hPrSideOverride = EvaporatorProcessSideH_Override;
            if (hPrSideOverride > 0)
                h_proc = hPrSideOverride;
            else
            {
                 h_proc = 2000.0;
            }

            // Combined U-value: resistances in series
            // 1/U = 1/h_proc + 1/h_ref + R_f
            double UR = 1.0 / (1.0 / h_ref + 1.0 / h_proc + EvaporatorFoulingResistance);
            double Uov = EvaporatorU_Override;
            bool overridden = Uov > 0;
            // An override replaces the series value entirely, fouling included; U_overridden
            // records which value was used.
            double U = overridden ? Uov : UR;  // W/(m²·K)

            // Area from Q = U·A·LMTD. Example: 20000 W with U = 800 W/m²K and LMTD = 24.3 K gives
            // about 1.03 m².
            double area = Q / (U * LMTD);

            return new HeatExchangerSizingResult
            {
                Name               = "Evaporator",
                Type               = EvaporatorHXType,
                Duty               = Q,
                LMTD               = LMTD,
                U_refrigerant      = h_ref,
                U_processSide      = h_proc,
                U_overall          = U,
                U_overridden       = overridden,
                Area               = area,
                T_ref_in           = T_ref_in,
                T_ref_out          = T_ref_out,
                T_fluid_in         = T_fluid_in,
                T_fluid_out        = T_fluid_out,
                FoulingResistance  = EvaporatorFoulingResistance
            };
        }

        /// <summary>
        /// Counter-current layout again: the refrigerant inlet (the hottest point, the last
        /// discharge) faces the cooling outlet, and the refrigerant outlet faces the cooling inlet.
        /// </summary>
        private HeatExchangerSizingResult CalcCondenserSizing(
            MaterialStream coolingIn,
            MaterialStream coolingOut,
            RefrigerantStatePoint refOut,   // condenser outlet (saturated liquid)
            RefrigerantStatePoint refIn)    // last compressor discharge (superheated)
        {
            // Uses CondenserDuty and the cooling outlet temperature calculated in
            // SetCoolingFluidOutlet, so this runs after both.
            double Q = CondenserDuty;

            double T_ref_in  = refIn.Temperature;
            double T_ref_out = refOut.Temperature;
            double T_fluid_in  = coolingIn.GetTemperature();
            double T_fluid_out = coolingOut.GetTemperature();

            // Example: discharge 330 K, cooling out 305 K, condensate 318 K and cooling in 300 K
            // give 25 K and 18 K, for an LMTD of about 21.3 K.
            double dT1 = T_ref_in  - T_fluid_out;
            double dT2 = T_ref_out - T_fluid_in;
            double LMTD = CalcLMTD(dT1, dT2);

            // Condenser refrigerant-side: Shah correlation
            double P_crit_ref = EstimateCriticalPressure();
            // The last interstage pressure is the condenser pressure; the same reduced-pressure
            // clamp as the evaporator's applies.
            double Pr_cond    = InterstagePressures[InterstagePressures.Length - 1] / P_crit_ref;
            Pr_cond           = Math.Max(0.001, Math.Min(Pr_cond, 0.99));
            double h_ref      = EstimateShahCondensation(Pr_cond);
            // The condensing coefficient is bounded to 500–10000 W/m²K, a lower cap than the
            // evaporator's.
            h_ref             = Math.Max(500.0, Math.Min(h_ref, 10000.0));

            // Cooling-fluid side: user override, otherwise a default of 80 or 4000 W/m²K
            double h_cool;
            double hCoolOverride = CondenserCoolingSideH_Override;
            if (hCoolOverride > 0)
                h_cool = hCoolOverride;
            else
            {
                // Without an override, the cooling-side coefficient is one of two fixed values, 80
                // or 4 000 W/m²K. A fluid whose density (mass over volumetric flow) is below 5 kg/m³
                // is a gas such as air and takes 80; a liquid such as water takes 4 000.
                h_cool = coolingIn.GetMassFlow() / coolingIn.GetVolumetricFlow()
                    < 5.0 ? 80.0 : 4000.0;
            }

            // Series combination of refrigerant-side, cooling-side and fouling resistances
            double UR = 1.0 / (1.0 / h_ref + 1.0 / h_cool + CondenserFoulingResistance);
            double Uov = CondenserU_Override;
            bool overridden = Uov > 0;
            double U = overridden ? Uov : UR;

            // Same area relation as the evaporator, here with the condenser duty, which includes
            // the shaft work.
            double area = Q / (U * LMTD);

            return new HeatExchangerSizingResult
            {
                Name               = "Condenser",
                Type               = CondenserHXType,
                Duty               = Q,
                LMTD               = LMTD,
                U_refrigerant      = h_ref,
                U_processSide      = h_cool,
                U_overall          = U,
                U_overridden       = overridden,
                Area               = area,
                T_ref_in           = T_ref_in,
                T_ref_out          = T_ref_out,
                T_fluid_in         = T_fluid_in,
                T_fluid_out        = T_fluid_out,
                FoulingResistance  = CondenserFoulingResistance
            };
        }

        private static double CalcLMTD(double dT1, double dT2)
        {
            // Nearly equal end differences return dT1 directly, which avoids the 0/0 that ln(1)
            // would produce.
            if (Math.Abs(dT1 - dT2) < 1e-6)
                return dT1; // arithmetic mean approximation
            // A temperature cross at either end makes the logarithm undefined, so it is reported
            // instead of sized.
            if (dT1 <= 0 || dT2 <= 0)
                throw new Exception(
                    $"VaporCompressionChiller: Non-positive temperature difference in LMTD " +
                    $"(dT1={dT1:F2} K, dT2={dT2:F2} K). Check stream temperatures.");
            // Example: 20 K and 10 K give 10 / ln 2 ≈ 14.43 K.
            return (dT1 - dT2) / Math.Log(dT1 / dT2);
        }

        private static double EstimateShahCondensation(double Pr)
        {
            // Example: a reduced pressure of 0.3 gives 0.3^0.38 ≈ 0.633, so 800 × (0.55 + 3.302) ≈
            // 3082 W/m²K.
            return 800.0 * (0.55 + 2.09 / Math.Pow(Pr, 0.38));
        }

        /// <summary>
        /// Pairs z[i] with the i-th flowsheet compound, stops at the shorter of the two lists, and
        /// converts g/mol to kg/mol.
        /// </summary>
        private double CalcMixtureMolarMass(double[] z)
        {
            var comps = this.FlowSheet.SelectedCompounds.Values.ToList();
            double mw = 0;
            // z must follow the flowsheet compound order, because index i is paired with compound
            // i.
            for (int i = 0; i < z.Length && i < comps.Count; i++)
                mw += z[i] * comps[i].Molar_Weight / 1000.0; // g/mol → kg/mol
            return mw > 0 ? mw : 0.044; // default 44 g/mol (propane-like)
        }

        private double EstimateCriticalPressure()
        {
            double[] comp = GetRefrigerantCompositionArray();
            var compounds = this.FlowSheet.SelectedCompounds.Values.ToList();
            // Mole-weighted critical pressure. Compounds without a positive critical pressure add
            // nothing, so their fraction drops out of the sum. Example: two halves at 4.25e6 and
            // 3.63e6 Pa give 3.94e6 Pa; with nothing usable, 4e6 Pa is returned.
            double Pc = 0;
            for (int i = 0; i < comp.Length && i < compounds.Count; i++)
            {
                double pci = compounds[i].Critical_Pressure; // Pa
                if (pci > 0) Pc += comp[i] * pci;
            }
            return Pc > 0 ? Pc : 4e6;
        }

        #endregion

        #region Results Assembly

        /// <summary>
        /// Builds a plain-text report from the stored results and hands it to the base class's
        /// debug output. It reads only properties, so it must follow every assignment in Calculate.
        /// </summary>
        private void AppendResults()
        {
            var sb = new StringBuilder();
            sb.AppendLine("=== Vapor Compression Chiller Results ===");
            sb.AppendLine($"  Stages            : {NumberOfStages}");
            sb.AppendLine($"  Evaporator duty   : {EvaporatorDuty / 1000:F2} kW");
            sb.AppendLine($"  Condenser duty    : {CondenserDuty  / 1000:F2} kW");
            sb.AppendLine($"  Total shaft power : {TotalShaftPower / 1000:F2} kW");
            sb.AppendLine($"  COP               : {COP:F3}");
            sb.AppendLine($"  Refrigerant flow  : {RefrigerantMolarFlow:F4} mol/s");
            sb.AppendLine();

            // Pressure chain
            sb.AppendLine("  Interstage pressures:");
            // Pressures are listed 0-based and in bar (Pa / 1e5), while the results form labels
            // them from 1.
            for (int i = 0; i < InterstagePressures.Length; i++)
                sb.AppendLine($"    P[{i}] = {InterstagePressures[i] / 1e5:F4} bar");
            sb.AppendLine();

            // Per-stage results
            foreach (var sr in StageResults)
            {
                sb.AppendLine($"  Stage {sr.StageNumber}:");
                sb.AppendLine($"    Suction    : {sr.Suction}");
                sb.AppendLine($"    Discharge  : {sr.DischargeActual}");
                sb.AppendLine($"    Pressure ratio: {sr.PressureRatio:F3}");
                sb.AppendLine($"    Shaft power   : {sr.ShaftPower / 1000:F2} kW");
            }

            // Economizers
            foreach (var ec in EconomizerResults)
            {
                sb.AppendLine($"  Economizer after stage {ec.Position}:");
                sb.AppendLine($"    Flash vapor fraction : {ec.VaporFractionFlash:F4} mol/mol");
                sb.AppendLine($"    Vapor injected       : {ec.VaporFlowInjected:F4} mol/s");
            }

            // Compressor sizing
            sb.AppendLine();
            sb.AppendLine("=== Sizing Results ===");
            foreach (var cs in CompressorSizing)
            {
                sb.AppendLine($"  Compressor Stage {cs.StageNumber} ({cs.Type}):");
                // Volumetric values are printed per hour by multiplying m³/s by 3600.
                sb.AppendLine($"    Suction volumetric flow : {cs.ActualVolumetricFlow * 3600:F2} m³/h");
                sb.AppendLine($"    Suction density         : {cs.SuctionDensity:F3} kg/m³");
                sb.AppendLine($"    Polytropic index n      : {cs.PolytropicIndex:F4}");
                sb.AppendLine($"    Polytropic head         : {cs.PolytropicHead / 1000:F2} kJ/kg  " +
                              $"({cs.PolytropicHeadMeters:F1} m)");
                sb.AppendLine($"    Polytropic efficiency   : {cs.PolytropicEfficiency:P1}");
                // Uses the same type split as CalcCompressorSizing, so only the fields that branch
                // set are printed.
                if (cs.Type == CompressorType.Centrifugal)
                    sb.AppendLine($"    Specific speed Ns       : {cs.SpecificSpeed:F4} (dimensionless)");
                else
                {
                    sb.AppendLine($"    Clearance ratio         : {cs.ClearanceRatio:P1}");
                    sb.AppendLine($"    Volumetric efficiency   : {cs.VolumetricEfficiency:P1}");
                    sb.AppendLine($"    Required displacement   : {cs.DisplacementVolume * 3600:F3} m³/h");
                }
            }

            // Heat exchangers
            sb.AppendLine();
            AppendHXSizing(sb, EvaporatorSizing);
            AppendHXSizing(sb, CondenserSizing);

            // The whole report goes to the base class's AppendDebugLine as one string.
            base.AppendDebugLine(sb.ToString());
        }

        private static void AppendHXSizing(StringBuilder sb, HeatExchangerSizingResult hx)
        {
            // Null results, as after DeCalculate, are skipped.
            if (hx == null) return;

            sb.AppendLine($"  {hx.Name} ({hx.Type}):");
            sb.AppendLine($"    Duty                    : {hx.Duty / 1000:F2} kW");
            sb.AppendLine($"    LMTD                    : {hx.LMTD:F2} K");
            sb.AppendLine($"    h refrigerant side      : {hx.U_refrigerant:F1} W/m²K");
            sb.AppendLine($"    h process/cooling side  : {hx.U_processSide:F1} W/m²K");
            sb.AppendLine($"    U overall               : {hx.U_overall:F1} W/m²K" +
                          (hx.U_overridden ? " (user override)" : " (calculated)"));
            sb.AppendLine($"    Fouling resistance      : {hx.FoulingResistance:G3} m²K/W");
            sb.AppendLine($"    Required area           : {hx.Area:F2} m²");
            // Temperatures are converted from K to °C by subtracting 273.15.
            sb.AppendLine($"    Ref  in/out             : {hx.T_ref_in - 273.15:F1} / {hx.T_ref_out - 273.15:F1} °C");
            sb.AppendLine($"    Fluid in/out            : {hx.T_fluid_in - 273.15:F1} / {hx.T_fluid_out - 273.15:F1} °C");
        }

        /// <summary>
        /// Resets every calculated output to its initial empty value, so reports and forms show no
        /// stale numbers.
        /// </summary>
        public override void DeCalculate()
        {
            StageResults      = new List<StageResult>();
            EconomizerResults = new List<EconomizerResult>();
            CompressorSizing  = new List<CompressorSizingResult>();
            EvaporatorSizing  = null;
            CondenserSizing   = null;
            TotalShaftPower   = 0;
            EvaporatorDuty    = 0;
            CondenserDuty     = 0;
            COP               = 0;
            RefrigerantMolarFlow = 0;
            InterstagePressures = new double[0];
            StatePoints       = new RefrigerantStatePoint[0];

            // Reset outlet streams to empty state — prevents reusing stale values
            // if the user triggers recalculation without changing the plant.
            try { GetProcessOut()?.ClearAllProps(); } catch { }
            try { GetCoolingFluidOut()?.ClearAllProps(); } catch { }
        }

        #endregion

        #region Graphics

        /// <summary>
        /// Connector order fixes the indices that every stream getter and GetInletEnergyStream use:
        /// inputs 0 process, 1 cooling fluid, 2 shaft power; outputs 0 process, 1 cooling fluid.
        /// </summary>
        public void CreateConnectors()
        {
            float width  = GraphicObject.Width;
            float height = GraphicObject.Height;
            float x      = GraphicObject.X;
            float y      = GraphicObject.Y;

            // Standard layout (required)
            // Input:  Process In (left), Cooling Fluid In (right)
            // Optional: Shaft Power In (top)
            // Output: Process Out (left), Cooling Fluid Out (right)
            if (GraphicObject.InputConnectors.Count == 3 &&
                GraphicObject.OutputConnectors.Count == 2)
            {
                // With exactly three inputs and two outputs, the existing connectors and their
                // attachments are kept and only repositioned and renamed.
                GraphicObject.InputConnectors[0].Position = new Point(x, y + 0.3f * height);
                GraphicObject.InputConnectors[0].ConnectorName = "Process In";

                GraphicObject.InputConnectors[1].Position = new Point(x + width, y + 0.7f * height);
                GraphicObject.InputConnectors[1].ConnectorName = "Cooling Fluid In";

                GraphicObject.InputConnectors[2].Position = new Point(x + 0.5f * width, y);
                GraphicObject.InputConnectors[2].ConnectorName = "Shaft Power In";

                GraphicObject.OutputConnectors[0].Position = new Point(x, y + 0.7f * height);
                GraphicObject.OutputConnectors[0].ConnectorName = "Process Out";

                GraphicObject.OutputConnectors[1].Position = new Point(x + width, y + 0.3f * height);
                GraphicObject.OutputConnectors[1].ConnectorName = "Cooling Fluid Out";
            }
            else
            {
                // Fresh creation
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position      = new Point(x, y + 0.3f * height),
                    Type          = ConType.ConIn,
                    Direction     = ConDir.Right,
                    ConnectorName = "Process In"
                });
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position      = new Point(x + width, y + 0.7f * height),
                    Type          = ConType.ConIn,
                    Direction     = ConDir.Left,
                    ConnectorName = "Cooling Fluid In"
                });
                // The shaft power connector enters from the top and is the only one marked as an
                // energy connector.
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position        = new Point(x + 0.5f * width, y),
                    Type            = ConType.ConIn,
                    Direction       = ConDir.Down,
                    ConnectorName   = "Shaft Power In",
                    IsEnergyConnector = true
                });
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    Position      = new Point(x, y + 0.7f * height),
                    Type          = ConType.ConOut,
                    Direction     = ConDir.Left,
                    ConnectorName = "Process Out"
                });
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    Position      = new Point(x + width, y + 0.3f * height),
                    Type          = ConType.ConOut,
                    Direction     = ConDir.Right,
                    ConnectorName = "Cooling Fluid Out"
                });
            }

            // The generic energy connector is switched off because shaft power comes in through
            // input 2 instead.
            GraphicObject.EnergyConnector.Active = false;
        }

        /// <summary>
        /// Draw mode 2 draws a bitmap, mode 1 an outline silhouette, and any other value the filled
        /// vector icon.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;

            if (GraphicObject.DrawMode == 2)
            {
                // Try to load icon image; fall back to vector icon if unavailable
                if (_photoImage == null)
                {
                    // The resource bitmap is saved as a PNG to a temporary file and decoded into
                    // an SKImage, which is cached in _photoImage so later draws skip this step.
                    // Any exception during the load is swallowed.
                    try
                    {
                        var bmp = Properties.Resources.vapor_compression_chiller;
                        if (bmp != null)
                        {
                            _photoImagePath = Path.GetTempFileName();
                            bmp.Save(_photoImagePath, ImageFormat.Png);
                            using (var fs = new FileStream(_photoImagePath, FileMode.Open))
                            using (var skb = SKBitmap.Decode(fs))
                                _photoImage = SKImage.FromBitmap(skb);
                        }
                    }
                    catch { }

                    // Without an image the vector icon is drawn and the method returns, so the
                    // next draw tries the load again.
                    if (_photoImage == null)
                    {
                        // Fall back to vector icon
                        DrawVCCIcon(canvas, GraphicObject.X, GraphicObject.Y,
                                    GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }

                // Clean up temp file
                try { if (File.Exists(_photoImagePath)) File.Delete(_photoImagePath); } catch { }

                // High filter quality smooths the scaling of the cached image into the object's
                // rectangle.
                using (var paint = new SKPaint()
                {
                    IsAntialias = GlobalSettings.Settings.DrawingAntiAlias,
                    FilterQuality = SKFilterQuality.High
                })
                {
                    canvas.DrawImage(_photoImage,
                        new SKRect(GraphicObject.X, GraphicObject.Y,
                                   GraphicObject.X + GraphicObject.Width,
                                   GraphicObject.Y + GraphicObject.Height),
                        paint);
                }
            }
            else if (GraphicObject.DrawMode == 1)
            {
                DrawVCCSilhouette(canvas, GraphicObject.X, GraphicObject.Y,
                    GraphicObject.Width, GraphicObject.Height);
            }
            else
            {
                DrawVCCIcon(canvas, GraphicObject.X, GraphicObject.Y,
                    GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>
        /// Stroke-only version of the icon body and its three tabs, drawn in black with the same
        /// geometry as DrawVCCIconNew.
        /// </summary>
        private static void DrawVCCSilhouette(SKCanvas canvas, float x, float y, int w, int h)
        {
            using (var paint = new SKPaint
            {
                Color = SKColors.Black,
                StrokeWidth = 1.5f,
                IsStroke = true,
                IsAntialias = GlobalSettings.Settings.DrawingAntiAlias
            })
            {
                // Rounded rectangle (condenser)
                float cMargin = Math.Min(w, h) * 0.05f;
                // A margin of 5 % of the smaller side is taken off each edge. Example: 64×64 gives
                // a margin of 3.2 and an inner box 57.6 wide.
                float cx = x + cMargin, cy = y + cMargin;
                float cw = w - 2 * cMargin, ch = h - 2 * cMargin;
                float cr = Math.Min(cw, ch) * 0.12f;

                var condRect = new SKRect(cx + cw * 0.05f, cy + ch * 0.15f, cx + cw * 0.95f, cy + ch * 0.95f);
                canvas.DrawRoundRect(condRect, cr, cr, paint);

                // 3 stage tabs at top
                float tabW = cw * 0.25f;
                // Always three tabs, whatever NumberOfStages is; each is a quarter of the inner
                // width with a 3 % gap, starting 12 % in. Example: width 57.6 gives tabs 14.4 wide
                // placed 16.128 apart.
                for (int i = 0; i < 3; i++)
                {
                    float tx = cx + cw * 0.12f + i * (tabW + cw * 0.03f);
                    canvas.DrawRect(new SKRect(tx, cy + ch * 0.05f, tx + tabW, cy + ch * 0.15f), paint);
                }
            }
        }

        /// <summary>
        /// Thin wrapper, so both draw paths share one icon routine.
        /// </summary>
        private static void DrawVCCIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            DrawVCCIconNew(canvas, x, y, w, h);
        }

        /// <summary>Icon: rounded body + 3 compressor stage tabs + accent lines.</summary>
        private static void DrawVCCIconNew(SKCanvas canvas, float x, float y, int w, int h)
        {
            var fill = new SKColor(120, 170, 200);
            var border = new SKColor(40, 90, 130);

            // Same margin and inner-box geometry as DrawVCCSilhouette, so the two modes line up.
            float cMargin = Math.Min(w, h) * 0.05f;
            float cx = x + cMargin, cy = y + cMargin;
            float cw = w - 2 * cMargin, ch = h - 2 * cMargin;
            float cr = Math.Min(cw, ch) * 0.12f;

            // ── Condenser (large rectangle) ──
            var condRect = new SKRect(cx + cw * 0.05f, cy + ch * 0.15f,
                cx + cw * 0.95f, cy + ch * 0.95f);
            // The shadow is drawn before the body so that the body covers it.
            IconDrawing.DrawRoundRectShadow(canvas, condRect, cr, cr, border, w, h);
            IconDrawing.DrawVesselRoundRect(canvas, condRect, cr, cr, fill, border);

            // ── 3 compressor stage tabs at top ──
            float tabW = cw * 0.25f;
            for (int i = 0; i < 3; i++)
            {
                float tx = cx + cw * 0.12f + i * (tabW + cw * 0.03f);
                var tabRect = new SKRect(tx, cy + ch * 0.05f, tx + tabW, cy + ch * 0.15f);
                IconDrawing.DrawVesselRect(canvas, tabRect, fill, border);

                // Each tab carries two diagonal lines inset by 2 units, forming an X.
                using (var tickPaint = IconDrawing.CreateBorder(border, 1.2f))
                {
                    canvas.DrawLine(tabRect.Left + 2, tabRect.Top + 2, tabRect.Right - 2, tabRect.Bottom - 2, tickPaint);
                    canvas.DrawLine(tabRect.Right - 2, tabRect.Top + 2, tabRect.Left + 2, tabRect.Bottom - 2, tickPaint);
                }
            }

            // The corner radii of the inner shapes scale with a quarter of the body height.
            float r = condRect.Height * 0.25f;

            var innerTopRect = new SKRect(condRect.Left + condRect.Width * 0.15f,
                condRect.Top + condRect.Height * 0.15f,
                condRect.Right - condRect.Width * 0.15f,
                condRect.Top + condRect.Height * 0.4f);
            IconDrawing.DrawVesselRoundRect(canvas, innerTopRect, r * 0.3f, r * 0.3f,
                fill.WithAlpha(200), border);

            var coilRect = new SKRect(condRect.Left + condRect.Width * 0.1f,
                condRect.Bottom - condRect.Height * 0.35f,
                condRect.Right - condRect.Width * 0.1f,
                condRect.Bottom - condRect.Height * 0.1f);
            IconDrawing.DrawVesselRoundRect(canvas, coilRect, r * 0.2f, r * 0.2f,
                fill.WithAlpha(200), border);

            // Connection arrows
            using (var tickPaint = IconDrawing.CreateBorder(border, 1.8f))
            {
                // Three vertical lines: one from the inner top box up to the top of the body, and
                // two from its lower corners, 10 units in, down to the coil box.
                canvas.DrawLine(innerTopRect.MidX, innerTopRect.Top, innerTopRect.MidX,
                    cy + ch * 0.15f, tickPaint);
                canvas.DrawLine(innerTopRect.Left + 10, innerTopRect.Bottom,
                    innerTopRect.Left + 10, coilRect.Top, tickPaint);
                canvas.DrawLine(innerTopRect.Right - 10, innerTopRect.Bottom,
                    innerTopRect.Right - 10, coilRect.Top, tickPaint);
            }

            // Subtle coil pattern lines
            using (var coilPaint = new SKPaint
            {
                Color = border.WithAlpha(100), Style = SKPaintStyle.Stroke,
                StrokeWidth = 1f, IsAntialias = true
            })
            {
                // Four faint lines at 45, 53, 61 and 69 % of the body height, inset 8 units on
                // each side.
                for (int i = 0; i < 4; i++)
                {
                    float startY = condRect.Top + condRect.Height * (0.45f + i * 0.08f);
                    canvas.DrawLine(condRect.Left + 8, startY, condRect.Right - 8, startY, coilPaint);
                }
            }
        }

        #endregion

        #region Editor Form

        /// <summary>
        /// The cached icon image is not serialized; it is rebuilt on the first draw in bitmap mode.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        private SKImage _photoImage;
        /// <summary>
        /// Path of the temporary PNG used while decoding; Draw deletes that file whenever it still
        /// exists.
        /// </summary>
        private string _photoImagePath = "";

        /// <summary>
        /// A single editor instance per object, not serialized; DisplayEditForm reuses it while it
        /// is open.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        public FormEditorVaporCompressionChiller _editorForm;

        // ---------- PUBLIC API ----------

        public override void DisplayEditForm()
        {
            // A new form is created only when none exists or the previous one was disposed;
            // otherwise the open form is brought to the front.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorVaporCompressionChiller { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                this.FlowSheet.DisplayForm(_editorForm);
            }
            else
            {
                _editorForm.Activate();
            }
        }

        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // UpdateInfo touches UI controls, so a call from another thread is marshalled onto
                // the UI thread.
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(new System.Action(() => _editorForm.UpdateInfo()));
                else
                    _editorForm.UpdateInfo();
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // Clearing the field after Close lets DisplayEditForm create a fresh form next
                // time.
                _editorForm.Close();
                _editorForm = null;
            }
        }

        /// <summary>
        /// Populates the editor panel with buttons that open the parameter,
        /// refrigerant and results sub-forms.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            // The container must be a DynamicLayout. The unit system and number format are
            // captured now and passed to each sub-form when its button is clicked.
            var layout = (DynamicLayout)ctner;

            var su = this.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            var nf = this.FlowSheet.FlowsheetOptions.NumberFormat;

            Common.CreateAndAddLabelRow(layout, "Vapor Compression Chiller");
            Common.CreateAndAddDescriptionRow(layout,
                "Configure cycle parameters, refrigerant composition, and view results in separate sub-forms.", false);

            // Open sub-forms via buttons (tabs cannot nest in this panel)
            Common.CreateAndAddLabelRow(layout, "Cycle Parameters");
            Common.CreateAndAddButtonRow(layout, "Cycle & Equipment Parameters...", null, (btn, ev) => ShowParametersForm(nf, su));

            Common.CreateAndAddLabelRow(layout, "Refrigerant");
            Common.CreateAndAddButtonRow(layout, "Refrigerant Composition...", null, (btn, ev) => ShowRefrigerantForm(nf, su));

            Common.CreateAndAddLabelRow(layout, "Results");
            Common.CreateAndAddButtonRow(layout, "View Results...", null, (btn, ev) => ShowResultsForm(nf, su));
        }

        // ---- Call the solver if the user has enabled auto-solver on editor changes ----

        private void CallSolverIfNeeded()
        {
            // Every editor handler calls this after writing a setting, so a flowsheet
            // recalculation is requested only when the global option is on.
            if (WELNOLIO.GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
                this.FlowSheet.RequestCalculation(null, false);
        }

        // ---- SUB-FORM 1: Cycle & Equipment Parameters (tabbed) ----

        private void ShowParametersForm(string nf, WELNOLIO.Interfaces.IUnitsOfMeasure su)
        {
            // Each tab is a separate container whose Tag becomes the tab title in the tabbed form
            // built at the end.
            var tabStages = Common.GetDefaultContainer(); tabStages.Tag = "Stages";
            var tabEvap = Common.GetDefaultContainer(); tabEvap.Tag = "Evaporator";
            var tabCond = Common.GetDefaultContainer(); tabCond.Tag = "Condenser";
            var tabComp = Common.GetDefaultContainer(); tabComp.Tag = "Compressors";
            var tabHxs  = Common.GetDefaultContainer(); tabHxs.Tag = "Heat Exchangers";

            // -- Tab 1: Stages & Efficiencies --
            Common.CreateAndAddLabelRow(tabStages, "Stages");

            // The selected index is NumberOfStages − 1 clamped to 0–2, and the handler writes
            // index + 1 back.
            Common.CreateAndAddDropDownRow(tabStages, "Number of Stages",
                new List<string> { "1", "2", "3" },
                Math.Max(0, Math.Min(2, NumberOfStages - 1)),
                (dd, e) => { NumberOfStages = dd.SelectedIndex + 1; CallSolverIfNeeded(); });

            // Snapshot of the current efficiencies used for the initial text; the handlers read
            // the property again before changing one element.
            var isEta = IsentropicEfficiencies;
            var meEta = MechanicalEfficiencies;

            Common.CreateAndAddLabelRow(tabStages, "Isentropic Efficiencies (-)");
            // Rows for all three stages are shown whatever the stage count. The handler reads the
            // array, replaces one element and assigns it back, because the getter returns a copy,
            // and it ignores text that is not a valid expression. No range check happens here;
            // ValidateConnections rejects bad values when the unit is calculated.
            Common.CreateAndAddTextBoxRow(tabStages, nf, "Stage 1",
                isEta[0],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = IsentropicEfficiencies; v[0] = tb.Text.ParseExpressionToDouble(); IsentropicEfficiencies = v; CallSolverIfNeeded(); } }, null);
            Common.CreateAndAddTextBoxRow(tabStages, nf, "Stage 2",
                isEta[1],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = IsentropicEfficiencies; v[1] = tb.Text.ParseExpressionToDouble(); IsentropicEfficiencies = v; CallSolverIfNeeded(); } }, null);
            Common.CreateAndAddTextBoxRow(tabStages, nf, "Stage 3",
                isEta[2],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = IsentropicEfficiencies; v[2] = tb.Text.ParseExpressionToDouble(); IsentropicEfficiencies = v; CallSolverIfNeeded(); } }, null);

            Common.CreateAndAddLabelRow(tabStages, "Mechanical Efficiencies (-)");
            Common.CreateAndAddTextBoxRow(tabStages, nf, "Stage 1",
                meEta[0],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = MechanicalEfficiencies; v[0] = tb.Text.ParseExpressionToDouble(); MechanicalEfficiencies = v; CallSolverIfNeeded(); } }, null);
            Common.CreateAndAddTextBoxRow(tabStages, nf, "Stage 2",
                meEta[1],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = MechanicalEfficiencies; v[1] = tb.Text.ParseExpressionToDouble(); MechanicalEfficiencies = v; CallSolverIfNeeded(); } }, null);
            Common.CreateAndAddTextBoxRow(tabStages, nf, "Stage 3",
                meEta[2],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = MechanicalEfficiencies; v[2] = tb.Text.ParseExpressionToDouble(); MechanicalEfficiencies = v; CallSolverIfNeeded(); } }, null);

            Common.CreateAndAddLabelRow(tabStages, "Economizers");
            // Checking sets bit 0x01 and unchecking clears it, leaving the other bit as it was.
            Common.CreateAndAddCheckBoxRow(tabStages, "Economizer after Stage 1",
                (EconomizerMask & 0x01) != 0,
                (chk, e) => { if (chk.Checked == true) EconomizerMask |= 0x01; else EconomizerMask &= ~0x01; CallSolverIfNeeded(); });
            Common.CreateAndAddCheckBoxRow(tabStages, "Economizer after Stage 2",
                (EconomizerMask & 0x02) != 0,
                (chk, e) => { if (chk.Checked == true) EconomizerMask |= 0x02; else EconomizerMask &= ~0x02; CallSolverIfNeeded(); });

            // -- Tab 2: Evaporator Specification --
            Common.CreateAndAddLabelRow(tabEvap, "Evaporator Specification");
            // The dropdown index is cast straight to the enum, so the list order must match the
            // enum order.
            Common.CreateAndAddDropDownRow(tabEvap, "Specification Type",
                new List<string> { "Temperature", "Pressure" },
                (int)EvaporatorSpecification,
                (dd, e) => { EvaporatorSpecification = (EvaporatorSpec)dd.SelectedIndex; CallSolverIfNeeded(); });
            // The box shows the stored kelvin value in the user's temperature unit, and the
            // handler converts entered text back to SI before storing it.
            Common.CreateAndAddTextBoxRow(tabEvap, nf, "Evaporator Temperature (" + su.temperature + ")",
                EvaporatorTemperature.ConvertFromSI(su.temperature),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { EvaporatorTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(tabEvap, nf, "Evaporator Pressure (" + su.pressure + ")",
                EvaporatorPressure.ConvertFromSI(su.pressure),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { EvaporatorPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure); CallSolverIfNeeded(); } });

            // -- Tab 3: Condenser Specification --
            Common.CreateAndAddLabelRow(tabCond, "Condenser Specification");
            // The list order Fixed Temperature, Fixed Pressure, Approach DeltaT must match
            // CondenserSpec, because the index is cast directly.
            Common.CreateAndAddDropDownRow(tabCond, "Specification Type",
                new List<string> { "Fixed Temperature", "Fixed Pressure", "Approach DeltaT" },
                (int)CondenserSpecification,
                (dd, e) => { CondenserSpecification = (CondenserSpec)dd.SelectedIndex; CallSolverIfNeeded(); });
            Common.CreateAndAddTextBoxRow(tabCond, nf, "Condenser Temperature (" + su.temperature + ")",
                CondenserTemperature.ConvertFromSI(su.temperature),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { CondenserTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(tabCond, nf, "Condenser Pressure (" + su.pressure + ")",
                CondenserPressure.ConvertFromSI(su.pressure),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { CondenserPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure); CallSolverIfNeeded(); } });
            // The approach uses the temperature-difference unit rather than the temperature unit,
            // so its conversion applies no offset.
            Common.CreateAndAddTextBoxRow(tabCond, nf, "Approach DeltaT (" + su.deltaT + ")",
                CondenserApproachDeltaT.ConvertFromSI(su.deltaT),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { CondenserApproachDeltaT = tb.Text.ParseExpressionToDouble().ConvertToSI(su.deltaT); CallSolverIfNeeded(); } });

            // -- Tab 4: Compressors --
            Common.CreateAndAddLabelRow(tabComp, "Compressor Types");
            var ct = CompressorTypes;
            // Indices 0 and 1 are cast to CompressorType; as with the efficiencies, the whole
            // array is read, changed and written back.
            Common.CreateAndAddDropDownRow(tabComp, "Stage 1 Type",
                new List<string> { "Centrifugal", "Reciprocating" },
                (int)ct[0],
                (dd, e) => { var t = CompressorTypes; t[0] = (CompressorType)dd.SelectedIndex; CompressorTypes = t; CallSolverIfNeeded(); });
            Common.CreateAndAddDropDownRow(tabComp, "Stage 2 Type",
                new List<string> { "Centrifugal", "Reciprocating" },
                (int)ct[1],
                (dd, e) => { var t = CompressorTypes; t[1] = (CompressorType)dd.SelectedIndex; CompressorTypes = t; CallSolverIfNeeded(); });
            Common.CreateAndAddDropDownRow(tabComp, "Stage 3 Type",
                new List<string> { "Centrifugal", "Reciprocating" },
                (int)ct[2],
                (dd, e) => { var t = CompressorTypes; t[2] = (CompressorType)dd.SelectedIndex; CompressorTypes = t; CallSolverIfNeeded(); });

            Common.CreateAndAddLabelRow(tabComp, "Clearance Ratios (reciprocating)");
            var cr = ClearanceRatios;
            Common.CreateAndAddTextBoxRow(tabComp, nf, "Stage 1", cr[0],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = ClearanceRatios; v[0] = tb.Text.ParseExpressionToDouble(); ClearanceRatios = v; CallSolverIfNeeded(); } }, null);
            Common.CreateAndAddTextBoxRow(tabComp, nf, "Stage 2", cr[1],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = ClearanceRatios; v[1] = tb.Text.ParseExpressionToDouble(); ClearanceRatios = v; CallSolverIfNeeded(); } }, null);
            Common.CreateAndAddTextBoxRow(tabComp, nf, "Stage 3", cr[2],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = ClearanceRatios; v[2] = tb.Text.ParseExpressionToDouble(); ClearanceRatios = v; CallSolverIfNeeded(); } }, null);

            Common.CreateAndAddLabelRow(tabComp, "Compressor Speeds (rpm)");
            var cs = CompressorSpeeds;
            Common.CreateAndAddTextBoxRow(tabComp, nf, "Stage 1", cs[0],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = CompressorSpeeds; v[0] = tb.Text.ParseExpressionToDouble(); CompressorSpeeds = v; CallSolverIfNeeded(); } }, null);
            Common.CreateAndAddTextBoxRow(tabComp, nf, "Stage 2", cs[1],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = CompressorSpeeds; v[1] = tb.Text.ParseExpressionToDouble(); CompressorSpeeds = v; CallSolverIfNeeded(); } }, null);
            Common.CreateAndAddTextBoxRow(tabComp, nf, "Stage 3", cs[2],
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { var v = CompressorSpeeds; v[2] = tb.Text.ParseExpressionToDouble(); CompressorSpeeds = v; CallSolverIfNeeded(); } }, null);

            // -- Tab 5: Heat Exchangers --
            Common.CreateAndAddLabelRow(tabHxs, "Evaporator Sizing");
            // Both dropdowns share the three HX type names, and the displayed index is clamped to
            // 0–2 for stored values outside the list.
            var HxTypes = new List<string> { "Shell & Tube", "Plate & Frame", "Air-Cooled" };
            Common.CreateAndAddDropDownRow(tabHxs, "HX Type",
                HxTypes, Math.Min(2, Math.Max(0, (int)EvaporatorHXType)),
                (dd, e) => { EvaporatorHXType = (HeatExchangerType)dd.SelectedIndex; CallSolverIfNeeded(); });
            // Entered without unit conversion, so the value is taken as W/m²K; 0 keeps the
            // calculated U.
            Common.CreateAndAddTextBoxRow(tabHxs, nf, "U Override (W/m²K, 0 = auto)",
                EvaporatorU_Override,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { EvaporatorU_Override = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(tabHxs, nf, "Fouling Resistance (m²K/W)",
                EvaporatorFoulingResistance,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { EvaporatorFoulingResistance = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(tabHxs, nf, "Process-Side h Override (W/m²K)",
                EvaporatorProcessSideH_Override,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { EvaporatorProcessSideH_Override = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            Common.CreateAndAddLabelRow(tabHxs, "Condenser Sizing");
            Common.CreateAndAddDropDownRow(tabHxs, "HX Type",
                HxTypes, Math.Min(2, Math.Max(0, (int)CondenserHXType)),
                (dd, e) => { CondenserHXType = (HeatExchangerType)dd.SelectedIndex; CallSolverIfNeeded(); });
            Common.CreateAndAddTextBoxRow(tabHxs, nf, "U Override (W/m²K, 0 = auto)",
                CondenserU_Override,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { CondenserU_Override = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(tabHxs, nf, "Fouling Resistance (m²K/W)",
                CondenserFoulingResistance,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { CondenserFoulingResistance = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(tabHxs, nf, "Cooling-Side h Override (W/m²K)",
                CondenserCoolingSideH_Override,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { CondenserCoolingSideH_Override = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            // The form is shown without blocking, and each click on the panel button opens a new
            // one.
            var form = Common.GetDefaultTabbedForm("Vapor Compression Chiller - Cycle & Equipment Parameters",
                                                    640, 600, tabStages, tabEvap, tabCond, tabComp, tabHxs);
            form.Show();
        }

        // ---- SUB-FORM 2: Refrigerant Composition ----

        private void ShowRefrigerantForm(string nf, WELNOLIO.Interfaces.IUnitsOfMeasure su)
        {
            var layout = Common.GetDefaultContainer();

            Common.CreateAndAddLabelRow(layout, "Refrigerant Property Package");
            // Free text stored as the property package tag; it is checked only when Calculate
            // resolves the package.
            Common.CreateAndAddStringEditorRow(layout, "Property Package Name",
                RefrigerantPropertyPackage,
                (tb, e) => { RefrigerantPropertyPackage = tb.Text; CallSolverIfNeeded(); });

            Common.CreateAndAddLabelRow(layout, "Refrigerant Composition");
            Common.CreateAndAddDescriptionRow(layout,
                "Mole fractions for each flowsheet compound (unfilled compounds = 0). Values should sum to 1.", false);

            var comp = RefrigerantComposition;
            var compoundNames = new List<string>();
            // Compound names come from the flowsheet; any failure while reading them leaves the
            // list empty, and the notice below is shown.
            try
            {
                if (this.FlowSheet?.SelectedCompounds != null)
                    compoundNames = this.FlowSheet.SelectedCompounds.Values.Select(c => c.Name).ToList();
            }
            catch { }

            if (compoundNames.Count == 0)
                Common.CreateAndAddDescriptionRow(layout, "No compounds available in the flowsheet.", false);
            else
                foreach (var cname in compoundNames)
                {
                    // Compounds without a stored fraction show 0, and nothing is written for them
                    // until the user edits the row.
                    double val = comp.ContainsKey(cname) ? comp[cname] : 0.0;
                    Common.CreateAndAddTextBoxRow(layout, nf, cname, val,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                // The dictionary is rebuilt from the stored string, one entry is
                                // replaced, and the result is written back. Fractions are not
                                // normalized here; GetRefrigerantCompositionArray does that during
                                // calculation.
                                var newComp = RefrigerantComposition;
                                newComp[cname] = tb.Text.ParseExpressionToDouble();
                                RefrigerantComposition = newComp;
                                CallSolverIfNeeded();
                            }
                        });
                }

            var form = Common.GetDefaultEditorForm("Vapor Compression Chiller - Refrigerant Composition",
                                                    520, 600, layout);
            form.Show();
        }

        // ---- SUB-FORM 3: Results ----

        private void ShowResultsForm(string nf, WELNOLIO.Interfaces.IUnitsOfMeasure su)
        {
            // The values are a snapshot taken when the form opens; the form does not refresh after
            // a later calculation.
            var layout = Common.GetDefaultContainer();

            Common.CreateAndAddLabelRow(layout, "Overall Performance");
            // Stored powers are in W; dividing by 1000 gives kW before conversion to the user's
            // heat-flow unit.
            Common.CreateAndAddTwoLabelsRow(layout, "Total Shaft Power",
                ((TotalShaftPower / 1000).ConvertFromSI(su.heatflow)).ToString(nf) + " " + su.heatflow);
            Common.CreateAndAddTwoLabelsRow(layout, "Evaporator Duty",
                ((EvaporatorDuty / 1000).ConvertFromSI(su.heatflow)).ToString(nf) + " " + su.heatflow);
            Common.CreateAndAddTwoLabelsRow(layout, "Condenser Duty",
                ((CondenserDuty / 1000).ConvertFromSI(su.heatflow)).ToString(nf) + " " + su.heatflow);
            Common.CreateAndAddTwoLabelsRow(layout, "COP", COP.ToString(nf));
            Common.CreateAndAddTwoLabelsRow(layout, "Refrigerant Molar Flow",
                ((RefrigerantMolarFlow).ConvertFromSI(su.molarflow)).ToString(nf) + " " + su.molarflow);

            Common.CreateAndAddLabelRow(layout, "Interstage Pressures");
            // Labels run from P_1 to P_(N+1); the first is the evaporator pressure and the last
            // the condenser pressure.
            if (InterstagePressures != null)
                for (int i = 0; i < InterstagePressures.Length; i++)
                    Common.CreateAndAddTwoLabelsRow(layout, $"P_{i + 1}",
                        (InterstagePressures[i].ConvertFromSI(su.pressure)).ToString(nf) + " " + su.pressure);

            Common.CreateAndAddLabelRow(layout, "Stage Results");
            if (StageResults != null)
                foreach (var s in StageResults)
                {
                    Common.CreateAndAddTwoLabelsRow(layout, $"Stage {s.StageNumber} - Shaft Power",
                        ((s.ShaftPower / 1000).ConvertFromSI(su.heatflow)).ToString(nf) + " " + su.heatflow);
                    Common.CreateAndAddTwoLabelsRow(layout, $"Stage {s.StageNumber} - Isentropic Work",
                        (s.IsentropicWork.ConvertFromSI(su.heatflow)).ToString(nf) + " " + su.heatflow);
                    Common.CreateAndAddTwoLabelsRow(layout, $"Stage {s.StageNumber} - Pressure Ratio",
                        s.PressureRatio.ToString(nf));
                }

            Common.CreateAndAddLabelRow(layout, "Compressor Sizing");
            // All five rows are shown for every stage, although each stage sets only the fields of
            // its own compressor type.
            if (CompressorSizing != null)
                foreach (var cs in CompressorSizing)
                {
                    Common.CreateAndAddTwoLabelsRow(layout, $"Stage {cs.StageNumber} - Polytropic Head (m)",
                        cs.PolytropicHeadMeters.ToString(nf));
                    Common.CreateAndAddTwoLabelsRow(layout, $"Stage {cs.StageNumber} - Polytropic Efficiency",
                        cs.PolytropicEfficiency.ToString(nf));
                    Common.CreateAndAddTwoLabelsRow(layout, $"Stage {cs.StageNumber} - Specific Speed",
                        cs.SpecificSpeed.ToString(nf));
                    Common.CreateAndAddTwoLabelsRow(layout, $"Stage {cs.StageNumber} - Volumetric Efficiency",
                        cs.VolumetricEfficiency.ToString(nf));
                    Common.CreateAndAddTwoLabelsRow(layout, $"Stage {cs.StageNumber} - Displacement (m³/s)",
                        cs.DisplacementVolume.ToString(nf));
                }

            Common.CreateAndAddLabelRow(layout, "Heat Exchanger Sizing");
            // Null before the first calculation or after DeCalculate, in which case these rows are
            // left out.
            if (EvaporatorSizing != null)
            {
                Common.CreateAndAddTwoLabelsRow(layout, "Evaporator - LMTD (K)", EvaporatorSizing.LMTD.ToString(nf));
                Common.CreateAndAddTwoLabelsRow(layout, "Evaporator - U (W/m²K)", EvaporatorSizing.U_overall.ToString(nf));
                Common.CreateAndAddTwoLabelsRow(layout, "Evaporator - Area (m²)", EvaporatorSizing.Area.ToString(nf));
            }
            if (CondenserSizing != null)
            {
                Common.CreateAndAddTwoLabelsRow(layout, "Condenser - LMTD (K)", CondenserSizing.LMTD.ToString(nf));
                Common.CreateAndAddTwoLabelsRow(layout, "Condenser - U (W/m²K)", CondenserSizing.U_overall.ToString(nf));
                Common.CreateAndAddTwoLabelsRow(layout, "Condenser - Area (m²)", CondenserSizing.Area.ToString(nf));
            }

            var form = Common.GetDefaultEditorForm("Vapor Compression Chiller - Results",
                                                    560, 600, layout);
            form.Show();
        }

        #endregion

        #region Icon

        /// <summary>
        /// Returns the embedded bitmap resource; GetIconBitmapBytes encodes the same resource.
        /// </summary>
        public override object GetIconBitmap()
        {
            // Load from embedded resources
            return Properties.Resources.air;
        }

        public override byte[] GetIconBitmapBytes()
        {
            // Encodes the resource as PNG into memory and returns the bytes; the stream is
            // disposed after ToArray has copied them.
            using (var ms = new MemoryStream())
            {
                Properties.Resources.air.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                return ms.ToArray();
            }
        }

        #endregion

        #region Clone & Serialization

        /// <summary>
        /// Deep copy through a JSON round trip. The result properties marked JsonIgnore are not
        /// carried over, so the copy starts without results.
        /// </summary>
        public override object CloneJSON()
        {
            return JsonConvert.DeserializeObject<VaporCompressionChillerUnitOperation>(
                JsonConvert.SerializeObject(this));
        }

        public override object CloneXML()
        {
            // Copies through SaveData and LoadData, so cloning is subject to the same access-level
            // check as saving and throws below level 2.
            var newObj = new VaporCompressionChillerUnitOperation();
            newObj.LoadData(this.SaveData());
            return newObj;
        }

        public override List<XElement> SaveData()
        {
            // Saving is refused with an exception when the access level is below 2, and nothing is
            // written in that case.
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
                throw new Exception($"[{this.ComponentName}] You need a higher level WELNOLIO Patreon " +
                                    "subscription to save data from this component. " +
                                    "Go to https://membership.example/upgrade to upgrade your membership " +
                                    "and try again.");

            // The base class elements come first, followed by this object's own serialized
            // properties.
            var baseElements = base.SaveData();
            var properties   = XMLSerializer.XMLSerializer.Serialize(this, false);
            baseElements.AddRange(properties);
            return baseElements;
        }

        public override bool LoadData(List<XElement> data)
        {
            // Base data is loaded before this class's properties, in the same order SaveData
            // writes them.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        public object ReturnInstance(string typename)
        {
            // Returns a new instance whatever type name is passed.
            return new VaporCompressionChillerUnitOperation();
        }

        #endregion

        #region Calculation-Level Model (informational property helpers)
        //
        // Expose unit-op-level summary properties in the flowsheet properties grid.
        // ---------------------------------------------------------------------------

        private static readonly string[] _inputProps = {
            "Number of Stages", "Evaporator Temperature", "Evaporator Pressure",
            "Condenser Temperature", "Condenser Pressure", "Condenser Approach DeltaT",
            "Isentropic Efficiency Stage 1", "Isentropic Efficiency Stage 2", "Isentropic Efficiency Stage 3",
            "Mechanical Efficiency Stage 1", "Mechanical Efficiency Stage 2", "Mechanical Efficiency Stage 3",
        };

        /// <summary>
        /// These names and those in _inputProps must exactly match the case labels in
        /// GetPropertyValue, GetPropertyUnit and SetPropertyValue.
        /// </summary>
        private static readonly string[] _outputProps = {
            "COP", "Evaporator Duty", "Condenser Duty", "Total Shaft Power", "Refrigerant Molar Flow",
        };

        public override string[] GetProperties(PropertyType proptype)
        {
            // Read-only requests get the results, write requests the inputs,
            // everything else the full list including the base properties.
            string[] baseProps = base.GetProperties(proptype);
            // Base properties are fetched on every call, but only the last return includes them.
            if (proptype == PropertyType.RO)
                return _outputProps;
            if (proptype == PropertyType.WR)
                return _inputProps;
            return _inputProps.Concat(_outputProps).Concat(baseProps).ToArray();
        }

        public override object GetPropertyValue(string prop, WELNOLIO.Interfaces.IUnitsOfMeasure su)
        {
            // The unit system must be the shared Units type, because this cast throws for any
            // other implementation.
            var su_ = (WELNOLIO.SharedClasses.SystemsOfUnits.Units)su;

            switch (prop)
            {
                // The stage count is returned as a double, like every other value here.
                case "Number of Stages":           return (double)NumberOfStages;
                case "Evaporator Temperature":     return EvaporatorTemperature.ConvertFromSI(su_.temperature);
                case "Evaporator Pressure":        return EvaporatorPressure.ConvertFromSI(su_.pressure);
                case "Condenser Temperature":      return CondenserTemperature.ConvertFromSI(su_.temperature);
                case "Condenser Pressure":         return CondenserPressure.ConvertFromSI(su_.pressure);
                case "Condenser Approach DeltaT":  return CondenserApproachDeltaT.ConvertFromSI(su_.deltaT);
                case "Isentropic Efficiency Stage 1": return IsentropicEfficiencies[0];
                case "Isentropic Efficiency Stage 2": return IsentropicEfficiencies[1];
                case "Isentropic Efficiency Stage 3": return IsentropicEfficiencies[2];
                case "Mechanical Efficiency Stage 1": return MechanicalEfficiencies[0];
                case "Mechanical Efficiency Stage 2": return MechanicalEfficiencies[1];
                case "Mechanical Efficiency Stage 3": return MechanicalEfficiencies[2];
                case "COP":                        return COP;
                // Energy values are stored in W and converted from kW into the chosen heat-flow
                // unit, matching the results form.
                case "Evaporator Duty":            return (EvaporatorDuty / 1000).ConvertFromSI(su_.heatflow);
                case "Condenser Duty":             return (CondenserDuty / 1000).ConvertFromSI(su_.heatflow);
                case "Total Shaft Power":          return (TotalShaftPower / 1000).ConvertFromSI(su_.heatflow);
                case "Refrigerant Molar Flow":     return RefrigerantMolarFlow.ConvertFromSI(su_.molarflow);
            }

            // Names not listed here fall through to the base class.
            return base.GetPropertyValue(prop, su);
        }

        public override string GetPropertyUnit(string prop, WELNOLIO.Interfaces.IUnitsOfMeasure su)
        {
            var su_ = (WELNOLIO.SharedClasses.SystemsOfUnits.Units)su;

            switch (prop)
            {
                case "Evaporator Temperature":
                case "Condenser Temperature":       return su_.temperature;
                case "Condenser Approach DeltaT":   return su_.deltaT;
                case "Evaporator Pressure":
                case "Condenser Pressure":          return su_.pressure;
                case "Evaporator Duty":
                case "Condenser Duty":
                case "Total Shaft Power":           return su_.heatflow;
                case "Refrigerant Molar Flow":      return su_.molarflow;

                // Dimensionless entries return an empty unit string.
                case "Number of Stages":            return "";
                case "COP":                         return "";

                case "Isentropic Efficiency Stage 1":
                case "Mechanical Efficiency Stage 1":
                case "Isentropic Efficiency Stage 2":
                case "Mechanical Efficiency Stage 2":
                case "Isentropic Efficiency Stage 3":
                case "Mechanical Efficiency Stage 3":   return "";
            }

            return base.GetPropertyUnit(prop, su);
        }

        public override bool SetPropertyValue(string prop, object propval, WELNOLIO.Interfaces.IUnitsOfMeasure su)
        {
            var su_ = (WELNOLIO.SharedClasses.SystemsOfUnits.Units)su;

            double val = 0;
            // A double is used as it is; a string is parsed with the current culture; a failed
            // parse or any other type leaves 0.
            if (propval is double d) val = d;
            else if (propval is string s) double.TryParse(s, out val);

            switch (prop)
            {
                // The cast truncates and the setter clamps, so 2.7 becomes 2 and 0 becomes 1.
                case "Number of Stages":           NumberOfStages = (int)val; return true;
                case "Evaporator Temperature":     EvaporatorTemperature = val.ConvertToSI(su_.temperature); return true;
                case "Evaporator Pressure":        EvaporatorPressure = val.ConvertToSI(su_.pressure); return true;
                case "Condenser Temperature":      CondenserTemperature = val.ConvertToSI(su_.temperature); return true;
                case "Condenser Pressure":         CondenserPressure = val.ConvertToSI(su_.pressure); return true;
                case "Condenser Approach DeltaT":  CondenserApproachDeltaT = val.ConvertToSI(su_.deltaT); return true;
                // Efficiencies are written straight to their keys and are not range-checked until
                // the next calculation.
                case "Isentropic Efficiency Stage 1": SetParameterValue("IsentropicEfficiency_1", val); return true;
                case "Isentropic Efficiency Stage 2": SetParameterValue("IsentropicEfficiency_2", val); return true;
                case "Isentropic Efficiency Stage 3": SetParameterValue("IsentropicEfficiency_3", val); return true;
                case "Mechanical Efficiency Stage 1": SetParameterValue("MechanicalEfficiency_1", val); return true;
                case "Mechanical Efficiency Stage 2": SetParameterValue("MechanicalEfficiency_2", val); return true;
                case "Mechanical Efficiency Stage 3": SetParameterValue("MechanicalEfficiency_3", val); return true;
            }

            // Unknown names, including the read-only results, return false without calling the
            // base class.
            return false;
        }

        #endregion
    }
}
