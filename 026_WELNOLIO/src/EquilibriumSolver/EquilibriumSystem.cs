/*
 * Computes chemical and phase equilibrium for shared lists of species and reactions, and the
 * species amounts are the mutable state that every step reads and writes. Solve first records the
 * starting amounts as the feed. It then runs up to ten outer passes, each made of a damped
 * Newton-Raphson on log Q − log K, charge and mass-balance residuals (with projected Gibbs descent
 * when Newton fails), a Henry's-law gas update, and checks for solids appearing or disappearing,
 * which change which precipitation reactions are active. Activities come from the selected engine
 * through UpdateActivities, which must run after any change of amounts and before Activity or LogQ
 * are read. BuildResult turns the final amounts into molalities, activities, mole fractions, pH,
 * saturation indices and phase totals.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.ExtensionMethods;

namespace EquilibriumSolver
{
    /// <summary>
    /// Sistema de equilíbrio químico e de fases em solução aquosa: resolve as
    /// reações ativas (Newton-Raphson, com minimização de Gibbs como alternativa),
    /// o equilíbrio líquido-vapor e a precipitação/dissolução de sólidos.
    /// </summary>
    public class EquilibriumSystem
    {
        // ── Coleções ──────────────────────────────────────────────────────────
        public List<ChemSpecies> Species { get; } = new();
        /// <summary>
        /// Reactions reach species by name through their Stoich dictionaries. A negative
        /// coefficient marks a reactant and a positive one a product in every balance below, and
        /// precipitation reactions carry the solid as a reactant.
        /// </summary>
        public List<Reaction> Reactions { get; } = new();
        /// <summary>
        /// Both engines are always constructed, but only the one chosen by ActivityModel is ever
        /// asked for ln γ or ionic strength.
        /// </summary>
        public ENRTLEngine ENRTL { get; } = new();
        public ExtendedUNIQUACEngine ExtUNIQUAC { get; } = new();

        // ── Condições ─────────────────────────────────────────────────────────
        public double Temperature { get; set; } = 298.15;
        /// <summary>
        /// Activity divides a gas amount by this value, and SolveVLE caps each gas amount at it.
        /// </summary>
        public double Pressure { get; set; } = 1.013;

        // ── Modelo de atividade ───────────────────────────────────────────────
        /// <summary>
        /// Se true, pula UpdateSolidAmountsFromBalance / CheckPrecipitation / ReconcileSharedAqueousIons.
        /// </summary>
        public bool SuppressPrecipitation { get; set; } = false;

        /// <summary>
        /// Only ExtendedUNIQUAC selects the UNIQUAC engine; any other value falls back to eNRTL.
        /// </summary>
        public ActivityModel ActivityModel { get; set; }

        private IActivityEngine ActiveEngine =>
            ActivityModel == ActivityModel.ExtendedUNIQUAC ? (IActivityEngine)ExtUNIQUAC : ENRTL;

        // ── Saída ─────────────────────────────────────────────────────────────
        public bool Verbose { get; set; } = true;

        // ── Parâmetros numéricos ──────────────────────────────────────────────
        public int MaxIterNR { get; set; } = 150;
        /// <summary>
        /// Each Gibbs iteration costs N + 1 full TotalGibbs evaluations for N unknowns, so this
        /// limit dominates the fallback's run time.
        /// </summary>
        public int MaxIterGibbs { get; set; } = 2000;
        /// <summary>
        /// Newton counts as converged below this residual norm; its last-chance check allows 1000×
        /// more and the Gibbs fallback 10000× more.
        /// </summary>
        public double Tolerance { get; set; } = 1e-10;

        /// <summary>
        /// Water mass used to turn amounts into molalities; it keeps the default of 1 until
        /// UpdateActivities first runs.
        /// </summary>
        private double _kgWater = 1.0;
        /// <summary>
        /// ln γ per species name, replaced as a whole by each UpdateActivities call; a species with
        /// no entry is treated as γ = 1.
        /// </summary>
        private Dictionary<string, double> _lnGamma = new();
        /// <summary>
        /// Every species amount captured at the start of Solve, with case-insensitive keys; all
        /// mass balances, extents and released-gas amounts are measured from it.
        /// </summary>
        private readonly Dictionary<string, double> _feedAmounts = new(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Species that BuildResult's walk from a dissolved gas never enters, so the walk does not
        /// follow these proton species into other species' reactions.
        /// </summary>
        private static readonly HashSet<string> _protonShuttles =
            new(StringComparer.OrdinalIgnoreCase) { "Hydron", "Hydronium", "Hydroxide" };

        // ─────────────────────────────────────────────────────────────────────
        // API PÚBLICA
        // ─────────────────────────────────────────────────────────────────────

        public void AddSpecies(ChemSpecies sp) => Species.Add(sp);
        public void AddReaction(Reaction r) => Reactions.Add(r);

        // ─────────────────────────────────────────────────────────────────────
        // CONJUNTOS / ACESSORES
        // ─────────────────────────────────────────────────────────────────────

        private List<ChemSpecies> Aqueous => Species.Where(s => s.IsAqueous).ToList();
        /// <summary>
        /// Each accessor filters Species again on every call, so it reflects current flags but
        /// costs a pass over the list each time.
        /// </summary>
        private List<ChemSpecies> Solids => Species.Where(s => s.IsSolid).ToList();
        private List<ChemSpecies> Gases => Species.Where(s => s.IsGas).ToList();

        /// <summary>
        /// The first species of type Solvent is taken as water. If there is none this throws, and
        /// because UpdateActivities reads it, Solve needs a solvent species.
        /// </summary>
        private ChemSpecies Water =>
            Species.FirstOrDefault(s => s.Type == SpeciesType.Solvent)
            ?? throw new InvalidOperationException("Água não definida.");


        /// <summary>
        /// Must be called after amounts change and before Activity, LogQ or TotalGibbs read ln γ;
        /// otherwise they would combine new amounts with the previous point's γ.
        /// </summary>
        private void UpdateActivities()
        {
            // Water moles times PhysConst.Mwater give the water mass used as kg in every molality.
            _kgWater = Water.Amount * PhysConst.Mwater;
            _lnGamma = ActiveEngine.Calculate(Aqueous, Temperature, _kgWater);
        }

        /// <summary>Atividade aquosa em molalidade: m = n_i / kg_H2O.</summary>
        private double Activity(ChemSpecies sp)
        {
            double lnG = _lnGamma.TryGetValue(sp.Name, out var g) ? g : 0.0;
            // Solvent activity is its mole fraction among all aqueous species times γ; with no
            // aqueous moles the fraction is taken as 1. Example: 55.5 mol water and 0.5 mol
            // solutes give x = 55.5/56 ≈ 0.991 before γ.
            if (sp.Type == SpeciesType.Solvent)
            {
                // solvente em fração molar da fase aquosa
                if (ActivityModel == EquilibriumSolver.ActivityModel.ExtendedUNIQUAC)
                {
                    double mixMole = Aqueous.Sum(s => s.Amount);
                    return (mixMole > 1e-15 ? sp.Amount / mixMole : 1.0) * Math.Exp(lnG);
                }
                else
                {
                    double totalMol = Aqueous.Sum(s => s.Amount);
                    return (totalMol > 1e-15 ? sp.Amount / totalMol : 1.0) * Math.Exp(lnG);
                }
            }
            // Solids enter Q with activity 1, so a precipitation reaction's Q depends only on its
            // dissolved species.
            if (sp.IsSolid) return 1.0;
            // Gas amount over Pressure; after SolveVLE has clamped gas amounts to [0, Pressure],
            // this ratio lies between 0 and 1.
            if (sp.IsGas) return sp.Amount / Pressure;
            // Solute activity is molality times γ on the molality scale, the engines' rational γ times
            // the water mole fraction. With no water it is 0, and LogQ then floors it.
            return (_kgWater > 1e-15 ? sp.Amount / _kgWater : 0.0) * Math.Exp(lnG) * Water.Amount / Aqueous.Sum(s => s.Amount);
        }

        // ─────────────────────────────────────────────────────────────────────
        // LogQ  —  Q_j = Π(a_i^ν_ij)
        // ─────────────────────────────────────────────────────────────────────

        private double LogQ(Reaction rxn)
        {
            // Sums ν·log10(a) over the stoichiometry, giving log10 Q. Example: a solid with ν = −1
            // and a = 1 plus two ions with ν = +1 and activities 1e-3 and 1e-4 give 0 − 3 − 4 =
            // −7.
            double sum = 0;
            foreach (var kvp in rxn.Stoich)
            {
                // Names are matched exactly and case-sensitively here; a Stoich key with no
                // matching species adds nothing to the sum.
                var sp = Species.FirstOrDefault(s => s.Name == kvp.Key);
                if (sp != null)
                {
                    double a = Activity(sp);
                    // Zero or negative activities are floored at 1e-30, so they contribute ν·(−30)
                    // instead of an infinite logarithm.
                    if (a <= 0) a = 1e-30;
                    sum += kvp.Value * Math.Log10(a);
                }
            }
            return sum;
        }

        // ─────────────────────────────────────────────────────────────────────
        // Residuals  —  log Q − log K por reação + balanço de carga + balanço de massa
        // ─────────────────────────────────────────────────────────────────────

        private double[] Residuals(
            double[] lnN,
            List<Reaction> activeRxns,
            List<ChemSpecies> freeSpecies)
        {
            // Writes the trial ln n values into the shared species amounts; every later reader
            // sees this trial point until something overwrites it.
            for (int i = 0; i < freeSpecies.Count; i++)
                freeSpecies[i].Amount = Math.Exp(lnN[i]);

            UpdateActivities();
            int R = activeRxns.Count, N = freeSpecies.Count;
            // The system has R reaction rows, one charge row and N mass-balance rows against N
            // unknowns. It is non-square, which is why SolveLLS uses least squares.
            var F = new double[R + 1 + N];

            // One row per active reaction, zero when log Q equals log K at the current
            // temperature.
            for (int j = 0; j < R; j++)
                F[j] = LogQ(activeRxns[j]) - activeRxns[j].LogKAtT(Temperature);

            // The charge row is Σ z·m over aqueous ions in molal units, zero for an electroneutral
            // solution.
            double charge = 0;
            foreach (var s in Aqueous.Where(s => s.IsIon))
                charge += s.Charge * (s.Amount / _kgWater);
            F[R] = charge;

            // Mass balance, as in the Gibbs fallback: each row is the part of the change from the
            // feed that no reaction extent explains. A shift along the ion charges counts as
            // explained, so a feed that is not electroneutral is left to the charge row.
            var nNow = freeSpecies.Select(s => s.Amount).ToArray();
            // A pseudo-reaction whose coefficients are the ion charges. Added as an extra
            // stoichiometric row, it lets the projection absorb any change along the charge
            // direction, leaving that part to the charge row.
            var chargeShift = new Reaction("charge", ReactionType.AcidBase, 0);
            foreach (var s in freeSpecies.Where(s => s.IsIon)) chargeShift.Stoich[s.Name] = s.Charge;
            // Feed amounts are floored at 1e-20, like the projection's own floor. nBal is the
            // point of the form feed + Σ ν·ξ nearest the current amounts, with R + 1 rows because
            // of the charge pseudo-reaction.
            var nBal = ProjectOntoMassBalance(freeSpecies.Select(s => Math.Max(_feedAmounts.GetValueOrDefault(s.Name, 0), 1e-20)).ToArray(), nNow, BuildStoichMatrix(activeRxns.Append(chargeShift).ToList(), freeSpecies), R + 1, N);
            // Dividing by the water mass puts the mass rows in molal units like the charge row. If
            // the current amounts are reachable from the feed through the reactions, nBal equals
            // nNow and these rows are zero up to the 1e-20 floor.
            for (int i = 0; i < N; i++) F[R + 1 + i] = (nNow[i] - nBal[i]) / _kgWater;

            return F;
        }

        /// <summary>
        /// Forward-difference Jacobian of Residuals in ln n. Column k is (F(lnN + ε·e_k) −
        /// F(lnN))/ε with ε = 1e-6, which costs N + 1 residual evaluations.
        /// </summary>
        private double[,] NumericalJacobian(
            double[] lnN, List<Reaction> activeRxns, List<ChemSpecies> freeSpecies)
        {
            // M counts R reaction rows, one charge row and N mass rows, the same length Residuals
            // returns.
            int N = lnN.Length, M = activeRxns.Count + 1 + N;
            var J = new double[M, N];
            var F0 = Residuals((double[])lnN.Clone(), activeRxns, freeSpecies);
            const double eps = 1e-6;
            for (int k = 0; k < N; k++)
            {
                var lnPert = (double[])lnN.Clone();
                lnPert[k] += eps;
                var F1 = Residuals(lnPert, activeRxns, freeSpecies);
                for (int i = 0; i < M; i++)
                    J[i, k] = (F1[i] - F0[i]) / eps;
            }

            // Each Residuals call leaves perturbed amounts in the species; this restores the
            // unperturbed point and its activities so the caller continues from lnN.
            for (int i = 0; i < N; i++)
                freeSpecies[i].Amount = Math.Exp(lnN[i]);
            UpdateActivities();
            return J;
        }

        // ─────────────────────────────────────────────────────────────────────
        // Newton-Raphson com damping adaptativo e backtracking
        // ─────────────────────────────────────────────────────────────────────

        private bool SolveNewtonRaphson(
            double[] lnN,
            List<Reaction> activeRxns,
            List<ChemSpecies> freeSpecies)
        {
            if (Verbose) Console.WriteLine("  [NR] Iniciando Newton-Raphson...");
            // damping is the first step fraction tried in each iteration; it grows after accepted
            // steps and shrinks after failed ones.
            double damping = 1.0;
            int stall = 0;
            double bestNorm = double.MaxValue;

            for (int iter = 0; iter < MaxIterNR; iter++)
            {
                var F = Residuals((double[])lnN.Clone(), activeRxns, freeSpecies);
                // A single Euclidean norm over log rows and molal charge and mass rows, with every
                // row weighted equally.
                double fnorm = Norm(F);
                if (Verbose && iter % 10 == 0)
                    Console.WriteLine($"    iter {iter,4}: ‖F‖ = {fnorm:E4}  damping = {damping:F4}");

                if (fnorm < Tolerance)
                {
                    if (Verbose) Console.WriteLine($"    Convergido na iter {iter}.");
                    return true;
                }
                // bestNorm is overwritten with every new norm, so stall counts consecutive
                // iterations whose norm fell by less than 0.1% from the previous iteration.
                if (fnorm >= bestNorm * 0.999) stall++;
                else stall = 0;
                bestNorm = fnorm;

                // After 16 such iterations the loop stops, and the final check below decides
                // success.
                if (stall > 15) break;

                var J = NumericalJacobian((double[])lnN.Clone(), activeRxns, freeSpecies);
                // A small Levenberg–Marquardt term that grows with the residual norm. It exceeds
                // 1e-8 whenever the norm is positive, so SolveLLS always goes through the
                // regularised normal equations.
                double lambda = 1e-8 * (1 + fnorm);
                var delta = SolveLLS(J, F, lambda);
                // A singular normal-equation system ends Newton early; the final residual check
                // then decides the result.
                if (delta == null) break;

                double maxStep = 0;
                foreach (var v in delta) maxStep = Math.Max(maxStep, Math.Abs(v));
                // Caps the largest change of any ln n at 3, so no amount moves by more than a
                // factor of e³ ≈ 20 in one full step. The whole vector is scaled to keep its
                // direction; for example, a largest component of 6 halves every component.
                if (maxStep > 3.0)
                {
                    double scale = 3.0 / maxStep;
                    for (int j = 0; j < delta.Length; j++) delta[j] *= scale;
                }

                // fnormTry and saveFn start at the current norm, and savedTry keeps the best trial
                // point seen during backtracking even when none passes the acceptance test.
                double sigma = damping, fnormTry = fnorm, saveFn = fnorm;
                var savedTry = lnN;
                bool accepted = false;
                for (int bt = 0; bt < 12; bt++)
                {
                    var lnNnew = new double[lnN.Length];
                    // delta solves J·δ ≈ F, so subtracting it moves toward F = 0.
                    for (int i = 0; i < lnN.Length; i++) lnNnew[i] = lnN[i] - sigma * delta[i];
                    double fnNew = Norm(Residuals((double[])lnNnew.Clone(), activeRxns, freeSpecies));
                    if (fnNew < fnormTry)
                    {
                        fnormTry = fnNew;
                        savedTry = lnNnew;
                    }
                    // Sufficient-decrease test: the trial must beat the current norm by a margin
                    // proportional to the step fraction. With sigma = 0.5, for example, it needs a
                    // drop of 0.005%.
                    if (fnNew < fnorm * (1.0 - 1e-4 * sigma))
                    {
                        lnN = lnNnew;
                        damping = Math.Min(damping * 1.2, 1.0);
                        accepted = true;
                        break;
                    }
                    // Up to 12 tries with halving, so the smallest fraction tried is damping/2048.
                    sigma *= 0.5;
                }

                if (!accepted)
                {
                    // Without a passing step, the best trial still replaces lnN if it lowered the
                    // norm at all, with a gentler cut of damping; otherwise lnN stays and damping
                    // is cut harder.
                    if (fnormTry < saveFn)
                    {
                        lnN = savedTry;
                        damping = Math.Max(damping * 0.7, 0.01);
                    }
                    else
                    {
                        damping = Math.Max(damping * 0.3, 1e-3);
                    }
                }
            }

            // Loosened by 1000× when the iteration limit, a stall or a singular system ends the
            // loop. This call also leaves the species amounts at lnN, which Solve reads back.
            return Norm(Residuals((double[])lnN.Clone(), activeRxns, freeSpecies)) < Tolerance * 1000;
        }

        // ─────────────────────────────────────────────────────────────────────
        // Total Gibbs energy (para fallback)
        // ─────────────────────────────────────────────────────────────────────

        private double TotalGibbs(List<ChemSpecies> varSpecies)
        {
            // Refreshes ln γ for the amounts the caller has just written into the species.
            UpdateActivities();
            double G = 0, RT = PhysConst.R * Temperature;
            // Sums n·(ΔGf° + RT·ln a) over every species in the system, not only the varied ones.
            // Species at or below 1e-20 are skipped and ln a is floored at −70.
            foreach (var sp in Species)
            {
                if (sp.Amount <= 1e-20) continue;
                double a = Activity(sp);
                double lna = a > 1e-30 ? Math.Log(a) : -70;
                G += sp.Amount * (sp.DeltaGf0 + RT * lna);
            }
            return G;
        }

        // ─────────────────────────────────────────────────────────────────────
        // Gibbs projected steepest-descent (fallback)
        // ─────────────────────────────────────────────────────────────────────

        private static double[,] BuildStoichMatrix(
            List<Reaction> activeRxns, List<ChemSpecies> freeSpecies)
        {
            // Row j holds reaction j's coefficients for each free species in list order; a species
            // absent from a reaction gets 0.
            int R = activeRxns.Count, N = freeSpecies.Count;
            var nu = new double[R, N];
            for (int j = 0; j < R; j++)
                for (int i = 0; i < N; i++)
                    if (activeRxns[j].Stoich.TryGetValue(freeSpecies[i].Name, out double coeff))
                        nu[j, i] = coeff;
            return nu;
        }

        /// <summary>
        /// Returns the point nFeed + νᵀξ nearest nTrial in the least-squares sense, with ξ solving
        /// (ν·νᵀ)ξ = ν·(nTrial − nFeed). Example: one reaction ν = [−1, +1], feed [1, 0] and trial
        /// [0.7, 0.5] give rhs 0.8, A = 2, ξ = 0.4 and a result of [0.6, 0.4].
        /// </summary>
        private static double[] ProjectOntoMassBalance(
            double[] nFeed, double[] nTrial,
            double[,] nu, int R, int N)
        {
            // With no reaction rows the trial comes back unchanged, as a copy.
            if (R == 0) return (double[])nTrial.Clone();

            var delta = new double[N];
            for (int i = 0; i < N; i++) delta[i] = nTrial[i] - nFeed[i];
            var rhs = new double[R];
            for (int j = 0; j < R; j++)
                for (int i = 0; i < N; i++)
                    rhs[j] += nu[j, i] * delta[i];

            var A = new double[R, R];
            for (int j = 0; j < R; j++)
                for (int k = 0; k < R; k++)
                    for (int i = 0; i < N; i++)
                        A[j, k] += nu[j, i] * nu[k, i];
            // A tiny diagonal term is added to ν·νᵀ; if elimination still meets a pivot below
            // 1e-14, the trial comes back unprojected.
            for (int j = 0; j < R; j++) A[j, j] += 1e-14;
            var xi = GaussianElimination(A, rhs);
            if (xi == null) return (double[])nTrial.Clone();

            var result = new double[N];
            for (int i = 0; i < N; i++)
            {
                result[i] = nFeed[i];
                for (int j = 0; j < R; j++) result[i] += nu[j, i] * xi[j];
            }
            // Projected amounts are floored at 1e-20 so callers can take their logarithm.
            for (int i = 0; i < N; i++) result[i] = Math.Max(result[i], 1e-20);
            return result;
        }

        /// <summary>
        /// Steepest descent on total Gibbs energy in ln n space, with each trial projected back
        /// onto the amounts reachable from the feed through the reactions. The result is left in
        /// the species amounts, and success is judged by the Newton residual.
        /// </summary>
        private bool SolveGibbs(
            double[] lnN,
            List<Reaction> activeRxns,
            List<ChemSpecies> freeSpecies)
        {
            if (Verbose) Console.WriteLine("  [Gibbs] Iniciando minimização de Gibbs...");

            int N = freeSpecies.Count;
            int R = activeRxns.Count;

            var nu = BuildStoichMatrix(activeRxns, freeSpecies);
            var nFeed = new double[N];
            // Species missing from the feed start at 1e-20 so the projection and later logarithms
            // stay finite.
            for (int i = 0; i < N; i++)
                nFeed[i] = _feedAmounts.TryGetValue(freeSpecies[i].Name, out var v)
                    ? Math.Max(v, 1e-20) : 1e-20;

            // step scales the gradient in ln n. It grows by 5% up to 0.5 after a lower G, shrinks
            // by 40% otherwise, and the loop ends once it falls below 1e-12.
            double step = 0.05;
            var cur = (double[])lnN.Clone();
            for (int i = 0; i < N; i++) freeSpecies[i].Amount = Math.Exp(cur[i]);
            double G = TotalGibbs(freeSpecies);

            for (int iter = 0; iter < MaxIterGibbs; iter++)
            {
                var grad = new double[N];
                // Forward-difference gradient with h = 1e-5 in ln n, taken around the last
                // accepted point cur, whose energy G holds.
                for (int i = 0; i < N; i++)
                {
                    var ln1 = (double[])cur.Clone(); ln1[i] += 1e-5;
                    for (int k = 0; k < N; k++) freeSpecies[k].Amount = Math.Exp(ln1[k]);
                    double G1 = TotalGibbs(freeSpecies);
                    grad[i] = (G1 - G) / 1e-5;
                }
                var trial = new double[N];
                for (int i = 0; i < N; i++)
                    trial[i] = Math.Max(-40, Math.Min(10, cur[i] - step * grad[i]));

                if (R > 0)
                {
                    var nTrial = new double[N];
                    for (int i = 0; i < N; i++) nTrial[i] = Math.Exp(trial[i]);
                    var projected = ProjectOntoMassBalance(nFeed, nTrial, nu, R, N);
                    for (int i = 0; i < N; i++) trial[i] = Math.Log(projected[i]);
                }

                for (int i = 0; i < N; i++) freeSpecies[i].Amount = Math.Exp(trial[i]);
                double Gt = TotalGibbs(freeSpecies);

                // Only a strict decrease in G is accepted; otherwise cur and G stay as they were.
                if (Gt < G) { cur = trial; G = Gt; step = Math.Min(step * 1.05, 0.5); }
                else step *= 0.6;

                if (iter % 200 == 0 && Verbose)
                    Console.WriteLine($"    iter {iter,5}: G = {G:F2} J,  step = {step:E2}");
                if (step < 1e-12) break;
            }

            // Puts the last accepted point, not the last trial, back into the species before the
            // residual check.
            for (int i = 0; i < N; i++) freeSpecies[i].Amount = Math.Exp(cur[i]);
            UpdateActivities();
            var F = Residuals((double[])cur.Clone(), activeRxns, freeSpecies);
            if (Verbose) Console.WriteLine($"  [Gibbs] ‖F‖ final = {Norm(F):E4}");
            // Success is judged on the same log Q − log K, charge and mass-balance residual as
            // Newton, with a tolerance 10000× looser.
            return Norm(F) < Tolerance * 10000;
        }

        // ─────────────────────────────────────────────────────────────────────
        // Fase: precipitação / dissolução de sólido
        // ─────────────────────────────────────────────────────────────────────

        private void CheckPrecipitation()
        {
            // In each precipitation reaction the solid is the first reactant that names a solid
            // species; reactions without one are skipped.
            foreach (var rxn in Reactions.Where(r => r.Type == ReactionType.Precipitation))
            {
                double logQ = LogQ(rxn);
                double logKT = rxn.LogKAtT(Temperature);
                var solidSp = rxn.Stoich
                    .Where(kv => kv.Value < 0)
                    .Select(kv => Species.FirstOrDefault(s => s.Name == kv.Key))
                    .FirstOrDefault(s => s?.IsSolid == true);
                if (solidSp == null) continue;

                // A supersaturated reaction (log Q > log K) whose solid is absent gets that solid
                // marked present with a seed of 1e-6, which makes the reaction active on the next
                // outer pass.
                if (logQ > logKT && !solidSp.Present)
                {
                    solidSp.Present = true;
                    solidSp.Amount = 1e-6;
                    if (Verbose) Console.WriteLine($"  [Fase] {solidSp.Name} começa a precipitar.");
                }
                else if (logQ <= logKT && solidSp.Present && solidSp.Amount < 1e-12)
                {
                    // A solid is removed only when the solution is at or below saturation and its
                    // amount is already below 1e-12; an undersaturated solid with a larger amount
                    // stays present.
                    solidSp.Present = false;
                    solidSp.Amount = 0;
                    if (Verbose) Console.WriteLine($"  [Fase] {solidSp.Name} dissolveu completamente.");
                }
            }
        }

        /// <summary>
        /// Calcula a quantidade de cada sólido presente a partir do balanço de massa
        /// de um íon aquoso "marcador" (presente só nessa reação de precipitação).
        /// Retorna true se algum sólido excedeu o feed e foi zerado.
        /// </summary>
        private bool UpdateSolidAmountsFromBalance()
        {
            bool needsRestore = false;
            var precRxns = Reactions.Where(r => r.Type == ReactionType.Precipitation).ToList();
            var rxnNExt = new Dictionary<Reaction, double>();

            foreach (var rxn in precRxns)
            {
                // The first negative-coefficient entry is taken as the solid, and only solids
                // currently present are updated.
                var solidEntry = rxn.Stoich.FirstOrDefault(kv => kv.Value < 0);
                if (solidEntry.Key == null) continue;
                var solidSp = Species.FirstOrDefault(s =>
                    string.Equals(s.Name, solidEntry.Key, StringComparison.OrdinalIgnoreCase));
                if (solidSp == null || !solidSp.IsSolid || !solidSp.Present) continue;
                double nu_s = solidEntry.Value; // stoich of solid (negative)

                string markerName = null;
                double nu_marker = 0;
                // The marker is the first dissolved product named in no other precipitation
                // reaction, so its change from the feed belongs to this reaction alone. Without
                // such a product the solid is left unchanged.
                foreach (var kv in rxn.Stoich.Where(kv => kv.Value > 0))
                {
                    var sp = Species.FirstOrDefault(s =>
                        string.Equals(s.Name, kv.Key, StringComparison.OrdinalIgnoreCase));
                    if (sp != null && sp.IsAqueous &&
                        !precRxns.Any(r2 => r2 != rxn && r2.Stoich.ContainsKey(kv.Key)))
                    {
                        markerName = sp.Name;
                        nu_marker = kv.Value;
                        break;
                    }
                }
                if (markerName == null) continue;

                var marker = Species.First(s =>
                    string.Equals(s.Name, markerName, StringComparison.OrdinalIgnoreCase));
                // initial amounts at feed (before reaction)
                double initMarker = _feedAmounts.TryGetValue(markerName, out var v1) ? v1 : 0;
                double initSolid = _feedAmounts.TryGetValue(solidSp.Name, out var v2) ? v2 : 0;
                // x from marker balance: n_final = n_init + x·ν_marker  →  x = (n_final−n_init)/ν_marker
                double x = (marker.Amount - initMarker) / nu_marker;
                // n_solid = n_init_solid + x·ν_solid
                double newSolid = initSolid + nu_s * x;
                // Example: ν_marker = +1, ν_s = −1, marker feed 0.01, solid feed 0.005 and current
                // marker 0.02 give x = 0.01 and newSolid = 0.005 − 0.01 = −0.005, which takes this
                // branch.
                if (newSolid < 1e-12)
                {
                    // solid disappears: x limited to consuming all solid, marker recomputed
                    double xLostSolid = -initSolid / nu_s;
                    // Continuing the example: xLostSolid = −0.005/−1 = 0.005, so the marker is
                    // reset to 0.01 + 0.005 = 0.015 and the solid to 0.
                    double xClamp = initMarker + nu_marker * xLostSolid;
                    marker.Amount = Math.Max(xClamp, 1e-20);
                    solidSp.Amount = 0;
                    x = xLostSolid;
                    if (Verbose) Console.WriteLine(
                        $"  [Balanço] {solidSp.Name} excedeu o feed; marcado para dissolver.");
                    needsRestore = true;
                }
                else
                {
                    // A surviving solid keeps at least 1e-20.
                    solidSp.Amount = Math.Max(newSolid, 1e-20);
                }
                rxnNExt[rxn] = x;
            }
            return needsRestore;
        }

        /// <summary>
        /// Reconciles shared aqueous ions referenced by multiple precipitation
        /// reactions. The extent of each reaction comes from its solid amount;
        /// each shared ion is recomputed as feed + Σ ν_ion · x_j.
        /// </summary>
        private void ReconcileSharedAqueousIons()
        {
            var precRxns = Reactions.Where(r => r.Type == ReactionType.Precipitation).ToList();
            var n = new Dictionary<Reaction, double>();
            foreach (var rxn in precRxns)
            {
                var solidEntry = rxn.Stoich.FirstOrDefault(kv => kv.Value < 0);
                if (solidEntry.Key == null) continue;
                var solidSp = Species.FirstOrDefault(s =>
                    string.Equals(s.Name, solidEntry.Key, StringComparison.OrdinalIgnoreCase));
                // Unlike the marker step, this also covers solids not marked present; their extent
                // comes from their current amount, 0 after removal.
                if (solidSp == null || !solidSp.IsSolid) continue;
                double nu_s = solidEntry.Value;

                // x_j = (solid_final − solid_init) / ν_s, with solid_init the feed amount
                double initSolid = _feedAmounts.TryGetValue(solidSp.Name, out var v) ? v : 0;
                // Example: ν_s = −1, solid feed 0 and current solid 0.003 give x = −0.003, so an
                // ion with ν = +1 loses 0.003 from this reaction.
                double xj = (solidSp.Amount - initSolid) / nu_s;
                n[rxn] = xj;
            }

            // Identify shared ions: appears in multiple precipitation
            // reactions (via stoich.ContainsKey).
            var shared = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            // A product counts as shared when more than one reaction with a computed extent names
            // it in its Stoich.
            foreach (var kv in n)
                foreach (var sk in kv.Key.Stoich.Where(s => s.Value > 0))
                    if (n.Keys.Count(r2 => r2.Stoich.ContainsKey(sk.Key)) > 1)
                        shared.Add(sk.Key);

            // Recompute shared ions from feed + cumulative ν * n_j; all other
            // species amounts are left unchanged.
            foreach (var ionName in shared)
            {
                var sp = Species.FirstOrDefault(s =>
                    string.Equals(s.Name, ionName, StringComparison.OrdinalIgnoreCase));
                if (sp == null || !sp.IsAqueous) continue;

                double feed = _feedAmounts.TryGetValue(ionName, out var v) ? v : 0;
                // Example: a shared ion with ν = +1 in two reactions with extents −0.003 and
                // −0.002 and feed 0.01 ends at 0.005.
                foreach (var kv in n)
                    if (kv.Key.Stoich.TryGetValue(ionName, out var nu))
                        feed += nu * kv.Value;

                // Floored at 1e-20 so the ion never reaches zero or goes negative.
                sp.Amount = Math.Max(feed, 1e-20);
            }
        }

        // ─────────────────────────────────────────────────────────────────────
        // VLE
        // ─────────────────────────────────────────────────────────────────────


        private void SolveVLE()
        {
            // In each VLE reaction the gas is the first product and the dissolved species the
            // first reactant; if either species is missing, the reaction is skipped.
            foreach (var rxn in Reactions.Where(r => r.Type == ReactionType.VLE))
            {
                string gasName = rxn.Stoich.Where(kv => kv.Value > 0).Select(kv => kv.Key).FirstOrDefault();
                string aqName = rxn.Stoich.Where(kv => kv.Value < 0).Select(kv => kv.Key).FirstOrDefault();
                var gas = Species.FirstOrDefault(s => s.Name == gasName);
                var aq = Species.FirstOrDefault(s => s.Name == aqName);
                if (gas != null && aq != null)
                {
                    double lnG = _lnGamma.TryGetValue(aq.Name, out var g) ? g : 0;
                    double aqMolal = _kgWater > 1e-15 ? aq.Amount / _kgWater : 0;
                    // Henry's law: gas amount = KH·m·γ with γ from the last activity update, then
                    // clamped to [0, Pressure]. Example: KH = 30, m = 0.01 and γ = 1 give 0.3,
                    // lowered to Pressure if that is smaller.
                    gas.Amount = gas.HenryKH * aqMolal * Math.Exp(lnG);
                    gas.Amount = Math.Max(0, Math.Min(gas.Amount, Pressure));
                }
            }
        }

        // ─────────────────────────────────────────────────────────────────────
        // LOOP PRINCIPAL
        // ─────────────────────────────────────────────────────────────────────

        public EquilibriumResult Solve()
        {
            Console.WriteLine($"\n══════════════════════════════════════════════════════════");
            Console.WriteLine($"  EQUILIBRIUM SOLVER");
            Console.WriteLine($"  Modelo de atividade : {ActivityModel}");
            Console.WriteLine($"  T = {Temperature:F2} K   P = {Pressure:F3} bar");
            Console.WriteLine($"══════════════════════════════════════════════════════════");
            // The UNIQUAC check only prints warnings; solving continues with whatever r and q are
            // set.
            if (ActivityModel == ActivityModel.ExtendedUNIQUAC)
                ValidateUNIQUACParameters();

            // All balances (Newton's mass-balance rows, Gibbs projection, solid extents, gas
            // release) refer to this snapshot.
            // A second Solve call treats the current amounts as the new feed.
            _feedAmounts.Clear();
            foreach (var s in Species) _feedAmounts[s.Name] = s.Amount;

            // Non-precipitation reactions are always active. A precipitation reaction is active
            // only while its solid is present, because an active row drives log Q to log K.
            var activeRxns = Reactions
                .Where(r => r.Type != ReactionType.Precipitation || r.Stoich
                    .Where(kv => kv.Value < 0)
                    .Select(kv => Species.FirstOrDefault(s => s.Name == kv.Key))
                    .Any(s => s != null && s.IsSolid && s.Present))
                .ToList();

            var rxnSpeciesNames = new HashSet<string>(
                activeRxns.SelectMany(r => r.Stoich.Keys), StringComparer.OrdinalIgnoreCase);
            // The unknowns are the non-solvent aqueous species named in an active reaction. Water,
            // solids, gases and species outside every active reaction keep their amounts during
            // the equilibrium step.
            var freeSpecies = Aqueous.Where(s => s.Type != SpeciesType.Solvent && rxnSpeciesNames.Contains(s.Name)).ToList();
            // Amounts are floored at 1e-20 before the logarithm so zero amounts still give a
            // finite starting point.
            double[] lnN = freeSpecies.Count > 0
                ? freeSpecies.Select(s => Math.Log(Math.Max(s.Amount, 1e-20))).ToArray()
                : Array.Empty<double>();

            bool converged = false;
            for (int outer = 0; outer < 10; outer++)
            {
                Console.WriteLine($"\n  Iteração externa {outer + 1}:");

                // With no active reaction or no unknown, the equilibrium step is skipped and
                // counted as converged.
                if (!(activeRxns.Count > 0 && freeSpecies.Count > 0 ? SolveNewtonRaphson(lnN, activeRxns, freeSpecies) : true))
                {
                    Console.WriteLine($"  [NR] Não convergiu → alternando para minimização de Gibbs.");
                    // The Gibbs result is kept whether or not it meets its own tolerance.
                    SolveGibbs(lnN, activeRxns, freeSpecies);
                }

                // Both solvers leave their answer in the species amounts, so lnN is rebuilt from
                // them.
                if (freeSpecies.Count > 0)
                    lnN = freeSpecies.Select(s => Math.Log(Math.Max(s.Amount, 1e-20))).ToArray();
                SolveVLE();

                // Names of present solids before the phase updates, compared afterwards to detect
                // a change.
                var prevPresent = Solids.Where(s => s.Present).Select(s => s.Name).ToList();
                if (!SuppressPrecipitation) UpdateSolidAmountsFromBalance();
                if (!SuppressPrecipitation) CheckPrecipitation();

                // The outer loop ends when the present solids, in list order, are unchanged.
                // converged reports this stability of phases, not the Newton residual, and stays
                // false after ten passes without it.
                if (Solids.Where(s => s.Present).Select(s => s.Name).SequenceEqual(prevPresent)) { converged = true; break; }

                // Because the phase set changed, the active reactions, the unknowns and the
                // starting point are rebuilt from the current amounts.
                activeRxns = Reactions
                    .Where(r => r.Type != ReactionType.Precipitation || r.Stoich
                        .Where(kv => kv.Value < 0)
                        .Select(kv => Species.FirstOrDefault(s => s.Name == kv.Key))
                        .Any(s => s != null && s.IsSolid && s.Present))
                    .ToList();
                rxnSpeciesNames = new HashSet<string>(activeRxns.SelectMany(r => r.Stoich.Keys),
                                                          StringComparer.OrdinalIgnoreCase);
                freeSpecies = Aqueous.Where(s => s.Type != SpeciesType.Solvent && rxnSpeciesNames.Contains(s.Name)).ToList();
                lnN = freeSpecies.Count > 0
                    ? freeSpecies.Select(s => Math.Log(Math.Max(s.Amount, 1e-20))).ToArray()
                    : Array.Empty<double>();
            }

            // Runs once after the loop so shared ions reflect the combined extents of all
            // precipitation reactions; activities are then refreshed for the final amounts.
            if (!SuppressPrecipitation) ReconcileSharedAqueousIons();
            UpdateActivities();
            return BuildResult(converged);
        }

        // ─────────────────────────────────────────────────────────────────────
        // Validação e resultado
        // ─────────────────────────────────────────────────────────────────────

        private void ValidateUNIQUACParameters()
        {
            // Collects every aqueous species whose r or q is below 1e-10 and prints the list;
            // nothing is thrown.
            var warn = new System.Collections.Generic.List<string>();
            foreach (var sp in Aqueous)
                if (sp.UNIQUAC_r < 1e-10 || sp.UNIQUAC_q < 1e-10)
                    warn.Add($"    ⚠  {sp.Name}: UNIQUAC_r={sp.UNIQUAC_r}, UNIQUAC_q={sp.UNIQUAC_q} — defina antes de Solve()");

            if (Enumerable.Any(warn))
            {
                Console.WriteLine("  [UNIQUAC] Aviso — parâmetros r/q ausentes ou nulos:");
                foreach (var w in warn) Console.WriteLine(w);
            }
        }

        private EquilibriumResult BuildResult(bool converged)
        {
            var res = new EquilibriumResult
            {
                Converged = converged,
                Temperature = Temperature,
                Pressure = Pressure,
                ActivityModel = ActivityModel
            };
            // Molalities fall back to 1 kg of water if no water mass is left.
            double kgW = _kgWater > 1e-15 ? _kgWater : 1.0;

            // Phase totals that include absent solids; they are the mole-fraction denominators for
            // non-gas species.
            var totalByPhase = new System.Collections.Generic.Dictionary<Phase, double>();
            foreach (var sp in Species)
            {
                if (!totalByPhase.ContainsKey(sp.Phase)) totalByPhase[sp.Phase] = 0;
                totalByPhase[sp.Phase] += sp.Amount;
            }

            // Leaves out absent solids. Its gas entry is replaced below by the released-gas total
            // whenever any VLE reaction produced a value.
            var phaseMoles = new System.Collections.Generic.Dictionary<Phase, double>();
            foreach (var sp in Species)
            {
                if (sp.Phase == Phase.Solid && !sp.Present) continue;
                if (!phaseMoles.ContainsKey(sp.Phase)) phaseMoles[sp.Phase] = 0;
                phaseMoles[sp.Phase] += sp.Amount;
            }

            var gasMoles = new System.Collections.Generic.Dictionary<string, double>(
                StringComparer.OrdinalIgnoreCase);
            double totalGasMoles = 0;
            foreach (var rxn in Reactions.Where(r => r.Type == ReactionType.VLE))
            {
                var aqName = rxn.Stoich.Where(kv => kv.Value < 0).Select(kv => kv.Key).FirstOrDefault();
                var gasName = rxn.Stoich.Where(kv => kv.Value > 0).Select(kv => kv.Key).FirstOrDefault();
                if (gasName == null || aqName == null) continue;

                // Dissolved plus gaseous amount of this gas system in the feed.
                double nAqInitial = _feedAmounts.GetValueOrDefault(aqName, 0) +
                                     _feedAmounts.GetValueOrDefault(gasName, 0);

                // Breadth-first walk from the dissolved species: every product of a non-VLE
                // reaction that consumes a species already in the set joins the set, except the
                // proton species.
                var derivedSpecies = new System.Collections.Generic.HashSet<string>(
                    StringComparer.OrdinalIgnoreCase) { aqName };
                var toProcess = new System.Collections.Generic.Queue<string>();
                toProcess.Enqueue(aqName);
                while (toProcess.Count > 0)
                {
                    string src = toProcess.Dequeue();
                    foreach (var r2 in Reactions.Where(r2 =>
                        r2.Type != ReactionType.VLE && r2.Stoich.TryGetValue(src, out double c) && c < 0))
                    {
                        foreach (var kv in r2.Stoich.Where(kv =>
                            kv.Value > 0 &&
                            !_protonShuttles.Contains(kv.Key) &&
                            !derivedSpecies.Contains(kv.Key)))
                        {
                            derivedSpecies.Add(kv.Key);
                            toProcess.Enqueue(kv.Key);
                        }
                    }
                }

                // Amount still held in solution as the dissolved species or anything derived from
                // it.
                double nConsumed = derivedSpecies
                    .Select(n => Species.FirstOrDefault(s => s.Name == n && s.IsAqueous))
                    .Where(s => s != null).Sum(s => s.Amount);

                double nPrecipitated = derivedSpecies
                    .Select(n => Species.FirstOrDefault(s => s.Name == n && s.IsSolid && s.Present))
                    .Where(s => s != null).Sum(s => s.Amount);

                // Whatever the feed held that is neither in solution nor in a present solid counts
                // as released gas, floored at 0. Example: feed 1.0 with 0.7 still dissolved and no
                // solid gives 0.3 mol of gas.
                double xi = Math.Max(0, nAqInitial - nConsumed - nPrecipitated);
                gasMoles[gasName] = xi;
                totalGasMoles += xi;
            }

            if (gasMoles.Count > 0)
                phaseMoles[Phase.Gas] = totalGasMoles;

            // Floored so gas mole fractions stay finite when no gas was released.
            double total = totalGasMoles > 1e-30 ? totalGasMoles : 1e-30;

            foreach (var sp in Species)
            {
                double m = sp.IsAqueous ? sp.Amount / kgW : sp.Amount;
                double lnG = _lnGamma.TryGetValue(sp.Name, out var g) ? g : 0;
                double phaseT = totalByPhase.TryGetValue(sp.Phase, out var tt) && tt > 1e-30
                    ? tt : 1.0;

                // pH local
                if (sp.Type == SpeciesType.Cation && sp.MolarMass < 2.0)
                {
                    double a = Activity(sp);
                    if (a > 1e-30)
                        res.pH = -Math.Log10(a);
                }

                // FRAÇÃO MOLAR: para gases, sempre baseada no total de gás (não fase)
                double moles, molarTotal;
                // Gases take their released-gas amount over the gas total; every other species
                // takes its own amount over its phase total.
                if (sp.IsGas)
                {
                    moles = gasMoles.GetValueOrDefault(sp.Name, 0);
                    molarTotal = total;
                }
                else
                {
                    moles = sp.Amount;
                    molarTotal = phaseT;
                }

                // LogGamma converts ln γ to log10 γ by dividing by ln 10.
                res.Species[sp.Name] = new SpeciesResult
                {
                    Name = sp.Name,
                    Phase = sp.Phase,
                    Molality = m,
                    Amount = sp.Amount,
                    Moles = moles,
                    MoleFraction = moles / molarTotal,
                    Activity = Activity(sp),
                    LogGamma = lnG / Math.Log(10),
                    Present = sp.Present
                };
            }
            // Ionic strength uses the same engine and water mass as the molalities above.
            res.IonicStrength = ActiveEngine.IonicStrength(Aqueous, kgW);

            // Saturation index log Q − log K per precipitation reaction; a positive value is the
            // case in which CheckPrecipitation seeds a solid.
            foreach (var rxn in Reactions.Where(r => r.Type == ReactionType.Precipitation))
                res.SaturationIndex[rxn.Name] = LogQ(rxn) - rxn.LogKAtT(Temperature);

            foreach (var kv in phaseMoles)
                res.PhaseMoles[kv.Key] = kv.Value;

            return res;
        }

        // ─────────────────────────────────────────────────────────────────────
        // UTILITÁRIOS ÁLGEBRICOS
        // ─────────────────────────────────────────────────────────────────────

        private static double Norm(double[] v) => Math.Sqrt(v.Sum(x => x * x));

        private static double[] SolveLLS(double[,] J, double[] F, double lambda = 1e-8)
        {
            int M = J.GetLength(0), N = J.GetLength(1);

            // A square system with no extra regularisation is solved directly; otherwise the
            // normal equations (JᵀJ + λI)δ = JᵀF are solved.
            if (M == N && lambda <= 1e-8) // only skip lstsq if no regularization requested
                return GaussianElimination(J, F);

            var JtJ = new double[N, N];
            var JtF = new double[N];
            for (int i = 0; i < M; i++)
                for (int j = 0; j < N; j++)
                {
                    JtF[j] += J[i, j] * F[i];
                    for (int k = 0; k < N; k++)
                        JtJ[j, k] += J[i, j] * J[i, k];
                }

            // λ on the diagonal keeps JᵀJ invertible when columns of J are dependent.
            for (int i = 0; i < N; i++) JtJ[i, i] += lambda;
            return GaussianElimination(JtJ, JtF);
        }

        /// <summary>
        /// Gauss–Jordan elimination with partial pivoting on an augmented copy, so A and b are left
        /// untouched. It returns null when a pivot is below 1e-14 in magnitude after the row swap.
        /// </summary>
        private static double[] GaussianElimination(double[,] A, double[] b)
        {
            int n = b.Length;
            var M = new double[n, n + 1];
            for (int i = 0; i < n; i++)
            {
                for (int j = 0; j < n; j++) M[i, j] = A[i, j];
                M[i, n] = b[i];
            }
            for (int k = 0; k < n; k++)
            {
                int pivot = k;
                for (int i = k + 1; i < n; i++)
                    if (Math.Abs(M[i, k]) > Math.Abs(M[pivot, k])) pivot = i;
                for (int j = 0; j <= n; j++)
                { var tmp = M[k, j]; M[k, j] = M[pivot, j]; M[pivot, j] = tmp; }
                if (Math.Abs(M[k, k]) < 1e-14) return null;
                double diag = M[k, k];
                // Normalising the pivot row and clearing its column in every other row leaves the
                // identity, so the last column holds the solution.
                for (int j = k; j <= n; j++) M[k, j] /= diag;
                for (int i = 0; i < n; i++)
                {
                    if (i == k) continue;
                    double f = M[i, k];
                    for (int j = k; j <= n; j++) M[i, j] -= f * M[k, j];
                }
            }
            return Enumerable.Range(0, n).Select(i => M[i, n]).ToArray();
        }
    }
}
