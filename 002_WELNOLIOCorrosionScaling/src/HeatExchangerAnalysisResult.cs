/*
 * Plain data holders with no logic: one type carries a tube segment's position, temperatures and
 * its corrosion and scaling results, and the other gathers those segments with whole-exchanger
 * summary figures and two segments picked out as worst cases.
 */
using WELNOLIO.CorrosionScaling.Models;
using System.Collections.Generic;

namespace WELNOLIO.CorrosionScaling
{
    /// <summary>Represents a single segment of a heat exchanger along its tube length.</summary>
    public class HeatExchangerSegment
    {
        public int SegmentIndex { get; set; }
        public double RelativePosition { get; set; }
        public double FluidTemperature_C { get; set; }
        public double WallTemperature_C { get; set; }
        public CorrosionResult Corrosion { get; set; }
        public ScalingResult Scaling { get; set; }
    }

    /// <summary>Result of heat exchanger per-segment analysis with worst-case results.</summary>
    public class HeatExchangerAnalysisResult
    {
        /// <summary>
        /// Starts as an empty list, so readers can enumerate it without a null check unless
        /// something later assigns null.
        /// </summary>
        public List<HeatExchangerSegment> Segments { get; set; } = new List<HeatExchangerSegment>();
        /// <summary>
        /// Nothing here ties this to an entry in Segments or to MaxCorrosionRate_mmyr; each is set
        /// on its own.
        /// </summary>
        public HeatExchangerSegment WorstCorrosionSegment { get; set; }
        public HeatExchangerSegment WorstScalingSegment { get; set; }
        public double MaxCorrosionRate_mmyr { get; set; }
        public double MaxLSI { get; set; }
        public double Area_m2 { get; set; }
        public double OverallU_Wm2K { get; set; }
        public double UA_W_per_K { get; set; }
        public double LMTD_K { get; set; }
        public double HeatDuty_kW { get; set; }
        public bool IsProcessColdSide { get; set; }
        /// <summary>
        /// Starts empty rather than null, unlike TEMA_Type and TubeLayout, which stay null until
        /// assigned.
        /// </summary>
        public string ScalingFrontDescription { get; set; } = "";
        public string ProcessSideLabel { get; set; } = "";
        public double FoulingRiskIndex { get; set; }
        /// <summary>
        /// Nullable and null by default, so a reader can tell an unset coefficient from a zero one.
        /// </summary>
        public double? ShellSideCoefficient_Wm2K { get; set; }
        public double? TubeSideCoefficient_Wm2K { get; set; }
        public double? OverallFoulingFactor_m2KW { get; set; }
        /// <summary>
        /// Has no initializer, so unlike Segments it is null until assigned and readers must check
        /// before enumerating.
        /// </summary>
        public List<string> AdvHXVibrationWarnings { get; set; }
        public string TEMA_Type { get; set; }
        public string TubeLayout { get; set; }
    }
}
