using System;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;

namespace SourWater.Thermodynamics;

/// <summary>
/// Modelo de Henry + Equilíbrios Iônicos com correção de Edwards para
/// solutos eletrolíticos fracos em soluções iônicas.
/// 
/// <para>
/// A correção aplica coeficientes de atividade aos solutos fracos neutros
/// (H₂S, NH₃, CO₂, HCN) com base na força iônica da solução:
/// 
/// ln γᵢ = βᵢ · I
/// 
/// βᵢ = coeficiente salting-out empírico.
/// </para>
/// </summary>
public class EdwardsModel : IActivityCoefficientBase
{
    // ─── Constantes de Edwards (salting-out) ─────────────────────────────────
    private const double Beta_H2S = -0.324;
    private const double Beta_NH3 = -0.19;
    private const double Beta_CO2 = -0.292;
    private const double Beta_HCN = -0.16;

    private const double Rgas = 8.314;

    /// <summary>Temperatura [K]</summary>
    public double Temperature_K { get; }

    private readonly double _H_H2S, _H_NH3, _H_CO2, _H_HCN;

    public EdwardsModel(double temperature_K)
    {
        Temperature_K = temperature_K;
        _H_H2S = TemperatureCorrection.HenryH2S(temperature_K);
        _H_NH3 = TemperatureCorrection.HenryNH3(temperature_K);
        _H_CO2 = TemperatureCorrection.HenryCO2(temperature_K);
        _H_HCN = TemperatureCorrection.HenryHCN(temperature_K);
    }

    /// <summary>
    /// Calcula a força iônica I [mol/L] na solução bruta de sour water.
    /// I = ½ Σ cᵢ zᵢ²
    /// </summary>
    public static double IonicStrength(
        double C_HS, double C_S2,
        double C_NH4, double C_HCO3, double C_CO3,
        double C_CN, double C_H, double C_OH)
    {
        // Divalent ions S2- and CO3 2- are weighted by z² = 4. Example: 0.01 mol/L NH4+ with 0.005
        // mol/L S2- gives I = 0.5·(0.01 + 0.02) = 0.015.
        return 0.5 * (C_HS * 1 * 1 + C_S2 * 2 * 2
                      + C_NH4 * 1 * 1 + C_HCO3 * 1 * 1 + C_CO3 * 2 * 2
                      + C_CN * 1 * 1 + C_H * 1 * 1 + C_OH * 1 * 1);
    }

    /// <summary>
    /// Calcula o coeficiente de atividade γ de Edwards para um soluto.
    /// ln γ = β · I  (para soluto neutro weak acid/base)
    /// </summary>
    public static double Gamma(double beta, double I)
    {
        return Math.Exp(beta * I);
    }

    /// <summary>
    /// Executa o modelo completo de Edwards para um pH dado.
    /// </summary>
    public EdwardsResult Calculate(
        double pH,
        double C_H2S_total,
        double C_NH3_total,
        double C_CO2_total,
        double C_HCN_total)
    {
        // ── Computa espécies (mesmas do modelo Henry) ─────────────────────
        var spec = new SpeciationModel(pH, Temperature_K);
        var (C_H2S, C_HS, C_S2) = spec.H2S_Species(C_H2S_total);
        var (C_NH3, C_NH4)      = spec.NH3_Species(C_NH3_total);
        var (C_CO2, C_HCO3, C_CO3) = spec.CO2_Species(C_CO2_total);
        var (C_HCN_out, C_CN)   = spec.HCN_Species(C_HCN_total);

        // ── Recomposição de C_H e C_OH para força iônica ─────────────────
        double C_Hp = Math.Pow(10, -pH);
        double C_OHp = TemperatureCorrection.Kw(Temperature_K) / C_Hp;

        // ── Força iônica ───────────────────────────────────────────────────
        double I = IonicStrength(C_HS, C_S2, C_NH4, C_HCO3, C_CO3, C_CN, C_Hp, C_OHp);

        // ── Coeficientes de atividade (Edwards) ────────────────────────────
        double gammaH2S = Gamma(Beta_H2S, I);
        double gammaNH3 = Gamma(Beta_NH3, I);
        double gammaCO2 = Gamma(Beta_CO2, I);
        double gammaHCN = Gamma(Beta_HCN, I);

        // ── Pressão parcial de Edwards ─────────────────────────────────────
        // P_i [Pa] = 1000 · H_i · γᵢ · C_i
        double P_H2S = _H_H2S * C_H2S * gammaH2S * 1000;   // Pa
        double P_NH3 = _H_NH3 * C_NH3 * gammaNH3 * 1000;   // Pa
        double P_CO2 = _H_CO2 * C_CO2 * gammaCO2 * 1000;   // Pa
        double P_HCN = _H_HCN * C_HCN_out * gammaHCN * 1000; // Pa

        return new EdwardsResult
        {
            Model            = "Edwards et al. (1978)",
            Temperature_K    = Temperature_K,
            pH               = pH,
            IonicStrength    = I,
            Gamma_H2S        = gammaH2S,
            Gamma_NH3        = gammaNH3,
            Gamma_CO2        = gammaCO2,
            Gamma_HCN        = gammaHCN,
            C_H2S_mol        = C_H2S,
            C_HS_mol         = C_HS,
            C_S2_mol         = C_S2,
            C_NH3_mol        = C_NH3,
            C_NH4_mol        = C_NH4,
            C_CO2_mol        = C_CO2,
            C_HCO3_mol       = C_HCO3,
            C_CO3_mol        = C_CO3,
            C_HCN_mol        = C_HCN_out,
            C_CN_mol         = C_CN,
            P_H2S_Pa         = P_H2S,
            P_NH3_Pa         = P_NH3,
            P_CO2_Pa         = P_CO2,
            P_HCN_Pa         = P_HCN,
            H_H2S            = _H_H2S,
            H_NH3            = _H_NH3,
            H_CO2            = _H_CO2,
            H_HCN            = _H_HCN,
            ChargeBalance    = spec.ChargeBalance(
                C_H2S_total, C_NH3_total, C_CO2_total, C_HCN_total)
        };
    }

    public Array CalcActivityCoefficients(double T, Array Vx, object? otherargs)
    {
        double pH;
        // The pH must come in otherargs as a boxed double. Any other type, including null, throws
        // instead of falling back to a default pH.
        if (otherargs is double pHd)
        {
            pH = pHd;
        }
        else
        {
            throw new ArgumentException("otherargs must be the solution pH as a double.");
        }

        // Extract species concentrations from Vx (mol/mol -> mol/L approx)
        double C_H2S = (double)Vx.GetValue(1) * 55.5;
        double C_NH3 = (double)Vx.GetValue(2) * 55.5;
        double C_CO2 = (double)Vx.GetValue(3) * 55.5;
        double C_HCN = (double)Vx.GetValue(4) * 55.5;

        var model = new EdwardsModel(T);
        var res = model.Calculate(pH, C_H2S, C_NH3, C_CO2, C_HCN);

        // Return [H2O_placeholder, gamma_H2S, gamma_NH3, gamma_CO2, gamma_HCN]
        return new double[] { 1.0, res.Gamma_H2S, res.Gamma_NH3, res.Gamma_CO2, res.Gamma_HCN };
    }

    private double[] DLNGAMMA_DT(double T, Array Vx, object? otherargs)
    {
        // One-sided forward difference with a 1 mK step. Each call rebuilds the model and the
        // Henry constants at T and at T + dT.
        var dT = 0.001;
        // These values are gamma itself, not ln gamma, so the difference below takes ln γ of each
        // to give d ln γ/dT.
        var gammas0 = (double[])CalcActivityCoefficients(T, Vx, otherargs);
        var gammas1 = (double[])CalcActivityCoefficients(T + dT, Vx, otherargs);
        var dlngammas_dT = new double[gammas0.Length];
        for (var i = 0; i < gammas0.Length; i++)
        {
            dlngammas_dT[i] = (Math.Log(gammas1[i]) - Math.Log(gammas0[i])) / dT;
        }
        return dlngammas_dT;
    }

    /// <summary>
    /// Calculates excess enthalpy from gamma temperature derivatives via the ln γ_i relationship with fixed concentrations.
    /// </summary>
    public double CalcExcessEnthalpy(double T, Array Vx, object? otherargs)
    {
        var dlngam_dT = DLNGAMMA_DT(T, Vx, otherargs);
        var excessEnthalpy = 0.0;
        // Loops over Vx.Length, so Vx must not be longer than the five-entry result of DLNGAMMA_DT
        // or the index goes out of range.
        for (var i = 0; i < Vx.Length; i += 1)
            excessEnthalpy += -Rgas * T * T * (double)Vx.GetValue(i) * dlngam_dT[i];
        return excessEnthalpy;
    }

    /// <summary>
    /// Calculates excess heat capacity from gamma temperature derivatives via ln γ_i relationship with fixed composition.
    /// </summary>
    public double CalcExcessHeatCapacity(double T, Array Vx, object? otherargs)
    {
        // Forward difference of excess enthalpy, which is itself a finite difference. The result
        // is a nested difference, and it is sensitive to rounding.
        var dT = 0.001;
        var he1 = CalcExcessEnthalpy(T + dT, Vx, otherargs);
        var he0 = CalcExcessEnthalpy(T, Vx, otherargs);
        return (he1 - he0) / dT;
    }
}

/// <summary>
/// Resultado do modelo de Edwards — estende HenryResult com gammas.
/// </summary>
public class EdwardsResult : HenryResult
{
    public double IonicStrength { get; set; }
    public double Gamma_H2S { get; set; }
    public double Gamma_NH3 { get; set; }
    public double Gamma_CO2 { get; set; }
    public double Gamma_HCN { get; set; }
}
