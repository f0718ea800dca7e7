using System;

namespace SourWater.Thermodynamics;

/// <summary>
/// Sour Water Speciation Model — Equilíbrios Iônicos.
/// 
/// Este módulo resolve os equilíbrios em fase aquosa de H₂S, NH₃, CO₂ e HCN
/// considerando todas as formas iônicas dissociadas.
/// 
/// Equilíbrios modelados:
///   H₂S  ⇌ H⁺ + HS⁻ ⇌ 2H⁺ + S²⁻   (diprótico)
///   NH₃  + H⁺ ⇌ NH₄⁺               (monobásico)
///   CO₂  + H₂O ⇌ H⁺ + HCO₃⁻ ⇌ 2H⁺ + CO₃²⁻  (diprótico)
///   HCN  ⇌ H⁺ + CN⁻               (monobásico)
/// 
/// Balanço de cargas em sour water:
///   [H⁺] + [NH₄⁺] = [OH⁻] + [HS⁻] + 2[S²⁻] + [HCO₃⁻] + 2[CO₃²⁻] + [CN⁻]
/// </summary>
public class SpeciationModel
{
    private readonly double _H;   // [H⁺] em mol/L
    private readonly double _OH;  // [OH⁻] em mol/L
    private readonly double _Kw;

    // Equilíbrios iônicos corrigidos por temperatura
    private readonly double _Ka1H2S;  // H2S → HS⁻
    private readonly double _Ka2H2S;  // HS⁻ → S²⁻
    private readonly double _KbNH3;   // NH3 + H₂O → NH₄⁺ + OH⁻
    private readonly double _KaNH4;   // NH₄⁺ → NH3 + H⁺
    private readonly double _Ka1CO2;  // CO₂ + H₂O → HCO₃⁻ + H⁺
    private readonly double _Ka2CO2;  // HCO₃⁻ → CO₃²⁻ + H⁺
    private readonly double _KaHCN;   // HCN → CN⁻ + H⁺

    public double Temperature_K { get; }
    public double pH { get; private set; }

    public SpeciationModel(double pH, double temperature_K = 298.15)
    {
        Temperature_K = temperature_K;
        this.pH = pH;
        // The pH is converted once to [H+]. All alpha fractions divide by _H, so a very high pH
        // makes the ratios very large.
        _H = Math.Pow(10, -pH);
        _Kw = TemperatureCorrection.Kw(temperature_K);
        // [OH-] comes from Kw at the same temperature as the acid constants, so it stays
        // consistent with them.
        _OH = _Kw / _H;

        _Ka1H2S = TemperatureCorrection.Ka1_H2S(temperature_K);
        _Ka2H2S = TemperatureCorrection.Ka2_H2S(temperature_K);
        _KbNH3  = TemperatureCorrection.Kb_NH3(temperature_K);
        _KaNH4  = TemperatureCorrection.Ka_NH4(temperature_K);
        _Ka1CO2 = TemperatureCorrection.Ka1_CO2(temperature_K);
        _Ka2CO2 = TemperatureCorrection.Ka2_CO2(temperature_K);
        _KaHCN  = TemperatureCorrection.Ka_HCN(temperature_K);
    }

    // ─── H2S ⇌ H+ + HS- ⇌ 2H+ + S2- (diprótico) ───────────────────────────

    /// <summary>Fração de H₂S molecular (adimensional).</summary>
    public double Alpha0_H2S()
    {
        // The three alpha fractions share this denominator and sum to 1. Example: at pH 7 with Ka1
        // = 1.02e-7 the denominator is about 2.02, so about 49.5 % is H2S.
        double denom = 1.0 + _Ka1H2S / _H + (_Ka1H2S * _Ka2H2S) / (_H * _H);
        return 1.0 / denom; // α_H2S
    }

    /// <summary>α_HS⁻</summary>
    public double Alpha1_H2S()
    {
        double denom = 1.0 + _Ka1H2S / _H + (_Ka1H2S * _Ka2H2S) / (_H * _H);
        return (_Ka1H2S / _H) / denom;
    }

    /// <summary>α_S²⁻</summary>
    public double Alpha2_H2S()
    {
        double denom = 1.0 + _Ka1H2S / _H + (_Ka1H2S * _Ka2H2S) / (_H * _H);
        return (_Ka1H2S * _Ka2H2S) / (_H * _H) / denom;
    }

    /// <summary>Retorna concentração de cada espécie H₂S dado concentração total.</summary>
    public (double H2S, double HS, double S2) H2S_Species(double C_total)
    {
        double C_H2S = C_total * Alpha0_H2S();
        double C_HS  = C_total * Alpha1_H2S();
        double C_S2  = C_total * Alpha2_H2S();
        return (C_H2S, C_HS, C_S2);
    }

    // ─── NH4+ ⇌ H+ + NH3 (monobásico) ─────────────────────────────────────

    /// <summary>α_NH3 (fração de amônia livre)</summary>
    public double Alpha_NH3()
    {
        // Uses Ka of NH4+ (Kw/Kb), not Kb directly, so that the ratio depends on [H+]. _KbNH3 is
        // only needed to derive that value.
        double denom = 1.0 + _H / _KaNH4;
        return 1.0 / denom;
    }

    /// <summary>α_NH4⁺</summary>
    public double Alpha_NH4()
    {
        double denom = 1.0 + _H / _KaNH4;
        return (_H / _KaNH4) / denom;
    }

    /// <summary>Retorna concentração de cada espécie NH₃ dado concentração total.</summary>
    public (double NH3, double NH4) NH3_Species(double C_total)
    {
        return (C_total * Alpha_NH3(), C_total * Alpha_NH4());
    }

    // ─── CO2 ⇌ H+ + HCO3- ⇌ 2H+ + CO3² (diprótico) ───────────────────────

    /// <summary>α_CO2</summary>
    public double Alpha0_CO2()
    {
        double denom = 1.0 + _Ka1CO2 / _H + (_Ka1CO2 * _Ka2CO2) / (_H * _H);
        return 1.0 / denom;
    }

    /// <summary>α_HCO3⁻</summary>
    public double Alpha1_CO2()
    {
        double denom = 1.0 + _Ka1CO2 / _H + (_Ka1CO2 * _Ka2CO2) / (_H * _H);
        return (_Ka1CO2 / _H) / denom;
    }

    /// <summary>α_CO3²⁻</summary>
    public double Alpha2_CO2()
    {
        double denom = 1.0 + _Ka1CO2 / _H + (_Ka1CO2 * _Ka2CO2) / (_H * _H);
        return (_Ka1CO2 * _Ka2CO2) / (_H * _H) / denom;
    }

    /// <summary>Retorna concentração de cada espécie CO₂ dado concentração total.</summary>
    public (double CO2, double HCO3, double CO3) CO2_Species(double C_total)
    {
        return (C_total * Alpha0_CO2(), C_total * Alpha1_CO2(), C_total * Alpha2_CO2());
    }

    // ─── HCN ⇌ H+ + CN- (monobásico) ───────────────────────────────────────

    /// <summary>α_HCN</summary>
    public double Alpha_HCN()
    {
        double denom = 1.0 + _KaHCN / _H;
        return 1.0 / denom;
    }

    /// <summary>α_CN⁻</summary>
    public double Alpha_CN()
    {
        double denom = 1.0 + _KaHCN / _H;
        return (_KaHCN / _H) / denom;
    }

    /// <summary>Retorna concentração de cada espécie HCN dado concentração total.</summary>
    public (double HCN, double CN) HCN_Species(double C_total)
    {
        return (C_total * Alpha_HCN(), C_total * Alpha_CN());
    }

    // ─── Balanço de Cargas ─────────────────────────────────────────────────

    /// <summary>
    /// Balanço de cargas: [H⁺] + [NH₄⁺] – [OH⁻] – [HS⁻] – 2[S²⁻] – [HCO₃⁻] – 2[CO₃²⁻] – [CN⁻] = 0
    /// 
    /// Retorna o desvio do balanço (quanto mais próximo de zero, melhor).
    /// Este valor é utilizado para encontrar o pH correto por bisseção.
    /// </summary>
    public double ChargeBalance(
        double C_H2S, double C_NH3, double C_CO2, double C_HCN)
    {
        var (_, HS_C, S_C)   = H2S_Species(C_H2S);
        var (_, NH4_C)       = NH3_Species(C_NH3);
        var (_, HCO3_C, CO3_C) = CO2_Species(C_CO2);
        var (_, CN_C)        = HCN_Species(C_HCN);

        // Cations minus anions. The result is positive at low pH and negative at high pH, and
        // PHSolver relies on that direction.
        double cations = _H + NH4_C;
        // Divalent anions count twice, matching their charge.
        double anions = _OH + HS_C + 2 * S_C + HCO3_C + 2 * CO3_C + CN_C;
        return cations - anions;
    }
}
