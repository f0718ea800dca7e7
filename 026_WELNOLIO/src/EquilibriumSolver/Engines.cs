using System;
using System.Collections.Generic;
using System.Linq;
using EnRTL = ElectrolyteNRTL;
using EUNIQUAC = ExtendedUNIQUAC;

namespace EquilibriumSolver;

/// <summary>
/// Electrolyte NRTL (Chen, Song & Britt 1993) activity engine.
/// Wraps ElectrolyteNRTL.ENRTLModel.
/// </summary>
public class ENRTLEngine : IActivityEngine
{
    private readonly EnRTL.ENRTLModel _model = new();

    public double Alpha
    {
        get => _model.Alpha;
        set => _model.Alpha = value;
    }
    public double DielectricConstant
    {
        get => _model.DielectricConstant;
        set => _model.DielectricConstant = value;
    }
    public double SolventDensity
    {
        get => _model.SolventDensity;
        set => _model.SolventDensity = value;
    }
    public double SolventMolarMass
    {
        get => _model.SolventMolarMass;
        set => _model.SolventMolarMass = value;
    }
    public bool UnsymmetricIonReference
    {
        get => _model.UnsymmetricIonReference;
        set => _model.UnsymmetricIonReference = value;
    }

    /// <summary>
    /// Set a binary τ parameter between two species by name.
    /// </summary>
    public void SetTau(string i, string j, double tau)
        => _model.SetTau(i, j, tau);

    /// <summary>
    /// Calculate the ionic strength using the species in the model.
    /// </summary>
    public double IonicStrength(IEnumerable<ChemSpecies> species, double kgWater)
        => 0.5 * species.Where(s => s.IsIon)
                        .Sum(s => s.Amount / kgWater * s.Charge * s.Charge);

    /// <summary>
    /// Calculate the activity coefficients of the aqueous species.
    /// Species that are NOT identified as aqueous must be handled in post-processing.
    /// </summary>
    public Dictionary<string, double> Calculate(List<ChemSpecies> aqueous, double T, double kgWater)
    {
        // Only aqueous species count toward the water mole-fraction
        double totalAq = aqueous.Sum(s => s.Amount) + 1e-30;

        var eNRTLSpecies = new List<EnRTL.Species>(aqueous.Count);
        foreach (var s in aqueous)
        {
            if (s.Type == SpeciesType.Solvent || s.IsIon)
            {
                double xi = s.Amount / totalAq;
                // ENRTL: skip negligible ions (xi ~ 0)
                if (s.Type == SpeciesType.Solvent || xi >= 1e-10)
                {
                    EnRTL.SpeciesType eType = s.Type switch
                    {
                        SpeciesType.Cation  => EnRTL.SpeciesType.Cation,
                        SpeciesType.Anion   => EnRTL.SpeciesType.Anion,
                        SpeciesType.Solvent => EnRTL.SpeciesType.Solvent,
                        _ => default
                    };
                    eNRTLSpecies.Add(new EnRTL.Species(s.Name, eType, s.Charge, xi));
                }
            }
        }

        _model.Species = eNRTLSpecies;

        Dictionary<string, double> gamD = _model.CalculateActivityCoefficients(T);

        // Return all aqueous species — species not in the ENRTL model get gamma = 0.
        var result = new Dictionary<string, double>();
        foreach (var s in aqueous)
            result[s.Name] = gamD.TryGetValue(s.Name, out double g) ? g : 0.0;
        return result;
    }
}

/// <summary>
/// Binary interaction parameters for the Extended UNIQUAC model,
/// keyed by ordered (speciesName_i, speciesName_j) pairs.
/// U_pair = U0 + UT × (T − 298.15)
/// </summary>
public class UNIQUACInteractionParameters
{
    private readonly Dictionary<(string, string), (double U0, double UT)> _data
        = new();

    public void Set(string i, string j, double u0, double uT)
    {
        var key = Ord(i, j);
        this._data[key] = (u0, uT);
    }

    public double U(string i, string j, double T)
    {
        if (this._data.TryGetValue(Ord(i, j), out var v))
            return v.U0 + v.UT * (T - 298.15);
        return 0.0;
    }

    public bool HasPair(string i, string j) => this._data.ContainsKey(Ord(i, j));

    public IEnumerable<(string, string, double, double)> Entries()
    {
        foreach (var kv in this._data)
        {
            var (a, b) = kv.Key;
            yield return (a, b, kv.Value.U0, kv.Value.UT);
        }
    }

    /// <summary>
    /// Keys are stored in ordinal order, so Set(i, j) and Set(j, i) overwrite each other and U is
    /// symmetric for this store.
    /// </summary>
    private static (string, string) Ord(string a, string b)
        => string.Compare(a, b, StringComparison.Ordinal) <= 0 ? (a, b) : (b, a);
}

/// <summary>
/// Extended UNIQUAC activity engine for aqueous electrolyte systems.
/// Wraps the <see cref="EUNIQUAC.ExtendedUNIQUACModel"/> to match the
/// <see cref="IActivityEngine"/> interface used by the thermodynamic solver.
///
/// The engine internally maps <see cref="ChemSpecies"/> to
/// <see cref="EUNIQUAC.Species"/> and evaluates ln(γ_i) for every
/// aqueous species present.  Species left out get 0.
/// </summary>
public class ExtendedUNIQUACEngine : IActivityEngine
{
    /// <summary>Binary interaction parameters (u_ij).</summary>
    public UNIQUACInteractionParameters Interactions { get; } = new();

    /// <summary>
    /// Debye-Hückel A parameter at temperature T (kg^0.5 mol^-0.5).
    /// </summary>
    public static double DebyeHuckelA(double T) => EUNIQUAC.ExtendedUNIQUACModel.DebyeHuckelA(T);

    /// <summary>
    /// Calculates the ionic strength using the species in the model.
    /// </summary>
    public double IonicStrength(IEnumerable<ChemSpecies> species, double kgWater)
        => 0.5 * species.Where(s => s.IsIon)
                        .Sum(s => s.Amount / kgWater * s.Charge * s.Charge);

    // IActivityEngine ------------------------------------------------------
    public Dictionary<string, double> Calculate(List<ChemSpecies> aqueous,
                                                 double T, double kgWater)
    {
        int n = aqueous.Count;
        if (n == 0) return new();

        // ---- 1. Determine total aqueous moles ----
        double totalAq = aqueous.Sum(sp => sp.Amount);
        // Zero total aqueous amount returns 0 for every species, a value that callers must treat
        // as missing and not as ln γ = 0.
        if (totalAq < 1e-30)
        {
            // No aqueous material → all gamma are undefined / set to 0
            return aqueous.ToDictionary(sp => sp.Name, _ => 0.0);
        }

        // ---- 2. Select the species present (solvent always kept) ----
        var present = new List<int>(n);
        for (int i = 0; i < n; i++)
        {
            double xi = aqueous[i].Amount / totalAq;
            // Dropping trace species keeps log(0) out of the model; the solvent stays so that
            // FindWaterIndex finds it.
            if (aqueous[i].Type == SpeciesType.Solvent || xi >= 1e-10)
                present.Add(i);
        }

        int locN = present.Count;
        double x_acc = 0;
        for (int k = 0; k < locN; k++)
            x_acc += aqueous[present[k]].Amount;
        if (x_acc < 1e-30) return aqueous.ToDictionary(sp => sp.Name, _ => 0.0);

        // ---- 3. Build the local UNIQUAC species list (position in `present`) ---
        var uniSpecies = new List<EUNIQUAC.Species>(locN);
        var uniIndex   = new Dictionary<string, int>(StringComparer.Ordinal);
        for (int k = 0; k < locN; k++)
        {
            var sp = aqueous[present[k]];
            var uSpecType = sp.Type switch
            {
                SpeciesType.Solvent => EUNIQUAC.SpeciesType.Water,
                SpeciesType.Cation  => EUNIQUAC.SpeciesType.Cation,
                SpeciesType.Anion   => EUNIQUAC.SpeciesType.Anion,
                _                   => EUNIQUAC.SpeciesType.NonElectrolyte
            };
            uniSpecies.Add(new EUNIQUAC.Species(sp.Name, uSpecType, sp.Charge,
                                                sp.UNIQUAC_r, sp.UNIQUAC_q));
            // Local indices follow the order of present, and the interaction transfer below
            // depends on this mapping.
            uniIndex[sp.Name] = k;
        }

        // Mixture volume and surface parameters must be non-zero
        double rMix = 0, qMix = 0;
        for (int k = 0; k < locN; k++)
        {
            var sp = aqueous[present[k]];
            rMix += sp.UNIQUAC_r * sp.Amount / x_acc;
            qMix += sp.UNIQUAC_q * sp.Amount / x_acc;
        }
        // Zero mixture r or q would make phi or theta divide by zero inside the model.
        if (rMix < 1e-30 || qMix < 1e-30) return aqueous.ToDictionary(sp => sp.Name, _ => 0.0);

        // ---- 4. Build the ExtendedUNIQUACModel instance --------------------
        var model = new EUNIQUAC.ExtendedUNIQUACModel
        {
            Species = uniSpecies
        };

        // Transfer binary interaction parameters
        foreach (var (ni, nj, u0, ut) in Interactions.Entries())
        {
            if (uniIndex.TryGetValue(ni, out int i) && uniIndex.TryGetValue(nj, out int j))
            {
                // Both orderings receive the same value, so the stored asymmetry of the underlying
                // model is lost.
                model.Interactions.Set(i, j, u0, ut);
            }
        }

        // ---- 5. Build mole-fraction array for the solver ------------------
        double[] xFrac = new double[locN];
        for (int k = 0; k < locN; k++)
            xFrac[k] = aqueous[present[k]].Amount / x_acc;

        // ---- 6. Evaluate activity coefficients ----------------------------
        EUNIQUAC.ActivityCoefficients acts = model.Calculate(xFrac, T);

        // ---- 7. Map local results back to full species list ---------------
        var result = new Dictionary<string, double>();
        // Species that were dropped report 0, which looks the same as ln γ = 0, meaning γ = 1.
        foreach (var sp in aqueous) result[sp.Name] = 0.0; // default: 0
        for (int k = 0; k < locN; k++)                       // ln(gamma) for present species
            result[aqueous[present[k]].Name] = acts.LnGamma(k);

        return result;
    }
}
