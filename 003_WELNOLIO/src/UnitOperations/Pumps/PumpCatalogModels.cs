/*
 * Plain data holders for a pump catalog and for the results of filtering and sizing against it. A
 * PumpEntry describes one catalog model: its limits, the names of the material groups and seal
 * arrangements it offers, and three separate size lists for centrifugal, reciprocating and rotary
 * machines. PumpFilterCriteria carries the query side, where nullable fields let a criterion stay
 * unset. PumpSizingResult and RecipPumpSizingResult pair the required duty with matches, each
 * match pointing back to the PumpEntry and the size row chosen from it. The classes hold no logic
 * and no validation.
 */
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.Pumps
{
    /// <summary>
    /// One material combination, with its body, impeller and shaft materials, a temperature window,
    /// a NACE flag and the services it suits; Services starts as an empty list, so it is never null
    /// on a new instance.
    /// </summary>
    public class PumpMaterialGroup
    {
        public string Group { get; set; }
        public string Body { get; set; }
        public string Impeller { get; set; }
        public string Shaft { get; set; }
        public double TempMinC { get; set; }
        public double TempMaxC { get; set; }
        public bool NACE { get; set; }
        public List<string> Services { get; set; } = new List<string>();
    }

    public class SealArrangementSpec
    {
        public string Arrangement { get; set; }
        public string Description { get; set; }
        public List<string> Applications { get; set; } = new List<string>();
    }

    /// <summary>
    /// Coefficient arrays for head, efficiency and NPSHr; unlike the list properties in this file,
    /// these arrays stay null until they are assigned.
    /// </summary>
    public class PumpCurveCoefficients
    {
        public double[] HeadCoeffs { get; set; }
        public double[] EtaCoeffs { get; set; }
        public double[] NpshrCoeffs { get; set; }
    }

    /// <summary>
    /// One centrifugal frame size: nozzle sizes, the best-efficiency point values, a Q_Min to Q_Max
    /// flow range, the impeller diameters offered and a string-keyed set of curve coefficients.
    /// </summary>
    public class CentrifugalPumpSize
    {
        public string Frame { get; set; }
        public double SuctionNPS { get; set; }
        public double DischargeNPS { get; set; }
        public double MaxImpellerMm { get; set; }
        public double Q_BEP { get; set; }
        public double H_BEP { get; set; }
        public double Eta_BEP { get; set; }
        public double NPSHr_BEP { get; set; }
        public double Q_Min { get; set; }
        public double Q_Max { get; set; }
        public List<int> ImpellerDiameters { get; set; } = new List<int>();
        /// <summary>
        /// Nothing here fixes the key format, so any lookup must use the same strings that were
        /// used to fill the dictionary.
        /// </summary>
        public Dictionary<string, PumpCurveCoefficients> Curves { get; set; } = new Dictionary<string, PumpCurveCoefficients>();
    }

    /// <summary>
    /// One reciprocating frame, with speed, volumetric-efficiency and pressure limits plus the
    /// plunger diameters and strokes it can take, stored as integer lists.
    /// </summary>
    public class ReciprocatingPumpSize
    {
        public string Frame { get; set; }
        public string Description { get; set; }
        public int MaxSpeedRpm { get; set; }
        public double VolumetricEfficiency { get; set; }
        public double PulsationFactor { get; set; }
        public double Q_Min { get; set; }
        public double Q_Max { get; set; }
        public double P_MaxBarg { get; set; }
        public List<int> PlungerDiameters { get; set; } = new List<int>();
        public List<int> Strokes { get; set; } = new List<int>();
    }

    /// <summary>
    /// One rotary frame; GasVolumeFractionMax is nullable, so a size can leave that limit unset
    /// while every other limit is a plain value.
    /// </summary>
    public class RotaryPumpSize
    {
        public string Frame { get; set; }
        public string Description { get; set; }
        public double SuctionNPS { get; set; }
        public double DischargeNPS { get; set; }
        public double DisplacementCcPerRev { get; set; }
        public int MaxSpeedRpm { get; set; }
        public double MaxDpBar { get; set; }
        public double VolumetricEfficiency { get; set; }
        public double Q_Min { get; set; }
        public double Q_Max { get; set; }
        public double ViscosityMinCp { get; set; }
        public double ViscosityMaxCp { get; set; }
        public double? GasVolumeFractionMax { get; set; }
    }

    /// <summary>
    /// All three size lists start empty; nothing in this class ties which list is filled to
    /// Category.
    /// </summary>
    public class PumpEntry
    {
        public string Id { get; set; }
        public PumpCategory Category { get; set; }
        /// <summary>
        /// Api610Type, specific speed, speed, stages and casing split are nullable, so null stays
        /// distinct from any enum or numeric value.
        /// </summary>
        public API610Type? Api610Type { get; set; }
        public string Description { get; set; }
        public double? SpecificSpeedMin { get; set; }
        public double? SpecificSpeedMax { get; set; }
        public int? SpeedRpm { get; set; }
        public int? Stages { get; set; }
        public CasingSplit? CasingSplit { get; set; }
        public double MaxTemperatureC { get; set; }
        public double MinTemperatureC { get; set; }
        public double MaxPressureBarg { get; set; }
        /// <summary>
        /// Material groups and seal arrangements are held as plain strings; no object link to
        /// PumpMaterialGroup or SealArrangementSpec is kept.
        /// </summary>
        public List<string> AvailableMaterialGroups { get; set; } = new List<string>();
        public List<string> AvailableSealArrangements { get; set; } = new List<string>();
        public List<CentrifugalPumpSize> CentrifugalSizes { get; set; } = new List<CentrifugalPumpSize>();
        public List<ReciprocatingPumpSize> ReciprocatingSizes { get; set; } = new List<ReciprocatingPumpSize>();
        public List<RotaryPumpSize> RotarySizes { get; set; } = new List<RotaryPumpSize>();
    }

    /// <summary>
    /// Every field is nullable or a reference type, so each criterion can be left unset.
    /// </summary>
    public class PumpFilterCriteria
    {
        public PumpCategory? Category { get; set; }
        public API610Type? Api610Type { get; set; }
        public double? MinFlowM3h { get; set; }
        public double? MaxFlowM3h { get; set; }
        public double? MinHeadM { get; set; }
        public double? MaxPressureBarg { get; set; }
        public double? ProcessTemperatureC { get; set; }
        public bool? RequireNACE { get; set; }
        public string ServiceKeyword { get; set; }
        public string MaterialGroup { get; set; }
    }

    /// <summary>
    /// A single computed point on a pump curve, including how far it sits from the best-efficiency
    /// point and whether it falls inside the allowable range.
    /// </summary>
    public class PumpOperatingPoint
    {
        public double FlowM3h { get; set; }
        public double HeadM { get; set; }
        public double Efficiency { get; set; }
        public double NPSHrM { get; set; }
        public double ShaftPowerKw { get; set; }
        public double PercentBEP { get; set; }
        public bool IsWithinAllowableRange { get; set; }
    }

    public class PumpSizingResult
    {
        public double RequiredFlowM3h { get; set; }
        public double RequiredHeadM { get; set; }
        public double RequiredNPSHaM { get; set; }
        public List<PumpSizingMatch> Matches { get; set; } = new List<PumpSizingMatch>();
    }

    /// <summary>
    /// RecommendedImpellerMm is a string, while CentrifugalPumpSize.ImpellerDiameters holds ints.
    /// </summary>
    public class PumpSizingMatch
    {
        public PumpEntry Pump { get; set; }
        public CentrifugalPumpSize Size { get; set; }
        public string RecommendedImpellerMm { get; set; }
        public PumpOperatingPoint OperatingPoint { get; set; }
        public double NPSHMarginM { get; set; }
    }

    public class RecipPumpSizingResult
    {
        public double RequiredFlowM3h { get; set; }
        public double RequiredPressureBarg { get; set; }
        public List<RecipPumpMatch> Matches { get; set; } = new List<RecipPumpMatch>();
    }

    /// <summary>
    /// One reciprocating match, with the plunger, stroke and speed chosen for it and the resulting
    /// flow and shaft power.
    /// </summary>
    public class RecipPumpMatch
    {
        public PumpEntry Pump { get; set; }
        public ReciprocatingPumpSize Size { get; set; }
        public int RecommendedPlungerMm { get; set; }
        public int RecommendedStrokeMm { get; set; }
        public int RecommendedSpeedRpm { get; set; }
        public double ActualFlowM3h { get; set; }
        public double ShaftPowerKw { get; set; }
    }
}
