/*
 * Plain data classes that Newtonsoft.Json fills from an eNRTL parameter database keyed by
 * snake_case names. The database holds metadata, temperature-independent water–electrolyte pairs,
 * temperature-dependent pairs, electrolyte–electrolyte pairs and tabulated τ points. Property
 * initializers supply the defaults for any key missing from the JSON. The water–electrolyte pair
 * derives its G factors from α and τ. TemperaturePair is the only class with logic: it evaluates
 * τ(T) from three coefficients per direction and prints a console warning when T leaves its
 * validated range.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace ENRTLData
{
    // ══════════════════════════════════════════════════════════════
    // METADADOS
    // ══════════════════════════════════════════════════════════════

    public class DatabaseMetadata
    {
        [JsonProperty("model")] public string Model { get; set; } = "";
        [JsonProperty("description")] public string Description { get; set; } = "";
        [JsonProperty("references")] public Dictionary<string, string> References { get; set; } = new();
        [JsonProperty("version")] public string Version { get; set; } = "";
        [JsonProperty("compiled")] public string Compiled { get; set; } = "";
    }

    // ══════════════════════════════════════════════════════════════
    // SEÇÃO 1 — PARES ÁGUA-ELETRÓLITO
    //
    // Parâmetros independentes de temperatura.
    // α padrão 0.2 para pares água-eletrólito.
    // ══════════════════════════════════════════════════════════════

    public class WaterElectrolytePair
    {
        [JsonProperty("id")] public string Id { get; set; } = "";
        [JsonProperty("salt")] public string Salt { get; set; } = "";
        [JsonProperty("cation")] public string Cation { get; set; } = "";
        [JsonProperty("anion")] public string Anion { get; set; } = "";
        [JsonProperty("charge_type")] public string ChargeType { get; set; } = "";
        /// <summary>
        /// τ from water to the cation–anion pair; G_WaterCa turns it into exp(−α·τ), so with the
        /// default α = 0.2 and τ = 8.0, G = exp(−1.6) ≈ 0.202.
        /// </summary>
        [JsonProperty("tau_w_ca")] public double TauWaterCa { get; set; }
        [JsonProperty("tau_ca_w")] public double TauCaWater { get; set; }
        /// <summary>α padrão 0.2 para pares água-eletrólito.</summary>
        [JsonProperty("alpha")] public double Alpha { get; set; } = 0.2;
        [JsonProperty("m_max")] public double MolalityMax { get; set; }
        [JsonProperty("references")] public List<string> References { get; set; } = new();
        /// <summary>
        /// Unlike the other strings this has no initializer, so it stays null when the JSON omits
        /// "notes".
        /// </summary>
        [JsonProperty("notes")] public string Notes { get; set; }

        /// <summary>G_wm = exp(-α · τ_wm).</summary>
        public double G_WaterCa => Math.Exp(-Alpha * TauWaterCa);
        /// <summary>G_mw = exp(-α · τ_mw).</summary>
        public double G_CaWater => Math.Exp(-Alpha * TauCaWater);

        /// <summary>
        /// Salt is left-aligned in 10 characters and both τ values are right-aligned in 8 with four
        /// decimals, so rows line up in a listing.
        /// </summary>
        public override string ToString() =>
            $"{Salt,-10} | tau(w,ca)={TauWaterCa,8:F4}  tau(ca,w)={TauCaWater,8:F4}" +
            $"  alpha={Alpha}  m_max={MolalityMax} mol/kg";
    }

    // ══════════════════════════════════════════════════════════════
    // SEÇÃO 2 — PARES ÁGUA-ELETRÓLITO COM DEPENDÊNCIA EM TEMPERATURA
    //
    // Forma analítica:
    //   τ(T) = Δg + Δh·(1/T - 1/298.15) + Δcp·((T_ref-T)/T + ln(T/T_ref))
    // ══════════════════════════════════════════════════════════════

    public class TemperaturePair
    {
        /// <summary>
        /// At T = T_REF both the 1/T term and the Δcp term vanish, so τ(298.15) equals Δg exactly.
        /// </summary>
        private const double T_REF = 298.15;

        [JsonProperty("salt")] public string Salt { get; set; } = "";
        [JsonProperty("pair_label")] public string PairLabel { get; set; } = "";
        [JsonProperty("dg_w_ca")] public double Dg_WCa { get; set; }
        [JsonProperty("dh_w_ca")] public double Dh_WCa { get; set; }
        [JsonProperty("dcp_w_ca")] public double Dcp_WCa { get; set; }
        [JsonProperty("dg_ca_w")] public double Dg_CaW { get; set; }
        [JsonProperty("dh_ca_w")] public double Dh_CaW { get; set; }
        [JsonProperty("dcp_ca_w")] public double Dcp_CaW { get; set; }
        [JsonProperty("T_range")] public List<double> TRange { get; set; } = new();
        [JsonProperty("classification")] public string Classification { get; set; } = "";
        [JsonProperty("references")] public List<string> References { get; set; } = new();
        [JsonProperty("notes")] public string Notes { get; set; } = "";

        /// <summary>
        /// TRange is read as [min, max]. With no entries the bounds fall back to 273.15 and 573.15
        /// K. With one entry, only the minimum comes from the list. Extra entries are ignored.
        /// </summary>
        public double TMin => TRange.Count > 0 ? TRange[0] : 273.15;
        public double TMax => TRange.Count > 1 ? TRange[1] : 573.15;

        /// <summary>τ_w,M(T) calculado pela forma analítica.</summary>
        public double TauWaterCaAtT(double T)
        {
            // The range check only prints a warning; τ is still computed and returned for any T.
            WarnIfOutOfRange(T);
            // T must be a positive kelvin value: T = 0 makes dT infinite and a negative T makes
            // the logarithm NaN. Example at T = 353.15: dT ≈ 0.0028317 − 0.0033540 = −0.0005223,
            // and f1 ≈ −0.155741 + 0.169296 ≈ 0.013555.
            double dT = 1.0 / T - 1.0 / T_REF;
            double f1 = (T_REF - T) / T + Math.Log(T / T_REF);
            return Dg_WCa + Dh_WCa * dT + Dcp_WCa * f1;
        }

        /// <summary>τ_M,w(T) calculado pela forma analítica.</summary>
        public double TauCaWaterAtT(double T)
        {
            // Same formula as TauWaterCaAtT, using the ion-to-water coefficients, so a change to
            // one method must be made in the other.
            WarnIfOutOfRange(T);
            double dT = 1.0 / T - 1.0 / T_REF;
            double f1 = (T_REF - T) / T + Math.Log(T / T_REF);
            return Dg_CaW + Dh_CaW * dT + Dcp_CaW * f1;
        }

        private void WarnIfOutOfRange(double T)
        {
            // A 1 K tolerance applies on each side: with the default range, 272.5 K passes
            // silently but 272.0 K warns, since the lower limit is 272.15.
            if (T < TMin - 1 || T > TMax + 1)
                Console.WriteLine(
                    $"  [WARNING] T={T:F2} K outside validated range " +
                    $"[{TMin:F2}, {TMax:F2}] K for {Salt}.");
        }

        /// <summary>
        /// The Δg and Δcp parts use positive;negative format sections so each value carries an
        /// explicit sign, and the temperature bounds print with no decimals.
        /// </summary>
        public override string ToString() =>
            $"{Salt,-10} | Δg=({Dg_WCa:+0.000;-0.000}, {Dg_CaW:+0.000;-0.000}) " +
            $"Δh=({Dh_WCa:+0.1;-0.1}, {Dh_CaW:+0.1;-0.1}) " +
            $"Δcp=({Dcp_WCa:+0.00;-0.00}, {Dcp_CaW:+0.00;-0.00})  " +
            $"T=[{TMin:F0},{TMax:F0}]K  [{Classification}]";
    }

    // ══════════════════════════════════════════════════════════════
    // SEÇÃO 3 — PARES ELETRÓLITO-ELETRÓLITO
    // ══════════════════════════════════════════════════════════════

    public class ElectrolyteElectrolytePair
    {
        [JsonProperty("salt1")] public string Salt1 { get; set; } = "";
        [JsonProperty("salt2")] public string Salt2 { get; set; } = "";
        [JsonProperty("cation1")] public string Cation1 { get; set; } = "";
        [JsonProperty("anion1")] public string Anion1 { get; set; } = "";
        [JsonProperty("cation2")] public string Cation2 { get; set; } = "";
        [JsonProperty("anion2")] public string Anion2 { get; set; } = "";
        /// <summary>τ₁₂ — parâmetro de salt1 para salt2.</summary>
        [JsonProperty("tau_ca_c2a2")] public double Tau12 { get; set; }
        /// <summary>τ₂₁ — parâmetro de salt2 para salt1.</summary>
        [JsonProperty("tau_c2a2_ca")] public double Tau21 { get; set; }
        /// <summary>
        /// Within this class the flag only adds the "[asymm]" tag in ToString.
        /// </summary>
        [JsonProperty("asymmetric")] public bool Asymmetric { get; set; }
        [JsonProperty("system")] public string System { get; set; } = "";
        [JsonProperty("references")] public List<string> References { get; set; } = new();

        public override string ToString() =>
            $"({Salt1})/({Salt2})  tau_12={Tau12,7:F4}  tau_21={Tau21,7:F4}" +
            (Asymmetric ? "  [asymm]" : "") + $"  [{System}]";
    }

    // ══════════════════════════════════════════════════════════════
    // SEÇÃO 4 — PONTO TABULADO
    // ══════════════════════════════════════════════════════════════

    public class TabulatedPoint
    {
        /// <summary>
        /// The two τ fields use the same JSON keys as WaterElectrolytePair, so a row gives both
        /// directions at one temperature T.
        /// </summary>
        [JsonProperty("T")] public double T { get; set; }
        [JsonProperty("tau_w_ca")] public double TauWaterCa { get; set; }
        [JsonProperty("tau_ca_w")] public double TauCaWater { get; set; }
    }
}
