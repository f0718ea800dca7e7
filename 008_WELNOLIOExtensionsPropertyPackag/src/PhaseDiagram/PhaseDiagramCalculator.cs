using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Thermodynamics.PropertyPackages;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram
{
    public static class PhaseDiagramCalculator
    {
        private const double MwWater = 0.018015;

        #region Speciação (TP)

        public static List<EquilibriumSpeciesInfo> GetSpeciesInfo(BaseElectrolytePropertyPackage pp)
        {
            var list = new List<EquilibriumSpeciesInfo>();
            // With no current stream the list is empty. Every caller then finds no water and
            // returns an empty result.
            if (pp.CurrentMaterialStream == null) return list;

            // Indices follow the order of the phase-0 compound dictionary. Composition vectors
            // built from these indices assume the flash uses the same order.
            var compounds = pp.CurrentMaterialStream.Phases[0].Compounds.Values.ToList();
            for (int i = 0; i < compounds.Count; i++)
            {
                var cp = compounds[i].ConstantProperties;
                list.Add(new EquilibriumSpeciesInfo
                {
                    Index = i,
                    Name = compounds[i].Name,
                    Type = cp.IsIon ? (cp.Charge > 0 ? "Cation" : "Anion") : (cp.IsSalt ? "Salt" : "Molecular"),
                    Charge = cp.Charge,
                    IsSalt = cp.IsSalt,
                    IsSolvent = compounds[i].Name.Equals("Water", StringComparison.OrdinalIgnoreCase) ||
                                compounds[i].Name.Equals("H2O", StringComparison.OrdinalIgnoreCase),
                    IsIon = cp.IsIon
                });
            }
            return list;
        }

        #endregion

        #region PT / PD — Solubility vs Temperature (robust bracketing)
        //
        // Strategy: simple bracketing. At each temperature we scan a geometric grid of
        // molalities, find where SI changes sign (monotonic on the liquidus branch), and
        // refine by log-linear interpolation. When nothing brackets, the SI values at the
        // ends of the grid are reported in the diagnostic so the user can distinguish
        // "no precipitation reaction for this salt" from "concentration range too
        // narrow" from "wrong feed composition".

        public static SolubilityCurve CalcSolubilityVsTemperature(
            BaseElectrolytePropertyPackage pp,
            string saltName, string cationName, string anionName, int nuCat, int nuAn,
            double Tmin, double Tmax, int nPoints, double P,
            BackgroundWorker worker = null)
        {
            var curve = new SolubilityCurve { SaltName = saltName, ConcentrationUnit = "mol/kg" };
            var speciesInfo = GetSpeciesInfo(pp);
            int nc = speciesInfo.Count;
            int iWater = speciesInfo.FindIndex(s => s.IsSolvent);
            int iCation = speciesInfo.FindIndex(s => s.Name.Equals(cationName, StringComparison.OrdinalIgnoreCase));
            int iAnion = speciesInfo.FindIndex(s => s.Name.Equals(anionName, StringComparison.OrdinalIgnoreCase));
            int iSalt = speciesInfo.FindIndex(s => s.Name.Equals(saltName, StringComparison.OrdinalIgnoreCase));

            if (iWater < 0) { curve.Diagnostic = "Solvent (water) not found in equilibrium species."; return curve; }
            if (iCation < 0) { curve.Diagnostic = "Cation '" + cationName + "' not found in equilibrium species."; return curve; }
            if (iAnion < 0) { curve.Diagnostic = "Anion '" + anionName + "' not found in equilibrium species."; return curve; }

            // Probe: compute SI at a mid-range molality to discover what reactions exist.
            string probeInfo = "";
            try
            {
                double Tmid = 0.5 * (Tmin + Tmax);
                var siAtM1 = BuildCompositionVector(nc, iWater, iCation, iAnion, iSalt, nuCat, nuAn, 1.0);
                var result1 = pp.CalculateChemicalEquilibria(Tmid, P, siAtM1);

                if (result1 == null)
                {
                    curve.Diagnostic = "Equilibrium probe returned null.";
                    return curve;
                }
                if (!result1.Converged)
                {
                    curve.Diagnostic = "Equilibrium probe did not converge. Check feed composition and reactions.";
                    return curve;
                }

                var keys = string.Join(", ", result1.SaturationIndex.Keys);
                if (result1.SaturationIndex.Count == 0 && !result1.Species.ContainsKey(saltName))
                {
                    curve.Diagnostic = "No precipitation reactions or solid species for '" + saltName + "' were found. " +
                                       "Define a precipitation reaction (e.g. '" + saltName + " <-> " + cationName + " + " + anionName + "') in the flowsheet.";
                    return curve;
                }

                // Multi-m SI semi-log sweep — shows SI(m) across [0.001, 30] m.
                string siSweep = "";
                try
                {
                    double[] testM = new double[] { 0.001, 0.1, 1, 3, 10, 30 };
                    var samples = new List<string>();
                    double gammaPmMid = double.NaN;
                    foreach (double m in testM)
                    {
                        double siVal = EvaluateSI(pp, speciesInfo, nc, iWater, iCation, iAnion, iSalt,
                                                  nuCat, nuAn, m, Tmid, P, saltName);
                        samples.Add(string.Format("SI(m={0:G3})={1:F2}", m, siVal));

                        // While we are here, capture γ± at m=3 for the diagnostic.
                        if (Math.Abs(m - 3.0) < 1e-9)
                        {
                            // Runs a second flash at m = 3 without suppressing precipitation,
                            // unlike EvaluateSI, so this gamma comes from the unsuppressed result.
                            var siAtM3 = BuildCompositionVector(nc, iWater, iCation, iAnion, iSalt,
                                                                nuCat, nuAn, m);
                            var rm3 = pp.CalculateChemicalEquilibria(Tmid, P, siAtM3);
                            if (rm3 != null && rm3.Converged &&
                                rm3.Species.TryGetValue(cationName, out var cR3) &&
                                rm3.Species.TryGetValue(anionName, out var aR3))
                            {
                                // LogGamma is log10 on the mole-fraction basis, as in the activity
                                // curve (1:1 mean, times x_w). Used only in the diagnostic string.
                                gammaPmMid = Math.Pow(10, 0.5 * (cR3.LogGamma + aR3.LogGamma)) * siAtM3[iWater];
                            }
                        }
                    }
                    siSweep = " | " + string.Join(", ", samples) +
                              string.Format(" | γ±(m=3)≈{0:F3}", gammaPmMid);
                }
                catch { /* diagnostics only; never fail the caller on diag errors */ }

                probeInfo = "SI keys: [" + keys + "]" + siSweep;
            }
            catch (Exception ex)
            {
                curve.Diagnostic = "Probe failed: " + ex.Message;
                return curve;
            }

            // Semi-log m grid across [1e-3, 30] mol/kg (24 points, ~5 per decade).
            double dT = (nPoints > 1) ? (Tmax - Tmin) / (nPoints - 1) : 0;
            double logMInit = Math.Log10(1e-3);
            double logMMax = Math.Log10(30.0);
            double[] mGrid = new double[24];
            for (int i = 0; i < 24; i++) mGrid[i] = Math.Pow(10.0, logMInit + (logMMax - logMInit) * i / 23.0);

            int nFail = 0;
            double siAtMin0 = double.NaN, siAtMax0 = double.NaN;

            for (int i = 0; i < nPoints; i++)
            {
                if (worker?.CancellationPending == true) break;
                worker?.ReportProgress(i * 100 / nPoints);

                double T = Tmin + i * dT;

                // Evaluate SI at all 24 grid points.
                double[] siVals = new double[24];
                for (int j = 0; j < 24; j++)
                    siVals[j] = EvaluateSI(pp, speciesInfo, nc, iWater, iCation, iAnion, iSalt,
                                           nuCat, nuAn, mGrid[j], T, P, saltName);

                // Only the first temperature's grid-end SI values are kept, so the all-fail
                // diagnostic describes Tmin, not every temperature.
                if (i == 0) { siAtMin0 = siVals[0]; siAtMax0 = siVals[23]; }

                // Find bracket where SI crosses 0 (going from negative to positive as m increases).
                int brkLo = -1, brkHi = -1;
                for (int j = 0; j < 24; j++)
                {
                    double si = siVals[j];
                    if (double.IsNaN(si)) continue;
                    // A grid point counts as undersaturated only below -0.001. The first later
                    // point at or above that after an undersaturated point closes the bracket, so
                    // only a rising crossing is ever found.
                    if (si < -0.001) brkLo = j;
                    else if (brkLo >= 0) { brkHi = j; break; }
                }

                if (brkLo >= 0 && brkHi > brkLo)
                {
                    double logMLo = Math.Log10(mGrid[brkLo]);
                    double logMHi = Math.Log10(mGrid[brkHi]);
                    double siLo = siVals[brkLo];
                    double siHi = siVals[brkHi];
                    // Interpolates linearly in log10(m). For example, SI = -0.4 at m = 1 and SI =
                    // 0.6 at m = 10 gives frac 0.4 and mSol = 10^0.4 ≈ 2.51 mol/kg.
                    double frac = (siHi - siLo > 1e-15) ? (-siLo / (siHi - siLo)) : 0.0;
                    // The clamp keeps mSol inside the bracketing pair, even if NaN gaps or noise
                    // put the computed root outside it.
                    frac = Math.Max(0.0, Math.Min(1.0, frac));
                    double mSol = Math.Pow(10.0, logMLo + frac * (logMHi - logMLo));
                    curve.Points.Add(new PhaseDiagramPoint { Temperature = T, Pressure = P, Concentration = mSol, Converged = true });
                }
                else
                {
                    nFail++;
                    curve.Points.Add(new PhaseDiagramPoint { Temperature = T, Pressure = P, Concentration = double.NaN, Converged = false });
                }
            }

            // The detailed cause is reported only when every temperature failed. With nPoints <= 0
            // the loop never runs, this test is true, and the message shows NaN SI values.
            if (nFail == nPoints)
            {
                // Build actionable diagnostic based on what we learned.
                curve.Diagnostic = "No SI=0 crossing found on m=[0.001, 30] mol/kg. " +
                    string.Format("{0}. SI(m=0.001)≈{1:F3}, SI(m=30)≈{2:F3}. ", probeInfo, siAtMin0, siAtMax0) +
                    (siAtMin0 > 0 && siAtMax0 > 0
                    ? "SI is positive everywhere — reaction direction may be inverted or Ksp too small."
                    : siAtMin0 < 0 && siAtMax0 < 0
                    ? "SI is negative everywhere — activity coefficients likely too low (ENRTL parameters missing for this salt)."
                    : "Non-monotonic SI profile — scan too coarse.");
            }
            else
            {
                // Summarize solubility as a function of T for diagnostic.
                var nOk = curve.Points.Count(p => p.Converged);
                var conc = curve.Points.Where(p => p.Converged && !double.IsNaN(p.Concentration))
                                        .Select(p => p.Concentration).OrderBy(v => v).ToList();
                string mSolStr = conc.Count > 0
                    ? string.Format(" | mSol range: [{0:G3}, {1:G3}], median={2:G3}",
                                    conc.First(), conc.Last(), conc[conc.Count / 2])
                    : "";
                curve.Diagnostic = string.Format("{0}/{1} points converged. {2}{3}", nOk, nPoints, probeInfo, mSolStr);
            }

            worker?.ReportProgress(100);
            return curve;
        }

        private static double EvaluateSI(
            BaseElectrolytePropertyPackage pp,
            List<EquilibriumSpeciesInfo> speciesInfo,
            int nc, int iWater, int iCation, int iAnion, int iSalt,
            int nuCat, int nuAn,
            double molality, double T, double P, string saltName)
        {
            try
            {
                var y = BuildCompositionVector(nc, iWater, iCation, iAnion, iSalt, nuCat, nuAn, molality);

                // Suppress precipitation so the EquilibriumSolver doesn't remove the solid
                // phase from the composition vector before we can read its SI. The flash
                // still computes gamma (and hence IAP and SI) correctly — it just doesn't
                // act on the result by splitting off the solid.
                var savedSuppress = pp.SuppressPrecipitation;
                // The flag is set on the shared package, so this method is not safe to run
                // concurrently with other calls on the same pp.
                pp.SuppressPrecipitation = true;
                EquilibriumSolver.EquilibriumResult result;
                try { result = pp.CalculateChemicalEquilibria(T, P, y); }
                finally { pp.SuppressPrecipitation = savedSuppress; }

                if (result == null || !result.Converged) return double.NaN;

                // 1) Direct name match (most robust if WELNOLIO names the chemical
                //    reaction after the salt it forms, e.g. "NaCl(s) precipitation").
                if (result.SaturationIndex.TryGetValue(saltName, out double siByName))
                    return siByName;

                // 2) Partial match: "Precipitation of NaCl(s)" contains "NaCl(s)".
                foreach (var kv in result.SaturationIndex)
                {
                    // The containment test runs in both directions. With several reactions,
                    // dictionary order decides which partial match wins.
                    if (kv.Key.IndexOf(saltName, StringComparison.OrdinalIgnoreCase) >= 0 ||
                        saltName.IndexOf(kv.Key, StringComparison.OrdinalIgnoreCase) >= 0)
                        return kv.Value;
                }

                // 3) If there's exactly one reaction, use it (common case for a single-salt system).
                if (result.SaturationIndex.Count == 1)
                    return result.SaturationIndex.Values.First();

                // 4) Match by stoichiometry: find the reaction whose {nuCat, nuAn} signature
                //    matches the salt's. Robust even when WELNOLIO reaction names embed hydration
                //    differently (e.g. "ZnSO4·7H2O(s) precipitation" for a 7-hydrate calc).
                var cationName = iCation >= 0 ? speciesInfo[iCation].Name : null;
                var anionName = iAnion >= 0 ? speciesInfo[iAnion].Name : null;
                string found = FindReactionByStoich(pp, cationName, anionName, nuCat, nuAn);
                if (found != null && result.SaturationIndex.TryGetValue(found, out double siBySt))
                    return siBySt;

                // 5) Last resort — scan every reaction and return the first whose name
                //    references either the cation or the anion of the wanted salt. This is
                //    deliberately loose so a salt + hydrates both covered by one curve still
                //    find something to bracket on.
                foreach (var kv in result.SaturationIndex)
                {
                    bool references = false;
                    if (cationName != null && kv.Key.IndexOf(cationName, StringComparison.OrdinalIgnoreCase) >= 0) references = true;
                    else if (anionName != null && kv.Key.IndexOf(anionName, StringComparison.OrdinalIgnoreCase) >= 0) references = true;
                    if (references) return kv.Value;
                }

                return double.NaN;
            }
            catch { return double.NaN; }
        }

        /// <summary>
        /// Build a mole-fraction vector for 1 kg of water plus nuCat*m moles of cation and
        /// nuAn*m moles of anion. All other species get a trace amount; the electroneutrality
        /// of the dissolved salt is preserved as long as the cation:anion ratio equals nuCat:nuAn.
        /// </summary>
        private static double[] BuildCompositionVector(
            int nc, int iWater, int iCation, int iAnion, int iSalt, int nuCat, int nuAn, double molality)
        {
            // 1 kg of water is 1 / 0.018015 ≈ 55.51 mol. With nuCat = nuAn = 1 and m = 1, the
            // cation fraction is 1 / 57.51 ≈ 0.0174.
            double waterMoles = 1.0 / MwWater;
            double cationMoles = nuCat * molality;
            double anionMoles = nuAn * molality;
            // iSalt is accepted but never written, so the solid keeps only the 1e-20 trace.
            double total = waterMoles + cationMoles + anionMoles;

            var y = new double[nc];
            for (int i = 0; i < nc; i++) y[i] = 1e-20;
            // Mole fractions are taken over water plus the two ions only. The 1e-20 trace on the
            // other species is left out of total, so the vector sums to just above 1.
            y[iWater] = waterMoles / total;
            y[iCation] = cationMoles / total;
            y[iAnion] = anionMoles / total;
            return y;
        }

        #endregion

        #region Solubility Inverse (Activity vs Concentration)

        public static ActivityCurve CalcActivityVsConcentration(
            BaseElectrolytePropertyPackage pp,
            string cationName, string anionName, int nuCat, int nuAn,
            double T, double P, double mMax, int nPoints,
            BackgroundWorker worker = null)
        {
            var curve = new ActivityCurve { SpeciesName = cationName + "/" + anionName, Temperature = T };
            var speciesInfo = GetSpeciesInfo(pp);
            int nc = speciesInfo.Count;
            int iWater = speciesInfo.FindIndex(s => s.IsSolvent);
            int iCation = speciesInfo.FindIndex(s => s.Name.Equals(cationName, StringComparison.OrdinalIgnoreCase));
            int iAnion = speciesInfo.FindIndex(s => s.Name.Equals(anionName, StringComparison.OrdinalIgnoreCase));
            if (iWater < 0 || iCation < 0 || iAnion < 0) return curve;

            // With nPoints = 1 the only point is i = 0, so dm never takes effect and the single
            // point sits at m = 0.001.
            double dm = (nPoints > 1) ? mMax / (nPoints - 1) : mMax;

            for (int i = 0; i < nPoints; i++)
            {
                if (worker?.CancellationPending == true) break;
                worker?.ReportProgress(i * 100 / nPoints);

                // The first point would be m = 0, so it is floored at 0.001 mol/kg to keep the ion
                // fractions nonzero.
                double m = Math.Max(0.001, i * dm);

                try
                {
                    var y = BuildCompositionVector(nc, iWater, iCation, iAnion, -1, nuCat, nuAn, m);

                    // Suppress precipitation so the flash returns gamma + activity
                    // consistently at every m on the grid, not only those where no
                    // precipitation interfered with the composition vector.
                    var savedSuppress = pp.SuppressPrecipitation;
                    pp.SuppressPrecipitation = true;
                    EquilibriumSolver.EquilibriumResult result;
                    try { result = pp.CalculateChemicalEquilibria(T, P, y); }
                    finally { pp.SuppressPrecipitation = savedSuppress; }
                    if (result == null || !result.Converged) continue;

                    double gammaCat = 0, gammaAn = 0;
                    if (result.Species.TryGetValue(cationName, out var cRes)) gammaCat = cRes.LogGamma;
                    // An ion missing from the result keeps log gamma 0, meaning gamma = 1, so that
                    // point is still plotted.
                    if (result.Species.TryGetValue(anionName, out var aRes)) gammaAn = aRes.LogGamma;

                    // LogGamma is treated as log10. The mean value is the nu-weighted average,
                    // e.g. for nuCat = 1 and nuAn = 2: (g+ + 2·g-)/3.
                    double gamma_pm_log10 = (nuCat * gammaCat + nuAn * gammaAn) / (nuCat + nuAn);
                    // This is the water mole fraction, not a mass. Adding its log10 turns the
                    // mole-fraction-basis gamma into the molality-basis value that is reported.
                    double mMass = y[iWater];
                    double logMm = mMass > 1e-30 ? Math.Log10(mMass) : 0;
                    double logGamma = gammaCat + logMm;
                    double logGammaPm = gamma_pm_log10 + logMm;

                    if (double.IsNaN(logGammaPm) || double.IsInfinity(logGammaPm)) continue;

                    curve.Points.Add(new ActivityCurvePoint
                    {
                        Molality = m,
                        Gamma = Math.Pow(10, logGamma),
                        LogGamma = logGamma,
                        MeanIonicGamma = Math.Pow(10, logGammaPm),
                        LogMeanIonicGamma = logGammaPm
                    });
                }
                catch { }
            }

            worker?.ReportProgress(100);
            return curve;
        }

        #endregion

        #region Binary Phase Diagram (T vs x)
        //
        // Full multi-branch binary T-x diagram discovered from the loaded flowsheet:
        //   * Liquidus branches: every precipitation reaction whose reactants are water +
        //     ions recognised as one cation/anion pair. Solves SI(T,m) = 0 by semi-log
        //     bracketing in m at each T, giving stable solubility lines.
        //   * Ice branch: one per unique (cation,anion) pair, synthesised from the
        //     water activity over a molality grid (ideal ice line 1/T = 1/T0 - R ln(a_w)/ΔH).
        //   * Salt branches are then extended downwards in T to their eutectic with the ice branch.
        // Every branch is independent: a single failing reaction never aborts the others.

        public static BinaryPhaseDiagram CalcBinaryPhaseDiagram(
            BaseElectrolytePropertyPackage pp,
            double Tmin, double Tmax, int nT, double P,
            BackgroundWorker worker = null)
        {
            var diag = new BinaryPhaseDiagram();
            var speciesInfo = GetSpeciesInfo(pp);
            int nc = speciesInfo.Count;
            int iWater = speciesInfo.FindIndex(s => s.IsSolvent);
            if (iWater < 0)
            {
                diag.Diagnostic = "No solvent (water) found in equilibrium species.";
                return diag;
            }

            // ---- Step 0: discover precipitation reactions from the flowsheet ----
            var precipRaw = GetPrecipitationReactionsFromPP(pp);
            if (precipRaw == null || precipRaw.Count == 0)
            {
                diag.Diagnostic = "No precipitation reactions cached in this PP. " +
                                  "Define solid salts/hydrates (e.g. NaCl(s), ZnSO4·7H2O(s)) as flowsheet reactions.";
                return diag;
            }

            var addedSaltKeys = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            var iceSalts = new List<(string cation, string anion, int nuCat, int nuAn, double mwSalt)>();

            // Grids: m log-spaced [1e-3..100], T uniform [Tmin..Tmax].
            double logMInit = Math.Log10(1e-3);
            double logMMax = Math.Log10(100.0);
            double[] mGrid = new double[40];
            for (int j = 0; j < 40; j++) mGrid[j] = Math.Pow(10.0, logMInit + (logMMax - logMInit) * j / 39.0);

            double dT = (nT > 1) ? (Tmax - Tmin) / (nT - 1) : 0;
            // Every reaction counts for nT units of progress, including skipped ones, so the
            // reported progress stays proportional and ends at 100.
            int totalWork = Math.Max(1, precipRaw.Count * nT);
            int progress = 0;
            var skippedRxns = new List<string>();

            // ---- Step 1: liquidus branches per precipitation reaction ----
            foreach (var rxn in precipRaw)
            {
                if (worker?.CancellationPending == true) break;

                string rxnName = rxn.Item1;
                var stoich = rxn.Item2;

                // Determine wanted salt cation/anion only from COUNTING reactant ions.
                // A hydrate ZnSO4·7H2O(s) has reactants ZnSO4·7H2O and 7 H2O; only Zn²⁺ and SO₄²⁻ are ions.
                if (!TryResolveSaltFromStoich(stoich, speciesInfo, out string cationName, out string anionName,
                                              out int nuCat, out int nuAn))
                {
                    skippedRxns.Add(rxnName + " (no single cation/anion pair)");
                    progress += nT;
                    worker?.ReportProgress(progress * 100 / totalWork);
                    continue;
                }

                int iCat = speciesInfo.FindIndex(s => s.Name.Equals(cationName, StringComparison.OrdinalIgnoreCase));
                int iAn = speciesInfo.FindIndex(s => s.Name.Equals(anionName, StringComparison.OrdinalIgnoreCase));

                // Molar mass: ONLY from ion compounds (NOT from solid reactants — those are dehydrated).
                double mwCat = GetMolarMass(pp, cationName);
                double mwAn = GetMolarMass(pp, anionName);
                if (double.IsNaN(mwCat) || double.IsNaN(mwAn) || mwCat <= 0 || mwAn <= 0)
                {
                    skippedRxns.Add(rxnName + " (no molar mass for " + cationName + "/" + anionName + ")");
                    progress += nT;
                    worker?.ReportProgress(progress * 100 / totalWork);
                    continue;
                }

                // Molar_Weight is taken as g/mol here because w2 divides by 1000 g of water. This
                // differs from MwWater, which is in kg/mol.
                double mwSalt = nuCat * mwCat + nuAn * mwAn;   // dehydrated salt basis (consistent with nuCat*m)
                string saltKey = $"{nuCat}{cationName}+{nuAn}{anionName}";
                // The key includes stoichiometry, so a salt and its hydrates share one ice branch,
                // while the same ions with different nu get separate ones.
                if (addedSaltKeys.Add(saltKey))
                    iceSalts.Add((cationName, anionName, nuCat, nuAn, mwSalt));

                // Salt mass fraction of the (possibly hydrated) solid.
                int hydrationCount = 0;
                // Uses g/mol, matching mwSalt. The class constant MwWater is in kg/mol, and the
                // two must not be swapped.
                const double mwWater = 18.015;
                if (stoich.TryGetValue(speciesInfo[iWater].Name, out double waterCoeff))
                    hydrationCount = (int)Math.Round(Math.Abs(waterCoeff));
                double solidComposition = mwSalt / (mwSalt + hydrationCount * mwWater);

                var branch = new BinaryPhaseBranch
                {
                    ReactionName = rxnName,
                    SolidComposition = solidComposition,
                    HydrationNumber = hydrationCount,
                    Cation = cationName, Anion = anionName,
                    NuCat = nuCat, NuAn = nuAn, MwSalt = mwSalt, IsIce = false
                };

                for (int j = 0; j < nT; j++)
                {
                    if (worker?.CancellationPending == true) break;

                    double T = Tmin + j * dT;

                    // Evaluate SI at all 40 grid molalities.
                    double[] siVals = new double[40];
                    for (int mIdx = 0; mIdx < 40; mIdx++)
                    {
                        siVals[mIdx] = EvaluateSIForReaction(
                            pp, speciesInfo, nc, iWater, iCat, iAn, nuCat, nuAn, mGrid[mIdx], T, P, rxnName);
                    }

                    // Find bracket where SI changes sign between consecutive valid grid points.
                    int bracketLo = -1, bracketHi = -1;
                    for (int mIdx = 0; mIdx < 40; mIdx++)
                    {
                        double si = siVals[mIdx];
                        if (double.IsNaN(si)) continue;
                        if (bracketLo >= 0 && bracketHi < 0)
                        {
                            double prev = siVals[bracketLo];
                            // This bracket accepts a crossing in either direction, unlike the
                            // single-salt scan, because retrograde or hydrate branches can cross
                            // downward.
                            if (prev < 0 && si >= 0 || prev >= 0 && si < 0) { bracketHi = mIdx; break; }
                        }
                        // The most recent valid point always becomes the lower end, so NaN points
                        // are skipped over rather than breaking a bracket.
                        bracketLo = mIdx;
                    }

                    double mSat = double.NaN;
                    if (bracketLo >= 0 && bracketHi > bracketLo)
                    {
                        double logMLo = Math.Log10(mGrid[bracketLo]);
                        double logMHi = Math.Log10(mGrid[bracketHi]);
                        double siLo = siVals[bracketLo];
                        double siHi = siVals[bracketHi];
                        double frac = (Math.Abs(siHi - siLo) > 1e-15) ? (-siLo / (siHi - siLo)) : 0.0;
                        frac = Math.Max(0.0, Math.Min(1.0, frac));
                        mSat = Math.Pow(10.0, logMLo + frac * (logMHi - logMLo));
                    }
                    else
                    {
                        // Snap to the grid point closest to SI=0.
                        double bestAbs = double.PositiveInfinity;
                        int bestIdx = -1;
                        for (int mIdx = 0; mIdx < 40; mIdx++)
                        {
                            if (double.IsNaN(siVals[mIdx])) continue;
                            double v = Math.Abs(siVals[mIdx]);
                            if (v < bestAbs) { bestAbs = v; bestIdx = mIdx; }
                        }
                        // With no sign change, the grid point with the smallest |SI| is accepted
                        // only if |SI| < 0.5. Otherwise no point is added at this temperature.
                        if (bestIdx >= 0 && bestAbs < 0.5) mSat = mGrid[bestIdx];
                    }

                    if (!double.IsNaN(mSat))
                    {
                        // Mass fraction of salt per 1 kg of water. For example, m = 6.1 with
                        // MwSalt = 58.44 g/mol gives 356.5 / 1356.5 ≈ 0.263.
                        double w2 = mSat * mwSalt / (1000.0 + mSat * mwSalt);
                        branch.Points.Add(new BinaryPhasePoint { Temperature = T, Molality = mSat, MassFraction = w2 });
                    }
                    progress++;
                    worker?.ReportProgress(progress * 100 / totalWork);
                }

                if (branch.Points.Count > 0) diag.Branches.Add(branch);
            }

            // ---- Step 2: one ice branch per unique cation/anion pair ----
            double iceTmin = Math.Min(Tmin, 223.15);
            foreach (var salt in iceSalts)
            {
                if (worker?.CancellationPending == true) break;
                var iceBr = BuildIceBranch(pp, speciesInfo, nc, iWater, salt.cation, salt.anion,
                                           salt.nuCat, salt.nuAn, salt.mwSalt, iceTmin, P);
                if (iceBr.Points.Count > 1) diag.Branches.Add(iceBr);
            }

            // ---- Step 3: extend salt branches down to the eutectic with the ice branch ----
            ExtendSaltBranchesToEutectic(pp, speciesInfo, nc, iWater, P, diag.Branches, mGrid, worker);

            // ---- Step 4: diagnostics ----
            int totalPts = diag.Branches.Sum(b => b.Points.Count);
            diag.Diagnostic = diag.Branches.Count > 0
                ? string.Format("{0} branch(es), {1} points total. ", diag.Branches.Count, totalPts) +
                  "Reactions: [" + string.Join(", ", diag.Branches.Select(b => b.ReactionName)) + "]." +
                  (skippedRxns.Count > 0 ? " Skipped: [" + string.Join("; ", skippedRxns) + "]." : "")
                : "No liquidus points found. " +
                  string.Format("Tried {0} reaction(s).", precipRaw.Count) +
                  (skippedRxns.Count > 0 ? " Skipped: [" + string.Join("; ", skippedRxns) + "]." : "") +
                  " SI may be negative across the full T,m range — check parameters.";

            worker?.ReportProgress(100);
            return diag;
        }

        // ---------------------------------------------------------------
        // Find reaction by stoichiometry: match reactant ions against the salt's {nuCat,nuAn}.
        // Handles hydrates (e.g. "ZnSO4·7H2O(s) precipitation") whose names do not exactly
        // equal the salt name, but whose reactant ion signature maps to the same salt.
        // ---------------------------------------------------------------
        private static string FindReactionByStoich(
            BaseElectrolytePropertyPackage pp, string cationName, string anionName, int nuCat, int nuAn)
        {
            if (cationName == null || anionName == null) return null;
            var precip = GetPrecipitationReactionsFromPP(pp);
            foreach (var rxn in precip)
            {
                var stoich = rxn.Item2;
                if (!stoich.TryGetValue(cationName, out double cCoef) ||
                    !stoich.TryGetValue(anionName, out double aCoef)) continue;
                int rc = (int)Math.Round(Math.Abs(cCoef));
                int ra = (int)Math.Round(Math.Abs(aCoef));
                if (rc == nuCat && ra == nuAn) return rxn.Item1;
            }
            return null;
        }

        // ---------------------------------------------------------------
        // Read the active equilibrium reactions of the flowsheet's first reaction set and
        // keep those that involve at least one salt compound.
        //
        // CRASH SAFETY: flowsheet init can be incomplete when this runs. Any exception
        // here would abort the entire calc, so we fail soft and return an empty list
        // which the caller interprets as "no reactions discoverable from flowsheet".
        // ---------------------------------------------------------------
        private static List<Tuple<string, Dictionary<string, double>>> GetPrecipitationReactionsFromPP(BaseElectrolytePropertyPackage pp)
        {
            var result = new List<Tuple<string, Dictionary<string, double>>>();
            try
            {
                var fs = pp.Flowsheet;
                if (fs?.ReactionSets == null || fs.ReactionSets.Count == 0) return result;
                if (fs.Reactions == null || fs.Reactions.Count == 0) return result;

                // Salt compounds currently in the stream. A reaction with any salt
                // component is treated as a precipitation/hydrate formation, which is
                // robust to any naming scheme.
                var saltNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                if (pp.CurrentMaterialStream != null)
                {
                    foreach (var c in pp.CurrentMaterialStream.Phases[0].Compounds.Values)
                        if (c.ConstantProperties.IsSalt) saltNames.Add(c.Name);
                }

                // Only the first reaction set is read. Reactions in any other set are never
                // considered.
                var rxnSet = fs.ReactionSets.Values.First();
                foreach (var cr in rxnSet.Reactions.Values)
                {
                    if (!cr.IsActive) continue;
                    if (!fs.Reactions.TryGetValue(cr.ReactionID, out var rxn)) continue;
                    if (rxn.ReactionType != WELNOLIO.Interfaces.Enums.ReactionType.Equilibrium) continue;

                    var stoich = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
                    foreach (var kv in rxn.Components)
                        stoich[kv.Key] = kv.Value.StoichCoeff;

                    // Precipitation reaction: at least one component must be a salt.
                    bool hasSaltReactant = stoich.Keys.Any(k => saltNames.Contains(k));
                    if (hasSaltReactant)
                        result.Add(Tuple.Create(rxn.Name, stoich));
                }
            }
            catch { /* fail soft — caller handles empty list gracefully */ }

            return result;
        }

        // ---------------------------------------------------------------
        // Robust cation/anion resolution. Counts ALL ions in the stoichiometry and only
        // accepts reactions with exactly one cation and one anion with coefficient > 0.
        //   e.g. NaCl → Na+(nuCat=1) + Cl-(nuAn=1).
        //   e.g. ZnSO4·7H2O → Zn+2(nuCat=1) + SO4-2(nuAn=1); the 7 waters are not ions.
        //   e.g. Fe2(SO4)3 → Fe+3(nuCat=2) + SO4-2(nuAn=3); works because only Fe & SO4 are ions.
        // Returns false if the reaction does not fit this pattern (protects against acid–base
        // reactions, non-electrolyte reactions, or reactions with ≥2 cations/anions).
        // ---------------------------------------------------------------
        private static bool TryResolveSaltFromStoich(
            Dictionary<string, double> stoich, List<EquilibriumSpeciesInfo> speciesInfo,
            out string cationName, out string anionName, out int nuCat, out int nuAn)
        {
            cationName = null;
            anionName = null;
            nuCat = 0;
            nuAn = 0;
            int cations = 0, anions = 0;

            foreach (var kv in stoich)
            {
                var sp = speciesInfo.FirstOrDefault(s => s.Name.Equals(kv.Key, StringComparison.OrdinalIgnoreCase));
                if (sp == null || !sp.IsIon) continue;   // ignore non-ionic species (H2O, solid salts, etc.)

                int v = (int)Math.Round(Math.Abs(kv.Value));
                // A coefficient that rounds to 0, such as 0.3, is ignored, so the ion does not
                // count toward the one-cation, one-anion test.
                if (v <= 0) continue;

                if (sp.Charge > 0)
                {
                    // A second cation or anion overwrites the name and nu, but the count then
                    // makes the method return false, so those values are never used.
                    cationName = sp.Name;
                    nuCat = v;
                    cations++;
                }
                else if (sp.Charge < 0)
                {
                    anionName = sp.Name;
                    nuAn = v;
                    anions++;
                }
            }

            // Exactly one cation and one anion.
            return cations == 1 && anions == 1;
        }

        // ---------------------------------------------------------------
        // Post-process each salt branch so it terminates at the eutectic with the ice
        // branch, closing the liquidus polygon.
        // ---------------------------------------------------------------
        private static void ExtendSaltBranchesToEutectic(
            BaseElectrolytePropertyPackage pp, List<EquilibriumSpeciesInfo> speciesInfo,
            int nc, int iWater, double P, List<BinaryPhaseBranch> branches,
            double[] mGrid, BackgroundWorker worker)
        {
            // Match ice by cation/anion (NOT reaction name — ice is auto-built).
            string Key(BinaryPhaseBranch b) => $"{b.NuCat}|{b.Cation}|{b.NuAn}|{b.Anion}";
            // Only the first ice branch per key is kept, and matching is case-insensitive.
            var iceByKey = branches.Where(b => b.IsIce && !string.IsNullOrEmpty(b.Cation)).GroupBy(Key, StringComparer.OrdinalIgnoreCase).ToDictionary(g => g.Key, g => g.First(), StringComparer.OrdinalIgnoreCase);

            foreach (var salt in branches.Where(b => !b.IsIce).ToList())
            {
                if (worker?.CancellationPending == true) break;
                if (string.IsNullOrEmpty(salt.Cation) || salt.Points.Count == 0) continue;
                if (!iceByKey.TryGetValue(Key(salt), out var ice)) continue;
                if (ice.Points.Count < 2) continue;

                int iCat = speciesInfo.FindIndex(s => s.Name.Equals(salt.Cation, StringComparison.OrdinalIgnoreCase));
                int iAn = speciesInfo.FindIndex(s => s.Name.Equals(salt.Anion, StringComparison.OrdinalIgnoreCase));
                if (iCat < 0 || iAn < 0) continue;

                // Start from the branch endpoint with the lowest temperature.
                var start = salt.Points.OrderBy(p => p.Temperature).First();
                double prevT = start.Temperature;
                double prevW = start.MassFraction;
                double prevM = start.Molality;
                double iceW = InterpIceW(ice, prevT);
                // Skip if already at/below ice.
                if (!double.IsNaN(iceW) && prevW <= iceW) continue;

                var extension = new List<BinaryPhasePoint>();
                BinaryPhasePoint eutectic = null;

                // March downward in T, solving scale-free liquidus condition
                // SI(T,m) = 0 (IAP/Ksp = 1) via m-bracket, per temperature.
                const double TSTEP = 1.0;
                const double TMIN = 200.0;
                int maxSteps = 400;
                // Steps down 1 K at a time to no lower than 200 K, capped at 400 steps. The cap
                // cannot bind, since T reaches 200 K first.
                for (double T = prevT - TSTEP; T >= TMIN && maxSteps-- > 0; T -= TSTEP)
                {
                    if (worker?.CancellationPending == true) break;

                    double m = SolveLiquidusMolalityAtT(pp, speciesInfo, nc, iWater, iCat, iAn,
                        salt.NuCat, salt.NuAn, mGrid, T, P, salt.ReactionName);
                    // Temperatures with no liquidus solution are skipped without updating prev, so
                    // the next crossing test spans the gap.
                    if (double.IsNaN(m)) continue;

                    double w = m * salt.MwSalt / (1000.0 + m * salt.MwSalt);
                    double wi = InterpIceW(ice, T);
                    // Eutectic detection: salt branch drops BELOW ice branch (metastable
                    // continuation) — classic sign the two curves cross.
                    if (!double.IsNaN(iceW) && !double.IsNaN(wi))
                    {
                        double fa = prevW - iceW;
                        double fb = w - wi;
                        // The salt branch was to the right of ice at the previous T and is now on
                        // or left of it. The crossing is placed by linear interpolation of the gap
                        // difference: with fa = 0.02 and fb = -0.01, f = 2/3.
                        if (fa > 0 && fb <= 0)
                        {
                            double f = fa / (fa - fb);
                            double Te = prevT + f * (T - prevT);
                            double We = prevW + f * (w - prevW);
                            double me = prevM + f * (m - prevM);
                            eutectic = new BinaryPhasePoint
                            {
                                Temperature = Te, Molality = me, MassFraction = We
                            };
                            break;
                        }
                    }
                    extension.Add(new BinaryPhasePoint
                    {
                        Temperature = T, Molality = m, MassFraction = w
                    });
                    prevT = T; prevW = w; prevM = m; iceW = wi;
                }

                if (extension.Count == 0 && eutectic == null) continue;

                if (extension.Count > 0) salt.Points.AddRange(extension);
                if (eutectic != null) salt.Points.Add(eutectic);
                // The salt branch is kept sorted by temperature after the extension is added.
                salt.Points = salt.Points.OrderBy(p => p.Temperature).ToList();

                if (eutectic != null)
                {
                    // The eutectic is also added to the ice branch, so both curves end at the same
                    // point. The ice branch is then re-sorted by mass fraction, its physical
                    // order.
                    ice.Points.Add(new BinaryPhasePoint
                    {
                        Temperature = eutectic.Temperature,
                        Molality = eutectic.Molality,
                        MassFraction = eutectic.MassFraction
                    });
                    ice.Points = ice.Points.OrderBy(p => p.MassFraction).ToList();
                }
            }
        }

        /// <summary>Linear interpolation of ice_branch.MassFraction at temperature T.</summary>
        private static double InterpIceW(BinaryPhaseBranch ice, double T)
        {
            if (ice.Points.Count < 2) return double.NaN;
            // Points are sorted by descending T on each call. A value is returned only within the
            // branch's T span, with a 1e-6 K tolerance.
            var pts = ice.Points.OrderByDescending(p => p.Temperature).ToList();
            if (T > pts[0].Temperature + 1e-6) return double.NaN;
            if (T < pts[pts.Count - 1].Temperature - 1e-6) return double.NaN;
            for (int i = 0; i < pts.Count - 1; i++)
            {
                double t0 = pts[i].Temperature, t1 = pts[i + 1].Temperature;
                if (T <= t0 && T >= t1)
                {
                    double denom = t0 - t1;
                    // Two points at the same temperature give f = 0, which avoids dividing by
                    // zero.
                    double f = denom > 1e-12 ? (t0 - T) / denom : 0.0;
                    return pts[i].MassFraction + f * (pts[i + 1].MassFraction - pts[i].MassFraction);
                }
            }
            return double.NaN;
        }

        /// <summary>At fixed T, find m where SI crosses zero via the precomputed m-grid.</summary>
        private static double SolveLiquidusMolalityAtT(
            BaseElectrolytePropertyPackage pp, List<EquilibriumSpeciesInfo> speciesInfo,
            int nc, int iWater, int iCation, int iAnion, int nuCat, int nuAn,
            double[] mGrid, double T, double P, string rxnName)
        {
            int nm = mGrid.Length;
            var sis = new double[nm];
            for (int i = 0; i < nm; i++)
                sis[i] = EvaluateSIForReaction(pp, speciesInfo, nc, iWater, iCation, iAnion, nuCat, nuAn,
                                               mGrid[i], T, P, rxnName);

            int bracketLo = -1, bracketHi = -1;
            for (int i = 0; i < nm; i++)
            {
                if (double.IsNaN(sis[i])) continue;
                if (bracketLo >= 0 && bracketHi < 0)
                {
                    double prev = sis[bracketLo];
                    if (prev < 0 && sis[i] >= 0 || prev >= 0 && sis[i] < 0) { bracketHi = i; break; }
                }
                bracketLo = i;
            }

            if (bracketLo >= 0 && bracketHi > bracketLo)
            {
                double logMLo = Math.Log10(mGrid[bracketLo]);
                double logMHi = Math.Log10(mGrid[bracketHi]);
                double siLo = sis[bracketLo];
                double siHi = sis[bracketHi];
                double denom = siHi - siLo;
                double frac = Math.Abs(denom) > 1e-15 ? (-siLo / denom) : 0.0;
                frac = Math.Max(0.0, Math.Min(1.0, frac));
                return Math.Pow(10.0, logMLo + frac * (logMHi - logMLo));
            }

            int best = -1;
            double bestAbs = double.PositiveInfinity;
            for (int i = 0; i < nm; i++)
            {
                if (double.IsNaN(sis[i])) continue;
                double v = Math.Abs(sis[i]);
                if (v < bestAbs) { bestAbs = v; best = i; }
            }
            // This fallback uses the same |SI| < 0.5 snap rule as the main binary scan, so the two
            // give consistent branches.
            return (best >= 0 && bestAbs < 0.5) ? mGrid[best] : double.NaN;
        }

        // ---------------------------------------------------------------
        // Ideal ice line: 1/T = 1/T0 - R ln(a_w) / ΔH_fus, with the water activity a_w
        // evaluated at 298.15 K over a log-spaced molality grid.
        // ---------------------------------------------------------------
        private static BinaryPhaseBranch BuildIceBranch(
            BaseElectrolytePropertyPackage pp, List<EquilibriumSpeciesInfo> speciesInfo,
            int nc, int iWater, string cationName, string anionName,
            int nuCat, int nuAn, double mwSalt, double Tmin, double P)
        {
            var ice = new BinaryPhaseBranch
            {
                ReactionName = "Ice (" + cationName + "/" + anionName + ")",
                SolidComposition = 0.0,
                HydrationNumber = 0,
                Cation = cationName, Anion = anionName,
                NuCat = nuCat, NuAn = nuAn, MwSalt = mwSalt, IsIce = true
            };

            int iCat = speciesInfo.FindIndex(s => s.Name.Equals(cationName, StringComparison.OrdinalIgnoreCase));
            int iAn = speciesInfo.FindIndex(s => s.Name.Equals(anionName, StringComparison.OrdinalIgnoreCase));
            if (iCat < 0 || iAn < 0) return ice;

            // Anchor pure water.
            ice.Points.Add(new BinaryPhasePoint { Temperature = 273.15, Molality = 0, MassFraction = 0 });

            // Sweep molality across log-spaced grid from 1e-2 up to ~20 m (near eutectic).
            int nm = 18;
            double logMi = Math.Log10(0.01), logMM = Math.Log10(20.0);

            for (int k = 0; k < nm; k++)
            {
                double lm = logMi + (logMM - logMi) * k / (nm - 1);
                double m = Math.Pow(10.0, lm);
                // Get activity at T = 298.15 K (non-freezing metastable arbitrary basis).
                double aw;
                try
                {
                    var y = BuildCompositionVector(nc, iWater, iCat, iAn, -1, nuCat, nuAn, m);
                    // Suppress precipitation so no solid is removed from the composition
                    // vector while the water activity is evaluated.
                    var savedSuppress = pp.SuppressPrecipitation;
                    pp.SuppressPrecipitation = true;
                    EquilibriumSolver.EquilibriumResult r;
                    // Water activity is taken at a fixed 298.15 K rather than at the ice
                    // temperature, and it is used as if independent of T.
                    try { r = pp.CalculateChemicalEquilibria(298.15, P, y); }
                    finally { pp.SuppressPrecipitation = savedSuppress; }
                    if (r == null || !r.Converged) continue;
                    if (!r.Species.TryGetValue(speciesInfo[iWater].Name, out var wr)) continue;
                    aw = wr.Activity;
                    if (aw <= 0 || aw > 1.0001 || double.IsNaN(aw)) continue;
                    // Clamping to 0.9999 keeps ln(a_w) strictly negative, so T stays below T0.
                    if (aw > 0.9999) aw = 0.9999;
                }
                catch { continue; }

                // Sandler/Walas ideal ice line (scale-free).
                double dHfusJmol = 6008.0;
                // The constant is 1/273.15. With a_w = 0.95, 1/T = 0.0036610 + 8.3145·0.05129/6008
                // ≈ 0.0036719, so T ≈ 272.34 K.
                double lnawRatio = 0.003660992128866923 - 8.314462618 * Math.Log(aw) / dHfusJmol;
                double T = 1.0 / lnawRatio;

                // Points more than 20 K below Tmin or above 274.15 K are dropped.
                if (double.IsNaN(T) || T < Tmin - 20 || T > 274.15) continue;

                double mw = m * mwSalt / (1000.0 + m * mwSalt);   // mass fraction of salt basis
                ice.Points.Add(new BinaryPhasePoint { Temperature = T, Molality = m, MassFraction = mw });
            }

            // Sort by mass fraction (physical order).
            ice.Points = ice.Points.OrderBy(p => p.MassFraction).ToList();
            return ice;
        }

        // ---------------------------------------------------------------
        private static double EvaluateSIForReaction(
            BaseElectrolytePropertyPackage pp, List<EquilibriumSpeciesInfo> speciesInfo,
            int nc, int iWater, int iCation, int iAnion, int nuCat, int nuAn,
            double molality, double T, double P, string reactionName)
        {
            try
            {
                var y = BuildCompositionVector(nc, iWater, iCation, iAnion, -1, nuCat, nuAn, molality);
                // Suppress precipitation during SI evaluation — we want the raw SI of every
                // reaction at this (m, T) regardless of whether the flash "would have
                // precipitated".
                var savedSuppress = pp.SuppressPrecipitation;
                pp.SuppressPrecipitation = true;
                EquilibriumSolver.EquilibriumResult result;
                try { result = pp.CalculateChemicalEquilibria(T, P, y); }
                finally { pp.SuppressPrecipitation = savedSuppress; }
                if (result == null || !result.Converged) return double.NaN;
                // Only an exact, case-sensitive name match is used, unlike the fallbacks in
                // EvaluateSI. A rename in the flowsheet gives NaN at every point.
                return result.SaturationIndex.TryGetValue(reactionName, out double si) ? si : double.NaN;
            }
            catch { return double.NaN; }
        }

        // ---------------------------------------------------------------
        // molarMass lookup on a compound by name in the current material stream.
        // Works only when the reaction's reactant already exists as a compound.
        // ---------------------------------------------------------------
        private static double GetMolarMass(BaseElectrolytePropertyPackage pp, string name)
        {
            var stream = pp.CurrentMaterialStream;
            if (stream == null) return double.NaN;
            foreach (var c in stream.Phases[0].Compounds.Values)
                if (c.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
                {
                    double mw = c.ConstantProperties.Molar_Weight;
                    return (mw > 0 && !double.IsNaN(mw)) ? mw : double.NaN;
                }
            return double.NaN;
        }

        #endregion

        #region Ternary Phase Diagram

        public static TernaryPhaseDiagram CalcTernaryPhaseDiagram(
            BaseElectrolytePropertyPackage pp,
            string salt1Name, string cation1Name, string anion1Name, int nuCat1, int nuAn1,
            string salt2Name, string cation2Name, string anion2Name, int nuCat2, int nuAn2,
            double T, double P, double m1Max, double m2Max, int gridSize,
            BackgroundWorker worker = null)
        {
            var diag = new TernaryPhaseDiagram
            {
                Salt1Name = salt1Name, Salt2Name = salt2Name, Temperature = T, Pressure = P
            };

            var speciesInfo = GetSpeciesInfo(pp);
            int nc = speciesInfo.Count;
            int iWater = speciesInfo.FindIndex(s => s.IsSolvent);
            int iCat1 = speciesInfo.FindIndex(s => s.Name.Equals(cation1Name, StringComparison.OrdinalIgnoreCase));
            int iAn1 = speciesInfo.FindIndex(s => s.Name.Equals(anion1Name, StringComparison.OrdinalIgnoreCase));
            int iSalt1 = speciesInfo.FindIndex(s => s.Name.Equals(salt1Name, StringComparison.OrdinalIgnoreCase));
            int iCat2 = speciesInfo.FindIndex(s => s.Name.Equals(cation2Name, StringComparison.OrdinalIgnoreCase));
            int iAn2 = speciesInfo.FindIndex(s => s.Name.Equals(anion2Name, StringComparison.OrdinalIgnoreCase));
            int iSalt2 = speciesInfo.FindIndex(s => s.Name.Equals(salt2Name, StringComparison.OrdinalIgnoreCase));

            if (iWater < 0 || iCat1 < 0 || iAn1 < 0 || iCat2 < 0 || iAn2 < 0) return diag;

            string sumKey1 = FindReactionByStoich(pp, cation1Name, anion1Name, nuCat1, nuAn1);
            string sumKey2 = FindReactionByStoich(pp, cation2Name, anion2Name, nuCat2, nuAn2);
            int totalPts = gridSize * gridSize;
            int done = 0;

            for (int i = 0; i < gridSize; i++)
            {
                // Cell centers are used, so m1 runs from m1Max/(2·gridSize) to just below m1Max
                // and is never 0.
                double m1 = m1Max * (i + 0.5) / gridSize;

                for (int j = 0; j < gridSize; j++)
                {
                    // Cancelling returns the partial diagram at once, without the final 100%
                    // progress report.
                    if (worker?.CancellationPending == true) return diag;
                    done++;
                    worker?.ReportProgress(done * 100 / totalPts);
                    double m2 = m2Max * (j + 0.5) / gridSize;

                    try
                    {
                        double nW = 1.0 / MwWater;
                        double n1C = nuCat1 * m1, n1A = nuAn1 * m1;
                        double n2C = nuCat2 * m2, n2A = nuAn2 * m2;
                        int nc_ = nc;
                        var y = new double[nc_];
                        for (int k = 0; k < nc_; k++) y[k] = 1e-20;
                        double tot = nW + n1C + n1A + n2C + n2A;
                        // Assigned, not added, so water's 1e-20 trace is overwritten.
                        y[iWater] = nW / tot;
                        // Uses += so a shared ion gets both contributions. The total counts both
                        // salts' ions, so the fractions still sum to about 1.
                        y[iCat1] += n1C / tot;  // the two salts may share a cation
                        y[iAn1] += n1A / tot;
                        y[iCat2] += n2C / tot;  // ...or an anion
                        y[iAn2] += n2A / tot;

                        // Suppress precipitation so the solution's γ and IAP reflect the true
                        // composition rather than whatever the flash drops out first.
                        var savedSuppress = pp.SuppressPrecipitation;
                        pp.SuppressPrecipitation = true;
                        EquilibriumSolver.EquilibriumResult result;
                        try { result = pp.CalculateChemicalEquilibria(T, P, y); }
                        finally { pp.SuppressPrecipitation = savedSuppress; }
                        if (result == null || !result.Converged)
                        {
                            diag.Points.Add(new TernaryPoint { M1 = m1, M2 = m2, Region = -1, Converged = false });
                            continue;
                        }

                        bool r1 = sumKey1 != null && result.SaturationIndex.TryGetValue(sumKey1, out double si1) && si1 > 0;
                        bool r2 = sumKey2 != null && result.SaturationIndex.TryGetValue(sumKey2, out double si2) && si2 > 0;
                        // The region is a bitmask: 0 = undersaturated, 1 = salt 1 only, 2 = salt 2
                        // only, 3 = both supersaturated, and -1 = failed. A missing reaction key
                        // counts as not saturated.
                        int region = (r1 ? 1 : 0) + (r2 ? 2 : 0);

                        diag.Points.Add(new TernaryPoint { M1 = m1, M2 = m2, Region = region, Converged = true });
                    }
                    catch
                    {
                        diag.Points.Add(new TernaryPoint { M1 = m1, M2 = m2, Region = -1, Converged = false });
                    }
                }
            }

            worker?.ReportProgress(100);
            return diag;
        }

        #endregion
    }
}
