/*
 * Plain data classes hold valve catalog records: materials, trims, pressure-temperature points,
 * nominal sizes, and valve entries built from them. Collections start as empty instances, so a
 * newly constructed object can be iterated without null checks unless a setter later assigns null.
 * Optional values use nullable types, which lets "not given" differ from zero. A valve entry
 * refers to trims and body materials by string id rather than by object reference. A
 * filter-criteria class and result classes for control valve and relief valve sizing carry inputs
 * and outputs.
 */
using System;
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.Valves
{
    public class MaterialSpec
    {
        public string Id { get; set; }
        public string Designation { get; set; }
        public string Standard { get; set; }
        public string Type { get; set; }
        public string Description { get; set; }
        public double MaxTemperatureC { get; set; }
        public double MinTemperatureC { get; set; }
        public bool NACE_MR0175 { get; set; }
        /// <summary>
        /// Starts empty, so adding to it is possible without creating a list first.
        /// </summary>
        public List<string> Services { get; set; } = new List<string>();
    }

    public class TrimSpec
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public FlowCharacteristic FlowCharacteristic { get; set; }
        public double Rangeability { get; set; }
        public double Fd { get; set; }
        public string Description { get; set; }
    }

    public class PTRatingPoint
    {
        public double TemperatureC { get; set; }
        public double PressureBar { get; set; }
    }

    public class ValveSizeEntry
    {
        /// <summary>
        /// A double, so fractional sizes such as 0.5 or 1.5 fit, while DN is a whole number.
        /// </summary>
        public double NPS { get; set; }
        public int DN { get; set; }
        /// <summary>
        /// CvRated and KvRated are stored separately, and this class does no conversion between
        /// them.
        /// </summary>
        public double CvRated { get; set; }
        public double KvRated { get; set; }
        public double FL { get; set; }
        public double xT { get; set; }
        public double Fd { get; set; }
        /// <summary>
        /// Nullable, so an entry without a separate inlet or outlet size stays null instead of 0.
        /// </summary>
        public double? NpsInlet { get; set; }
        public double? NpsOutlet { get; set; }
        public string OrificeLetter { get; set; }
        public double? OrificeAreaMm2 { get; set; }
        /// <summary>
        /// Keyed by string and empty by default; nothing here restricts which keys appear.
        /// </summary>
        public Dictionary<string, double> FaceToFaceMm { get; set; } = new Dictionary<string, double>();
    }

    public class PRVDischargeCoefficients
    {
        public double GasVaporKd { get; set; }
        public double LiquidKd { get; set; }
        public double TwoPhaseKd { get; set; }
    }

    public class ValveEntry
    {
        public string Id { get; set; }
        public ValveCategory Category { get; set; }
        public ValveType Type { get; set; }
        public string Subtype { get; set; }
        public string Description { get; set; }
        public List<ValveSizeEntry> NominalSizes { get; set; } = new List<ValveSizeEntry>();
        /// <summary>
        /// Holds values meant to match TrimSpec.Id, so a trim is found by comparing ids.
        /// </summary>
        public List<string> AvailableTrimIds { get; set; } = new List<string>();
        /// <summary>
        /// Holds values meant to match MaterialSpec.Id.
        /// </summary>
        public List<string> AvailableBodyMaterialIds { get; set; } = new List<string>();
        public List<int> AvailablePressureClasses { get; set; } = new List<int>();
        public List<LeakageClass> LeakageClasses { get; set; } = new List<LeakageClass>();
        public List<EndConnection> EndConnections { get; set; } = new List<EndConnection>();
        public List<BonnetType> BonnetTypes { get; set; } = new List<BonnetType>();
        public List<PackingType> PackingTypes { get; set; } = new List<PackingType>();
        public List<ActuatorType> ActuatorTypes { get; set; } = new List<ActuatorType>();
        public List<FailAction> FailActions { get; set; } = new List<FailAction>();
        /// <summary>
        /// A reference type with no initializer, so unlike the lists it is null unless assigned.
        /// </summary>
        public PRVDischargeCoefficients Api526Coefficients { get; set; }
        /// <summary>
        /// This property and the nullable ones after it are null for entries that don't define the
        /// value.
        /// </summary>
        public double? BlowdownPercentMin { get; set; }
        public double? BlowdownPercentMax { get; set; }
        public double? OverpressureSinglePercent { get; set; }
        public double? OverpressureMultiplePercent { get; set; }
        public double? OverpressureFirePercent { get; set; }
        public double? MaxBackPressurePercent { get; set; }
        public double? MaxOperatingPressurePercentOfSet { get; set; }
        public double? SetpointRangeMinBar { get; set; }
        public double? SetpointRangeMaxBar { get; set; }
        public double? AccuracyPercent { get; set; }
    }

    public class ValveFilterCriteria
    {
        /// <summary>
        /// Every member is nullable or a reference type, so a default instance sets no criterion at
        /// all.
        /// </summary>
        public ValveCategory? Category { get; set; }
        public ValveType? Type { get; set; }
        public double? MinCv { get; set; }
        public double? MaxCv { get; set; }
        public double? NPS { get; set; }
        public int? PressureClass { get; set; }
        public string BodyMaterialId { get; set; }
        public double? ProcessTemperatureC { get; set; }
        public bool? RequireNACE { get; set; }
        public EndConnection? EndConnection { get; set; }
        /// <summary>
        /// Holds a single LeakageClass value, while ValveEntry holds a list of them.
        /// </summary>
        public LeakageClass? MinLeakageClass { get; set; }
        public string ServiceKeyword { get; set; }
    }

    public class ValveSizingResult
    {
        public double CvRequired { get; set; }
        public double KvRequired { get; set; }
        public bool IsChoked { get; set; }
        public double CavitationIndex { get; set; }
        public double DeltaPAllowableBar { get; set; }
        /// <summary>
        /// Starts empty, so a result with no fitting size has zero matches rather than null.
        /// </summary>
        public List<ValveSizingMatch> Matches { get; set; } = new List<ValveSizingMatch>();
    }

    public class ValveSizingMatch
    {
        public ValveEntry Valve { get; set; }
        public ValveSizeEntry Size { get; set; }
        /// <summary>
        /// Neither this value nor EstimatedTravel is clamped or range-checked in this class.
        /// </summary>
        public double PercentCvUtilisation { get; set; }
        public double EstimatedTravel { get; set; }
    }

    public class PRVSizingResult
    {
        public double RequiredAreaMm2 { get; set; }
        public string SelectedOrificeLetter { get; set; }
        public double SelectedAreaMm2 { get; set; }
        public double SetPressureBar { get; set; }
        public double RelievingPressureBar { get; set; }
        public double MassFlowKgPerH { get; set; }
        /// <summary>
        /// Lists whole valve entries without a size entry, unlike ValveSizingMatch, which pairs a
        /// valve with one size.
        /// </summary>
        public List<ValveEntry> Matches { get; set; } = new List<ValveEntry>();
    }
}
