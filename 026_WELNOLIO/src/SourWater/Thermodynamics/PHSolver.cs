using System;

namespace SourWater.Thermodynamics;

/// <summary>
/// Solver de pH para sour water: resolve o pH correto por balanço de cargas.
/// 
/// O pH do sour water é determinado pelo balanço de cargas da solução:
///   [H+] + [NH4+] = [OH-] + [HS-] + 2·[S²-] + [HCO3-] + 2·[CO3²-] + [CN-]
/// 
/// Usa bisseção para encontrar o pH que zera o balanço.
/// </summary>
public class PHSolver
{
    private readonly double _T;

    public PHSolver(double temperature_K = 298.15)
    {
        _T = temperature_K;
    }

    /// <summary>
    /// Função de balanço de cargas: retorna 0 se pH é correto.
    /// </summary>
    private double ChargeImbalance(
        double pH,
        double C_H2S, double C_NH3, double C_CO2, double C_HCN)
    {
        var spec = new SpeciationModel(pH, _T);
        return spec.ChargeBalance(C_H2S, C_NH3, C_CO2, C_HCN);
    }

    /// <summary>
    /// Resolve o pH para um conjunto de concentrações conhecidas.
    /// </summary>
    public double Solve(
        double C_H2S_total,
        double C_NH3_total,
        double C_CO2_total,
        double C_HCN_total,
        double pHLow = 1.0,
        double pHHigh = 14.0)
    {
        double tol = 1e-10;
        int maxIter = 200;

        // The bracket must straddle a sign change. At pH 1 the residual is dominated by [H+]
        // (positive), and at pH 14 by [OH-] (negative).
        double fLow  = ChargeImbalance(pHLow,  C_H2S_total, C_NH3_total, C_CO2_total, C_HCN_total);
        double fHigh = ChargeImbalance(pHHigh, C_H2S_total, C_NH3_total, C_CO2_total, C_HCN_total);

        // A residual of exactly zero at either end has sign 0. Then the signs differ unless both
        // are zero, and bisection still runs.
        if (Math.Sign(fLow) == Math.Sign(fHigh))
        {
            throw new InvalidOperationException(
                $"Não há mudança de sinal em [pHLow={pHLow}, pHHigh={pHHigh}]. " +
                "Verifique as concentrações de entrada.");
        }

        double pH = 0;
        for (int i = 0; i < maxIter; i++)
        {
            pH = (pHLow + pHHigh) / 2.0;
            double f = ChargeImbalance(pH, C_H2S_total, C_NH3_total, C_CO2_total, C_HCN_total);
            // Stops when either the residual or the half-width of the bracket falls below 1e-10.
            // 200 halvings of a 13-unit bracket go far below that width.
            if (Math.Abs(f) < tol || (pHHigh - pHLow) / 2 < tol)
                return pH;
            // Only the end that keeps the sign change is moved. fLow is never refreshed, but the
            // sign at the low end stays constant.
            if (Math.Sign(f) == Math.Sign(fLow))
                pHLow = pH;
            else
                pHHigh = pH;
        }
        // Reached only if maxIter runs out, and returns the last midpoint.
        return pH;
    }

    /// <summary>
    /// Resolve pH e retorna composição de fases completa.
    /// </summary>
    public (double pH, HenryResult henryResult, EdwardsResult edwardsResult) SolveAndCalculate(
        double C_H2S_total,
        double C_NH3_total,
        double C_CO2_total,
        double C_HCN_total)
    {
        // Both models are evaluated at the pH from the plain charge balance. Activity corrections
        // do not feed back into the pH.
        double pH = Solve(C_H2S_total, C_NH3_total, C_CO2_total, C_HCN_total);
        var henryModel  = new HenryIonicModel(_T);
        var edwardsModel = new EdwardsModel(_T);
        var henryResult  = henryModel.Calculate(pH, C_H2S_total, C_NH3_total, C_CO2_total, C_HCN_total);
        var edwardsResult = edwardsModel.Calculate(pH, C_H2S_total, C_NH3_total, C_CO2_total, C_HCN_total);
        return (pH, henryResult, edwardsResult);
    }
}
