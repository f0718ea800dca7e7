/*
 * Holds the inputs and outputs of a piping remaining-life assessment. PipingComponentData carries
 * one component's thicknesses, geometry, design values and measurement dates, with defaults for a
 * 4-inch line. It derives a retirement thickness from the larger of a structural floor and an
 * ASME-required thickness, which it gets from RemainingLifeAnalysis. RemainingLifeResult gathers
 * rates, thicknesses, dates, MAWP values, a status and message lists.
 */
using System;
using System.Collections.Generic;

namespace WELNOLIO.CorrosionScaling.Models
{
    // =========================================================================
    //  API RP 574 / RP 576 Integrity Management — Remaining Life Calculation
    // =========================================================================

    public class RemainingLifeResult
    {
        // Corrosion rates
        public double ModelCorrosionRate_mmyr { get; set; }
        public double MeasuredCorrosionRate_mmyr { get; set; }
        public double DesignCorrosionRate_mmyr { get; set; }

        // Key thickness values
        public double CurrentThickness_mm { get; set; }
        public double RetirementThickness_mm { get; set; }
        public double AvailableThickness_mm { get; set; }

        // Life
        public double RemainingLife_yr { get; set; }
        public DateTime EstimatedRetirementDate { get; set; }
        public DateTime NextInspectionDate { get; set; }
        public double InspectionInterval_yr { get; set; }

        // MAWP at current/retirement thickness
        public double MAWP_current_MPa { get; set; }
        public double MAWP_retirement_MPa { get; set; }

        // Integrity status
        public IntegrityStatus Status { get; set; }

        /// <summary>
        /// Both lists start empty rather than null, so callers can add recommendations and warnings
        /// without checking first.
        /// </summary>
        public List<string> Recommendations { get; set; } = new List<string>();
        public List<string> Warnings { get; set; } = new List<string>();
    }

    public class PipingComponentData
    {
        public double NominalThickness_mm { get; set; } = 9.53;        // 3/8" default
        /// <summary>
        /// Both measured thicknesses default to 0, so a reading-based rate is only meaningful once
        /// they are set.
        /// </summary>
        public double LastMeasuredThickness_mm { get; set; }
        public double PreviousMeasuredThickness_mm { get; set; }
        public double MinAllowableThickness_mm { get; set; } = 3.0;         // Structural minimum
        public double CorrosionAllowance_mm { get; set; } = 3.0;
        public double OuterDiameter_mm { get; set; } = 114.3;               // 4" OD
        public double DesignPressure_MPa { get; set; } = 5.0;
        public double AllowableStress_MPa { get; set; } = 138;             // ASME B31.3 allowable stress
        public double WeldEfficiency { get; set; } = 1.0;                  // E = 1.0 (seamless)
        /// <summary>
        /// Each date default is computed from DateTime.Now when the object is created, so two
        /// instances built at different times get different defaults.
        /// </summary>
        public DateTime LastMeasurementDate { get; set; } = DateTime.Now;
        public DateTime PreviousMeasurementDate { get; set; } = DateTime.Now.AddYears(-2);
        public string Tag { get; set; } = "LINE-001";
        public string FluidService { get; set; } = "Process";
        public DateTime InstallationDate { get; set; } = DateTime.Now.AddYears(-10);

        /// <summary>
        /// ASME B31.3 minimum required thickness (t_min = P·OD/(2·(S·E + P·Y)))
        /// Y = 0.4 for ferritic steel at service temperature ≤ 480°C
        /// </summary>
        public double RequiredThickness_ASME()
        {
            // Y is fixed at 0.4 here; callers cannot pass another coefficient through this method.
            return RemainingLifeAnalysis.RequiredThickness_ASME(
                DesignPressure_MPa, OuterDiameter_mm, AllowableStress_MPa, WeldEfficiency, 0.4);
        }

        /// <summary>
        /// The larger value governs. If the ASME result falls below MinAllowableThickness_mm (3.0
        /// mm by default), the 3.0 mm floor is used instead.
        /// </summary>
        public double RetirementThickness_mm => Math.Max(
            MinAllowableThickness_mm,
            RequiredThickness_ASME()
        );
    }
}
