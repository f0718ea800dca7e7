/*
 * Sets the ideal Henry result beside the Edwards result for the same input and renders both as a
 * text report. Compare turns paired fields into rows with the percent change from the Henry value.
 * FormatReport prints temperature and pH from the Henry result, ionic strength and gammas from the
 * Edwards result, then the rows from Compare and both charge balances. When both results share pH,
 * temperature and totals, as PHSolver.SolveAndCalculate produces, only the pressure rows can
 * differ.
 */
using System;
using System.Collections.Generic;
using System.Text;


namespace SourWater.Thermodynamics;

/// <summary>
/// Comparação entre modelo Henry puro e Henry+Edwards.
/// </summary>
public static class ModelComparison
{
    /// <summary>
    /// DeltaPercent is measured against the Henry value, not the Edwards one.
    /// </summary>
    public record ComparisonRow(string Parameter, double Henry, double Edwards, double DeltaPercent);

    /// <summary>
    /// Compara pressões parciais e concentrações (mol/L) e retorna tabela de diferenças.
    /// </summary>
    public static List<ComparisonRow> Compare(HenryResult henry, EdwardsResult edwards)
    {
        var rows = new List<ComparisonRow>();

        // Captures rows and appends in call order, so the table order is the order of the calls
        // below.
        void cq(string name, double h, double e)
        {
            // A zero Henry value yields 0 even when the Edwards value is nonzero. Otherwise h =
            // 100 and e = 97 give −3.00.
            double delta = h == 0 ? 0 : (e - h) / Math.Abs(h) * 100;
            rows.Add(new ComparisonRow(name, h, e, delta));
        }

        // Edwards pressure is Henry pressure times gamma, so for matched inputs delta is (γ −
        // 1)·100. For example, γ = 0.97 gives −3.00 %.
        cq("P_H2S (Pa)",  henry.P_H2S_Pa,  edwards.P_H2S_Pa);
        cq("P_NH3 (Pa)",  henry.P_NH3_Pa,  edwards.P_NH3_Pa);
        cq("P_CO2 (Pa)",  henry.P_CO2_Pa,  edwards.P_CO2_Pa);
        cq("P_HCN (Pa)",  henry.P_HCN_Pa,  edwards.P_HCN_Pa);
        // Both models run the same speciation, so these rows show 0 % for matched inputs. S²⁻,
        // HCO₃⁻, CO₃²⁻ and CN⁻ are not listed.
        cq("[H2S] mol/L", henry.C_H2S_mol, edwards.C_H2S_mol);
        cq("[HS⁻] mol/L", henry.C_HS_mol,  edwards.C_HS_mol);
        cq("[NH3] mol/L", henry.C_NH3_mol, edwards.C_NH3_mol);
        cq("[NH4⁺] mol/L", henry.C_NH4_mol, edwards.C_NH4_mol);
        cq("[CO2] mol/L", henry.C_CO2_mol, edwards.C_CO2_mol);
        cq("[HCN] mol/L", henry.C_HCN_mol, edwards.C_HCN_mol);

        return rows;
    }

    /// <summary>
    /// Gera relatório de texto formatado.
    /// </summary>
    public static string FormatReport(HenryResult henry, EdwardsResult edwards,
        double C_H2S, double C_NH3, double C_CO2, double C_HCN)
    {
        // The totals arrive as arguments because neither result type stores them.
        var sb = new StringBuilder();
        sb.AppendLine("═══════════════════════════════════════════════════════════════");
        sb.AppendLine("  MODELAGEM TERMODINÂMICA – SOUR WATER");
        sb.AppendLine("═══════════════════════════════════════════════════════════════");
        // Converts Kelvin to Celsius by subtracting 273.15, so 298.15 K prints as 25.0 °C.
        sb.AppendLine($"  Temperatura   : {henry.Temperature_K - 273.15:F1} °C  ({henry.Temperature_K:F2} K)");
        sb.AppendLine($"  pH            : {henry.pH:F4}");
        sb.AppendLine($"  Força Iônica  : {edwards.IonicStrength:F5} mol/L (Edwards)");
        sb.AppendLine();
        sb.AppendLine("  Composição de entrada:");
        sb.AppendLine($"    H2S total  = {C_H2S:E3} mol/L");
        sb.AppendLine($"    NH3 total  = {C_NH3:E3} mol/L");
        sb.AppendLine($"    CO2 total  = {C_CO2:E3} mol/L");
        sb.AppendLine($"    HCN total  = {C_HCN:E3} mol/L");
        sb.AppendLine();
        sb.AppendLine("───────────────────────────────────────────────────────────────");
        sb.AppendLine("  COEFICIENTES DE ATIVIDADE (modelo Edwards)");
        sb.AppendLine("───────────────────────────────────────────────────────────────");
        sb.AppendLine($"    γ(H2S) = {edwards.Gamma_H2S:F5}");
        sb.AppendLine($"    γ(NH3) = {edwards.Gamma_NH3:F5}");
        sb.AppendLine($"    γ(CO2) = {edwards.Gamma_CO2:F5}");
        sb.AppendLine($"    γ(HCN) = {edwards.Gamma_HCN:F5}");
        sb.AppendLine();
        sb.AppendLine("───────────────────────────────────────────────────────────────");
        // These widths match the row format below so the columns line up.
        sb.AppendLine($"  {"Parâmetro",-20} {"Henry",-18} {"Edwards",-18} {"Δ%",-10}");
        sb.AppendLine("───────────────────────────────────────────────────────────────");
        foreach (var r in Compare(henry, edwards))
        {
            // Negative widths left-align the values, while the delta is right-aligned in 8
            // characters with two decimals.
            sb.AppendLine($"  {r.Parameter,-20} {r.Henry,-18:E4} {r.Edwards,-18:E4} {r.DeltaPercent,8:F2}%");
        }
        sb.AppendLine("───────────────────────────────────────────────────────────────");
        // For matched inputs the two balances are equal, since both come from the same
        // SpeciationModel computation.
        sb.AppendLine($"  Balanço de cargas (Henry)  : {henry.ChargeBalance:E4} mol/L");
        sb.AppendLine($"  Balanço de cargas (Edwards): {edwards.ChargeBalance:E4} mol/L");
        sb.AppendLine("═══════════════════════════════════════════════════════════════");
        return sb.ToString();
    }
}
