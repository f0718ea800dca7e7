/*
 * Builds a chemical treatment plan from corrosion, scaling and speciation results. Calculate is
 * the entry point. It asks CorrosionInhibitor for at most one corrosion recommendation, which is
 * null when the total rate already meets the target. It then asks ScaleInhibitors for one
 * recommendation per oversaturated mineral. From these it prices the summed daily volumes, picks a
 * strategy sentence and appends compatibility notes. Each dose comes from an empirical formula
 * clamped to per-product bounds, and daily volume is dose times flow divided by a fixed stock
 * concentration. No state is shared between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.CorrosionScaling.Models
{
    // =========================================================================
    // INHIBITOR DOSING RECOMMENDATION
    // Dimensionamento de inibidores de corrosão e incrustação com base nos
    // resultados do modelo de corrosão e scaling.
    //
    // Inibidores de corrosão (crítico para sour service / CO₂):
    //   Film-forming amine (FFA) — adsorve na superfície metálica
    //   Oxygen scavenger (OS) — remove O₂ residual
    //   Scale inhibitor de fosfonato como dupla-função quando FFA insuficiente
    //
    // Inibidores de scaling (quando LSI > 0 ou SI_saturação > 1):
    //   Limiar (threshold inhibitor, ppm baixo) para evitar nucleação
    //   Fosfonatos: ATMP, HEDP, DTPMP — CaCO₃, CaSO₄, BaSO₄
    //   Polimalonatos e polyacrylates para silica
    //
    // Dosagem sugerida: modelo empírico de curva de saturação com margem de segurança
    // =========================================================================

    public class InhibitorDosingResult
    {
        // ── Corrosion inhibitors ──────────────────────────────────────────
        public List<InhibitorRecommendation> CorrosionInhibitors { get; set; } = new List<InhibitorRecommendation>();

        // ── Scale inhibitors ──────────────────────────────────────────────
        public List<InhibitorRecommendation> ScaleInhibitors { get; set; } = new List<InhibitorRecommendation>();

        // ── Combined cost estimate ────────────────────────────────────────
        public double TotalChemicalCost_USDperDay { get; set; }

        // ── Primary recommendation ────────────────────────────────────────
        public string PrimaryStrategy { get; set; } = "";
        /// <summary>
        /// Filled by CheckCompatibility during Calculate; the closing validation note is always
        /// appended, so after Calculate this list has at least one entry.
        /// </summary>
        public List<string> Notes { get; set; } = new List<string>();
    }

    /// <summary>
    /// One product suggestion with its dose window, chosen dose, expected efficiency and daily
    /// volume; produced by the corrosion and scale helpers below.
    /// </summary>
    public class InhibitorRecommendation
    {
        public InhibitorType Type                { get; set; }
        public string        Name                { get; set; } = "";
        public string        TargetMechanism     { get; set; } = "";
        /// <summary>
        /// MinDose_ppm and MaxDose_ppm are the clamp bounds applied to the computed dose; the CO₂
        /// pH-adjustment case sets both to 0 because its dose is not clamped.
        /// </summary>
        public double        MinDose_ppm         { get; set; }
        public double        MaxDose_ppm         { get; set; }
        public double        RecommendedDose_ppm { get; set; }
        public double        ExpectedEfficiency_pct { get; set; }
        /// <summary>
        /// Only corrosion recommendations set this; it includes the 1.5× derating applied above 120
        /// °C, while every scale recommendation leaves it at 0.
        /// </summary>
        public double        TreatedRate_mmyr    { get; set; }   // CR after inhibition
        /// <summary>
        /// Computed as dose (ppm) × flow (m³/day) ÷ stock concentration, which is 500 for
        /// corrosion, 400 for CaCO₃ and 350 for the sulfates; CO₂ injection uses ÷ 1e6 instead.
        /// </summary>
        public double        Volume_L_per_day    { get; set; }   // for given flow rate
        public string        InjectionPoint      { get; set; } = "";
        public string        Caveats             { get; set; } = "";
    }

    /// <summary>
    /// Stateless helpers; every method reads only its arguments and returns new objects.
    /// </summary>
    public static class InhibitorDosing
    {
        // =====================================================================
        // CORROSION INHIBITOR SELECTION & DOSING
        // =====================================================================

        public static InhibitorRecommendation CorrosionInhibitor(
            CorrosionResult corr, double fluidFlowRate_m3day, double targetCR_mmyr = 0.1)
        {
            double T  = corr.Temperature_C;
            double CR = corr.CR_Total_mmyr;

            // Returns null rather than an empty recommendation; Calculate checks for null before
            // adding to the list.
            if (CR <= targetCR_mmyr) return null;  // no corrosion inhibitor needed

            // ── Select inhibitor type ─────────────────────────────────────
            var isCO2  = corr.pCO2_bar > 0.05;
            // Sour takes precedence: a fluid that is both sour and CO₂-bearing gets the
            // imidazoline-quat branch, and O₂ is considered only when neither CO₂ nor sour
            // conditions hold.
            var isSour = corr.pH2S_kPa  > 0.3;
            var hasO2  = corr.CR_O2_mmyr > 0.01;

            InhibitorType type;
            string name;
            double alpha;
            double dose_min, dose_max;

            if (isSour && isCO2)
            {
                type = InhibitorType.FilmForming_Amine;
                name = "Quaternary imidazoline (sour CO₂/H₂S service)";
                // Arrhenius-style temperature term equal to 1 at 25 °C; above 25 °C the exponent
                // turns positive, so alpha grows and less dose is needed. For example, at 80 °C
                // the CO₂ branch gives alpha ≈ 0.06 × 1.87 ≈ 0.112.
                alpha = 0.055 * Math.Exp(-1500.0 * (1.0/(T+273.15) - 1.0/298.15));
                dose_min = 15;  dose_max = 100;
            }
            else if (isCO2)
            {
                type = InhibitorType.FilmForming_Amine;
                name = "Imidazoline + amide (CO₂ service)";
                alpha = 0.06 * Math.Exp(-1200.0 * (1.0/(T+273.15) - 1.0/298.15));
                dose_min = 10;  dose_max = 75;
            }
            else if (hasO2)
            {
                type = InhibitorType.Cathodic_ZincSalt;
                name = "Zinc + phosphate (cathodic O₂ inhibition)";
                alpha = 0.04;
                dose_min = 5;  dose_max = 30;
            }
            else
            {
                type = InhibitorType.FilmForming_Phosphate;
                name = "Film-forming zinc phosphate";
                alpha = 0.05;
                dose_min = 10;  dose_max = 50;
            }

            // ── Dose calculation (Langmuir-type adsorption model) ──────────
            // Efficiency = 1 - exp(–α × C_inh)
            // For target CR:  C_needed = –ln(1 - target_eff) / α
            // α ≈ 0.04–0.06 ppm⁻¹ depending on inhibitor type

            double eff_target = 1.0 - targetCR_mmyr / CR;
            // The upper cap of 0.98 keeps ln(1 − eff) finite. With CR = 100 mm/yr and target 0.1,
            // the raw 0.999 becomes 0.98, so the dose term is −ln(0.02) ≈ 3.91 / alpha.
            eff_target        = Math.Max(0, Math.Min(0.98, eff_target));
            // Worked example with CO₂ service at 25 °C (alpha = 0.06), CR = 1.0 and target 0.1:
            // eff_target = 0.9, so dose = −ln(0.1)/0.06 ≈ 38.4 ppm, which lies inside the 10–75
            // window.
            double dose_calc  = -Math.Log(1.0 - eff_target) / alpha;
            // Clamping can overshoot the target. With CR = 0.15, the raw dose is about 6.8 ppm and
            // is raised to 10, which gives efficiency 1 − e^(−0.6) ≈ 0.45 and a treated CR of
            // about 0.082.
            dose_calc         = Math.Max(dose_min, Math.Min(dose_max, dose_calc));

            // Efficiency is recomputed from the clamped dose, so it reflects the dose actually
            // recommended rather than the target.
            double eff_achieved = 1.0 - Math.Exp(-alpha * dose_calc);
            double CR_treated   = CR * (1.0 - eff_achieved);

            string caveats = "";
            if (T > 120)
            {
                caveats += "⚠ T > 120°C: amine efficiency is reduced. Consider high-temperature " +
                           "specialty inhibitors (sulfurized quaternary imidazolines).";
                // Applied after the efficiency calculation, so ExpectedEfficiency_pct is not
                // reduced while TreatedRate_mmyr is.
                CR_treated *= 1.5;   // derate for high temperature
            }
            // Caveat strings are concatenated, so both warnings can appear together.
            if (isSour && corr.SSC_Risk)
                caveats += " ⚠ SSC risk: inhibitor does not replace material selection.";

            // For the 38.4 ppm example at 1000 m³/day: 38.4 × 1000 / 500 ≈ 76.8 L/day.
            double vol_approx = dose_calc * fluidFlowRate_m3day * 1.0 / 500.0;  // 500 ppm stock solution

            return new InhibitorRecommendation
            {
                Type                 = type,
                Name                 = name,
                TargetMechanism      = $"Corrosion by {corr.DominantMechanism}",
                MinDose_ppm          = dose_min,
                MaxDose_ppm          = dose_max,
                RecommendedDose_ppm  = Math.Round(dose_calc, 1),
                ExpectedEfficiency_pct = Math.Round(eff_achieved * 100, 1),
                TreatedRate_mmyr     = Math.Round(CR_treated, 4),
                Volume_L_per_day     = Math.Round(vol_approx, 2),
                InjectionPoint       = "Upstream of line / equipment inlet",
                Caveats              = caveats
            };
        }

        // =====================================================================
        // SCALE INHIBITOR SELECTION & DOSING — THRESHOLD INHIBITION for each
        // mineral scale that is thermodynamically oversaturated
        // =====================================================================

        public static List<InhibitorRecommendation> ScaleInhibitors(
            ScalingResult scaling, SpeciationResult spec,
            double fluidFlowRate_m3day, double targetLSI = 0.0)
        {
            var recs = new List<InhibitorRecommendation>();
            // Temperature and ionic strength come from the speciation result, not from the scaling
            // result, and are passed down to every helper.
            double T_C  = spec.Temperature_K - 273.15;
            double I    = spec.IonicStrength;

            // ── A) CaCO₃ — most common scale in production water ──────────
            if (scaling.LSI > targetLSI)
            {
                // CaCO₃ is triggered by LSI above the caller's target, so a positive target LSI
                // suppresses it. The other minerals trigger on SI > 0 regardless of targetLSI.
                recs.Add(CaCO3_Inhibitor(scaling, spec, fluidFlowRate_m3day, targetLSI, T_C, I));
            }

            // ── B) CaSO₄ (gypsum / anhydrite) — high TDS waters ───────────
            if (scaling.SI_Gypsum > 0 || scaling.SI_Anhydrite > 0)
            {
                // The helper uses the larger of the two SIs, so a single recommendation covers
                // both gypsum and anhydrite.
                recs.Add(CaSO4_Inhibitor(scaling, spec, fluidFlowRate_m3day, T_C, I));
            }

            // ── C) BaSO₄ (barite) — very low solubility, critical in offshore
            if (scaling.SI_Barite > 0)
            {
                recs.Add(BaSO4_Inhibitor(scaling, spec, fluidFlowRate_m3day, T_C, I));
            }

            // ── D) SrSO₄ (celestite) — co-occurs with barite in some FW ──
            if (scaling.SI_Celestite > 0)
            {
                recs.Add(SrSO4_Inhibitor(scaling, spec, fluidFlowRate_m3day, T_C, I));
            }

            // Output order is CaCO₃, CaSO₄, BaSO₄, SrSO₄, keeping only those whose condition held.
            return recs.Where(r => r != null).ToList();
        }

        private static InhibitorRecommendation CaCO3_Inhibitor(
            ScalingResult scaling, SpeciationResult spec,
            double Q_m3day, double targetLSI, double T_C, double I)
        {
            double LSI   = scaling.LSI;
            // This is positive whenever the caller's LSI > targetLSI guard holds, which keeps
            // Math.Pow(delta, 0.6) below from receiving a negative base.
            double delta = LSI - targetLSI;

            // CaCO₃ ion-product: IAP = [Ca²⁺] × [HCO₃⁻] / K_sp_eff
            double Ca_mg      = spec.Molalities.GetValueOrDefault("Ca2+", 0.0) * 40080.0;    // mg/L
            // Molality is multiplied by molar mass in mg/mol (61017 for HCO₃⁻, 40080 for Ca²⁺),
            // treating mol/kg as mol/L to get mg/L.
            double HCO3_mg    = spec.Molalities.GetValueOrDefault("HCO3-", 0.0) * 61017.0;   // mg/L

            // Select inhibitor type and carrier
            InhibitorType type;
            string        name;

            // Very high LSI at moderate temperature returns a CO₂-injection recommendation instead
            // of a phosphonate, and the method ends here.
            if (LSI > 2.5 && T_C < 60)
            {
                // Propose CO₂ injection to lower pH and thus LSI
                double LSI_after    = delta;
                double CO2_removal  = 44000.0 * (HCO3_mg / 61017.0) *
                                      (Math.Pow(10, -(spec.pH - LSI_after)) - Math.Pow(10, -spec.pH)) /
                                      ElectrolyteSpeciation.Ka1_Carbonic(T_C + 273.15);
                // Its dose is rounded to whole ppm and its daily volume uses ÷ 1e6 instead of a
                // stock concentration.
                return new InhibitorRecommendation
                {
                    Type                = InhibitorType.pH_Adjustment_CO2,
                    Name                = "CO₂ injection for pH control",
                    TargetMechanism     = $"CaCO₃ scaling (LSI={LSI:+0.00;-0.00})",
                    MinDose_ppm         = 0,
                    MaxDose_ppm         = 0,
                    RecommendedDose_ppm = Math.Round(CO2_removal, 0),
                    ExpectedEfficiency_pct = 95,
                    TreatedRate_mmyr    = 0,
                    Volume_L_per_day    = Math.Round(CO2_removal * Q_m3day / 1e6, 3),
                    InjectionPoint      = "Upstream of scaling zone",
                    Caveats             = "Control resulting pH ≥ 5.5 to avoid accelerating corrosion."
                };
            }

            // Fosfonato threshold inhibitor dose estimation
            // Dose (ppm) ≈ k × √(Ca/1000 × HCO3/1000) × ΔLSI^0.6 × f(T) × f(I),  k = 0.8 (LSI < 1.5) or 1.8
            double dose_base    = LSI < 1.5 ? 0.8 : 1.8;
            // Factor 1 at 25 °C, rising about 2 % per °C; for example, at 60 °C it is e^0.7 ≈
            // 2.01.
            double temp_factor  = Math.Exp(0.02 * (T_C - 25));          // derating with temperature
            // With I = 0.25 this gives 1 + 0.3 × 0.5 = 1.15.
            double salt_factor  = 1.0 + 0.3 * Math.Sqrt(I);
            double dose_calc    = dose_base * Math.Sqrt(Ca_mg / 1000) * Math.Sqrt(HCO3_mg / 1000) *
                                  Math.Pow(delta, 0.6) * temp_factor * salt_factor;
            // Example: Ca molality 0.01 (≈ 401 mg/L), HCO₃⁻ 0.005 (≈ 305 mg/L), LSI 1.0, 25 °C, I
            // 0.25 gives 0.8 × 0.633 × 0.552 × 1 × 1 × 1.15 ≈ 0.32 ppm, which is raised to the 3
            // ppm floor.
            dose_calc           = Math.Max(3, Math.Min(50, dose_calc));

            // Fosfonato selection
            type = LSI < 1.5 ? InhibitorType.Threshold_HEDP : InhibitorType.Threshold_DTPMP;
            // The same LSI < 1.5 split selects both the coefficient above and the product, so HEDP
            // is always paired with k = 0.8 and DTPMP with k = 1.8.
            name = LSI < 1.5 ? "HEDP (Hydroxyethylidene diphosphonate)" :
                               "DTPMP (Diethylenetriamine pentamethylene phosphonate)";

            // At the 3 ppm floor and 1000 m³/day this gives 3 × 1000 / 400 = 7.5 L/day.
            double vol = dose_calc * Q_m3day / 400.0;   // 400 ppm stock solution

            return new InhibitorRecommendation
            {
                Type                = type,
                Name                = name,
                TargetMechanism     = $"CaCO₃ scaling (LSI={LSI:+0.00;-0.00})",
                MinDose_ppm         = 3,
                MaxDose_ppm         = 50,
                RecommendedDose_ppm = Math.Round(dose_calc, 1),
                ExpectedEfficiency_pct = 90,
                TreatedRate_mmyr    = 0,           // scale control doesn't change corrosion rate
                Volume_L_per_day    = Math.Round(vol, 2),
                InjectionPoint      = "Upstream of hot zone / heat exchanger inlet",
                Caveats             = T_C > 90 ? "⚠ T > 90°C: HEDP may degrade; prefer DTPMP or ATMP." : ""
            };
        }

        private static InhibitorRecommendation CaSO4_Inhibitor(
            ScalingResult scaling, SpeciationResult spec,
            double Q_m3day, double T_C, double I)
        {
            // The caller guarantees at least one of the two SIs is positive, so SI + 1 > 1 and the
            // power term is at least 1.
            double SI  = Math.Max(scaling.SI_Gypsum, scaling.SI_Anhydrite);
            double Ca_mg   = spec.Molalities.GetValueOrDefault("Ca2+", 0.0)   * 40080.0;
            double SO4_mg  = spec.Molalities.GetValueOrDefault("SO42-", 0.0)  * 96060.0;

            // CaSO₄ — more soluble than CaCO₃; phosphonates effective as threshold
            double dose_calc  = 1.5 * Math.Pow(SI + 1, 0.7) *
                               Math.Sqrt(Ca_mg / 1000 * SO4_mg / 1000) *
                               Math.Exp(0.015 * (T_C - 25));
            // Clamped to 5–60 ppm; zero Ca or SO₄ makes the square-root term 0, so the result
            // falls to the 5 ppm floor.
            dose_calc         = Math.Max(5, Math.Min(60, dose_calc));

            double vol = dose_calc * Q_m3day / 350.0;

            return new InhibitorRecommendation
            {
                Type                = InhibitorType.Threshold_ATMP,
                Name                = "ATMP (Amino trimethylene phosphonate) + Polyacrylate",
                TargetMechanism     = $"CaSO₄ scaling (SI={SI:+0.000;-0.000})",
                MinDose_ppm         = 5,
                MaxDose_ppm         = 60,
                RecommendedDose_ppm = Math.Round(dose_calc, 1),
                ExpectedEfficiency_pct = 85,
                TreatedRate_mmyr    = 0,
                Volume_L_per_day    = Math.Round(vol, 2),
                InjectionPoint      = "Upstream of evaporation zone / heat exchanger",
                Caveats             = "Monitor turbidity to confirm efficacy."
            };
        }

        private static InhibitorRecommendation BaSO4_Inhibitor(
            ScalingResult scaling, SpeciationResult spec,
            double Q_m3day, double T_C, double I)
        {
            double SI   = scaling.SI_Barite;
            // The conversion to μg/L and back on the next line cancels out, leaving Ba in mg/L for
            // the square root.
            double Ba_ug = spec.Molalities.GetValueOrDefault("Ba2+", 0.0) * 137327.0 * 1000;  // μg/L

            double Ba_mg = Ba_ug / 1000.0;
            // BaSO₄ — extremely low solubility; barite scaling is irreversible
            // Phosphonates (ATMP/DTPMP) are effective at sub-stoichiometric dose (threshold)
            // For high SI_barite > 1.5, continuous or MEOR/produced-water dilution strategy
            double dose_calc  = 0.45 * Math.Sqrt(Ba_mg) * Math.Pow(SI, 0.7) *
                               Math.Exp(0.025 * (T_C - 25)) *
                               (1 + 0.5 * Math.Sqrt(I));
            // The caller only reaches here with SI_Barite > 0, so Math.Pow(SI, 0.7) stays real;
            // unlike CaSO₄ and SrSO₄, SI is not shifted by +1, so small SI values push the dose
            // toward the 5 ppm floor.
            dose_calc         = Math.Max(5, Math.Min(80, dose_calc));

            double vol = dose_calc * Q_m3day / 350.0;

            // The SI > 2 caveat takes precedence; the high-temperature caveat appears only when SI
            // ≤ 2 and T > 100 °C.
            string caveats = SI > 2.0
                ? "🔴 SI_Barite very high. Threshold inhibitor may be insufficient; evaluate produced water dilution or sulfate removal by nanofiltration."
                : (T_C > 100 ? "⚠ High temperature: verify phosphonate compatibility with cations." : "");

            // Efficiency drops from 90 to 70 % once SI reaches 1.5.
            return new InhibitorRecommendation
            {
                Type                = InhibitorType.Threshold_DTPMP,
                Name                = "DTPMP / Specialized anti-barite phosphonate",
                TargetMechanism     = $"BaSO₄ scaling (SI={SI:+0.000;-0.000})",
                MinDose_ppm         = 5,
                MaxDose_ppm         = 80,
                RecommendedDose_ppm = Math.Round(dose_calc, 1),
                ExpectedEfficiency_pct = SI < 1.5 ? 90 : 70,
                TreatedRate_mmyr    = 0,
                Volume_L_per_day    = Math.Round(vol, 2),
                InjectionPoint      = "Produced water / seawater mixing point (squeeze or continuous)",
                Caveats             = caveats
            };
        }

        private static InhibitorRecommendation SrSO4_Inhibitor(
            ScalingResult scaling, SpeciationResult spec,
            double Q_m3day, double T_C, double I)
        {
            double SI   = scaling.SI_Celestite;
            double Sr_mg  = spec.Molalities.GetValueOrDefault("Sr2+", 0.0) * 87620.0;
            double SO4_mg = spec.Molalities.GetValueOrDefault("SO42-", 0.0) * 96060.0;

            // Dividing the product by 1e6 equals √(Sr/1000 × SO₄/1000), the same concentration
            // form used for CaSO₄.
            double dose_calc  = 0.6 * Math.Sqrt(Sr_mg * SO4_mg / 1e6) *
                               Math.Pow(SI + 1, 0.65) *
                               Math.Exp(0.018 * (T_C - 25));
            // Clamped to 3–50 ppm; with no Sr²⁺ or SO₄²⁻ molality present the dose is the 3 ppm
            // floor.
            dose_calc         = Math.Max(3, Math.Min(50, dose_calc));

            double vol = dose_calc * Q_m3day / 350.0;

            return new InhibitorRecommendation
            {
                Type                = InhibitorType.Threshold_HEDP,
                Name                = "HEDP / ATMP (anti-celestite)",
                TargetMechanism     = $"SrSO₄ scaling (SI={SI:+0.000;-0.000})",
                MinDose_ppm         = 3,
                MaxDose_ppm         = 50,
                RecommendedDose_ppm = Math.Round(dose_calc, 1),
                ExpectedEfficiency_pct = 88,
                TreatedRate_mmyr    = 0,
                Volume_L_per_day    = Math.Round(vol, 2),
                InjectionPoint      = "Upstream of mixing zone",
                Caveats             = ""
            };
        }

        // =====================================================================
        // FULL TREATMENT PLAN
        // =====================================================================

        public static InhibitorDosingResult Calculate(
            CorrosionResult corrosionResult,
            ScalingResult   scalingResult,
            SpeciationResult spec,
            double fluidFlowRate_m3day,
            double targetCR_mmyr = 0.1,
            double targetLSI     = 0.0,
            double chemCostUSD_per_L = 3.50)
        {
            var result = new InhibitorDosingResult();

            // ── Corrosion inhibitor ───────────────────────────────────────
            var corrRec = CorrosionInhibitor(corrosionResult, fluidFlowRate_m3day, targetCR_mmyr);
            // A null return means the corrosion rate already meets the target, so
            // CorrosionInhibitors stays empty.
            if (corrRec != null) result.CorrosionInhibitors.Add(corrRec);

            // ── Scale inhibitors ──────────────────────────────────────────
            result.ScaleInhibitors = ScaleInhibitors(scalingResult, spec,
                                                     fluidFlowRate_m3day, targetLSI);

            // ── Cost ──────────────────────────────────────────────────────
            double totalVol = result.CorrosionInhibitors.Sum(r => r.Volume_L_per_day) +
                              result.ScaleInhibitors.Sum(r => r.Volume_L_per_day);
            // Every product is priced at one common per-litre cost. With 76.8 L and 7.5 L per day
            // at 3.50 USD/L, the total is about 295 USD/day.
            result.TotalChemicalCost_USDperDay = totalVol * chemCostUSD_per_L;

            // ── Strategy ──────────────────────────────────────────────────
            result.PrimaryStrategy = DeterminePrimaryStrategy(corrosionResult, scalingResult);

            // ── Compatibility notes ───────────────────────────────────────
            CheckCompatibility(result, corrosionResult, scalingResult, spec);

            return result;
        }

        private static string DeterminePrimaryStrategy(
            CorrosionResult c, ScalingResult s)
        {
            // This 0.25 mm/yr threshold is fixed, unlike the targetCR_mmyr used for dosing.
            bool hasC  = c.CR_Total_mmyr > 0.25;
            bool hasS  = s.LSI > 1.0 || s.SI_Barite > 0.5;

            // Checks run in order: combined, then corrosion-only, then scale-only, then the
            // satisfactory default.
            if (hasC && hasS)
                return "Combined treatment: corrosion inhibitor + scale inhibitor. Verify chemical compatibility between products.";
            if (hasC)
                return "Priority: corrosion inhibition. Monitor LSI to prevent under-scaling.";
            if (hasS)
                return "Priority: scale inhibition. Monitor corrosion rate after pH adjustment.";
            return "System in satisfactory condition. Continuous monitoring recommended.";
        }

        private static void CheckCompatibility(
            InhibitorDosingResult result, CorrosionResult c,
            ScalingResult s, SpeciationResult spec)
        {
            bool hasAmine    = result.CorrosionInhibitors.Any(r => r.Type == InhibitorType.FilmForming_Amine);
            // Matches phosphonates either by name text or by threshold type. The HEDP, DTPMP and
            // ATMP types are set on all four scale helpers' outputs, so any phosphonate
            // recommendation sets this flag; the CO₂-injection recommendation does not.
            bool hasPhosphon = result.ScaleInhibitors.Any(r => r.Name.Contains("Phosphon") ||
                               r.Name.Contains("phosphon") || r.Type == InhibitorType.Threshold_HEDP ||
                               r.Type == InhibitorType.Threshold_DTPMP ||
                               r.Type == InhibitorType.Threshold_ATMP);

            if (hasAmine && hasPhosphon)
                result.Notes.Add("⚠ COMPATIBILITY: film-forming amines (cationic) may precipitate with phosphonates (anionic). " +
                                 "Perform jar test before combined use or use a compatible blend formulation.");

            // Same molality-to-mg/L conversion as the CaCO₃ helper; the note appears only above
            // 1000 mg/L and only when a phosphonate was recommended.
            double Ca_mg = spec.Molalities.GetValueOrDefault("Ca2+", 0.0) * 40080.0;
            if (Ca_mg > 1000 && hasPhosphon)
                result.Notes.Add($"⚠ [Ca²⁺] = {Ca_mg:F0} mg/L — verify Ca-phosphonate " +
                                 "complex solubility at the injection temperature.");

            // Reuses the 0.3 kPa sour threshold from CorrosionInhibitor.
            if (c.pH2S_kPa > 0.3 && hasPhosphon)
                result.Notes.Add("ℹ Sour service (H₂S): phosphonates may be less effective. " +
                                 "Evaluate sulfonated polymers as an alternative.");

            // Appended unconditionally and last, so it always ends the notes list.
            result.Notes.Add("ℹ Validate all doses by bottle test and field trial before full-scale deployment.");
        }
    }
}
