//
//  ActivityCoefficients.cs
//  Extended UNIQUAC Activity Coefficients for Electrolyte Systems
//

using System;
using System.Collections.Generic;

namespace ExtendedUNIQUAC;

/// <summary>
/// Holds activity coefficients for all species at a given temperature and composition.
/// </summary>
public class ActivityCoefficients
{
    private readonly IReadOnlyList<Species> _species;
    private readonly double[] _lnGamma;

    public double Temperature { get; }
    public double IonicStrength { get; }

    internal ActivityCoefficients(IReadOnlyList<Species> species, double[] lnGamma, double T, double Ix)
    {
        // The list is stored as a reference, so Gamma(string) reflects later changes to it.
        _species      = species;
        _lnGamma      = lnGamma;
        Temperature   = T;
        IonicStrength = Ix;
    }

    /// <summary>Returns ln(γi) - indexed access.</summary>
    public double LnGamma(int i) => _lnGamma[i];

    /// <summary>Returns γi = exp(ln(γi)) - indexed access.</summary>
    public double Gamma(int i) => Math.Exp(_lnGamma[i]);

    /// <summary>Returns γi by species name.</summary>
    public double Gamma(string name)
    {
        // Linear search that returns the first match; it throws instead of returning a default
        // when the name is absent.
        for (int i = 0; i < _species.Count; i++)
            if (_species[i].Name == name) return Gamma(i);
        throw new KeyNotFoundException($"Species '{name}' not found.");
    }

    public override string ToString()
    {
        var sb = new System.Text.StringBuilder();
        sb.AppendLine($"Extended UNIQUAC — T = {Temperature:F2} K, Ix = {IonicStrength:F6}");
        sb.AppendLine($"{"Species",-12} {"Type",-15} {"ln(γ)",10} {"γ",12}");
        sb.AppendLine(new string('-', 52));
        for (int i = 0; i < _species.Count; i++)
        {
            sb.AppendLine($"{_species[i].Name,-12} {_species[i].Type,-15} {_lnGamma[i],10:F6} {Math.Exp(_lnGamma[i]),12:F6}");
        }
        return sb.ToString();
    }
}
