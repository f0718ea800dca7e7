/*
 * Computes ideal Henry-law vapor partial pressures for H2S, NH3, CO2 and HCN over sour water at
 * one fixed temperature, with no activity correction. The constructor evaluates the four Henry
 * constants once. Each Calculate call then builds a SpeciationModel for its pH and splits each
 * total into molecular and ionic forms. It turns only the molecular amount into a pressure and
 * packs everything into a HenryResult, which EdwardsResult extends with its own extra fields.
 */
namespace SourWater.Thermodynamics;

/// <summary>
/// Modelo Henry + equilíbrios iônicos (sem correção de atividade).
/// 
/// Pressão parcial em equilíbrio:
///   pᵢ = 1000 · Hᵢ(T) · Cᵢ
/// 
/// Onde Cᵢ é a concentração da espécie molecular dissolvida.
/// Hᵢ(T) é a constante de Henry corrigida por temperatura.
/// </summary>
public class HenryIonicModel
{
    private readonly SpeciationModel _spec;
    /// <summary>
    /// These are fixed at construction, so an instance serves a single temperature and another
    /// temperature needs a new instance.
    /// </summary>
    private readonly double _H_H2S, _H_NH3, _H_CO2, _H_HCN;

    /// <summary>Temperatura [K]</summary>
    public double Temperature_K { get; }

    public HenryIonicModel(double temperature_K)
    {
        Temperature_K = temperature_K;
        _spec = null!;
        // At 298.15 K the exponent in TemperatureCorrection vanishes, so this returns the
        // reference value 1013 unchanged.
        _H_H2S = TemperatureCorrection.HenryH2S(temperature_K);
        _H_NH3 = TemperatureCorrection.HenryNH3(temperature_K);
        _H_CO2 = TemperatureCorrection.HenryCO2(temperature_K);
        _H_HCN = TemperatureCorrection.HenryHCN(temperature_K);
    }

    /// <summary>
    /// Calcula composição de fases para sour water com Henry ideal.
    /// </summary>
    public HenryResult Calculate(
        double pH,
        double C_H2S_total,
        double C_NH3_total,
        double C_CO2_total,
        double C_HCN_total)
    {
        // A new model is built on each call because [H+] = 10^-pH and every species fraction
        // depends on the pH argument.
        var spec = new SpeciationModel(pH, Temperature_K);
        // The fractions share one denominator and sum to one, so the three parts add back to the
        // total, and a zero total gives three zeros.
        var (C_H2S, C_HS, C_S2) = spec.H2S_Species(C_H2S_total);
        var (C_NH3, C_NH4) = spec.NH3_Species(C_NH3_total);
        var (C_CO2, C_HCO3, C_CO3) = spec.CO2_Species(C_CO2_total);
        var (C_HCN, C_CN) = spec.HCN_Species(C_HCN_total);

        // Pressões parciais: P = H · C · 1000 [Pa]
        double P_H2S = _H_H2S * C_H2S * 1000; // Pa
        // Only the neutral form enters the pressure. For example, at 298.15 K with 0.01 free NH3
        // the result is 1.76 × 0.01 × 1000 = 17.6.
        double P_NH3 = _H_NH3 * C_NH3 * 1000;
        double P_CO2 = _H_CO2 * C_CO2 * 1000;
        double P_HCN = _H_HCN * C_HCN * 1000;

        // ChargeBalance is close to zero when pH came from PHSolver.Solve. For any other pH it
        // reports the leftover of cations minus anions.
        return new HenryResult
        {
            Model = "Henry + Equilíbrios Iônicos",
            Temperature_K = Temperature_K,
            pH = pH,
            C_H2S_mol = C_H2S,
            C_HS_mol  = C_HS,
            C_S2_mol  = C_S2,
            C_NH3_mol = C_NH3,
            C_NH4_mol = C_NH4,
            C_CO2_mol = C_CO2,
            C_HCO3_mol= C_HCO3,
            C_CO3_mol = C_CO3,
            C_HCN_mol = C_HCN,
            C_CN_mol  = C_CN,
            P_H2S_Pa  = P_H2S,
            P_NH3_Pa  = P_NH3,
            P_CO2_Pa  = P_CO2,
            P_HCN_Pa  = P_HCN,
            H_H2S     = _H_H2S,
            H_NH3     = _H_NH3,
            H_CO2     = _H_CO2,
            H_HCN     = _H_HCN,
            ChargeBalance = spec.ChargeBalance(C_H2S_total, C_NH3_total, C_CO2_total, C_HCN_total)
        };
    }
}

/// <summary>Resultado do modelo Henry + Iônico.</summary>
public class HenryResult
{
    public string Model { get; set; } = "";
    public double Temperature_K { get; set; }
    public double pH { get; set; }
    public double C_H2S_mol { get; set; }
    public double C_HS_mol { get; set; }
    public double C_S2_mol { get; set; }
    public double C_NH3_mol { get; set; }
    public double C_NH4_mol { get; set; }
    public double C_CO2_mol { get; set; }
    public double C_HCO3_mol { get; set; }
    public double C_CO3_mol { get; set; }
    public double C_HCN_mol { get; set; }
    public double C_CN_mol { get; set; }
    public double P_H2S_Pa { get; set; }
    public double P_NH3_Pa { get; set; }
    public double P_CO2_Pa { get; set; }
    public double P_HCN_Pa { get; set; }
    public double H_H2S { get; set; }
    public double H_NH3 { get; set; }
    public double H_CO2 { get; set; }
    public double H_HCN { get; set; }
    /// <summary>
    /// A positive value means cations exceed anions at the given pH.
    /// </summary>
    public double ChargeBalance { get; set; }
}
