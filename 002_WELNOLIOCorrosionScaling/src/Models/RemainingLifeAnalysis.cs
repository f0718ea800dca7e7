using System;

namespace WELNOLIO.CorrosionScaling.Models
{
    // =========================================================================
    // REMAINING LIFE ANALYSIS
    // Estimativa de vida útil restante do componente tubular e determinação
    // dos critérios de retirement conforme procedimentos de integridade.
    //
    // Modelo:
    //   1. Taxa de corrosão de design = max(taxa predita, taxa medida)
    //   2. Espessura atual = t_nom − CR_design × tempo_desde_instalacao
    //   3. Espessura de retirement = tmin_ASME (pressão) ou t_min fornecida
    //   4. Vida útil restante = (t_atual − t_retirement) / CR_design
    //   5. MAWP atual e de retirement
    //   6. Próxima data de inspeção
    //   7. Classificação de status
    //
    // Referências:
    //   ASME B31.3 §304.1.2 – Espessura mínima de tubo
    //   NACE SP0572 — Integridade de poços de injeção
    //   API 579-1 Part 4 — Criticalidade
    //   ABCM NORMAM-08/DPC §H-3 — Plataformas offshore Brasil
    // =========================================================================

    public static class RemainingLifeAnalysis
    {
        // ── ASME B31.3 Equação 1a (Espessura requerida) ────────────────────
        // t_min = P×D / (2×(S×E + P×Y))
        // P_MPa, D_mm, S_MPa → resultado em mm

        public static double RequiredThickness_ASME(
            double P_MPa,
            double D_mm,
            double S_MPa,
            double E = 1.0,
            double Y = 0.4)
        {
            // Result is in the units of D, since P and S cancel. Example: P=10, D=200, S=138, E=1,
            // Y=0.4 gives 2000/(2×(138+4)) ≈ 7.04 mm. No guard for P=S=0, which divides by zero.
            return (P_MPa * D_mm) / (2.0 * (S_MPa * E + P_MPa * Y));
        }

        // ── MAWP (Maximum Allowable Working Pressure) ─────────────────────
        // MAWP = 2×S×E×t_atual / (D - 2×Y×t_atual)
        // Usa o diâmetro externo no denominador (aproximação conservadora)

        public static double MAWP_ASME(
            double t_mm,
            double D_mm,
            double S_MPa,
            double E = 1.0,
            double Y = 0.4)
        {
            // Using OD makes the denominator larger than with the inner diameter, so the pressure
            // returned is lower. The denominator reaches zero once t = D/(2Y), i.e. t = 1.25×D for
            // Y=0.4.
            double D_inner = D_mm;  // conservative: use OD as inner dia for MAWP
            return (2.0 * S_MPa * E * t_mm) / (D_inner - 2.0 * Y * t_mm);
        }

        // ── Calculate remaining life ───────────────────────────────────────

        public static RemainingLifeResult Calculate(
            CorrosionResult corrosionResult,
            PipingComponentData comp,
            DateTime? analysisDate = null)
        {
            // Passing analysisDate makes the result repeatable; otherwise every date below depends
            // on the local clock.
            var today = analysisDate ?? DateTime.Now;
            var r = new RemainingLifeResult();

            // ── Design corrosion rate ─────────────────────────────────────
            r.ModelCorrosionRate_mmyr = corrosionResult.CR_Total_mmyr;

            // Measured rate from UT history (if available)
            r.MeasuredCorrosionRate_mmyr = 0;
            // Both readings must be positive to build a measured rate; a single UT reading still
            // feeds the current thickness below.
            if (comp.LastMeasuredThickness_mm > 0 && comp.PreviousMeasuredThickness_mm > 0)
            {
                double dt_meas = (comp.LastMeasurementDate - comp.PreviousMeasurementDate).TotalDays / 365.25;
                // Readings less than about 36 days apart are ignored, since a small thickness
                // difference over a short span gives an unstable rate.
                if (dt_meas > 0.1)  // at least 0.1 yr
                {
                    double dt_thick    = comp.PreviousMeasuredThickness_mm - comp.LastMeasuredThickness_mm;
                    // A later reading that is thicker yields a negative difference; it is clamped
                    // to 0 so the design rate falls back to the model.
                    r.MeasuredCorrosionRate_mmyr = Math.Max(0, dt_thick / dt_meas);
                }
            }

            // Design CR = conservative max
            r.DesignCorrosionRate_mmyr = Math.Max(r.ModelCorrosionRate_mmyr,
                                                   r.MeasuredCorrosionRate_mmyr);
            // Keeps the divisor of the remaining life nonzero. With zero model and measured rates,
            // 0.025 mm/yr is used, e.g. 2.5 mm of margin gives 100 yr.
            if (r.DesignCorrosionRate_mmyr < 1e-6)
                r.DesignCorrosionRate_mmyr = 0.025;   // minimum conservative estimate

            // ── Current thickness ─────────────────────────────────────────
            double t_current;
            // The latest UT reading takes precedence over nominal thickness, and is projected
            // forward from its own date.
            if (comp.LastMeasuredThickness_mm > 0)
            {
                double t_since = (today - comp.LastMeasurementDate).TotalDays / 365.25;
                // Future measurement dates give a negative elapsed time, which is clamped so
                // thickness is never added back.
                t_current = comp.LastMeasuredThickness_mm - r.DesignCorrosionRate_mmyr * Math.Max(0, t_since);
            }
            else
            {
                double t_since = (today - comp.InstallationDate).TotalDays / 365.25;
                t_current = comp.NominalThickness_mm - r.DesignCorrosionRate_mmyr * Math.Max(0, t_since);
            }
            // The stored value is clamped, but the unclamped t_current is still used for available
            // thickness and current MAWP.
            r.CurrentThickness_mm = Math.Max(0, t_current);

            // ── Retirement thickness ──────────────────────────────────────
            double t_ret_ASME = RequiredThickness_ASME(comp.DesignPressure_MPa,
                                                        comp.OuterDiameter_mm,
                                                        comp.AllowableStress_MPa,
                                                        comp.WeldEfficiency,
                                                        0.4);
            // Retirement thickness is the stricter of the user minimum and the pressure-based
            // minimum.
            double t_ret = Math.Max(comp.MinAllowableThickness_mm, t_ret_ASME);
            r.RetirementThickness_mm = t_ret;
            // Zero once the wall is at or below retirement thickness, so remaining life is never
            // negative.
            r.AvailableThickness_mm  = Math.Max(0, t_current - t_ret);

            // ── Remaining life ────────────────────────────────────────────
            double life = r.AvailableThickness_mm / r.DesignCorrosionRate_mmyr;
            // Example: 3.0 mm available at 0.2 mm/yr gives 15 yr.
            r.RemainingLife_yr        = Math.Max(0, life);
            // life is already non-negative here, so the retirement date is never before the
            // analysis date.
            r.EstimatedRetirementDate = today.AddDays(life * 365.25);

            // ── MAWP ──────────────────────────────────────────────────────
            r.MAWP_current_MPa   = MAWP_ASME(t_current, comp.OuterDiameter_mm,
                                              comp.AllowableStress_MPa, comp.WeldEfficiency);
            // Pressure rating the wall will have at exactly retirement thickness.
            r.MAWP_retirement_MPa = MAWP_ASME(t_ret, comp.OuterDiameter_mm,
                                               comp.AllowableStress_MPa, comp.WeldEfficiency);

            // ── Inspection interval ───────────────────────────────────────
            // Risk-driven: inspect more often when CR is high
            double nextInterval = ClassifyInspectionInterval(corrosionResult.RiskLevel);
            // Example: Low risk gives 10 yr, but 6 yr of life caps it at 3 yr.
            nextInterval        = Math.Min(nextInterval, life / 2.0);  // never > half remaining life
            // Applied after the half-life cap, so a retired component still gets a quarterly date
            // rather than zero.
            nextInterval        = Math.Max(0.25, nextInterval);         // minimum quarterly

            r.InspectionInterval_yr = nextInterval;
            r.NextInspectionDate    = today.AddDays(nextInterval * 365.25);

            // ── Status ────────────────────────────────────────────────────
            r.InspectionInterval_yr = ClassifyInspectionInterval(corrosionResult.RiskLevel);
            r.Status = ClassifyStatus(r, comp);
            r.InspectionInterval_yr = nextInterval;

            // ── Warnings & recommendations ────────────────────────────────
            GenerateRecommendations(r, comp, corrosionResult);

            return r;
        }

        // ── Classification helpers ────────────────────────────────────────

        private static double ClassifyInspectionInterval(CorrosionRisk risk)
        {
            // Interval in years per risk level; an unlisted value falls back to the Moderate 5 yr.
            switch (risk)
            {
                case CorrosionRisk.Negligible: return 15.0;
                case CorrosionRisk.Low:        return 10.0;
                case CorrosionRisk.Moderate:   return  5.0;
                case CorrosionRisk.High:       return  2.0;
                case CorrosionRisk.Severe:     return  1.0;
                default:                       return  5.0;
            }
        }

        private static IntegrityStatus ClassifyStatus(RemainingLifeResult r, PipingComponentData comp)
        {
            // Checks run from most to least severe, and the first match wins.
            if (r.CurrentThickness_mm <= r.RetirementThickness_mm)
                return IntegrityStatus.Retired;

            if (r.RemainingLife_yr < 1.0)
                return IntegrityStatus.ImmediateAttention;

            // Uses the risk-based interval before the half-life cap, so the ratio does not depend
            // on the half-life limit above.
            if (r.RemainingLife_yr < 2.0 * r.InspectionInterval_yr)
                return IntegrityStatus.ActionRequired;

            return IntegrityStatus.Acceptable;
        }

        private static void GenerateRecommendations(
            RemainingLifeResult r, PipingComponentData comp, CorrosionResult corr)
        {
            // Acceptable status adds no status warning.
            switch (r.Status)
            {
                case IntegrityStatus.Retired:
                    r.Warnings.Add("🔴 WALL THICKNESS BELOW MINIMUM ALLOWED — Immediate replacement required.");
                    break;
                case IntegrityStatus.ImmediateAttention:
                    r.Warnings.Add(
                        $"🔴 REMAINING USEFUL LIFE < 1 YEAR ({r.RemainingLife_yr:F2} yr). " +
                        "Plan urgent replacement or repair.");
                    break;
                case IntegrityStatus.ActionRequired:
                    r.Warnings.Add(
                        $"⚠ RUL ({r.RemainingLife_yr:F1} yr) < 2× inspection interval. " +
                        "Schedule intervention.");
                    break;
            }

            // The MAWP check is separate from status, so it can add a second warning alongside a
            // status warning.
            if (r.MAWP_current_MPa < comp.DesignPressure_MPa)
            {
                r.Warnings.Add(
                    $"🔴 Current MAWP ({r.MAWP_current_MPa:F2} MPa) < Design pressure " +
                    $"({comp.DesignPressure_MPa:F2} MPa). Reduce operating pressure immediately.");
            }

            // Next inspection
            r.Recommendations.Add(
                $"Next ultrasonic thickness inspection: {r.NextInspectionDate:MM/dd/yyyy} " +
                $"(interval: {r.InspectionInterval_yr:F1} yr).");

            if (r.DesignCorrosionRate_mmyr > 0.1)
                r.Recommendations.Add("High corrosion rate: evaluate chemical inhibition program.");

            // Exact zero means no reading was entered; such components were projected from nominal
            // thickness since installation.
            if (comp.LastMeasuredThickness_mm == 0)
                r.Recommendations.Add("No thickness measurement recorded. Perform UT survey to refine remaining life estimate.");

            r.Recommendations.Add(
                $"Projected retirement date: {r.EstimatedRetirementDate:MM/dd/yyyy}.");
        }
    }
}
