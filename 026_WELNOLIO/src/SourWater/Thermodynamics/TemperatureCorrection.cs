using System;

namespace SourWater.Thermodynamics;

/// <summary>
/// Constantes de equilíbrio termodinâmico para sour water — correção de temperatura via Van't Hoff.
/// </summary>
public static class TemperatureCorrection
{
    private const double R = 8.314;
    private const double REF_T = 298.15;

    private const double Kw_298 = 1.01e-14;
    private const double Ka1_H2S_298 = 1.02e-7;
    private const double Ka2_H2S_298 = 1.3e-14;
    private const double Kb_NH3_298 = 1.8e-5;
    private const double Ka1_CO2_298 = 4.3e-7;
    private const double Ka2_CO2_298 = 4.7e-11;
    private const double Ka_HCN_298 = 6.2e-10;

    /// <summary>
    /// Henry constants in bar·L/mol at 298.15 K. A larger value means a more volatile species.
    /// </summary>
    private const double H2S_bar_L_mol298 = 1013;
    private const double NH3_bar_L_mol298 = 1.76;
    private const double CO2_bar_L_mol298 = 2980;
    private const double HCN_bar_L_mol298 = 8.4;

    // ─── Van't Hoff: K(T) = K(298.15) · exp(-ΔH/R · (1/T - 1/298.15)) ──

    /// <summary>Calcula K(T) via Van't Hoff. T em Kelvin.</summary>
    public static double VantHoff(double K_ref, double dH_Jmol, double T_K)
    {
        // Example: at 323.15 K, invT ≈ -2.59e-4. With ΔH = 55800 the exponent is ≈ 1.74, so Kw ≈
        // 5.8e-14.
        double invT = 1.0 / T_K - 1.0 / REF_T;
        double exponent = -(dH_Jmol / R) * invT;
        return K_ref * Math.Exp(exponent);
    }

    // ─── H₂O: Kw ────────────────────────────────────────────────────────
    // H2O(l) ⇌ H⁺ + OH⁻  Kw(298K) = 1.01e-14
    // ΔH = 55800 J/mol
    public static double Kw(double T_K) => VantHoff(Kw_298, Constants.dH_Kw, T_K);

    // ─── H2S ─────────────────────────────────────────────────────────────
    // H2S ⇌ H⁺ + HS⁻       Ka1 = 1.02e-7
    // HS⁻ ⇌ H⁺ + S²⁻      Ka2 = 1.3e-14
    // ΔH_Ka1 = +22100 J/mol (NBS tables, Wagman et al. 1982), ΔH_Ka2 = -16000 J/mol
    public static double Ka1_H2S(double T_K) => VantHoff(Ka1_H2S_298, Constants.dH_Ka1_H2S, T_K);
    public static double Ka2_H2S(double T_K) => VantHoff(Ka2_H2S_298, Constants.dH_Ka2_H2S, T_K);

    // ─── NH3 + H₂O ⇌ NH4⁺ + OH⁻ ─────────────────────────────────────────
    // Kb = 1.8e-5
    // ΔH = +3600 J/mol (NBS tables, Wagman et al. 1982)
    public static double Kb_NH3(double T_K) => VantHoff(Kb_NH3_298, Constants.dH_Kb_NH3, T_K);

    /// <summary>Ka_NH4 = Kw(T) / Kb_NH3(T)</summary>
    public static double Ka_NH4(double T_K) => Kw(T_K) / Kb_NH3(T_K);

    // ─── CO2 ⇌ H⁺ + HCO₃⁻ ⇌ 2H⁺ + CO₃² ────────────────────────────────
    // Ka1 = 4.3e-7, Ka2 = 4.7e-11
    // ΔH_Ka1 = +4100 J/mol, ΔH_Ka2 = +14900 J/mol
    public static double Ka1_CO2(double T_K) => VantHoff(Ka1_CO2_298, Constants.dH_Ka1_CO2, T_K);
    public static double Ka2_CO2(double T_K) => VantHoff(Ka2_CO2_298, Constants.dH_Ka2_CO2, T_K);

    // ─── HCN ⇌ H⁺ + CN⁻ ────────────────────────────────────────────────
    // Ka = 6.2e-10, ΔH = +12100 J/mol
    public static double Ka_HCN(double T_K) => VantHoff(Ka_HCN_298, Constants.dH_Ka_HCN, T_K);

    // ─── Henry's Law — Gases em água ────────────────────────────────────
    // H_i(T) = H_i(298.15) · exp(-C_i · (1/T - 1/298.15)), C_i em K

    private static double HenryRef(double H_ref, double C_K, double T_K) =>
        H_ref * Math.Exp(-C_K * (1.0 / T_K - 1.0 / REF_T));

    /// <summary>
    /// Lei de Henry para H₂S(aq)⇌H₂S(g).
    /// </summary>
    public static double HenryH2S(double T_K) =>
        HenryRef(H2S_bar_L_mol298, Constants.CH_H2S, T_K);

    /// <summary>
    /// Lei de Henry para NH₃(aq)⇌NH₃(g).
    /// </summary>
    public static double HenryNH3(double T_K) =>
        HenryRef(NH3_bar_L_mol298, Constants.CH_NH3, T_K);

    /// <summary>
    /// Lei de Henry para CO₂(aq)⇌CO₂(g).
    /// </summary>
    public static double HenryCO2(double T_K) =>
        HenryRef(CO2_bar_L_mol298, Constants.CH_CO2, T_K);

    /// <summary>
    /// Lei de Henry para HCN(aq)⇌HCN(g).
    /// </summary>
    public static double HenryHCN(double T_K) =>
        HenryRef(HCN_bar_L_mol298, Constants.CH_HCN, T_K);
}
