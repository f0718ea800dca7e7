/*
 * Models a reactor that mixes a required feed stream with an optional precipitant stream, removes
 * the salts that exceed their solubility product, and splits the result between a liquid outlet
 * and an optional solid outlet. Calculate adds up the inlet molar flows, turns them into
 * concentrations, and then runs repeated sweeps. Each sweep recomputes ionic strength and activity
 * coefficients and calls a bisection solver for each supersaturated salt. The outlet streams and a
 * Results object are written at the end; the results form and the scripting getters read Results,
 * and DeCalculate clears it. The rest of the class supplies connectors, icon drawing, editor forms
 * that edit Config in place, cloning, XML save/load and a scripting property interface keyed by
 * fixed property names.
 */
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.Extras;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using System.Xml.Serialization;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.GlobalSettings;
using WELNOLIO.UnitOperations.ElectrolyteOps.Editors;
using WELNOLIO.UnitOperations.ElectrolyteOps.Shared;
using Eto.Forms;
using XMLSerializer;
using sd = System.Drawing;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    /// <summary>
    /// Config carries every user setting that Calculate reads. Results, the editor form and the
    /// cached image are marked to be skipped by the JSON and XML serializers.
    /// </summary>
    public class PrecipitationReactorUnitOperation : UnitOpBaseClass, Interfaces.IExternalUnitOperation
    {
        // ── Persisted config ──────────────────────────────────────────────────
        public PrecipitationReactorConfig Config { get; set; } = new PrecipitationReactorConfig();

        /// <summary>
        /// Decoded bitmap for draw mode 2. It is built on the first successful draw and reused
        /// afterwards; while it stays null, every draw tries to build it again.
        /// </summary>
        [NonSerialized, XmlIgnore] private SKImage _image;

        /// <summary>
        /// Temporary PNG path used while the resource bitmap is converted to an SKImage. Draw
        /// deletes the file whenever it still exists.
        /// </summary>
        private string _imagePath = "";

        // ── Non-persisted results ─────────────────────────────────────────────
        [JsonIgnore, XmlIgnore]
        public PrecipitationReactorResults Results { get; private set; }

        /// <summary>
        /// Single editor window per instance. DisplayEditForm reuses it while it is not disposed,
        /// and CloseEditForm sets it back to null.
        /// </summary>
        [NonSerialized, XmlIgnore, JsonIgnore]
        public FormEditorPrecipitationReactor _editorForm;

        // ── Identification ────────────────────────────────────────────────────
        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Reactors;

        /// <summary>
        /// Explicit interface members return the same text as GetDisplayName and
        /// GetDisplayDescription.
        /// </summary>
        string IExternalUnitOperation.Name        => "Precipitation Reactor";
        string IExternalUnitOperation.Description => "Precipitates sparingly soluble salts via Ksp equilibrium";
        public string Prefix => "PR-";
        public override bool MobileCompatible => false;
        public bool IsPremium { get; } = true;

        public override string GetDisplayName()        => "Precipitation Reactor";
        public override string GetDisplayDescription() => "Precipitates sparingly soluble salts via Ksp equilibrium";
        /// <summary>
        /// The setter discards assignments, so the description always comes from
        /// GetDisplayDescription.
        /// </summary>
        public override string ComponentDescription    { get => GetDisplayDescription(); set { } }

        // ── 2-in / 2-out connector setup ─────────────────────────────────────
        public override double GetPreferredGraphicObjectWidth()  => 64;
        public override double GetPreferredGraphicObjectHeight() => 64;

        private static readonly Converter conv = new Converter();

        // ── Calculation ───────────────────────────────────────────────────────

        public override void Calculate(object args = null)
        {
            // Inlets: index 0 = feed, index 1 = precipitant
            var feedStream   = GetInletMaterialStream(0);
            // When the precipitant is unconnected, only the feed is accumulated, and the pressure
            // rule below falls back to the feed pressure.
            var precipStream = GetInletMaterialStream(1);   // may be null if unconnected

            // The feed is mandatory because the compound list, charges and molar weights are all
            // read from its first phase.
            if (feedStream == null)
                throw new InvalidOperationException("Feed inlet stream not connected.");

            // Outlet slots
            var liqOut  = GetOutletMaterialStream(0);
            // The solid outlet is optional; when it is null, precipitated moles leave the liquid
            // and are written nowhere.
            var solidOut = GetOutletMaterialStream(1);

            if (liqOut == null)
                throw new InvalidOperationException("Liquid outlet stream not connected.");

            // ── Step 1: Accumulate inlet moles ───────────────────────────────

            var names   = feedStream.Phases[0].Compounds.Keys.ToList();
            // Every per-compound array below uses the feed's compound order. The precipitant's
            // composition is read with the same indices.
            int nc      = names.Count;
            // Ions are matched on their formulas with charge (e.g. "Ca+2"), which name each alone.
            var formulas = names.Select(n => feedStream.Phases[0].Compounds[n].ConstantProperties.Formula).ToList();
            // Summed over both inlets; in the later steps, reduced by precipitation in cPost and
            // moved to cSolid.
            var cInlet  = new double[nc];   // accumulated molar flows [mol/s]

            // sumTF accumulates temperature times molar flow, so dividing by totalMoles gives a
            // molar-flow-weighted mixing temperature.
            double totalMoles = 0, totalMass = 0, sumTF = 0;

            // Adds one stream's molar flow, its mass flow in kg/s (mol/s times g/mol divided by
            // 1000) and its per-compound molar flows. For example, 10 mol/s at 18 g/mol adds 0.18
            // kg/s.
            void AccumStream(MaterialStream ms)
            {
                double mf = ms.GetMolarFlow();
                var moleFracs = ms.GetOverallComposition();
                // If phase 0 reports no molecular weight, 18 is used.
                double mw = ms.Phases[0].Properties.molecularWeight.GetValueOrDefault(18);
                totalMoles += mf;
                totalMass  += mf * mw / 1000.0;
                sumTF      += ms.GetTemperature() * mf;
                for (int i = 0; i < nc; i++)
                    cInlet[i] += moleFracs[i] * mf;
            }
            // The feed is added first and the precipitant second; the order does not change the
            // sums.
            AccumStream(feedStream);
            if (precipStream != null) AccumStream(precipStream);

            // Checked before Tmix so the weighted average never divides by zero.
            if (totalMoles <= 0)
                throw new InvalidOperationException("Total inlet molar flow is zero.");

            // Example: 2 mol/s at 300 K and 1 mol/s at 330 K give (600 + 330) / 3 = 310 K. With
            // UseInletTemperature off, the configured outlet temperature is used instead.
            double Tmix  = Config.UseInletTemperature ? sumTF / totalMoles : Config.OutletTemperature;
            // Takes the lower of the two inlet pressures. With no precipitant, Math.Min compares
            // the feed pressure with itself.
            double Pmix  = Config.UseInletPressure
                ? Math.Min(feedStream.GetPressure(), precipStream != null ? precipStream.GetPressure() : feedStream.GetPressure())
                : Config.FixedPressure;

            // Working volume: estimate from mass flow / typical density ~1000 kg/m3
            double volumeL = (totalMass / 1000.0) * 1000.0;  // assume 1000 kg/m3

            // Convert inlet to concentrations [mol/L]
            var cLiquid = new double[nc];
            // volumeL equals totalMass numerically, so each concentration is the compound's molar
            // flow divided by the mass flow in kg/s. Example: 0.01 mol/s of an ion in 0.18 kg/s
            // gives 0.0556 mol/L. The 1e-12 floor prevents division by zero.
            for (int i = 0; i < nc; i++)
                cLiquid[i] = cInlet[i] / Math.Max(volumeL, 1e-12);

            // ── Step 2: Ionic strength & activities ───────────────────────────

            double I = ComputeIonicStrength(names, cLiquid, feedStream);
            // These first values only cover the case where the loop below is skipped; the loop
            // always runs at least once and recomputes both.
            var gamma  = ComputeActivityCoefficients(names, cLiquid, I, Tmix, feedStream, Config.ActivityModel);

            // ── Step 3: Apply Ksp per precipitate ────────────────────────────

            var precipitates = KspDatabase.FilterByCompounds(formulas);
            // A non-empty Solids list keeps only the salts whose formula is that of a listed compound.
            if (Config.SolidCompoundNames != null && Config.SolidCompoundNames.Count > 0)
                precipitates = precipitates.Where(p => Config.SolidCompoundNames.Any(s => names.Contains(s) && formulas[names.IndexOf(s)] == p.Formula)).ToList();
            // One record per candidate salt, filled in the final pass.
            var results      = new List<PrecipitateResult>();
            // Moles removed to the solid per compound, in mol/s.
            var cSolid       = new double[nc];   // precipitated molar flows [mol/s]
            var cPost        = new double[nc];
            // cPost starts equal to the inlet flows and loses whatever precipitates, so cPost[i] +
            // cSolid[i] stays equal to cInlet[i].
            Array.Copy(cInlet, cPost, nc);

            // Solver iterations (handles compound interaction)
            var c = (double[])cLiquid.Clone();
            // Formula units of each salt the solver moves to the solid [mol/s].
            var movedMoles = precipitates.ToDictionary(p => p, p => 0.0);
            // Sweeps repeat while any salt was supersaturated in the previous sweep, up to 20
            // sweeps. Salts that share an ion change each other's ion products, so one sweep is
            // not enough.
            bool changed = true;
            int  iter    = 0;

            while (changed && iter < 20)
            {
                changed = false;
                iter++;
                // Ionic strength and activities are refreshed once per sweep from the current
                // concentrations and held fixed for every salt within that sweep.
                I     = ComputeIonicStrength(names, c, feedStream);
                gamma = ComputeActivityCoefficients(names, c, I, Tmix, feedStream, Config.ActivityModel);

                foreach (var ppt in precipitates)
                {
                    ComputeIonProduct(ppt, formulas, c, gamma, Tmix, out double Q, out double Ksp_T);
                    // A salt at or below saturation (Q/Ksp up to 1 + 1e-9) is skipped. The 1e-300
                    // floor keeps a zero Ksp from dividing by zero.
                    if (Q / Math.Max(Ksp_T, 1e-300) <= 1.0 + 1e-9)
                        continue;

                    changed = true;
                    // deltaConc is in mol/L of formula units; multiplying by volumeL turns it into
                    // mol/s, the basis of movedMoles, cPost and cSolid.
                    double deltaConc = SolvePrecipitation(ppt, formulas, c, gamma, Tmix, volumeL, Config);
                    movedMoles[ppt] += deltaConc * volumeL;

                    // Reduce ion concentrations
                    var cNew = (double[])c.Clone();
                    // Each ion drops by deltaConc times its stoichiometric count. For a pattern
                    // with counts 1 and 2 and deltaConc = 0.001, the first ion falls by 0.001
                    // mol/L and the second by 0.002 mol/L.
                    foreach (var kv in ppt.IonPatterns)
                    {
                        // Ions missing from the feed's formulas are skipped.
                        int i = KspDatabase.FindCompoundIndex(kv.Key, formulas);
                        if (i < 0) continue;
                        // Concentrations are clamped at zero; cPost and cSolid are not clamped
                        // here.
                        cNew[i] = Math.Max(0, c[i] - deltaConc * kv.Value);
                        // Move precipitated moles from the liquid to the solid stream
                        cPost[i] -= deltaConc * kv.Value * volumeL;
                        cSolid[i] += deltaConc * kv.Value * volumeL;
                    }
                    // The reduced concentrations are applied before the next salt, so later salts
                    // in the same sweep see what earlier ones removed.
                    c = cNew;
                }
            }

            // Final pass: compute precipitate records
            double precipitateMass = 0;
            // Runs over every candidate, including those never supersaturated, whose movedMoles
            // stay 0.
            foreach (var ppt in precipitates)
            {
                // The record's Ksp comes from this call at the outlet temperature.
                ComputeIonProduct(ppt, formulas, c, gamma, Tmix, out double Q, out double Ksp_T);
                // Original Q (before precipitation) from inlet concentrations
                ComputeIonProduct(ppt, formulas, cLiquid, gamma, Tmix, out double Qinitial, out double _unused);

                // Precipitated moles are the formula units the solver moved for this salt, so an
                // ion two salts share is counted once, in the salt that took it.
                double precipMoles = movedMoles[ppt];

                // Used to convert formula-unit moles into a mass.
                double mw_solid = ComputeSolidMW(ppt, names, formulas, feedStream);
                // Example: 0.002 mol/s at 78 g/mol gives 0.000156 kg/s.
                double massFlow = precipMoles * mw_solid / 1000.0;  // kg/s
                precipitateMass += massFlow;

                // IonProduct and SupersaturationRatio describe the inlet state, so a ratio above 1
                // marks a salt that started supersaturated. The Precipitates flag uses a 1e-20
                // mol/s threshold.
                results.Add(new PrecipitateResult
                {
                    SolidName             = ppt.SolidName,
                    Formula               = ppt.Formula,
                    IonProduct            = Qinitial,
                    Ksp                   = Ksp_T,
                    SupersaturationRatio  = Qinitial / Math.Max(Ksp_T, 1e-300),
                    PrecipitatedMoles     = precipMoles,
                    PrecipitatedMass      = massFlow,
                    Precipitates          = precipMoles > 1e-20
                });
            }

            // ── Step 4: Build outlet streams ──────────────────────────────────

            double liqMolarFlow = 0;
            // Negative entries are excluded, matching the clamp used when writing the compound
            // flows.
            for (int i = 0; i < nc; i++)
                liqMolarFlow += Math.Max(0, cPost[i]);

            // Liquid outlet
            liqOut.SetTemperature(Tmix);
            liqOut.SetPressure(Pmix);
            // The 1e-30 floor keeps the liquid flow positive even when every compound has gone to
            // the solid.
            liqOut.SetMolarFlow(Math.Max(liqMolarFlow, 1e-30));
            // Per-compound flows are written after the total molar flow.
            for (int i = 0; i < nc; i++)
                liqOut.SetOverallCompoundMolarFlow(names[i], Math.Max(cPost[i], 0));

            // Solid outlet
            double solidMassFlowTotal = precipitateMass; // kg/s
            // The solid outlet is written whenever it is connected, with zero flow when nothing
            // precipitates.
            if (solidOut != null)
            {
                solidOut.SetTemperature(Tmix);
                solidOut.SetPressure(Pmix);
                // The mass flow is the sum of the per-salt masses from the final pass, set before
                // the per-compound flows.
                solidOut.SetMassFlow(solidMassFlowTotal);

                // The solid outlet receives the same per-compound moles that were taken from
                // cPost.
                for (int i = 0; i < nc; i++)
                    solidOut.SetOverallCompoundMolarFlow(names[i], cSolid[i]);
                // Empty, it takes the liquid's composition at zero flow, so its state stays defined.
                if (solidMassFlowTotal <= 0) solidOut.SetOverallComposition(cPost);
            }

            // pH uses the final concentrations in mol/L, not the outlet flows.
            double pH = EstimatePH(names, c, Tmix, feedStream);

            // Results is replaced on every run; IonicStrength is the value from the last sweep.
            Results = new PrecipitationReactorResults
            {
                OutletLiquidTemperature = Tmix,
                OutletPressure          = Pmix,
                OutletLiquidMolarFlow   = liqMolarFlow,
                OutletSolidMassFlow     = solidMassFlowTotal,
                EstimatedPH             = pH,
                IonicStrength           = I,
                PrecipitateResults      = results
            };
        }

        // ── Helpers ───────────────────────────────────────────────────────────

        private static double ComputeIonicStrength(List<string> names, double[] c, MaterialStream refStream)
        {
            // I = 0.5 × Σ c·z² over charged species. Example: 0.01 mol/L of a +2 ion and 0.02
            // mol/L of a −1 ion give 0.5 × (0.04 + 0.02) = 0.03.
            double I = 0;
            for (int i = 0; i < names.Count; i++)
            {
                // Charges are read from the reference stream, so every entry in names must exist
                // in its first phase.
                double charge = refStream.Phases[0].Compounds[names[i]].ConstantProperties.Charge;
                // A charge within ±0.5 of zero counts as neutral.
                if (Math.Abs(charge) > 0.5)
                    I += c[i] * charge * charge;
            }
            return 0.5 * I;
        }

        private static double[] ComputeActivityCoefficients(List<string> names, double[] c, double I, double T,
            MaterialStream refStream, ActivityCoefficientModel model)
        {
            var g = new double[names.Count];
            for (int i = 0; i < names.Count; i++) g[i] = 1.0;

            if (model == ActivityCoefficientModel.Ideal || I < 1e-10)
                return g;

            for (int i = 0; i < names.Count; i++)
            {
                double z = refStream.Phases[0].Compounds[names[i]].ConstantProperties.Charge;
                if (Math.Abs(z) < 0.5) continue;
                double sqrtI = Math.Sqrt(I);
                double logG;
                if (model == ActivityCoefficientModel.DebyeHuckel)
                    logG = -0.5115 * z * z * sqrtI / (1 + sqrtI);
                else  // Davies
                    logG = -0.5115 * z * z * (sqrtI / (1 + sqrtI) - 0.3 * I);
                g[i] = Math.Pow(10, logG);
            }
            return g;
        }

        /// <summary>
        /// Q is the product of (γ·c)^ν over the salt's ions. Example: γ = 0.66 for both ions, c =
        /// 0.01 and 0.02, counts 1 and 2 give Q = 0.0066 × 0.0132² ≈ 1.15e-6.
        /// </summary>
        private static void ComputeIonProduct(PrecipitateDefinition ppt, List<string> formulas,
            double[] c, double[] gamma, double T, out double Q, out double Ksp_T)
        {
            Q = 1.0;
            foreach (var kv in ppt.IonPatterns)
            {
                int idx = KspDatabase.FindCompoundIndex(kv.Key, formulas);
                // If any ion of the salt is absent, Q becomes 0, so that salt can never exceed
                // Ksp.
                if (idx < 0) { Q = 0; break; }
                // Negative concentrations are clamped to zero before the activity is formed.
                double activity = Math.Max(c[idx], 0) * gamma[idx];
                Q *= Math.Pow(activity, kv.Value);
            }
            Ksp_T = ppt.KspAtT(T);
        }

        /// <summary>
        /// Bisects to find the amount of solid that just brings Q down to Ksp.
        /// Returns the reduction in molar concentration of the limiting ion [mol/L].
        /// </summary>
        private static double SolvePrecipitation(PrecipitateDefinition ppt, List<string> formulas,
            double[] c, double[] gamma, double T, double volumeL, PrecipitationReactorConfig cfg)
        {
            // Ion product after removing x mol/L of formula units, with the activity coefficients
            // held at their values for the sweep. It returns 0 if an ion is missing.
            double QAt(double x)
            {
                double q = 1.0;
                foreach (var kv in ppt.IonPatterns)
                {
                    int i = KspDatabase.FindCompoundIndex(kv.Key, formulas);
                    if (i < 0) return 0;
                    double conc = Math.Max(c[i] - x * kv.Value, 0) * gamma[i];
                    q *= Math.Pow(conc, kv.Value);
                }
                return q;
            }

            // The same temperature-dependent Ksp that the caller compared against.
            double Ksp = ppt.KspAtT(T);

            // Upper bound: the reduction that exhausts the limiting ion
            double maxDelta = double.MaxValue;
            // The upper bound is the smallest c/ν over the salt's ions, with ν floored at 1.
            // Example: ion concentrations 0.01 and 0.02 with counts 1 and 2 give min(0.01, 0.01) =
            // 0.01.
            foreach (var kv in ppt.IonPatterns)
            {
                int i = KspDatabase.FindCompoundIndex(kv.Key, formulas);
                if (i >= 0) maxDelta = Math.Min(maxDelta, c[i] / Math.Max(kv.Value, 1));
            }
            // Zero when one of the salt's ions is already exhausted; nothing more can precipitate.
            if (maxDelta <= 0) return 0;

            // Bisect over [0, maxDelta] for the root of Q(x) = Ksp
            double lo = 0, hi = maxDelta * 0.9999;
            // The search stops just short of maxDelta so no ion reaches exactly zero. If Q is
            // still above Ksp there, the solver returns that bound as an almost complete removal.
            if (QAt(hi) > Ksp) return hi; // indicates complete precipitation of limiting ion

            // Q falls as x grows, so a value still above Ksp moves the lower bound up. The same
            // Tolerance limits both the gap |Q − Ksp| and the interval width. With MaxIterations
            // at zero or below, the midpoint of the starting interval is returned.
            for (int iter = 0; iter < cfg.MaxIterations; iter++)
            {
                double mid = (lo + hi) / 2.0;
                double q    = QAt(mid);
                if (Math.Abs(q - Ksp) < cfg.Tolerance) return mid;
                if (q > Ksp) lo = mid; else hi = mid;
                if (hi - lo < cfg.Tolerance) return (lo + hi) / 2.0;
            }
            return (lo + hi) / 2.0;
        }

        /// <summary>
        /// Adds the ion molar weights weighted by their counts. Example: 40 + 2 × 19 = 78 g/mol.
        /// </summary>
        private static double ComputeSolidMW(PrecipitateDefinition ppt, List<string> names, List<string> formulas, MaterialStream refStream)
        {
            double mw = 0;
            foreach (var kv in ppt.IonPatterns)
            {
                int idx = KspDatabase.FindCompoundIndex(kv.Key, formulas);
                if (idx >= 0)
                {
                    double ionMW = refStream.Phases[0].Compounds[names[idx]].ConstantProperties.Molar_Weight;
                    mw += ionMW * kv.Value;
                }
            }
            // If no ion was found, or their weights sum to zero, 100 g/mol is returned.
            return mw > 0 ? mw : 100.0;
        }

        /// <summary>pH from a charge balance over the ions in the liquid phase other than H+ and OH-.</summary>
        private static double EstimatePH(List<string> names, double[] cLiquid, double T, MaterialStream refStream)
        {
            // netCharge ends up as cation charge minus anion charge, in mol/L.
            double netCharge = 0;
            bool hasIon = false;
            for (int i = 0; i < names.Count; i++)
            {
                var cp = refStream.Phases[0].Compounds[names[i]].ConstantProperties;
                double z = cp.Charge;
                if (Math.Abs(z) < 0.5) continue;
                // H+ and OH- are recognised by charge sign and a molar-weight window, not by name.
                bool isHPlus = z > 0.5 && cp.Molar_Weight < 2;
                bool isOH = z < -0.5 && cp.Molar_Weight > 16 && cp.Molar_Weight < 18;
                if (isHPlus || isOH) continue;
                // This sums the signed charge of every ion other than H+ and OH-, so anions
                // reduce it.
                netCharge += z * cLiquid[i];
                hasIon = true;
            }
            // With no charged species other than H+ and OH-, pH is reported as NaN.
            if (!hasIon) return double.NaN;

            double kw = ComputeKw(T);
            // charge balance: H+ + cation = OH- + anion
            // approximate: H+ = (-netCharge + sqrt(netCharge^2 + 4Kw)) / 2
            double b = netCharge;
            // Positive root of h² + b·h − Kw = 0, from h + cations = Kw/h + anions. Example: b = 0
            // and Kw = 1e-14 give h = 1e-7 and pH 7; b = 1e-3 gives h ≈ 1e-11 and pH ≈ 11.
            double hConc = (-b + Math.Sqrt(b * b + 4 * kw)) / 2.0;
            return hConc > 0 ? -Math.Log10(hConc) : double.NaN;
        }

        /// <summary>
        /// Example: at 298.15 K the expression gives log Kw ≈ 13.996, so Kw ≈ 1.01e-14.
        /// </summary>
        private static double ComputeKw(double T)
        {
            // A zero, negative or NaN temperature is replaced with 298.15 K.
            if (T <= 0 || double.IsNaN(T)) T = 298.15;
            double logKw = 4471.0 / T - 6.0846 + 0.017053 * T;
            return Math.Pow(10, -logKw);
        }

        /// <summary>
        /// Clears Results, so getters return NaN and the results form shows its empty message. It
        /// also clears both outlets and tolerates unconnected ones.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            var liqOut  = GetOutletMaterialStream(0);
            var solidOut = GetOutletMaterialStream(1);
            liqOut?.ClearAllProps();
            solidOut?.ClearAllProps();
        }

        // ── IExternalUnitOperation ────────────────────────────────────────────

        public void CreateConnectors()
        {
            // Connector positions derive from the graphic's current bounds: inlets on the left
            // edge at 33% and 67% of the height, outlets on the right edge at the same heights.
            float w = GraphicObject.Width;
            float h = GraphicObject.Height;
            float x = GraphicObject.X;
            float y = GraphicObject.Y;

            // With two connectors on each side already present, they are only moved and renamed,
            // so existing connections survive. Index 0/1 must stay feed/precipitant and
            // liquid/solid, because Calculate reads them by index.
            if (GraphicObject.InputConnectors.Count == 2 && GraphicObject.OutputConnectors.Count == 2)
            {
                GraphicObject.InputConnectors[0].Position  = new DrawingTools.Point.Point(x, y + h * 0.33f);
                GraphicObject.InputConnectors[0].ConnectorName = "Feed";
                GraphicObject.InputConnectors[1].Position  = new DrawingTools.Point.Point(x, y + h * 0.67f);
                GraphicObject.InputConnectors[1].ConnectorName = "Precipitant";
                GraphicObject.OutputConnectors[0].Position = new DrawingTools.Point.Point(x + w, y + h * 0.33f);
                GraphicObject.OutputConnectors[0].ConnectorName = "Clarified Liquid";
                GraphicObject.OutputConnectors[1].Position = new DrawingTools.Point.Point(x + w, y + h * 0.67f);
                GraphicObject.OutputConnectors[1].ConnectorName = "Solid Sludge";
            }
            else
            {
                // Otherwise both lists are rebuilt from scratch; the energy connector is created
                // only on this path.
                GraphicObject.InputConnectors.Clear();
                GraphicObject.InputConnectors.Add(new Drawing.SkiaSharp.GraphicObjects.ConnectionPoint
                    { ConnectorName = "Feed", Type = ConType.ConIn, Position = new DrawingTools.Point.Point(x, y + h * 0.33f) });
                GraphicObject.InputConnectors.Add(new Drawing.SkiaSharp.GraphicObjects.ConnectionPoint
                    { ConnectorName = "Precipitant", Type = ConType.ConIn, Position = new DrawingTools.Point.Point(x, y + h * 0.67f) });
                GraphicObject.OutputConnectors.Clear();
                GraphicObject.OutputConnectors.Add(new Drawing.SkiaSharp.GraphicObjects.ConnectionPoint
                    { ConnectorName = "Clarified Liquid", Type = ConType.ConOut, Position = new DrawingTools.Point.Point(x + w, y + h * 0.33f) });
                GraphicObject.OutputConnectors.Add(new Drawing.SkiaSharp.GraphicObjects.ConnectionPoint
                    { ConnectorName = "Solid Sludge", Type = ConType.ConOut, Position = new DrawingTools.Point.Point(x + w, y + h * 0.67f) });
                GraphicObject.EnergyConnector = new Drawing.SkiaSharp.GraphicObjects.ConnectionPoint
                    { ConnectorName = "Energy", Type = ConType.ConEn, Position = new DrawingTools.Point.Point(x + 0.5f * w, y + h) };
            }
        }

        // ── Icon & drawing ────────────────────────────────────────────────────

        public override object GetIconBitmap()
            => DrawIcon(64, 64).ToBitmap();

        /// <summary>
        /// Renders a 64×64 icon and returns it as PNG bytes, disposing the image and encoded data.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using var img  = DrawIcon(64, 64);
            using var data = img.Encode(SKEncodedImageFormat.Png, 100);
            return data.ToArray();
        }

        /// <summary>
        /// Draw mode 2 draws a cached bitmap from the embedded resource, mode 1 draws the vector
        /// icon as a silhouette, and any other mode draws the plain vector icon.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            if (GraphicObject.DrawMode == 2)
            {
                if (_image == null)
                {
                    try
                    {
                        var bmp = Properties.Resources.precipitation_reactor;
                        if (bmp != null)
                        {
                            // The resource bitmap is written to a temporary PNG and decoded by
                            // SkiaSharp to produce the SKImage.
                            _imagePath = System.IO.Path.GetTempFileName();
                            bmp.Save(_imagePath, sd.Imaging.ImageFormat.Png);
                            using var fs = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open);
                            using var skb = SKBitmap.Decode(fs);
                            _image = SKImage.FromBitmap(skb);
                        }
                    }
                    catch { }
                    // If loading failed, this draw falls back to the vector icon, and the next
                    // draw tries loading again.
                    if (_image == null)
                    {
                        DrawPPTIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }
                // Removes the temporary file left by the conversion; delete errors are ignored.
                try { if (System.IO.File.Exists(_imagePath)) System.IO.File.Delete(_imagePath); } catch { }
                using var paint = new SKPaint { IsAntialias = Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High };
                canvas.DrawImage(_image, new SKRect(GraphicObject.X, GraphicObject.Y,
                    GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), paint);
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // SilhouetteMode is a shared static flag; the finally block resets it even if
                // drawing throws.
                Shared.IconDrawing.SilhouetteMode = true;
                try { DrawPPTIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height); }
                finally { Shared.IconDrawing.SilhouetteMode = false; }
            }
            else
            {
                DrawPPTIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>
        /// Draws onto a transparent bitmap with the icon at the origin, so it fills the requested
        /// size.
        /// </summary>
        private static SKImage DrawIcon(int w, int h)
        {
            using var bmp    = new SKBitmap(w, h, false);
            using var canvas = new SKCanvas(bmp);
            canvas.Clear(SKColors.Transparent);
            DrawPPTIcon(canvas, 0, 0, w, h);
            return SKImage.FromBitmap(bmp);
        }

        // CSTR-style vessel icon.
        private static void DrawPPTIcon(SKCanvas canvas, float ox, float oy, int w, int h)
        {
            // Reuses the neutralization reactor's vessel drawing with this unit's colours and a
            // settling zone.
            NeutralizationReactorUnitOperation.DrawCstr(canvas, ox, oy, w, h,
                new SKColor(175, 135, 140), new SKColor(100, 60, 65), showSettlingZone: true);
        }

        // ── Form ──────────────────────────────────────────────────────────────

        public override void DisplayEditForm()
        {
            // Opens a new editor only when none exists or the last one was disposed; otherwise it
            // brings the existing one forward.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorPrecipitationReactor { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else
            {
                _editorForm.Activate();
            }
        }

        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // Calls may come from a non-UI thread, so UpdateInfo is marshalled onto the form's
                // thread when needed.
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(() => _editorForm.UpdateInfo());
                else
                    _editorForm.UpdateInfo();
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                _editorForm.Close();
                _editorForm = null;
            }
        }

        public void PopulateEditorPanel(object ctner)
        {
            // The container must be an Eto DynamicLayout. The number format and unit system are
            // captured here and passed to the sub-forms when their buttons are clicked.
            var dl = (Eto.Forms.DynamicLayout)ctner;
            var su = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            string nf = FlowSheet.FlowsheetOptions.NumberFormat;

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(dl, "Precipitation Reactor");
            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(dl, "Mixes feed and precipitant, applies Ksp-based precipitation of sparingly soluble salts.", false);

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(dl, "Parameters");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(dl, "Edit Parameters...", null, (btn, e) => ShowPRParametersForm(nf, su));
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(dl, "Solid Precipitates...", null, (btn, e) => ShowPRSolidsForm());

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(dl, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(dl, "View Results...", null, (btn, e) => ShowPRResultsForm(nf, su));
        }

        private void CallSolverIfNeededPR()
        {
            // Edits trigger a flowsheet recalculation only when the global setting asks for it.
            if (Settings.CallSolverOnEditorPropertyChanged)
                FlowSheet.RequestCalculation(null);
        }

        private void ShowPRParametersForm(string nf, IUnitsOfMeasure su)
        {
            // The form edits Config directly, so changes take effect immediately without an OK
            // step.
            var cfg = Config;
            var cont = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(cont, "Thermal");
            WELNOLIO.UI.Shared.Common.CreateAndAddCheckBoxRow(cont, "Use Mixed Inlet Temperature", cfg.UseInletTemperature,
                (chk, e) => { cfg.UseInletTemperature = chk.Checked.GetValueOrDefault(); CallSolverIfNeededPR(); });
            // Values are shown in the selected unit system and converted back to SI on entry; text
            // that is not a valid expression is ignored.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(cont, nf, "Outlet Temperature (" + su.temperature + ")",
                cfg.OutletTemperature.ConvertFromSI(su.temperature),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.OutletTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature); CallSolverIfNeededPR(); } });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(cont, "Pressure");
            WELNOLIO.UI.Shared.Common.CreateAndAddCheckBoxRow(cont, "Use Lowest Inlet Pressure", cfg.UseInletPressure,
                (chk, e) => { cfg.UseInletPressure = chk.Checked.GetValueOrDefault(); CallSolverIfNeededPR(); });
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(cont, nf, "Fixed Outlet Pressure (" + su.pressure + ")",
                cfg.FixedPressure.ConvertFromSI(su.pressure),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.FixedPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure); CallSolverIfNeededPR(); } });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(cont, "Activity / Solver");
            // The selected index is cast straight to the enum, so the list order must match the
            // enum's numeric values.
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(cont, "Activity Coefficient Model",
                new List<string> { "Ideal", "Debye-Hückel", "Davies" }, (int)cfg.ActivityModel,
                (dd, e) => { cfg.ActivityModel = (ActivityCoefficientModel)dd.SelectedIndex; CallSolverIfNeededPR(); });
            // The entered value is truncated to an int.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(cont, "N0", "Max Iterations", cfg.MaxIterations,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.MaxIterations = (int)tb.Text.ParseExpressionToDouble(); CallSolverIfNeededPR(); } });
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(cont, nf, "Tolerance (mol/L)", cfg.Tolerance,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.Tolerance = tb.Text.ParseExpressionToDouble(); CallSolverIfNeededPR(); } });

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Precipitation Reactor — Parameters", 560, 520, cont).Show();
        }

        private void ShowPRSolidsForm()
        {
            var cfg = Config;
            var cont = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(cont, "Solid Precipitate Compound Names");
            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(cont,
                "When empty, the built-in Ksp database is used to auto-detect possible precipitates. Otherwise, only the compounds listed here are treated as solids.", false);
            // The list is shown as comma-separated text; a null list shows as empty.
            string joined = cfg.SolidCompoundNames != null ? string.Join(", ", cfg.SolidCompoundNames) : string.Empty;
            WELNOLIO.UI.Shared.Common.CreateAndAddStringEditorRow(cont, "Compounds (comma-separated)", joined,
                (tb, e) =>
                {
                    // Splits on commas or semicolons and trims each entry. Blank text gives an
                    // empty list, which Calculate treats as no filter.
                    var parts = (tb.Text ?? string.Empty)
                        .Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries)
                        .Select(p => p.Trim()).Where(p => p.Length > 0).ToList();
                    cfg.SolidCompoundNames = parts;
                    CallSolverIfNeededPR();
                });

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Precipitation Reactor — Solids", 560, 280, cont).Show();
        }

        private void ShowPRResultsForm(string nf, IUnitsOfMeasure su)
        {
            var cont = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            // With no Results (never calculated, or after DeCalculate), only a message is shown.
            if (Results == null)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(cont, "No results available. Run the simulation first.", false);
                WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Precipitation Reactor — Results", 520, 200, cont).Show();
                return;
            }
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(cont, "Outlet");
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(cont, "Liquid Outlet T", Results.OutletLiquidTemperature.ConvertFromSI(su.temperature).ToString(nf) + " " + su.temperature);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(cont, "Outlet P", Results.OutletPressure.ConvertFromSI(su.pressure).ToString(nf) + " " + su.pressure);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(cont, "Liquid Molar Flow", Results.OutletLiquidMolarFlow.ConvertFromSI(su.molarflow).ToString(nf) + " " + su.molarflow);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(cont, "Solid Mass Flow", Results.OutletSolidMassFlow.ConvertFromSI(su.massflow).ToString(nf) + " " + su.massflow);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(cont, "Estimated pH", Results.EstimatedPH.ToString(nf));
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(cont, "Ionic Strength (mol/L)", Results.IonicStrength.ToString(nf));

            if (Results.PrecipitateResults != null && Results.PrecipitateResults.Count > 0)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(cont, "Precipitate Analysis");
                foreach (var pr in Results.PrecipitateResults)
                {
                    // Ratios above 1e6 are shown as ">1e6". Mass is multiplied by 3600 to turn
                    // kg/s into kg/h.
                    var sr = pr.SupersaturationRatio > 1e6 ? ">1e6" : pr.SupersaturationRatio.ToString("G4");
                    WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(cont, pr.SolidName ?? "",
                        $"Q/Ksp={sr}  Ppt'd: {pr.PrecipitatedMoles:G4} mol/s ({pr.PrecipitatedMass * 3600:G4} kg/h)");
                }
            }
            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Precipitation Reactor — Results", 620, 560, cont).Show();
        }

        // ── Serialisation ─────────────────────────────────────────────────────

        public override object CloneJSON()
        {
            // Cloning by a JSON round trip; JsonIgnore members such as Results and the editor form
            // are not copied.
            return JsonConvert.DeserializeObject<PrecipitationReactorUnitOperation>(JsonConvert.SerializeObject(this));
        }

        public override object CloneXML()
        {
            // Cloning goes through SaveData and LoadData, so it is subject to the same access
            // check as saving.
            var newobj = new PrecipitationReactorUnitOperation();
            newobj.LoadData(SaveData());
            return newobj;
        }

        public override List<XElement> SaveData()
        {
            // Saving throws when the access level is below 3, which also makes CloneXML fail.
            if (Support.Initialization.GetAccessLevel() < 3)
                throw new Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.");

            // Base-class elements come first, then this object's serializable properties.
            var elements = base.SaveData();
            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return elements;
        }

        public override bool LoadData(List<XElement> data)
        {
            // The base data is loaded first; the return value reflects only this class's
            // deserialization.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        /// <summary>
        /// The type name is ignored; a fresh default instance is always returned.
        /// </summary>
        public object ReturnInstance(string typename)
            => new PrecipitationReactorUnitOperation();

        // ── IExternalUnitOperation — properties (so VBA / scripts can drive the UO) ──

        private static readonly string[] _inputProps = new[]
        {
            "Use Inlet Temperature",
            "Outlet Temperature",
            "Use Inlet Pressure",
            "Fixed Pressure",
            "Activity Coefficient Model"
        };
        /// <summary>
        /// These names must match the case labels in GetPropertyValue and GetPropertyUnit exactly.
        /// </summary>
        private static readonly string[] _outputProps = new[]
        {
            "Outlet Liquid Temperature",
            "Outlet Pressure",
            "Outlet Liquid Molar Flow",
            "Solid Mass Flow",
            "Estimated pH",
            "Ionic Strength"
        };

        /// <summary>
        /// WR and ALL both return only the writable inputs; RO returns the outputs; any other type
        /// returns an empty array.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            switch (proptype)
            {
                case PropertyType.WR:
                case PropertyType.ALL:
                    return _inputProps;
                case PropertyType.RO:
                    return _outputProps;
                default:
                    return Array.Empty<string>();
            }
        }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            // The unit system must be castable to Units. Config values are stored in SI and
            // converted on the way out.
            var units = (Units)su;
            switch (prop)
            {
                case "Use Inlet Temperature":      return Config.UseInletTemperature;
                case "Outlet Temperature":         return Converter.ConvertFromSI(units.temperature, Config.OutletTemperature);
                case "Use Inlet Pressure":         return Config.UseInletPressure;
                case "Fixed Pressure":             return Converter.ConvertFromSI(units.pressure, Config.FixedPressure);
                // The activity model is returned as its integer value, the same form
                // SetPropertyValue accepts.
                case "Activity Coefficient Model": return (int)Config.ActivityModel;
                // The outputs read as NaN until a calculation has produced Results.
                case "Outlet Liquid Temperature":  return Converter.ConvertFromSI(units.temperature, Results?.OutletLiquidTemperature ?? double.NaN);
                case "Outlet Pressure":            return Converter.ConvertFromSI(units.pressure, Results?.OutletPressure ?? double.NaN);
                case "Outlet Liquid Molar Flow":   return Converter.ConvertFromSI(units.molarflow, Results?.OutletLiquidMolarFlow ?? double.NaN);
                case "Solid Mass Flow":            return Converter.ConvertFromSI(units.massflow, Results?.OutletSolidMassFlow ?? double.NaN);
                case "Estimated pH":               return Results?.EstimatedPH   ?? double.NaN;
                case "Ionic Strength":             return Results?.IonicStrength ?? double.NaN;
                default: return base.GetPropertyValue(prop, su);
            }
        }

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var units = (Units)su;
            // propval is converted to a double only for the numeric properties, so the yes/no
            // ones take "false" as text.
            double d() => propval is double dd ? dd : System.Convert.ToDouble(propval);
            // Names not handled here go to the base class, which also handles its own properties.
            switch (prop)
            {
                case "Use Inlet Temperature":      Config.UseInletTemperature = System.Convert.ToBoolean(propval); return true;
                case "Outlet Temperature":         Config.OutletTemperature   = Converter.ConvertToSI(units.temperature, d());   return true;
                case "Use Inlet Pressure":         Config.UseInletPressure    = System.Convert.ToBoolean(propval); return true;
                case "Fixed Pressure":             Config.FixedPressure       = Converter.ConvertToSI(units.pressure, d());       return true;
                // The value goes through double and int to the enum, so 2.0 selects the enum
                // member with value 2.
                case "Activity Coefficient Model": Config.ActivityModel       = (ActivityCoefficientModel)(int)d();               return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        /// <summary>
        /// pH, ionic strength, the flags and the model have no unit here and fall through to the
        /// base class.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var units = (Units)su;
            switch (prop)
            {
                case "Outlet Temperature":
                case "Outlet Liquid Temperature": return units.temperature;
                case "Fixed Pressure":
                case "Outlet Pressure":    return units.pressure;
                case "Outlet Liquid Molar Flow": return units.molarflow;
                case "Solid Mass Flow":    return units.massflow;
                default: return base.GetPropertyUnit(prop, su);
            }
        }
    }
}
