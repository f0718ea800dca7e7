/*
 * Plain data types for a compressor catalog and for results computed from it; none of them hold
 * logic. A CompressorEntry is the root: it carries ratings, option lists and three frame lists,
 * one per machine family. A centrifugal frame in turn nests a PerformanceMap made of SpeedLines,
 * each holding MapPoints. Collection properties start as empty lists or an empty dictionary, so a
 * freshly built object can be iterated before anything is filled in. The filter and result types
 * further down are shapes only; nothing in these classes links them to the catalog types or checks
 * their values.
 */
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.Compressors
{
    // ─── GAS REFERENCE ───────────────────────────────────────────────────────────

    public class GasReference
    {
        /// <summary>
        /// Display name of the gas; the import dialog lists these names and passes the chosen one
        /// on as a string, not as the object.
        /// </summary>
        public string Name { get; set; }
        public double MW { get; set; }   // kg/kmol
        public double k { get; set; }   // Cp/Cv
        public double Zref { get; set; }   // compressibility at reference conditions
    }

    // ─── PERFORMANCE MAP ─────────────────────────────────────────────────────────

    public class MapPoint
    {
        /// <summary>
        /// Phi, Psi and EtaP are read per point; the importer copies each of them into its own
        /// parallel array.
        /// </summary>
        public double Phi { get; set; }   // flow coefficient
        public double Psi { get; set; }   // head coefficient
        public double EtaP { get; set; }   // polytropic efficiency
        /// <summary>
        /// Flags that mark a point as a surge or stonewall point; nothing in these types stops both
        /// being set on one point.
        /// </summary>
        public bool IsSurge { get; set; }
        public bool IsStonewall { get; set; }
    }

    public class SpeedLine
    {
        /// <summary>
        /// A value of 0.9 means 90 percent of rated speed; the importer writes it under the key
        /// SpeedLine_i_Fraction.
        /// </summary>
        public double SpeedFraction { get; set; }   // fraction of rated speed
        /// <summary>
        /// Order matters: the importer builds the Phi, Psi and EtaP arrays in list order, so index
        /// j in each array refers to the same point.
        /// </summary>
        public List<MapPoint> Points { get; set; } = new List<MapPoint>();
    }

    public class PerformanceMap
    {
        public List<SpeedLine> SpeedLines { get; set; } = new List<SpeedLine>();
    }

    // ─── CENTRIFUGAL FRAMES ──────────────────────────────────────────────────────

    public class CentrifugalFrame
    {
        public string Frame { get; set; }
        public double ImpellerDiameterMm { get; set; }
        public int DesignSpeedRpm { get; set; }
        /// <summary>
        /// Nullable stage count; the importer copies it as it stands, so an unset value reaches the
        /// property dictionary as null.
        /// </summary>
        public int? Stages { get; set; }
        public double InletFlowMinAm3h { get; set; }
        public double InletFlowMaxAm3h { get; set; }
        public double MaxPolytropicHeadKJkg { get; set; }
        public PerformanceMap Map { get; set; }
    }

    // ─── RECIP FRAMES ────────────────────────────────────────────────────────────

    public class ReciprocatingFrame
    {
        public string Frame { get; set; }
        public string Description { get; set; }
        public int Throws { get; set; }
        public double MaxRodLoadKN { get; set; }
        public int StrokeMm { get; set; }
        public int SpeedRpm { get; set; }
        public double CylinderBoreMinMm { get; set; }
        public double CylinderBoreMaxMm { get; set; }
        public double MaxPowerKW { get; set; }
        /// <summary>
        /// Flow limits here are in Nm³/h, while centrifugal and screw frames use Am³/h; the import
        /// dialog shows each frame with its own unit.
        /// </summary>
        public double QMinNm3h { get; set; }
        public double QMaxNm3h { get; set; }
    }

    /// <summary>
    /// Volumetric efficiency inputs are held once per catalog entry rather than once per
    /// reciprocating frame.
    /// </summary>
    public class VolEffModel
    {
        public double ClearanceMin { get; set; }
        public double ClearanceMax { get; set; }
        public double ValveLoss { get; set; }
        public double LeakageLoss { get; set; }
    }

    // ─── SCREW FRAMES ────────────────────────────────────────────────────────────

    public class ScrewFrame
    {
        public string Frame { get; set; }
        public string Description { get; set; }
        public double RotorDiameterMm { get; set; }
        /// <summary>
        /// For example, a 200 mm rotor with LOverD 1.5 has a length of 300 mm.
        /// </summary>
        public double LOverD { get; set; }          // rotor length/diameter
        public double BuiltInVolumeRatio { get; set; }   // Vi
        public int DesignSpeedRpm { get; set; }
        public double QMinAm3h { get; set; }
        public double QMaxAm3h { get; set; }
        public double MaxPowerKW { get; set; }
        public double IsentropicEfficiencyDesign { get; set; }
    }

    // ─── ROOT CATALOG ENTRY ──────────────────────────────────────────────────────

    public class CompressorEntry
    {
        public string Id { get; set; }
        public CompressorCategory Category { get; set; }
        public CompressorSubtype Subtype { get; set; }
        public string Description { get; set; }
        public string ApiStandard { get; set; }
        /// <summary>
        /// SpeedMax is also the import dialog's default speed and its fallback when the typed speed
        /// does not parse.
        /// </summary>
        public int SpeedMin { get; set; }    // RPM
        public int SpeedMax { get; set; }    // RPM
        public int MaxStages { get; set; }
        public double MaxDischargePressureBara { get; set; }
        public double MaxPressureRatioPerStage { get; set; }
        public double MaxInletTemperatureK { get; set; }
        public double MaxDischargeTemperatureK { get; set; }
        public double MaxPowerKW { get; set; }
        /// <summary>
        /// Keyed by string; the dialog and the property adapter read only the "casing" key. A
        /// missing key leaves the dialog's casing list empty and gives the adapter an empty string.
        /// </summary>
        public Dictionary<string, List<string>> AvailableMaterials { get; set; } = new Dictionary<string, List<string>>();
        public List<string> SealTypes { get; set; } = new List<string>();
        public List<string> DriverTypes { get; set; } = new List<string>();
        /// <summary>
        /// The import dialog shows these three frame lists as one combined list, in this order:
        /// centrifugal, reciprocating, screw.
        /// </summary>
        public List<CentrifugalFrame> CentrifugalFrames { get; set; } = new List<CentrifugalFrame>();
        public List<ReciprocatingFrame> ReciprocatingFrames { get; set; } = new List<ReciprocatingFrame>();
        public List<ScrewFrame> ScrewFrames { get; set; } = new List<ScrewFrame>();
        public VolEffModel VolumetricEfficiencyModel { get; set; }
        /// <summary>
        /// The oil figures are nullable, so an entry can leave them unset.
        /// </summary>
        public double? OilInjectionRateMinL { get; set; }
        public double? OilInjectionRateMaxL { get; set; }
        public double? OilCarryoverMinPpm { get; set; }
        public double? OilCarryoverMaxPpm { get; set; }
    }

    // ─── FILTER CRITERIA ─────────────────────────────────────────────────────────

    public class CompressorFilterCriteria
    {
        /// <summary>
        /// Every criterion is nullable or a reference, so a criteria object can leave any of them
        /// unset.
        /// </summary>
        public CompressorCategory? Category { get; set; }
        public CompressorSubtype? Subtype { get; set; }
        public double? MinFlowAm3h { get; set; }
        public double? MaxDischargePressureBara { get; set; }
        public double? MinPowerKW { get; set; }
        public double? MaxPowerKW { get; set; }
        public string GasName { get; set; }
    }

    // ─── SIMULATION INTERFACE SUPPORT TYPES ──────────────────────────────────────

    public class CentrifugalOperatingPoint
    {
        public double InletFlowAm3h { get; set; }
        public double PolytropicHeadKJkg { get; set; }
        public double PolytropicEfficiency { get; set; }
        public double ShaftPowerKW { get; set; }
        public double PressureRatio { get; set; }
        public double DischargeTemperatureK { get; set; }
        public double SurgeMarginPercent { get; set; }
        public bool IsInSurge { get; set; }
        public bool IsInStonewall { get; set; }
    }

    public class RecipStageResult
    {
        public int StageNumber { get; set; }
        public double SuctionPressureBara { get; set; }
        public double DischargePressureBara { get; set; }
        public double PressureRatio { get; set; }
        public double SuctionTemperatureK { get; set; }
        public double DischargeTemperatureK { get; set; }
        public double VolumetricEfficiency { get; set; }
        public double RequiredDisplacementM3h { get; set; }
        public double RecommendedBoreMm { get; set; }
        public double StagePowerKW { get; set; }
    }

    public class RecipSizingResult
    {
        public double RequiredFlowNm3h { get; set; }
        public double SuctionPressureBara { get; set; }
        public double DischargePressureBara { get; set; }
        /// <summary>
        /// NumberOfStages is set on its own; nothing here keeps it equal to Stages.Count.
        /// </summary>
        public int NumberOfStages { get; set; }
        public List<RecipStageResult> Stages { get; set; } = new List<RecipStageResult>();
        public double TotalShaftPowerKW { get; set; }
        /// <summary>
        /// Holds whole catalog entries, not individual ReciprocatingFrame objects.
        /// </summary>
        public List<CompressorEntry> MatchingFrames { get; set; } = new List<CompressorEntry>();
    }

    public class ScrewOperatingPoint
    {
        public double InletFlowAm3h { get; set; }
        public double PressureRatio { get; set; }
        public double IsentropicEfficiency { get; set; }
        public double ShaftPowerKW { get; set; }
        public double DischargeTemperatureK { get; set; }
        public double OverUnderCompressionLossPercent { get; set; }
    }
}
