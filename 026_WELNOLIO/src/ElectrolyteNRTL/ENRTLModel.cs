/*
 * Computes natural-log activity coefficients for a mixture of solvents and ions, as the sum of a
 * Debye–Hückel long-range term and a local-composition short-range term. It also exposes them
 * through the activity coefficient interface and a console demo. Callers assign Species, either
 * directly or through CalcActivityCoefficients, which rebuilds it from Vx, and store interaction
 * parameters with SetTau. CalculateActivityCoefficients then renormalises the fractions in place,
 * computes the ionic strength once and adds both terms for each species. Excess enthalpy and heat
 * capacity come from forward differences in temperature over repeated full evaluations.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;

namespace ElectrolyteNRTL
{
    /// <summary>Species roles in the eNRTL representation.</summary>
    public class Species
    {
        public string Name { get; }
        public SpeciesType Type { get; }
        /// <summary>
        /// Signed charge; the short-range term uses its absolute value and the ionic strength its
        /// square.
        /// </summary>
        public double Charge { get; }
        /// <summary>
        /// Settable because CalculateActivityCoefficients rescales it in place when the fractions
        /// do not sum to one.
        /// </summary>
        public double MoleFraction { get; set; }

        public Species(string  name, SpeciesType type, double charge, double moleFraction = 0.0)
        {
            Name = name;
            Type = type;
            Charge = charge;
            MoleFraction = moleFraction;
        }

        public bool IsSolvent => Type == SpeciesType. Solvent;
        public bool IsCation => Type == SpeciesType.Cation;
        public bool IsAnion => Type == SpeciesType.Anion;
        /// <summary>
        /// Defined as "not solvent" rather than "cation or anion"; IonicStrength and LongRangeTerm
        /// use it to choose the ion branch.
        /// </summary>
        public bool IsIon => Type != SpeciesType.Solvent;
    }

    /// <summary>Electrolyte NRTL activity coefficient model (Pitzer–Debye–Hückel + local-composition terms).</summary>
    public class ENRTLModel : IActivityCoefficientBase
    {
        /// <summary>
        /// Must be assigned before CalculateActivityCoefficients, which enumerates it and mutates
        /// the MoleFraction of the objects it holds. CalcActivityCoefficients replaces the whole
        /// list on every call.
        /// </summary>
        public List<Species> Species;

        // ------------------------------------------------------------------
        // Physical constants
        // ------------------------------------------------------------------
        private const double R = 8.314; // J/(mol·K)
        private const double Nav = 6.02214076e23; // 1/mol
        private const double ElementaryCharge = 1.602176634e-19; // C

        // NRTL non-randomness parameter (same for all binary pairs)
        public double Alpha { get; set; } = 0.2;

        // Dielectric constant of pure solvent (water) at T
        public double DielectricConstant { get; set; } = 78.54;

        // Solvent density (kg/m³)
        public double SolventDensity { get; set; } = 997.0;

        // NRTL binary interaction parameters keyed by (A, B)
        private readonly Dictionary<(string, string), double> _tau = new Dictionary<(string , string), double>();

        // Molar mass of the solvent (kg/mol) — needed for LR term
        public double SolventMolarMass { get; set; } = 0.018015;

        // Whether to use the unsymmetric reference (recommended)
        public bool UnsymmetricIonReference { get; set; } = true;

        /// <summary>
        /// Stores tau for the ordered pair and seeds the reverse pair with 0 only if it was never
        /// set; a later SetTau on the reverse overwrites the seed. Example: SetTau("A","B",1.5)
        /// alone makes tau(B,A) 0 rather than GetTau's fallback of 2.
        /// </summary>
        public void SetTau(string  speciesI, string speciesJ, double tau)
        {
            _tau[(speciesI, speciesJ)] = tau;
            if (!_tau.ContainsKey((speciesJ, speciesI)))
                _tau[(speciesJ, speciesI)] = 0.0;
        }

        /// <summary>
        /// Lookup order is stored value, then 0 when i equals j, then 2.0 for any other unset pair,
        /// so a stored self-pair value overrides the zero.
        /// </summary>
        private double GetTau(string  i, string j)
        {
            if (_tau.TryGetValue((i, j), out double val))
                return val;

            // Self-interaction: tau_ii = 0
            if (i == j)
                return 0.0;

            // Unknown pair: use a conservative estimate
            return 2.0;
        }

        /// <summary>Calculates the integral activity coefficients for all species at temperature T (K).</summary>
        public Dictionary<string, double> CalculateActivityCoefficients(double T)
        {
            // Fractions off by more than 1e-6 are divided by their sum, e.g. 0.5, 0.3, 0.3 (sum
            // 1.1) become 0.4545, 0.2727, 0.2727; a sum of zero turns each fraction into NaN.
            double sum = Species.Sum(s => s.MoleFraction);
            if (Math.Abs(sum - 1.0) > 1e-6)
            {
                foreach (var s in Species)
                    s.MoleFraction /= sum;
            }

            var solvents = Species.Where(s => s.IsSolvent).ToList();
            var cations = Species.Where(s => s.IsCation).ToList();
            var anions = Species.Where(s => s.IsAnion).ToList();

            // Computed once after normalisation, so every species sees the same ionic strength.
            double Ix = IonicStrength(Species);
            var result = new Dictionary<string, double>();

            foreach (var sp in Species)
            {
                double lrCoeff = LongRangeTerm(sp, Species, solvents, T, Ix);
                double srCoeff = ShortRangeTerm(sp, Species, solvents, cations, anions, T);
                // Values are ln gamma, not gamma; callers exponentiate them. A repeated name
                // overwrites the earlier entry.
                result[sp.Name] = lrCoeff + srCoeff;
            }

            return result;
        }

        // --------------------------------------------------------------------
        // Ionic strength (mole-fraction basis)
        // --------------------------------------------------------------------
        private static double IonicStrength(List<Species> speciesList)
        {
            // Half the sum of x·z² over ions; a 1:1 salt with x = 0.0174 per ion gives 0.5·(0.0174
            // + 0.0174) = 0.0174.
            return 0.5 * speciesList.Where(s => s.IsIon).Sum(s => s.MoleFraction * s.Charge * s.Charge);
        }

        // --------------------------------------------------------------------
        // Debye-Hückel A-parameter
        // --------------------------------------------------------------------
        private double DebyeHuckelA(double T)
        {
            // Returns (1/3)·sqrt(2π·N_A·ρ)·(e²/(4π·ε0·εr·kB·T))^1.5, so A falls as T^-1.5 and as
            // the dielectric constant rises.
            double kB = 1.3805721804483362e-23; // kB
            double epsilon0 = 8.8541878170e-12; // F/m
            double fourPiEpsilon = (4 * Math.PI * epsilon0) * DielectricConstant;

            double term1 = Math.Sqrt(2.0 * Math.PI * Nav * SolventDensity);
            double e2 = (ElementaryCharge * ElementaryCharge) / (fourPiEpsilon * kB * T);
            double term2 = Math.Pow(e2, 1.5);

            return (1.0 / 3.0) * term1 * term2;
        }

        // --------------------------------------------------------------------
        // Long-range Pitzer–Debye–Hückel term for species i (mole-fraction basis)
        // --------------------------------------------------------------------
        private double LongRangeTerm(Species sp, List<Species> all, List<Species> solvents, double T, double Ix)
        {
            double A = DebyeHuckelA(T);
            // Closest-approach parameter of the Pitzer–Debye–Hückel form, fixed here rather than
            // configurable.
            const double b = 14.9;
            double sqrtIx = Math.Sqrt(Ix);
            // sqrt(1/M_solvent), about 7.45 for 0.018015 kg/mol; it scales both branches.
            double vSolvent = Math.Sqrt(1.0 / SolventMolarMass);

            if (sp.IsIon)
            {
                // Zero ionic strength returns before the log and the division, so a salt-free
                // mixture gets no long-range part.
                if (Ix < 1e-30) return 0.0;
                double zi = sp.Charge;
                double zi2 = zi * zi;
                double lnTerm = Math.Log(1.0 + b * sqrtIx);
                double term1 = 2.0 * zi2 / b * lnTerm;
                double term2 = (zi2 * sqrtIx - 2.0 * Ix * sqrtIx) / (1.0 + b * sqrtIx);
                // Negative for ions: −7.45·A·(2z²/b·ln(1+b√I) + (z²√I − 2I^1.5)/(1+b√I)).
                return -vSolvent * A * (term1 + term2);
            }
            else // solvent
            {
                if (Ix < 1e-30) return 0.0;
                // Positive for every solvent and proportional to I^1.5/(1+b√I); charge does not
                // enter.
                return vSolvent * 2.0 * A * Ix * sqrtIx / (1.0 + b * sqrtIx);
            }
        }

        // --------------------------------------------------------------------
        // Short-range eNRTL term for species i (mole-fraction basis),
        // evaluated against the dominant solvent
        // --------------------------------------------------------------------
        private double ShortRangeTerm(Species sp, List<Species> all, List<Species> solvents, List<Species> cations, List<Species> anions, double T)
        {
            // Needs at least one solvent, cation and anion; otherwise every species gets 0 here
            // and only the long-range term remains.
            if (solvents.Count == 0 || cations.Count == 0 || anions.Count == 0)
                return 0.0;

            double xSol = solvents.Sum(s => s.MoleFraction);
            // Charge-weighted totals; xCat and xAni normalise each ion's share within its own
            // sign.
            double xCat = cations.Sum(c => Math.Abs(c.Charge) * c.MoleFraction);
            double xAni = anions.Sum(a => Math.Abs(a.Charge) * a.MoleFraction);

            // Only the solvent with the largest fraction supplies tau values, and on ties the
            // first in list order wins because the sort is stable. The other solvents still count
            // in xSol.
            var dominantSolvent = solvents.OrderByDescending(s => s.MoleFraction).First();
            string j = dominantSolvent.Name;

            double sr = 0.0;

            foreach (var c in cations)
            {
                double zi = Math.Abs(c.Charge);
                foreach (var a in anions)
                {
                    double zj = Math.Abs(a.Charge);
                    double xCa = 1.0;
                    if (xCat > 1e-30 && xAni > 1e-30)
                    {
                        // Pair weight is the cation's charge share times the anion's charge share;
                        // with one cation and one anion it is 1·1 = 1.
                        xCa = (zi * c.MoleFraction) / xCat * (zj * a.MoleFraction / xAni);
                    }

                    if (xCa < 1e-30) continue;

                    double tauCa = GetTau(c.Name, j);
                    double tauAc = GetTau(a.Name, j);
                    // Ion–solvent taus are averaged over the pair's cation and anion, so each salt
                    // acts as one averaged ion; taus between two ions are never read here.
                    double tauCaAc = 0.5 * (tauCa + tauAc);

                    double tauSolCa = GetTau(j, c.Name);
                    double tauSolAc = GetTau(j, a.Name);
                    double tauSolCaAc = 0.5 * (tauSolCa + tauSolAc);

                    // With tau(ion,solvent) = −4.549, tau(solvent,ion) = 8.885 and α = 0.2, Ga =
                    // exp(0.9098) ≈ 2.484 and Gb = exp(−1.777) ≈ 0.169.
                    double Ga = Math.Exp(-Alpha * tauCaAc);
                    double Gb = Math.Exp(-Alpha * tauSolCaAc);

                    double Dsol = xSol + (zi * c.MoleFraction + zj * a.MoleFraction) * Ga;
                    double Daci = zj * a.MoleFraction + xSol * Gb;
                    double Dcai = zi * c.MoleFraction + xSol * Gb;

                    // A pair whose denominator is near zero is skipped rather than divided by.
                    if (Dsol < 1e-30 || Daci < 1e-30 || Dcai < 1e-30) continue;

                    // The solvent sums over every pair; an ion only collects terms from pairs it
                    // belongs to.
                    if (sp.IsSolvent)
                    {
                        double term1 = (zi * c.MoleFraction + zj * a.MoleFraction) * (zi * c.MoleFraction + zj * a.MoleFraction) * Ga * Ga * tauCaAc / (Dsol * Dsol);
                        double term2 = zi * c.MoleFraction * zj * a.MoleFraction * Gb * tauSolCaAc * (1.0 / (Daci * Daci) + 1.0 / (Dcai * Dcai));
                        sr += xCa * (term1 + term2);
                    }
                    else if (sp.IsCation)
                    {
                        // The comparison is by reference, so sp must be the same object as in the
                        // Species list, which holds when CalculateActivityCoefficients passes its
                        // own items.
                        if (sp == c)
                        {
                            double zi_abs = Math.Abs(sp.Charge);
                            double term1 = xSol * Gb * tauSolCaAc / Daci;
                            double term2 = xSol * xSol * Ga * tauCaAc / (Dsol * Dsol);
                            double term3 = zj * a.MoleFraction * xSol * Gb * tauSolCaAc / (Dcai * Dcai);

                            if (UnsymmetricIonReference)
                            {
                                // At infinite dilution (xSol = 1, ions 0), Daci = Gb and Dsol = 1,
                                // so term1 + term2 equals tauSolCaAc + Ga·tauCaAc. Subtracting
                                // that gives the ion a zero short-range term in pure solvent.
                                term1 -= tauSolCaAc + Ga * tauCaAc;
                            }

                            // Weighted by the pair share and by the ion's own charge magnitude.
                            sr += xCa * zi_abs * (term1 + term2 - term3);
                        }
                    }
                    else if (sp.IsAnion)
                    {
                        if (sp == a)
                        {
                            double zi_abs = Math.Abs(sp.Charge);
                            // Mirrors the cation branch with Daci and Dcai swapped.
                            double term1 = xSol * Gb * tauSolCaAc / Dcai;
                            double term2 = xSol * xSol * Ga * tauCaAc / (Dsol * Dsol);
                            double term3 = zi * c.MoleFraction * xSol * Gb * tauSolCaAc / (Daci * Daci);

                            if (UnsymmetricIonReference)
                            {
                                term1 -= tauSolCaAc + Ga * tauCaAc;
                            }

                            sr += xCa * zi_abs * (term1 + term2 - term3);
                        }
                    }
                }
            }

            return sr;
        }

        // --------------------------------------------------------------------
        // Helper: get G_ij value for the NRTL binary pair
        // --------------------------------------------------------------------
        private double G(string  i, string j)
        {
            // Same exp(−α·τ) form as Ga and Gb, but with the un-averaged tau of one ordered pair.
            return Math.Exp(-Alpha * GetTau(i, j));
        }

        // --------------------------------------------------------------------
        // Mean ionic activity coefficient γ± for a salt MX
        //   ln γ± = (ν_+ ln γ_M + ν_- ln γ_X) / (ν_+ + ν_-)
        // --------------------------------------------------------------------
        public double MeanIonicActivityCoefficient(Dictionary<string, double> lnGammas, Species cation, double nuPlus, Species anion, double nuMinus)
        {
            // A missing name counts as ln γ = 0, i.e. γ = 1. The result is exp of the
            // stoichiometry-weighted mean; ln γ values of −0.2 and −0.4 with both ν = 1 give
            // exp(−0.3) ≈ 0.741.
            double lnGammaCation = lnGammas.TryGetValue(cation.Name, out double gc) ? gc : 0.0;
            double lnGammaAnion = lnGammas.TryGetValue(anion.Name, out double ga) ? ga : 0.0;
            return Math.Exp((nuPlus * lnGammaCation + nuMinus * lnGammaAnion) / (nuPlus + nuMinus));
        }

        // --------------------------------------------------------------------
        // IActivityCoefficientBase implementation
        // otherargs must be a List<Species>; mole fractions are taken from Vx
        // --------------------------------------------------------------------
        public System.Array CalcActivityCoefficients(double T, System.Array Vx, object otherargs)
        {
            // The list gives the species and Vx their mole fractions, in the same order; together
            // they become the model's Species.
            if (!(otherargs is List<Species> speciesList))
                throw new ArgumentException("otherargs must be a List<Species>.");

            int n = Vx.Length;
            // Builds new Species objects, so normalisation never touches the caller's list. Vx
            // must hold at least as many doubles as the list, and with the loop below the two
            // lengths must match.
            Species = speciesList.Select((s, i) => new Species(s.Name, s.Type, s.Charge, (double)Vx.GetValue(i))).ToList();
            var lnG = CalculateActivityCoefficients(T);
            double[] g = new double[n];
            for (int i = 0; i < n; i++)
            {
                // Indexes Species by position, so Vx must be no longer than the list and in the
                // same order.
                double lnGi = lnG.TryGetValue(Species[i].Name, out double v) ? v : 0.0;
                g[i] = Math.Exp(lnGi);
            }
            return g;
        }

        private double[] DLNGAMMA_DT(double T, System.Array Vx, object otherargs)
        {
            // Forward difference of ln γ with a 1e-3 K step; it costs two full evaluations, and
            // each rebuilds Species from the same fractions.
            var g0 = (double[])CalcActivityCoefficients(T, Vx, otherargs);
            var g1 = (double[])CalcActivityCoefficients(T + 1e-3, Vx, otherargs);
            var dlngam = new double[g0.Length];
            for (int i = 0; i < g0.Length; i++)
                dlngam[i] = (Math.Log(g1[i]) - Math.Log(g0[i])) / 1e-3;
            return dlngam;
        }

        public double CalcExcessEnthalpy(double T, System.Array Vx, object otherargs)
        {
            double[] dlngam = DLNGAMMA_DT(T, Vx, otherargs);
            double he = 0.0;
            for (int i = 0; i < Vx.Length; i++)
                he += -R * T * T * (double)Vx.GetValue(i) * dlngam[i];
            return he;
        }

        public double CalcExcessHeatCapacity(double T, System.Array Vx, object otherargs)
        {
            // Forward difference of the excess enthalpy, costing four full activity evaluations
            // per call.
            return (CalcExcessEnthalpy(T + 1e-3, Vx, otherargs) - CalcExcessEnthalpy(T, Vx, otherargs)) / 1e-3;
        }
    }

    // ======================================================================
    // Demo / validation program
    // ======================================================================
    class Program
    {
        /// <summary>
        /// Prints mean ionic activity coefficients of a 1:1 salt in water at 298.15 K beside the
        /// tabulated values in lit.
        /// </summary>
        static void Main()
        {
            Console.WriteLine("══════════════════════════════════════════════════════");
            Console.WriteLine("  Electrolyte NRTL (eNRTL) – NaCl(aq) at 298.15 K");
            Console.WriteLine("══════════════════════════════════════════════════════");
            Console.WriteLine();

            var model = new ENRTLModel
            {
                Alpha = 0.2,
                DielectricConstant = 78.54,
                SolventDensity = 997.0
            };

            // NRTL binary parameters (Chen & Evans / adapted values for NaCl-H2O)
            model.SetTau("H2O", "Na+", 8.885);
            // Each pair and its reverse are set explicitly, so none of SetTau's zero seeds remain.
            model.SetTau("Na+", "H2O", -4.549);
            model.SetTau("H2O", "Cl-", 8.885);
            model.SetTau("Cl-", "H2O", -4.549);
            // These ion–ion pairs are stored but never read by the short-range term.
            model.SetTau("Na+", "Cl-", 0.0);
            model.SetTau("Cl-", "Na+", 0.0);

            double T = 298.15;

            // Looked up by exact double equality with the molality literals below, which match
            // these keys.
            var lit = new Dictionary<double, double>
            {
                { 0.1, 0.778 }, { 0.5, 0.681 }, { 1.0, 0.657 },
                { 2.0, 0.668 }, { 3.0, 0.714 }, { 4.0, 0.783 }
            };

            Console.WriteLine($"  {"m [mol/kg]",-14} {"x_NaCl",-12} {"ln(γ±)",-12} {"γ± (eNRTL)",-14} {"γ± (lit.)",-12}");
            Console.WriteLine(new string('─', 64));

            double MH2O = 0.018015;
            double[] molalities = { 0.1, 0.5, 1.0, 2.0, 3.0, 4.0 };

            foreach (double m in molalities)
            {
                // Moles of water per kilogram: 1/0.018015 ≈ 55.51.
                double nSolvent = 1.0 / MH2O;
                // Moles of NaCl per kilogram of water: the molality.
                double nNaCl = m;
                double nIon = m;
                // One mole of each ion per mole of salt; at m = 1 the total is 55.51 + 2 = 57.51,
                // so xNa = xCl ≈ 0.01739.
                double total = nSolvent + nNaCl + nIon;

                double xH2O = nSolvent / total;
                double xNa = nNaCl / total;
                double xCl = nIon / total;

                var csp = new List<Species>
                {
                    new Species("H2O",  SpeciesType.Solvent, 0.0, xH2O),
                    new Species("Na+",  SpeciesType.Cation, 1.0, xNa),
                    new Species("Cl-",  SpeciesType.Anion, -1.0, xCl)
                };

                // These fractions already sum to 1, so CalculateActivityCoefficients leaves them
                // unchanged.
                model.Species = csp;
                var lnG   = model.CalculateActivityCoefficients(T);
                // With ν+ = ν− = 1 this is exp of the plain mean, so it equals exp(lnGA) shown
                // beside it; both on the molality scale of the literature column (the rational γ±
                // times the water mole fraction).
                double gammaPM = model.MeanIonicActivityCoefficient(lnG, csp[1], 1.0, csp[2], 1.0) * xH2O;

                // Mean arithmetic of the two ion activity coefficients for display
                double lnGA = 0.5 * (lnG["Na+"] + lnG["Cl-"]) + Math.Log(xH2O);

                string litStr = lit.TryGetValue(m, out double litVal) ? $"{litVal:F3}" : "—";
                // The x_NaCl column is the combined ion fraction, xNa + xCl.
                Console.WriteLine($"  {m,-14:F1} {xNa + xCl,-12:F5} {lnGA,-12:F4} {gammaPM,-14:F4} {litStr,-12}");
            }

            Console.WriteLine();
            Console.WriteLine("  Notes:");
            Console.WriteLine("  · LR term: Pitzer–Debye–Hückel (mole-fraction basis)");
            Console.WriteLine("  · SR term: eNRTL local composition (Chen & Evans, 1986)");
            Console.WriteLine("  · τ parameters fitted to NaCl(aq) VLE/osmotic data");
            Console.WriteLine();
        }
    }
}
