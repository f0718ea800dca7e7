/*
 * Computes mineral scale tendency for a brine from one speciation result. It uses temperature
 * correlations for solubility products, carbonate indices (Langelier, Ryznar, Stiff-Davis) and log
 * saturation indices for sulfate and iron minerals. Calculate is the entry point: it copies pH,
 * Celsius temperature and ionic strength into a new ScalingResult and fills every index. It then
 * classifies risk, lists supersaturated minerals and adds warnings; those last steps read the
 * filled fields, so they must run after them. Ion lookups fall back to tiny floor values instead
 * of failing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.CorrosionScaling.Models
{
    public static class ScalingModels
    {
        // ── Solubility constants (Ksp) ────────────────────────────────────────────

        public static double Ksp_Calcite(double T_K)
        {
            // This correlation takes absolute temperature directly, while the sulfate correlations
            // below first convert to Celsius.
            double T = T_K;
            // Plummer & Busenberg (1982) correlation
            double logKsp = -171.9065 - 0.077993 * T + 2839.319 / T
                          + 71.595 * Math.Log10(T);
            // At 298.15 K the log works out to about -8.48, so Ksp is about 3.3e-9.
            return Math.Pow(10, logKsp);
        }

        public static double Ksp_Aragonite(double T_K)
        {
            // Aragonite is slightly more soluble than calcite (log Ksp + 0.15)
            double logKsp_cal = Math.Log10(Ksp_Calcite(T_K));
            // Adding 0.15 in log space multiplies the calcite Ksp by about 1.41.
            return Math.Pow(10, logKsp_cal + 0.15);
        }

        public static double Ksp_Gypsum(double T_K)
        {
            // The gypsum, anhydrite, barite and celestite fits are polynomials in degrees Celsius,
            // not Kelvin.
            double T = T_K - 273.15;
            // At 25 °C: -4.481 + 0.2379 - 0.0673 ≈ -4.310, so Ksp ≈ 4.9e-5.
            double logKsp = -4.481 + 0.009516 * T - 0.0001077 * T * T;
            return Math.Pow(10, logKsp);
        }

        public static double Ksp_Anhydrite(double T_K)
        {
            double T = T_K - 273.15;
            double logKsp = -4.268 - 0.001869 * T + 2.577e-7 * T * T;
            return Math.Pow(10, logKsp);
        }

        public static double Ksp_Barite(double T_K)
        {
            double T = T_K - 273.15;
            // BaSO₄ — extremely low solubility, difficult to remove
            double logKsp = -9.9 - 0.0124 * T + 5.9e-5 * T * T;
            return Math.Pow(10, logKsp);
        }

        public static double Ksp_Celestite(double T_K)
        {
            double T = T_K - 273.15;
            // Linear in Celsius, so solubility falls steadily as temperature rises.
            double logKsp = -6.63 - 0.0067 * T;
            return Math.Pow(10, logKsp);
        }

        /// <summary>
        /// The offset is taken from 298.15 K, so log Ksp is exactly -10.89 at 25 °C.
        /// </summary>
        public static double Ksp_Siderite(double T_K)
        {
            // FeCO₃ — relevant for CO₂ corrosion product in pipeline
            return Math.Pow(10, -10.89 + 0.003 * (T_K - 298.15));
        }

        /// <summary>
        /// Also referenced to 298.15 K, but log Ksp falls with temperature, unlike siderite.
        /// </summary>
        public static double Ksp_Mackinawite(double T_K)
        {
            // FeS — relevant for H₂S corrosion product
            return Math.Pow(10, -3.60 - 0.008 * (T_K - 298.15));
        }

        // ── Indices ───────────────────────────────────────────────────────────────

        /// <summary>
        /// Langelier Saturation Index.
        /// LSI = pH − pHs
        /// pHs = pK2 − pKsp + pCa + pHCO3
        /// Uses CaCO₃ only — careful with high-sulfate systems.
        /// </summary>
        public static (double LSI, double pHs) LangelierIndex(SpeciationResult spec)
        {
            // The index is built from activities, and absent ions fall back to 1e-10.
            double T = spec.Temperature_K;
            double Ca = spec.IonicActivities.GetValueOrDefault("Ca2+", 1e-10);
            double CO3 = spec.IonicActivities.GetValueOrDefault("CO32-", 1e-10);
            double HCO3 = spec.IonicActivities.GetValueOrDefault("HCO3-", 1e-10);

            double Ksp = Ksp_Calcite(T);

            // pHs = -log(K2) + log(Ksp) - log(Ca) - log(HCO3) (full thermodynamic)
            double K2 = ElectrolyteSpeciation.Ka2_Carbonic(T);
            // This is pK2 - pKsp + pCa + pHCO3 written in log form. Its result feeds both LSI here
            // and RSI in Calculate.
            double pHs = Math.Log10(Ksp / K2) - Math.Log10(Ca) - Math.Log10(HCO3);

            // For example, pH 7.5 with pHs 7.0 gives LSI +0.5; a positive value means the water is
            // supersaturated in CaCO₃.
            double lsi = spec.pH - pHs;
            return (lsi, pHs);
        }

        /// <summary>
        /// Ryznar Stability Index.
        /// RSI = 2·pHs − pH
        /// RSI &lt; 4.5 → severe scaling; RSI &gt; 9.0 → severe corrosion
        /// </summary>
        public static double RyznarIndex(double pH, double pHs)
            => (2.0 * pHs) - pH;

        /// <summary>
        /// Stiff-Davis Saturation Index — better for high-ionic-strength brines.
        /// SDI = pH − pCa − pHCO3 − K'
        /// </summary>
        public static double StiffDavisIndex(SpeciationResult spec)
        {
            double T = spec.Temperature_K;
            double I = spec.IonicStrength;
            // Unlike the Langelier path, this reads molalities; ionic strength enters only through
            // K'.
            double Ca = spec.Molalities.GetValueOrDefault("Ca2+", 1e-10);
            double HCO3 = spec.Molalities.GetValueOrDefault("HCO3-", 1e-10);

            // K' correction for ionic strength (Stiff & Davis 1952)
            double Kprime = StiffDavisKprime(T, I);

            // The clamp keeps the logarithm finite when a stored molality is zero.
            double pCa = -Math.Log10(Math.Max(Ca, 1e-15));
            double pHCO3 = -Math.Log10(Math.Max(HCO3, 1e-15));

            return spec.pH - pCa - pHCO3 - Kprime;
        }

        private static double StiffDavisKprime(double T_K, double I)
        {
            // Simplified K' correction
            double T = T_K - 273.15;
            // The temperature part of K'. At 25 °C this is 1.845 + 0.2 - 0.0625 = 1.9825.
            double a = 1.845 + 0.008 * T - 0.0001 * T * T;
            // The ionic strength correction. At I = 1 it is 0.45 + 0.06 = 0.51, so K' at 25 °C
            // drops to about 1.47.
            double b = 0.45 * Math.Sqrt(I) + 0.06 * I;
            return a - b;
        }

        // ── Saturation Indices (direct) ───────────────────────────────────────────

        public static double SaturationIndex_Gypsum(SpeciationResult spec)
        {
            double Ca = spec.IonicActivities.GetValueOrDefault("Ca2+", 1e-15);
            double SO4 = spec.IonicActivities.GetValueOrDefault("SO42-", 1e-15);
            // Ion activity product; SI = log(IAP/Ksp) is positive when supersaturated and zero at
            // equilibrium.
            double IAP = Ca * SO4;
            // The 1e-100 floor prevents log of zero if an activity is stored as zero.
            return Math.Log10(Math.Max(IAP, 1e-100) / Ksp_Gypsum(spec.Temperature_K));
        }

        public static double SaturationIndex_Anhydrite(SpeciationResult spec)
        {
            double Ca = spec.IonicActivities.GetValueOrDefault("Ca2+", 1e-15);
            double SO4 = spec.IonicActivities.GetValueOrDefault("SO42-", 1e-15);
            return Math.Log10(Math.Max(Ca * SO4, 1e-100) / Ksp_Anhydrite(spec.Temperature_K));
        }

        public static double SaturationIndex_Barite(SpeciationResult spec)
        {
            double Ba = spec.IonicActivities.GetValueOrDefault("Ba2+", 1e-15);
            double SO4 = spec.IonicActivities.GetValueOrDefault("SO42-", 1e-15);
            return Math.Log10(Math.Max(Ba * SO4, 1e-100) / Ksp_Barite(spec.Temperature_K));
        }

        public static double SaturationIndex_Celestite(SpeciationResult spec)
        {
            double Sr = spec.IonicActivities.GetValueOrDefault("Sr2+", 1e-15);
            double SO4 = spec.IonicActivities.GetValueOrDefault("SO42-", 1e-15);
            return Math.Log10(Math.Max(Sr * SO4, 1e-100) / Ksp_Celestite(spec.Temperature_K));
        }

        public static double SaturationIndex_Siderite(SpeciationResult spec)
        {
            // Relevant for CO₂ corrosion products on steel pipelines
            double Fe = spec.IonicActivities.GetValueOrDefault("Fe2+", 1e-15);
            double CO3 = spec.IonicActivities.GetValueOrDefault("CO32-", 1e-15);
            return Math.Log10(Math.Max(Fe * CO3, 1e-100) / Ksp_Siderite(spec.Temperature_K));
        }

        public static double SaturationIndex_Mackinawite(SpeciationResult spec)
        {
            // Relevant for H₂S corrosion products (sulphurous water)
            double Fe = spec.IonicActivities.GetValueOrDefault("Fe2+", 1e-15);
            double HS = spec.IonicActivities.GetValueOrDefault("HS-", 1e-15);
            // Mackinawite dissolution releases H+, so the product is divided by the H+ activity.
            // The H+ value is floored to avoid dividing by zero.
            double H = spec.IonicActivities.GetValueOrDefault("H+", 1e-15);
            // FeS + H+ ⇌ Fe2+ + HS-
            return Math.Log10(Math.Max(Fe * HS / Math.Max(H, 1e-15), 1e-100)
                              / Ksp_Mackinawite(spec.Temperature_K));
        }

        // ── Main calculation ──────────────────────────────────────────────────────

        public static ScalingResult Calculate(SpeciationResult spec)
        {
            // The fields copied here come straight from the speciation input; all indices below
            // are derived from the same object.
            var result = new ScalingResult
            {
                pH = spec.pH,
                Temperature_C = spec.Temperature_K - 273.15,
                IonicStrength = spec.IonicStrength
            };

            // pHs is kept so the Ryznar index uses the same saturation pH as LSI.
            var (lsi, pHs) = LangelierIndex(spec);
            result.LSI = lsi;
            result.RSI = RyznarIndex(spec.pH, pHs);
            result.SDI = StiffDavisIndex(spec);

            result.SI_Gypsum = SaturationIndex_Gypsum(spec);
            result.SI_Anhydrite = SaturationIndex_Anhydrite(spec);
            result.SI_Barite = SaturationIndex_Barite(spec);
            result.SI_Celestite = SaturationIndex_Celestite(spec);
            result.SI_Siderite = SaturationIndex_Siderite(spec);
            result.SI_MackinawiteFeS = SaturationIndex_Mackinawite(spec);

            // Risk classification
            result.CaCO3Risk = ClassifyCaCO3Risk(lsi, result.RSI);
            // Only gypsum, barite and celestite drive sulfate risk; anhydrite and the iron
            // minerals are reported but do not affect this classification.
            result.SulfateRisk = ClassifySulfateRisk(
                result.SI_Gypsum, result.SI_Barite, result.SI_Celestite);

            // Supersaturated species
            CollectPrecipitatingSpecies(result);

            // Generate warnings
            GenerateWarnings(result, spec);

            return result;
        }

        private static ScalingRisk ClassifyCaCO3Risk(double LSI, double RSI)
        {
            // Bands are half-open. LSI -1.2 gives Dissolving, -0.7 gives None, -0.2 gives Stable,
            // 0.3 gives Tendency, 1.0 gives High and 1.5 or above gives Severe.
            if (LSI < -1.0) return ScalingRisk.Dissolving;
            if (LSI < -0.5) return ScalingRisk.None;
            if (LSI < 0.0) return ScalingRisk.Stable;
            if (LSI < 0.5) return ScalingRisk.Tendency;
            if (LSI < 1.5) return ScalingRisk.High;
            return ScalingRisk.Severe;
        }

        private static ScalingRisk ClassifySulfateRisk(double si_g, double si_b, double si_c)
        {
            // The worst of the three indices decides. For example, gypsum -0.2, barite 0.8 and
            // celestite -1.0 give max 0.8, which is High. This path never returns Dissolving.
            double maxSI = Math.Max(si_g, Math.Max(si_b, si_c));
            if (maxSI < -1.0) return ScalingRisk.None;
            if (maxSI < 0.0) return ScalingRisk.Stable;
            if (maxSI < 0.5) return ScalingRisk.Tendency;
            if (maxSI < 1.5) return ScalingRisk.High;
            return ScalingRisk.Severe;
        }

        private static void CollectPrecipitatingSpecies(ScalingResult r)
        {
            // Calcite uses LSI as its saturation index, so it is judged on the same
            // positive-means-supersaturated scale as the others.
            var si_checks = new Dictionary<string, double>
            {
                { "CaCO₃ (Calcite)", r.LSI },
                { "CaSO₄·2H₂O (Gypsum)", r.SI_Gypsum },
                { "CaSO₄ (Anhydrite)", r.SI_Anhydrite },
                { "BaSO₄ (Barite)", r.SI_Barite },
                { "SrSO₄ (Celestite)", r.SI_Celestite },
                { "FeCO₃ (Siderite)", r.SI_Siderite },
                { "FeS (Mackinawite)", r.SI_MackinawiteFeS }
            };

            // Only strictly positive values are listed, and the format forces a sign. For example,
            // barite at 0.8 becomes "BaSO₄ (Barite) (SI=+0.80)"; an SI of exactly 0 is not listed.
            foreach (var entry in si_checks)
                if (entry.Value > 0.0)
                    r.PrecipitatingSpecies.Add(
                        string.Format("{0} (SI={1:+0.00;-0.00})", entry.Key, entry.Value));
        }

        private static void GenerateWarnings(ScalingResult result, SpeciationResult spec)
        {
            // Each check is independent, so one result can carry several warnings. This threshold
            // matches the lower edge of the Severe band in ClassifyCaCO3Risk.
            if (result.LSI > 1.5)
                result.Warnings.Add(
                    "🔴 LSI > 1.5: severe CaCO₃ scaling risk. Consider acidification or scale inhibitor.");

            // Barite warns only above 0.5, while it already counts as precipitating at any
            // positive SI.
            if (result.SI_Barite > 0.5)
                result.Warnings.Add(
                    "🔴 Barite (BaSO₄) supersaturated: scale is extremely difficult to remove. " +
                    "Consider inhibitor squeeze.");

            // RSI is 2·pHs − pH, so low values mean pH well above pHs.
            if (result.RSI < 4.5)
                result.Warnings.Add("⚠ RSI < 4.5: severe carbonate scaling tendency.");

            if (result.RSI > 9.0)
                result.Warnings.Add("⚠ RSI > 9.0: highly corrosive water (undersaturated in CaCO₃).");

            // The temperature test uses the Celsius value stored on the result.
            if (result.SI_Gypsum > 0.0 && result.Temperature_C > 60.0)
                result.Warnings.Add(
                    "⚠ CaSO₄ may precipitate above 60°C in heat exchangers.");

            // The SDI is printed with a forced sign, for example "SDI = -0.35".
            if (spec.IonicStrength > 1.0)
                result.Warnings.Add(
                    "ℹ High ionic strength: use Stiff-Davis Index (SDI) " +
                    string.Format("as the preferred reference. SDI = {0:+0.00;-0.00}.", result.SDI));
        }
    }
}
