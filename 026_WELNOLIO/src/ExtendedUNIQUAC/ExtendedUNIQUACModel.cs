//
//  ExtendedUNIQUACModel.cs
//  Extended Universal Quasi-Chemical (Extended UNIQUAC) Activity Coefficients
//
//  Based on:
//    Thomsen, K. & Rasmussen, P. (1997) "Chemical process simulation and the
//    prediction of equilibrium for systems containing ionic species."
//    Chemical Engineering Science, 52, 617–630.
//
//  Description:
//    The Extended UNIQUAC model adds a long-range Debye-Hückel electrostatic
//    term to the classical UNIQUAC equations.  For a multi-component mixture
//    containing neutral components, cations, and anions the activity
//    coefficient of species i is:
//
//      ln(γ_i) = ln(γ_i^R)   ← combinatorial (Staverman-Guggenheim) part
//              + ln(γ_i^Q)   ← residual (UNIQUAC) part
//              + ln(γ_i^DH)  ← Debye-Hückel electrostatic part  (extended only)
//
//    The combinatorial + residual parts reduce to plain UNIQUAC when all
//    species are neutral (the γ^DH term is zero for non-ions).
//

using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ExtendedUNIQUAC
{
    //=========================================================================
    // Top-level model class
    //=========================================================================

    /// <summary>
    /// Calculates activity coefficients using the Extended UNIQUAC model.
    /// </summary>
    public class ExtendedUNIQUACModel : IActivityCoefficientBase
    {
        // ------------------------------------------------------------------
        // Gas constant (J mol⁻¹ K⁻¹)
        // ------------------------------------------------------------------
        private const double R_GAS = 8.314472;

        // ------------------------------------------------------------------
        // UNIQUAC coordination lattice number  z = 10  (standard)
        // ------------------------------------------------------------------
        private const double Z_COORD = 10.0;

        // ------------------------------------------------------------------
        // Debye-Hückel screening constant used in the Thomsen model.
        // ------------------------------------------------------------------
        private const double B_DH = 1.5;   // dimensionless Debye-Hückel parameter

        // ------------------------------------------------------------------
        // Public data
        // ------------------------------------------------------------------

        public List<Species> Species = new();

        /// <summary>
        /// Inter-species UNIQUAC binary/ternary interaction parameters.
        /// </summary>
        public InteractionParameters Interactions { get; } = new();

        /// <summary>
        /// Add a species and return its index.
        /// </summary>
        public int AddSpecies(Species s)
        {
            this.Species.Add(s);
            return this.Species.Count - 1;
        }

        /// <summary>Convenience overload.</summary>
        public int AddSpecies(string name, SpeciesType type,
                              double charge, double r, double q)
        {
            return this.AddSpecies(new Species(name, type, charge, r, q));
        }

        // ==================================================================
        // Main calculation
        // ==================================================================

        /// <summary>
        /// Calculate activity coefficients for all species at the given state.
        /// </summary>
        /// <param name="x">
        ///   Mole fractions of all species (must sum to 1.0).
        /// </param>
        /// <param name="T">Temperature in Kelvin.</param>
        public ActivityCoefficients Calculate(double[] x, double T)
        {
            // Species.Count fixes the expected length of x, so every species, including those at
            // zero fraction, must have an entry in the same order as the list.
            int n = this.Species.Count;
            if (x.Length != n)
            {
                throw new ArgumentException(
                    $"Expected {n} mole fractions, got {x.Length}.");
            }

            // Validation runs before any division, so a negative or non-normalised vector throws
            // rather than producing NaN further down.
            ValidateMoleFractions(x);

            // ---- 1. Compute the combinatorial segment and area fractions. -----
            double rSum = 0, qSum = 0;
            // rSum and qSum are the mixture averages Σ r_i x_i and Σ q_i x_i; if every species
            // with non-zero x had r or q of zero, phi and theta would divide by zero.
            for (int i = 0; i < n; i++)
            {
                rSum += this.Species[i].R * x[i];
                qSum += this.Species[i].Q * x[i];
            }

            double[] phi   = new double[n];   // φ_i  segment fraction
            double[] theta = new double[n];   // θ_i  area fraction

            for (int i = 0; i < n; i++)
            {
                // Example: for two species with r = 0.92 and 1.40 at x = 0.5 each, rSum = 1.16 and
                // phi_0 = 0.46 / 1.16 ≈ 0.397.
                phi[i]   = this.Species[i].R * x[i] / rSum;
                theta[i] = this.Species[i].Q * x[i] / qSum;
            }

            // ---- 2. Debye-Hückel A parameter at temperature T. ----------------
            double A    = DebyeHuckelA(T);

            // ---- 3. Ionic strength (molality scale). --------------------------
            double Ix = IonicStrengthMolality(x);

            // ---- 4. UNIQUAC binary τ matrix. ----------------------------------
            double[,] psi = ComputePsi(T, n);

            // ---- 5. Combinatorial contribution. -------------------------------
            double[] lnGammaComb = ComputeCombinatorial(x, phi, theta, n);

            // ---- 6. Residual contribution. ------------------------------------
            double[] lnGammaRes  = ComputeResidual(x, theta, psi, n);

            // ---- 7. Debye-Hückel contribution (Thomsen extended term). --------
            double[] lnGammaDH   = ComputeDebyeHuckel(x, A, Ix, n);

            // ---- 8. Infinite dilution in H2O: (ln γ_comb)∞ and (ln γ_res)∞ ---
            double[] lnGammaCombInfDil = ComputeCombinatorialInfDilution(n);
            // Both infinite-dilution vectors need a water species; FindWaterIndex throws
            // InvalidOperationException if none is present.
            double[] lnGammaResInfDil  = ComputeResidualInfDilution(psi, n);

            // ---- 9. Total ln(γ_i) with inf-dil corrections. -------------------
            double[] lnGamma = new double[n];
            for (int i = 0; i < n; i++)
            {
                // Water and neutral solutes keep the symmetric convention, while ions subtract
                // their own infinite-dilution combinatorial and residual values, so an ion alone
                // in water approaches ln γ = DH term only.
                if (this.Species[i].Type == SpeciesType.Water ||
                    this.Species[i].Type == SpeciesType.NonElectrolyte)
                {
                    // For non-electrolytes use standard symmetric reference (pure component = 1)
                    lnGamma[i] = lnGammaComb[i] + lnGammaRes[i] + lnGammaDH[i];
                }
                else
                {
                    // For ions/electrolytes use unsymmetric reference (infinite dilution in water = 1)
                    lnGamma[i] = (lnGammaComb[i] - lnGammaCombInfDil[i])
                               + (lnGammaRes[i]  - lnGammaResInfDil[i])
                               + lnGammaDH[i];
                }
            }

            // The returned object holds the Species list itself together with lnGamma, so later
            // changes to the list show up in its lookups by name.
            return new ActivityCoefficients(this.Species, lnGamma, T, Ix);
        }

        // ==================================================================
        // Private helper methods
        // ==================================================================

        // ------------------------------------------------------------------
        // Combinatorial part (Flory-Huggins / Staverman-Guggenheim)
        // ------------------------------------------------------------------
        private double[] ComputeCombinatorial(double[] x, double[] phi,
                                               double[] theta, int n)
        {
            double[] result = new double[n];
            double rSum = 0, qSum = 0;
            for (int j = 0; j < n; j++)
            {
                rSum += this.Species[j].R * x[j];
                qSum += this.Species[j].Q * x[j];
            }
            for (int i = 0; i < n; i++)
            {
                // phi/x and phi/theta are formed from r, q and the mixture sums, so a species with
                // x = 0 gets the finite limit of its combinatorial term.
                double phiOverX     = this.Species[i].R / rSum;
                double phiOverTheta = this.Species[i].R * qSum / (this.Species[i].Q * rSum);

                double lnPhiXi   = Math.Log(phiOverX);
                double lnPhiTheta = Math.Log(phiOverTheta);

                // The factor 5.0 is Z_COORD / 2 written out, so changing Z_COORD does not change
                // this term.
                result[i] = lnPhiXi
                           + 1.0 - phiOverX
                           - 5.0 * this.Species[i].Q * (lnPhiTheta + 1.0 - phiOverTheta);
            }
            return result;
        }

        // ------------------------------------------------------------------
        // Combinatorial part at infinite dilution for species i in water.
        // Only the ratios r_i/r_w and q_i/q_w appear; the value is computed
        // for the pair (i, water) and returned as the species-i value.
        // ------------------------------------------------------------------
        private double[] ComputeCombinatorialInfDilution(int n)
        {
            // Uses water's r and q as the solvent reference; ions with q close to zero (such as
            // the 1e-15 in the table) make thetaRatio tiny and phiOverTheta very large.
            int iw = this.FindWaterIndex();
            double rW = this.Species[iw].R;
            double qW = this.Species[iw].Q;

            double[] result = new double[n];
            for (int i = 0; i < n; i++)
            {
                // Water keeps 0 here because it is never given the unsymmetric correction.
                if (this.Species[i].Type == SpeciesType.Water) continue;
                double ri = this.Species[i].R;
                double qi = this.Species[i].Q;
                double phiRatio   = ri / rW;
                double thetaRatio = qi / qW;
                double phiOverTheta = phiRatio / thetaRatio;
                // Same expression as ComputeCombinatorial with phi/x replaced by r_i/r_w and
                // phi/theta by (r_i/r_w)/(q_i/q_w).
                result[i] = Math.Log(phiRatio) + 1.0 - phiRatio
                           - 5.0 * qi * (Math.Log(phiOverTheta) + 1.0 - phiOverTheta);
            }
            return result;
        }

        // ------------------------------------------------------------------
        // Non-combinatorial (residual) part
        // ------------------------------------------------------------------
        private double[,] ComputePsi(double T, int n)
        {
            double[,] psi = new double[n, n];
            for (int i = 0; i < n; i++)
            {
                for (int j = 0; j < n; j++)
                {
                    // U is read with integer indices; pairs that were never Set are expected to
                    // come back as the interaction default.
                    double uij = this.Interactions.U(i, j, T);
                    // τ_ij = exp(-(u_ij - u_jj) / T)
                    double ujj = this.Interactions.U(j, j, T);
                    // Dividing by T with no gas constant means u values are taken to be in kelvin;
                    // ψ_jj is always exp(0) = 1.
                    psi[i, j] = Math.Exp(-(uij - ujj) / T);
                }
            }
            return psi;
        }

        private double[] ComputeResidual(double[] x, double[] theta,
                                          double[,] psi, int n)
        {
            double[] result = new double[n];
            for (int i = 0; i < n; i++)
            {
                // Zero-fraction species keep their finite residual term, as in the
                // combinatorial part.

                // Σ_j θ_j τ_ji
                double sumThetaTau = 0;
                for (int j = 0; j < n; j++)
                    sumThetaTau += theta[j] * psi[j, i];

                // Σ_j θ_j τ_ij / ( Σ_k θ_k τ_kj )
                double sumRatio = 0;
                // The inner denominator is recomputed for every i; it depends only on j, so
                // hoisting it would not change the result.
                for (int j = 0; j < n; j++)
                {
                    double denom = 0;
                    for (int k = 0; k < n; k++)
                        denom += theta[k] * psi[k, j];
                    // A column whose θ-weighted sum is zero is left out instead of dividing by
                    // zero.
                    if (denom > 1e-300)
                        sumRatio += theta[j] * psi[i, j] / denom;
                }

                // If sumThetaTau is 0 the log is -infinity and ln γ becomes +infinity.
                result[i] = this.Species[i].Q * (1.0 - Math.Log(sumThetaTau) - sumRatio);
            }
            return result;
        }

        // ------------------------------------------------------------------
        // Residual part at infinite dilution for species i in water:
        //   ln(γ_i)∞ = q_i (1 − ln(psi_wi) − psi_iw)
        // ------------------------------------------------------------------
        private double[] ComputeResidualInfDilution(double[,] psi, int n)
        {
            int iw = this.FindWaterIndex();

            double[] result = new double[n];
            for (int i = 0; i < n; i++)
            {
                if (this.Species[i].Type == SpeciesType.Water) continue;
                double qi = this.Species[i].Q;
                // psi[iw, i] is ψ_wi and psi[i, iw] is ψ_iw; exchanging them changes the result
                // whenever the interaction is asymmetric.
                double psiWi = psi[iw, i];
                double psiIw = psi[i, iw];
                result[i] = qi * (1.0 - Math.Log(psiWi) - psiIw);
            }
            return result;
        }

        // ------------------------------------------------------------------
        // Extended (Debye-Hückel) electrostatic term
        // ------------------------------------------------------------------

        /// <summary>
        /// Debye-Hückel A parameter (temperature-dependent) in molality-basis.
        /// A = 1.131 + 0.001335·(T−273.15) + 1.164e-5·(T−273.15)²
        /// </summary>
        public static double DebyeHuckelA(double T)
        {
            double t = T - 273.15;
            // Example: at T = 298.15, t = 25 and A = 1.131 + 0.033375 + 0.007275 ≈ 1.1717.
            return 1.131 + 0.001335 * t + 1.164e-5 * t * t;
        }

        /// <summary>
        /// Mole-fraction ionic strength: Ix = 0.5·Σ(x_i·z_i²).
        /// </summary>
        private double IonicStrengthMoleFraction(double[] x)
        {
            // Assumes x has at least Species.Count entries; a shorter array throws
            // IndexOutOfRangeException.
            double sum = 0;
            for (int i = 0; i < this.Species.Count; i++)
                sum += x[i] * this.Species[i].Charge * this.Species[i].Charge;
            return 0.5 * sum;
        }

        /// <summary>
        /// Molality-based ionic strength:
        ///   Ix = 0.5 · Σ(m_i · z_i²)
        /// where m_i = x_i / (x_water · M_water).
        /// </summary>
        private double IonicStrengthMolality(double[] x)
        {
            // Find water index
            int iw = this.FindWaterIndex();
            double nwater_fraction = x[iw];   // water mole fraction

            // A composition with essentially no water yields Ix = 0, which removes the
            // Debye-Hückel terms entirely rather than dividing by zero.
            if (nwater_fraction < 1e-30) return 0.0;

            const double M_WATER = 0.018015;  // kg/mol
            // Example: x_w = 0.98 gives 0.98 × 0.018015 ≈ 0.017655 kg of water per mole of
            // mixture, so x_i = 0.01 is 0.566 mol/kg.
            double massWater = nwater_fraction * M_WATER;  // kg water per mole of mixture

            double sum = 0;
            for (int i = 0; i < this.Species.Count; i++)
            {
                double z = this.Species[i].Charge;
                if (z == 0.0) continue;
                double m = x[i] / massWater;   // molality, mol/kgW
                sum += m * z * z;
            }
            return 0.5 * sum;
        }

        /// <summary>
        /// ln(γ_i^DH) — ion-size independent Debye-Hückel term (Thomsen 1997 form):
        ///   For water:  ln(γ_w^DH) = (2 A M_w / φ∞) · g(X)
        ///   For ion i:  ln(γ_i^DH) = -A z_i² · √Ix / (1 + B_DH · √Ix)
        ///
        /// where:
        ///   g(X) = 1 + X − (1/(1+X)) − 2·ln(1+X),  X = B_DH·√Ix
        ///   φ∞  = 3.375
        ///   M_w = molar mass of water (kg/mol)
        ///   A   = Debye-Hückel A parameter (temperature dependent)
        ///   B_DH = dimensionless screening constant (ion-size independent)
        /// </summary>
        private double[] ComputeDebyeHuckel(double[] x, double A,
                                             double Ix, int n)
        {
            double[] result = new double[n];
            // Ix is never negative, so the square root is always real; Ix = 0 makes X = 0 and g(0)
            // = 1 + 0 − 1 − 0 = 0.
            double sqrtIx = Math.Sqrt(Ix);
            const double M_WATER = 0.018015;    // kg/mol  (18.015 g/mol)
            const double PHI_INF  = 3.375;

            // g(X) = 1 + X − 1/(1+X) − 2·ln(1+X),  X = B_DH · √Ix
            double X   = B_DH * sqrtIx;
            // 1 + X is at least 1, so the division and the logarithm stay defined for every Ix.
            double gX  = 1.0 + X - 1.0 / (1.0 + X) - 2.0 * Math.Log(1.0 + X);

            // ln(γ_w^DH) = (2 A M_w / φ∞) · g(X)
            double lnGammaW_DH = (2.0 * A * M_WATER) / PHI_INF * gX;

            // iw is not used after this point, but the call still throws when no water species
            // exists.
            int iw = this.FindWaterIndex();

            for (int i = 0; i < n; i++)
            {
                if (this.Species[i].Type == SpeciesType.Water)
                {
                    result[i] = lnGammaW_DH;
                    continue;
                }

                if (this.Species[i].Type == SpeciesType.Cation ||
                    this.Species[i].Type == SpeciesType.Anion)
                {
                    double z = this.Species[i].Charge;
                    // ln(γ_i^DH) = -A z² √Ix / (1 + B_DH √Ix)
                    result[i] = (-A * z * z * sqrtIx) / (1.0 + X);
                    continue;
                }

                // Non-electrolytes: no electrostatic contribution
                result[i] = 0.0;
            }

            return result;
        }

        /// <summary>
        /// Returns the first Water entry, so with more than one only the first counts as the
        /// solvent.
        /// </summary>
        private int FindWaterIndex()
        {
            for (int i = 0; i < this.Species.Count; i++)
                if (this.Species[i].Type == SpeciesType.Water) return i;
            throw new InvalidOperationException("No water species found in the species list.");
        }

        private static void ValidateMoleFractions(double[] x)
        {
            double sum = x.Sum();
            // The 1e-6 tolerance allows rounding from normalising amounts but rejects unnormalised
            // vectors.
            if (Math.Abs(sum - 1.0) > 1e-6)
                throw new ArgumentException(
                    $"Mole fractions must sum to 1.0 (got {sum:F6}).");
            if (x.Any(xi => xi < 0.0))
                throw new ArgumentException("Mole fractions must be non-negative.");
        }

        /// <summary>
        /// Implements CalcActivityCoefficients from IActivityCoefficientBase:
        /// calculates the activity coefficient for each species in the system.
        /// </summary>
        /// <param name="T">Temperature in Kelvin.</param>
        /// <param name="Vx">Mole fractions of all species (must sum to 1.0).</param>
        /// <param name="otherargs">Additional arguments (not used in this model).</param>
        /// <returns>Array of activity coefficients for each species.</returns>
        public Array CalcActivityCoefficients(double T, Array Vx, object otherargs)
        {
            int n = Vx.Length;
            double[] xArray = new double[n];
            for (int i = 0; i < n; i++)
            {
                // Each element is unboxed as a double, so an Array holding other numeric types
                // throws InvalidCastException.
                xArray[i] = (double)Vx.GetValue(i);
            }

            // Calculate activity coefficients using the core function
            ActivityCoefficients activities = this.Calculate(xArray, T);

            // γ_i = exp(ln γ_i)
            double[] gamma = new double[n];
            for (int i = 0; i < n; i++)
            {
                // The ln γ values are exponentiated here, so callers of this method receive γ, not
                // ln γ.
                gamma[i] = Math.Exp(activities.LnGamma(i));
            }

            return gamma;
        }

        /// <summary>
        /// Calculates the derivative of ln(gamma) with respect to temperature.
        /// </summary>
        private double[] DLNGAMMA_DT(double T, Array Vx, object otherargs)
        {
            var gamma = (double[])this.CalcActivityCoefficients(T, Vx, otherargs);
            // Forward difference with a 0.001 K step; each call reruns the complete model.
            var gamma2 = (double[])this.CalcActivityCoefficients(T + 0.001, Vx, otherargs);
            var dlngamma = new double[gamma.Length];
            for (int i = 0; i < gamma.Length; i++)
            {
                // γ is exponentiated and then logged again; an underflowed γ of 0 gives -infinity
                // here.
                dlngamma[i] = (Math.Log(gamma2[i]) - Math.Log(gamma[i])) / 0.001;
            }
            return dlngamma;
        }

        /// <summary>
        /// Calculates the excess enthalpy (J/mol).
        /// </summary>
        public double CalcExcessEnthalpy(double T, Array Vx, object otherargs)
        {
            var dlngammadT = this.DLNGAMMA_DT(T, Vx, otherargs);
            double H = 0.0;
            for (int i = 0; i < Vx.Length; i++)
            {
                // H^E = −R T² Σ x_i ∂ln γ_i/∂T; x_i is unboxed per element, as in
                // CalcActivityCoefficients.
                H += -R_GAS * T * T * (double)Vx.GetValue(i) * dlngammadT[i];
            }
            return H;
        }

        /// <summary>
        /// Calculates the excess heat capacity (J/mol/K).
        /// </summary>
        public double CalcExcessHeatCapacity(double T, Array Vx, object otherargs)
        {
            // A second forward difference on top of the first, so it costs four full model
            // evaluations.
            return (this.CalcExcessEnthalpy(T + 0.001, Vx, otherargs) - this.CalcExcessEnthalpy(T, Vx, otherargs)) / 0.001;
        }
    }

    //=========================================================================
    // Thomsen (1997) parameter table
    //
    // Reference:
    //   K. Thomsen, P. Rasmussen, Chem. Eng. Sci. 52 (1997) 617–630
    //=========================================================================

    /// <summary>
    /// Species index convention:
    ///   0 = H2O      1 = H+    2 = Na+    3 = K+    4 = NH4+
    ///   5 = Cl-      6 = SO4(2-) 7 = HSO4- 8 = NO3-   9 = OH-
    ///  10 = CO3(2-) 11 = HCO3-
    /// </summary>
    public static class Thomsen1997Parameters
    {
        /// <summary>
        /// These constants must match the order of the AddSpecies calls in Build, because Set takes
        /// plain indices.
        /// </summary>
        public const int W = 0, H = 1, Na = 2, K = 3, NH4 = 4;
        public const int Cl = 5, SO4 = 6, HSO4 = 7, NO3 = 8, OH = 9;
        public const int CO3 = 10, HCO3 = 11;

        /// <summary>
        /// Build the complete model with pure-species parameters and
        /// binary interaction parameters.
        /// </summary>
        public static ExtendedUNIQUACModel Build()
        {
            var model = new ExtendedUNIQUACModel();

            // ------------------------------------------------------------------
            // Pure-species UNIQUAC parameters  (r, q) and charge z.
            // r = volume parameter,  q = surface area parameter.
            // For ions, r and q are fitted as effective parameters.
            // ------------------------------------------------------------------
            model.AddSpecies("H2O",     SpeciesType.Water,      0,   0.92,   1.40);
            // H+ has q set to 1e-15 instead of 0, which keeps phi/theta finite but makes its area
            // terms extremely large.
            model.AddSpecies("H+",      SpeciesType.Cation,     +1,  0.1363, 1.0e-15);
            model.AddSpecies("Na+",     SpeciesType.Cation,     +1,  1.4034, 1.199);
            model.AddSpecies("K+",      SpeciesType.Cation,     +1,  2.1226, 1.896);
            model.AddSpecies("NH4+",    SpeciesType.Cation,     +1,  4.8153, 4.600);
            model.AddSpecies("Cl-",     SpeciesType.Anion,      -1,  10.386, 10.197);
            model.AddSpecies("SO4(2-)", SpeciesType.Anion,      -2,  5.1672, 5.534);
            model.AddSpecies("HSO4-",   SpeciesType.Anion,      -1,  5.3448, 4.972);
            model.AddSpecies("NO3-",    SpeciesType.Anion,      -1,  5.4648, 4.9760);
            model.AddSpecies("OH-",     SpeciesType.Anion,      -1,  9.3973, 8.8290);
            model.AddSpecies("CO3(2-)",SpeciesType.Anion,      -2,  5.5088, 5.0250);
            // HCO3- uses the same r and q as CO3(2-); only the charge is different.
            model.AddSpecies("HCO3-",  SpeciesType.Anion,      -1,  5.5088, 5.0250);

            // ------------------------------------------------------------------
            // UNIQUAC binary interaction parameters: constant term u0 and
            // temperature coefficient uT.
            // ------------------------------------------------------------------
            var ip = model.Interactions;

            // W(0) interactions
            ip.Set(0, 0,  0.0,    0.0);
            // The leading 0 in these calls is the water index W.
            ip.Set(0, H,  923.7,  -1.1945);
            ip.Set(H, Cl, -136.9,  0.2171);
            ip.Set(H, SO4, 426.8, -0.4318);
            ip.Set(H, NO3, -63.4,  0.0);
            ip.Set(H, OH, -1024.5, 0.5012);
            ip.Set(0, Na, 733.286, 0.4872);
            ip.Set(Na, Cl, 1443.23, 15.635);
            ip.Set(Na, SO4, 371,  -0.7299);
            ip.Set(Na, NO3, 47.1,  -0.04);
            ip.Set(Na, OH, 353.5, -0.493);
            ip.Set(Na, HCO3, 359.4,-0.594);
            ip.Set(Na, CO3, 480.0,  -0.75);
            ip.Set(0, K,   266.9, -0.5789);
            ip.Set(K, Cl,   -8.4,   0.0182);
            ip.Set(K, SO4,  432.1, -0.7440);
            ip.Set(K, NO3,  -77.7,  0.1060);
            ip.Set(K, OH,   353.6, -0.4900);
            ip.Set(0, NH4,  358.0, -0.96);
            ip.Set(NH4, Cl,  75.7, -0.21);
            ip.Set(NH4, SO4, 458.0, -0.81);
            ip.Set(NH4, NO3,  18.2, -0.08);
            ip.Set(0, Cl,  1523.39, 14.631);
            ip.Set(Cl, Cl, 2214.81, 14.436);
            ip.Set(0, SO4,  285.0, -0.512);
            ip.Set(0, HSO4, 219.0, -0.37);
            ip.Set(0, NO3,  -18.0,  0.025);
            ip.Set(0, OH,   398.0, -0.71);
            ip.Set(0, CO3,  495.0, -0.82);
            ip.Set(0, HCO3, 362.0, -0.59);

            // Pairs that are not listed are left to the default of the interaction store.
            return model;
        }
    }
}
