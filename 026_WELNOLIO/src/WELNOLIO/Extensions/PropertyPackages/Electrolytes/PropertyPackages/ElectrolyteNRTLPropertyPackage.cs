/*
 * Supplies a liquid-phase activity model and a chemical-equilibrium setup for aqueous electrolyte
 * systems, together with its editor windows, saving and cloning. RunPostMaterialStreamSetRoutine
 * must run first, because it fills ConstProps, the species list of the activity model and the
 * equilibrium caches that every later call reads. DW_CalcFugCoeff uses that species list, sets the
 * scalar parameters and the temperature-dependent solvent–ion taus on a fresh model, and turns the
 * returned ln(gamma) values into per-phase coefficients. Both CalculateChemicalEquilibria
 * overloads build an EquilibriumSystem from the cached species, tau pairs, cation–cation taus and
 * flowsheet reactions, then return its Solve result.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;
using Eto.Forms;
using WELNOLIO;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.GlobalSettings;
using WELNOLIO.UI.Shared;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages
{
    /// <summary>
    /// Electrolyte property package built on BaseElectrolytePropertyPackage; its interop Guid is
    /// the same string as ClassId.
    /// </summary>
    [System.Serializable]
    [System.Runtime.InteropServices.Guid("1449faa2-67c0-4a07-bb52-86684bbc137b")]
    public class ElectrolyteNRTLPropertyPackage : BaseElectrolytePropertyPackage
    {
        /// <summary>
        /// Must stay equal to the Guid attribute above so both identifiers name the same class.
        /// </summary>
        public const string ClassId = "1449faa2-67c0-4a07-bb52-86684bbc137b";

        public bool UseCustomParameters { get; set; }
        public string CustomParametersJson { get; set; } = "";
        /// <summary>
        /// Nonrandomness factor copied into the activity model in DW_CalcFugCoeff and into
        /// sys.ENRTL in both equilibrium overloads.
        /// </summary>
        public double ModelAlpha { get; set; } = 0.2;
        /// <summary>
        /// Dielectric constant handed to the same two places as ModelAlpha.
        /// </summary>
        public double ModelDielectricConstant { get; set; } = 78.54;
        /// <summary>
        /// Solvent density handed to the same two places as ModelAlpha.
        /// </summary>
        public double ModelSolventDensity { get; set; } = 997.0;
        public double ModelDHClosestApproach { get; set; } = 14.9;

        /// <summary>
        /// Constant properties in the order used to index Vx in DW_CalcFugCoeff; stays null until
        /// RunPostMaterialStreamSetRoutine runs.
        /// </summary>
        private List<ICompoundConstantProperties> ConstProps;

        /// <summary>
        /// Replaced by a new instance on every liquid call of DW_CalcFugCoeff; only its Species
        /// list carries over from one call to the next.
        /// </summary>
        private ElectrolyteNRTL.ENRTLModel Model = new ElectrolyteNRTL.ENRTLModel();

        // ---------------------------------------------------------------
        // Equilibrium cache — rebuilt in RunPostMaterialStreamSetRoutine
        // ---------------------------------------------------------------

        /// Represents a species with a pre-resolved equilibrium type.
        private sealed class ResolvedSpecies
        {
            /// <summary>
            /// Species name; tau pairs, presence screening and reaction stoichiometry all match on
            /// it, ignoring case.
            /// </summary>
            public string Name { get; init; }
            public EquilibriumSolver.SpeciesType Type { get; init; }
            public EquilibriumSolver.Phase Phase { get; init; }
            public int Charge { get; init; }
            public double MolarWeight { get; init; }
            public double DeltaGf0 { get; init; }   // J/mol at 25 °C
            /// <summary>
            /// Set to the stream mole fraction, floored at 1e-20, when the cache is built; the (T,
            /// P) equilibrium overload uses it as the starting amount.
            /// </summary>
            public double Amount { get; init; }      // default initial amount

            public bool IsSolid => Phase == EquilibriumSolver.Phase.Solid;
            public bool IsGas => Phase == EquilibriumSolver.Phase.Gas;
        }

        /// <summary>
        /// One entry per database salt whose cation and anion both resolve to flowsheet species;
        /// Salt is the key passed to GetTauAtT.
        /// </summary>
        private sealed class ResolvedTauPair
        {
            public string SolventName { get; init; }
            public string CationName { get; init; }
            public string AnionName { get; init; }
            public string Salt { get; init; }
        }

        /// <summary>
        /// Cation–cation taus copied from the database while the cache is built; unlike solvent–ion
        /// taus, they do not change with temperature.
        /// </summary>
        private sealed class ResolvedCrossEE
        {
            public string Cation1Name { get; init; }
            public string Cation2Name { get; init; }
            public double Tau12 { get; init; }
            public double Tau21 { get; init; }
        }

        /// <summary>
        /// Holds the stoichiometry copied when the cache is built and the flowsheet reaction
        /// itself, so K can be evaluated again at each call's temperature.
        /// </summary>
        private sealed class ResolvedReaction
        {
            public string Name { get; init; }
            public EquilibriumSolver.ReactionType Type { get; init; }
            public Dictionary<string, double> Stoich { get; init; }
            public IReaction DwReaction { get; init; }
        }

        /// <summary>
        /// Stays null when the parameter set cannot be loaded, and every tau override is then
        /// skipped.
        /// </summary>
        private ENRTLData.ENRTLDatabase _equilDb;
        private string _equilSolventName;
        /// <summary>
        /// Ordered like the stream's compound list when the cache was built; the x overload of
        /// CalculateChemicalEquilibria expects its array in this order.
        /// </summary>
        private List<ResolvedSpecies> _equilSpecies = new List<ResolvedSpecies>();
        private List<ResolvedTauPair> _equilTauPairs = new List<ResolvedTauPair>();
        private List<ResolvedCrossEE> _equilCrossEE = new List<ResolvedCrossEE>();
        private List<ResolvedReaction> _equilReactions = new List<ResolvedReaction>();

        // ---------------------------------------------------------------
        // Constructors
        // ---------------------------------------------------------------
        public ElectrolyteNRTLPropertyPackage(bool comode) : base(comode)
        {
            // Both constructors set the same display name and description; this one also forwards
            // comode to the base class.
            ComponentName = "Electrolyte NRTL (Aqueous Electrolytes)";
            ComponentDescription = "Electrolyte NRTL model";
        }

        public ElectrolyteNRTLPropertyPackage()
        {
            ComponentName = "Electrolyte NRTL (Aqueous Electrolytes)";
            ComponentDescription = "Electrolyte NRTL model";
        }

        // ---------------------------------------------------------------
        // UI
        // ---------------------------------------------------------------
        public override void DisplayEditingForm()
        {
            // When the CAPE-OPEN setting is on, no form is shown.
            if (Settings.CAPEOPENMode) return;
            var form = new Forms.FormENRTLEditor { PropertyPackage = this };
            form.ShowDialog();
        }

        // ---------------------------------------------------------------
        // Cross-platform UI (Eto.Forms)
        // ---------------------------------------------------------------

        public override bool ImplementsCrossPlatformEditor => true;

        public override void PopulateCrossPlatformEditor(object container)
        {
            // The container must be an Eto DynamicLayout, or the cast throws.
            var layout = (DynamicLayout)container;
            Common.CreateAndAddLabelRow(layout, "Electrolyte NRTL Property Package");
            Common.CreateAndAddDescriptionRow(layout, "Chen & Evans (1986) electrolyte NRTL model with Pitzer-Debye-Hückel long-range contribution. Click below to edit the full set of parameter tables (water-electrolyte, temperature-dependence, electrolyte-electrolyte) and scalar model parameters.", false);
            // The handler catches any failure in building the editor and shows it in a message
            // box, so the error does not leave the click handler.
            Common.CreateAndAddButtonRow(layout, "Open eNRTL Parameter Editor...", null, (sender, e) =>
            {
                try
                {
                    var editor = new FormsEto.FormENRTLEditorEto(this);
                    editor.Show();
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Failed to open editor:\n\n" + ex.Message, "Error", MessageBoxType.Error);
                }
            });
        }

        /// <summary>
        /// Returns the form without showing it, unlike DisplayEditingForm, and does not check the
        /// CAPE-OPEN setting.
        /// </summary>
        public override System.Windows.Forms.Form GetEditingForm()
        {
            var form = new Forms.FormENRTLEditor
            {
                PropertyPackage = this
            };
            return form;
        }

        public override object ReturnInstance(string typename)
        {
            // The typename argument is ignored; a new default-constructed package is always
            // returned.
            return new ElectrolyteNRTLPropertyPackage();
        }

        public override List<XElement> SaveData()
        {
            // Throws when the access level reported by Support.Initialization is below 3;
            // otherwise the base data is returned unchanged.
            if (Support.Initialization.GetAccessLevel() < 3)
                throw new Exception("[" + ComponentName + "] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.");
            return base.SaveData();
        }
        /// <summary>
        /// Clones the package by round-tripping its state through SaveData/LoadData.
        /// </summary>
        public override WELNOLIO.Thermodynamics.PropertyPackages.PropertyPackage Clone()
        {
            // Calls base.SaveData directly, so cloning does not go through the access-level check
            // in this class's SaveData override.
            var data = base.SaveData();
            var cloned = (WELNOLIO.Thermodynamics.PropertyPackages.PropertyPackage)System.Activator.CreateInstance(GetType());
            cloned.LoadData(data);
            // A new UniqueID keeps the clone from sharing the source package's identifier.
            cloned.UniqueID = "PP-" + Guid.NewGuid().ToString();
            return cloned;
        }

        /// <summary>Rebuilds species/tau/reaction caches whenever the flowsheet topology changes.</summary>
        public override void RunPostMaterialStreamSetRoutine()
        {
            // The base routine runs first; after it, constant properties and stream compounds are
            // read again.
            base.RunPostMaterialStreamSetRoutine();

            // Refreshed here, before the cache is built, because BuildEquilibriumCache returns
            // early when this list is null or empty.
            ConstProps = DW_GetConstantProperties();

            // ── Legacy model builder (species list für CalculateActivityCoefficients) ──
            var compList = CurrentMaterialStream.Phases[0].Compounds.Values.ToList();
            // Only the solvent, cations and anions are added; zero-charge compounds other than the
            // solvent are left out, so DW_CalcFugCoeff gives them gamma 1.
            Model.Species = new List<ElectrolyteNRTL.Species>();
            // The solvent is recognized only by the names Water or H2O, ignoring case, and it wins
            // over the charge checks below.
            var solventNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "Water", "H2O" };
            foreach (var c in compList)
            {
                var charge = c.ConstantProperties.Charge;
                if (solventNames.Contains(c.Name))
                    Model.Species.Add(new ElectrolyteNRTL.Species(c.Name, ElectrolyteNRTL.SpeciesType.Solvent, 0, c.MoleFraction.GetValueOrDefault()));
                else if (charge < 0)
                    Model.Species.Add(new ElectrolyteNRTL.Species(c.Name, ElectrolyteNRTL.SpeciesType.Anion, charge, c.MoleFraction.GetValueOrDefault()));
                else if (charge > 0)
                    Model.Species.Add(new ElectrolyteNRTL.Species(c.Name, ElectrolyteNRTL.SpeciesType.Cation, charge, c.MoleFraction.GetValueOrDefault()));
            }

            // ── Equilibrium cache ──
            BuildEquilibriumCache();
        }

        // ---------------------------------------------------------------
        // Fugacity coefficients
        // ---------------------------------------------------------------
        public override double[] DW_CalcFugCoeff(Array Vx, double T, double P, State st)
        {
            // n is the last index, so every loop below runs from 0 to n inclusive over Vx and
            // ConstProps, which must have the same length.
            int n = Vx.Length - 1;
            var auto_i = new double[n + 1];
            var activcoeff = new double[n + 1];
            var TCvector = RET_VTC();

            if (st == State.Liquid)
            {
                // Only Water, Monoethanolamine and Diethanolamine count as solvent mass;
                // Molar_Weight / 1000 turns each mole-based term into a mass.
                double sol_mass = 0.0;
                for (int k = 0; k <= n; k++)
                {
                    var cname = ConstProps[k].Name;
                    if (cname == "Water" || cname == "Monoethanolamine" || cname == "Diethanolamine")
                        sol_mass += (double)Vx.GetValue(k) * ConstProps[k].Molar_Weight / 1000.0;
                }
                // Example: water at Vx = 0.9 with Molar_Weight 18.015 gives sol_mass 0.016214; an
                // ion at Vx = 0.01 then gets x = 0.01 / 0.016214 ≈ 0.617. With no solvent mass,
                // every x is 0.
                var x = new double[n + 1];
                for (int k = 0; k <= n; k++)
                    x[k] = sol_mass > 0.0 ? (double)Vx.GetValue(k) / sol_mass : 0.0;

                // The model takes this call's composition (Vx) and the package's parameters: α, ε,
                // density and, as the flash, the taus at T of the salts whose two ions are present,
                // set afresh on each call. Coefficients come back as ln(gamma) keyed by species name.
                var cnames = ConstProps.Select(s => s.Name).ToList();
                // A new model clears taus set in earlier calls while keeping the same Species
                // objects, whose mole fractions are overwritten just below.
                Model = new ElectrolyteNRTL.ENRTLModel { Species = Model.Species };
                foreach (var sp in Model.Species)
                    sp.MoleFraction = (double)Vx.GetValue(cnames.IndexOf(sp.Name));
                // A species counts as present above 1e-10 mole fraction; the solvent always
                // counts, so solvent–ion taus hinge only on the ions.
                var present = new HashSet<string>(Model.Species.Where(s => s.MoleFraction > 1e-10 || s.IsSolvent).Select(s => s.Name), StringComparer.OrdinalIgnoreCase);
                Model.Alpha = ModelAlpha;
                Model.DielectricConstant = ModelDielectricConstant;
                Model.SolventDensity = ModelSolventDensity;
                // With no database, the loop runs over an empty list and the model keeps its
                // default taus.
                foreach (var pair in _equilDb != null ? _equilTauPairs : new List<ResolvedTauPair>())
                {
                    // A salt's taus apply only when both of its ions are present in this
                    // composition.
                    if (!present.Contains(pair.CationName) || !present.Contains(pair.AnionName)) continue;
                    // Unlike the equilibrium overloads, this lookup has no try/catch, so a failure
                    // here leaves DW_CalcFugCoeff.
                    var tr = _equilDb.GetTauAtT(pair.Salt, T);
                    foreach (var ion in new[] { pair.CationName, pair.AnionName })
                    {
                        // The cation and the anion both get the salt's TauWaterCa in the
                        // solvent-to-ion direction and TauCaWater back; when an ion belongs to
                        // several present salts, the last matching pair sets its values.
                        Model.SetTau(pair.SolventName, ion, tr.TauWaterCa);
                        Model.SetTau(ion, pair.SolventName, tr.TauCaWater);
                    }
                }
                // Returns ln(gamma) keyed by species name; the values are exponentiated below.
                var gc = Model.CalculateActivityCoefficients(T);
                // Starting from ones leaves gamma 1 for every component the model does not return.
                auto_i = RET_UnitaryVector();
                for (int k = 0; k < gc.Count; k++)
                {
                    // The index into gc follows Model.Species order, and the name locates the
                    // matching slot in ConstProps order.
                    int l = cnames.IndexOf(Model.Species[k].Name);
                    auto_i[l] = Math.Exp(gc[Model.Species[k].Name]);
                }

                // Ions and salts use x·gamma, components at or above their critical temperature
                // use a Henry constant over P, and every other component uses gamma·Psat/P.
                for (int i = 0; i <= n; i++)
                {
                    if (ConstProps[i].IsIon || ConstProps[i].IsSalt)
                    {
                        // Ions: fugacity coefficient = x_i · γ_i (Poynting ≈ 1 at low P)
                        activcoeff[i] = x[i] * auto_i[i];
                    }
                    else if (T / TCvector[i] >= 1.0)
                    {
                        // Supercritical: use Henry correlations
                        string cname_i = ConstProps[i].Name;
                        if (cname_i == "Hydrogen sulfide")
                        {
                            // The exponential correlation for this component is divided by P to
                            // give its coefficient.
                            activcoeff[i] = Math.Exp(358.138 - 13236.8 / T - 55.0551 * Math.Log(T) + 0.059565 * T) / P;
                        }
                        else if (cname_i == "Carbon dioxide")
                        {
                            activcoeff[i] = Math.Exp(170.7126 - 8477.711 / T - 21.95743 * Math.Log(T) + 0.005781 * T) / P;
                        }
                        else
                        {
                            // Other supercritical components use the Henry constant from
                            // AUX_KHenry, looked up by component name.
                            activcoeff[i] = AUX_KHenry(RET_VNAMES()[i], T) / P;
                        }
                    }
                    else
                    {
                        // Example: gamma 1.0, vapor pressure 3170 and P 101325 give 0.0313.
                        activcoeff[i] = auto_i[i] * AUX_PVAPi(i, T) / P;
                    }
                }
            }
            else if (st == State.Vapor)
            {
                // Ions and salts get 1e10 in the vapor, so they hold almost no share of it, while
                // every other component is treated as ideal with 1.
                for (int i = 0; i <= n; i++)
                    activcoeff[i] = (ConstProps[i].IsIon || ConstProps[i].IsSalt) ? 1e10 : 1.0;
            }
            else if (st == State.Solid)
            {
                // Uses exp(−EnthalpyOfFusionAtTf/(0.00831447·T)·(1 − T/Tf)); it is 1 at T = Tf and
                // below 1 under Tf for a positive enthalpy, and components whose
                // TemperatureOfFusion is 0 get 1.
                for (int i = 0; i <= n; i++)
                    activcoeff[i] = ConstProps[i].TemperatureOfFusion != 0.0
                        ? Math.Exp(-ConstProps[i].EnthalpyOfFusionAtTf / (0.00831447 * T) * (1.0 - T / ConstProps[i].TemperatureOfFusion))
                        : 1.0;
            }

            // States other than Liquid, Vapor and Solid fall through and return all zeros.
            return activcoeff;
        }

        // ---------------------------------------------------------------
        // IEquilibriumPropertyPackage — full WELNOLIO integration
        // ---------------------------------------------------------------

        /// <inheritdoc/>
        public override EquilibriumSolver.EquilibriumResult CalculateChemicalEquilibria(
            double T, double P)
        {
            // Pressure is P divided by 1e5 and floored at 1e-6, so 101325 becomes 1.01325 and zero
            // or negative P becomes 1e-6.
            var sys = new EquilibriumSolver.EquilibriumSystem
            {
                Temperature          = T,
                Pressure             = Math.Max(P / 1e5, 1e-6),
                ActivityModel        = EquilibriumSolver.ActivityModel.ENRTL,
                Verbose              = false,
                SuppressPrecipitation = SuppressPrecipitation
            };

            // These are the same scalar values DW_CalcFugCoeff gives its model, so both paths use
            // one parameter set.
            sys.ENRTL.Alpha             = ModelAlpha;
            sys.ENRTL.DielectricConstant = ModelDielectricConstant;
            sys.ENRTL.SolventDensity    = ModelSolventDensity;

            // ── 1. Species ────────────────────────────────────────────────
            foreach (var sp in _equilSpecies)
            {
                // Amounts come from the cache, which holds the stream mole fractions from the last
                // rebuild; species at or below 1e-15 are added but flagged as not present.
                var chemSp = new EquilibriumSolver.ChemSpecies(
                    sp.Name, sp.Type, sp.Phase, sp.Charge, sp.MolarWeight)
                {
                    Amount  = sp.Amount,
                    Present = sp.Amount > 1e-15,
                    DeltaGf0 = sp.DeltaGf0
                };
                sys.AddSpecies(chemSp);
            }

            // Total liquid moles for mole-fraction screening (tau overrides)
            double liquidSum = _equilSpecies.Sum(s => s.Amount) + 1e-30;

            // Shares are taken against the sum of all cached amounts plus 1e-30, so an all-zero
            // cache does not divide by zero; the solvent is always kept.
            var presentNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (var sp in _equilSpecies)
                if (sp.Amount / liquidSum > 1e-10 || sp.Type == EquilibriumSolver.SpeciesType.Solvent)
                    presentNames.Add(sp.Name);

            // ── 2. NRTL tau overrides for all electrolyte pairs present ──
            if (_equilDb != null)
            {
                // Water–cation and water–anion taus from solid tau curve DB
                foreach (var pair in _equilTauPairs)
                {
                    // A salt's solvent–ion taus are set only when both of its ions are present;
                    // every value is read at the current temperature.
                    if (!presentNames.Contains(pair.CationName) ||
                        !presentNames.Contains(pair.AnionName)) continue;
                    try
                    {
                        var tr = _equilDb.GetTauAtT(pair.Salt, T);
                        sys.ENRTL.SetTau(pair.SolventName, pair.CationName, tr.TauWaterCa);
                        sys.ENRTL.SetTau(pair.CationName,  pair.SolventName, tr.TauCaWater);
                        sys.ENRTL.SetTau(pair.SolventName, pair.AnionName,  tr.TauWaterCa);
                        sys.ENRTL.SetTau(pair.AnionName,   pair.SolventName, tr.TauCaWater);
                    }
                    catch { /* tau not found for this T range — keep defaults */ }
                }

                // Cation–cation cross-interaction taus from EE-tau curve DB
                // Supports multi-valent cations (Ca2+, Fe3+, etc.)
                foreach (var ee in _equilCrossEE)
                {
                    if (!presentNames.Contains(ee.Cation1Name) ||
                        !presentNames.Contains(ee.Cation2Name)) continue;
                    // Both directions are set from the cached values; the pair is skipped unless
                    // both cations are present.
                    sys.ENRTL.SetTau(ee.Cation1Name, ee.Cation2Name, ee.Tau12);
                    sys.ENRTL.SetTau(ee.Cation2Name, ee.Cation1Name, ee.Tau21);
                }
            }

            // ── 3. Reactions ──────────────────────────────────────────────
            foreach (var rxn in _equilReactions)
            {
                // K is evaluated at this call's temperature through the flowsheet reaction, with
                // this package passed as the property package.
                double K;
                try
                {
                    // EvaluateK gives K itself; it is converted to log10 below.
                    K = rxn.DwReaction.EvaluateK(T, (WELNOLIO.Interfaces.IPropertyPackage)this);
                }
                catch
                {
                    continue;
                }
                // A reaction whose K is zero, negative, NaN or infinite is left out, because log10
                // needs a positive finite value; the same happens when EvaluateK throws.
                if (K <= 0 || double.IsNaN(K) || double.IsInfinity(K)) continue;
                // Example: K = 1e-14 gives log10K = -14, the value the solver's Reaction receives.
                double log10K = Math.Log10(K);

                var r = new EquilibriumSolver.Reaction(rxn.Name, rxn.Type, log10K);
                foreach (var kv in rxn.Stoich)
                    r.Stoich[kv.Key] = kv.Value;
                sys.AddReaction(r);
            }

            // The solver's result is returned as is; no cached state is changed by this call.
            return sys.Solve();
        }

        /// <inheritdoc/>
        public override EquilibriumSolver.EquilibriumResult CalculateChemicalEquilibria(
            double T, double P, double[] x)
        {
            // An empty cache means RunPostMaterialStreamSetRoutine has not run, or that it found
            // no compounds or constant properties.
            if (_equilSpecies == null || _equilSpecies.Count == 0)
                throw new InvalidOperationException(
                    "Cache não inicializado. Chame RunPostMaterialStreamSetRoutine() primeiro.");
            // x is matched to cached species by position, so its length must equal the species
            // count.
            if (x == null || x.Length != _equilSpecies.Count)
                throw new ArgumentException(
                    $"x deve ter {_equilSpecies.Count} elementos (um por espécie no cache).", nameof(x));

            // Determine solvent amount (H2O default 55.51 mol/kg × x_H2O)
            int solventIdx = _equilSpecies.FindIndex(s => s.Type == EquilibriumSolver.SpeciesType.Solvent);
            // Without a solvent entry, xSolvent is 0 and the scale falls back to 1.
            double xSolvent = solventIdx >= 0 ? x[solventIdx] : 0.0;
            // Example: xSolvent = 0.9 gives 1 / (0.018015·0.9) ≈ 61.68, so a species at x = 0.01
            // gets about 0.617; an x of zero or nearly zero for the solvent keeps the scale at 1.
            double molScale = xSolvent > 1e-15 ? 1.0 / (0.018015 * xSolvent) : 1.0;

            // Built the same way as in the (T, P) overload; only the species amounts and the
            // presence screening differ.
            var sys = new EquilibriumSolver.EquilibriumSystem
            {
                Temperature           = T,
                Pressure              = Math.Max(P / 1e5, 1e-6),
                ActivityModel         = EquilibriumSolver.ActivityModel.ENRTL,
                Verbose               = false,
                SuppressPrecipitation = SuppressPrecipitation
            };

            sys.ENRTL.Alpha              = ModelAlpha;
            sys.ENRTL.DielectricConstant = ModelDielectricConstant;
            sys.ENRTL.SolventDensity     = ModelSolventDensity;

            // Add species using caller-supplied mole amounts
            for (int i = 0; i < _equilSpecies.Count; i++)
            {
                var sp = _equilSpecies[i];
                double amt = molScale * x[i];   // mole fraction to mol per kg solvent
                // Amount is floored at 1e-20, but Present tests the unfloored value, so zero or
                // negative entries still go in, flagged as absent.
                var chemSp = new EquilibriumSolver.ChemSpecies(
                    sp.Name, sp.Type, sp.Phase, sp.Charge, sp.MolarWeight)
                {
                    Amount   = Math.Max(amt, 1e-20),
                    Present  = amt > 1e-15,
                    DeltaGf0 = sp.DeltaGf0
                };
                sys.AddSpecies(chemSp);
            }

            // Screen species for tau overrides
            var presentNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            // Screening uses the raw x values against 1e-10, not the scaled amounts; the solvent
            // is always kept.
            for (int i = 0; i < _equilSpecies.Count; i++)
                if (x[i] > 1e-10 || _equilSpecies[i].Type == EquilibriumSolver.SpeciesType.Solvent)
                    presentNames.Add(_equilSpecies[i].Name);

            // NRTL tau overrides — electrolyte only
            if (_equilDb != null)
            {
                // A tau lookup that throws is skipped and leaves the solver's defaults for that
                // salt.
                foreach (var pair in _equilTauPairs)
                {
                    if (!presentNames.Contains(pair.CationName) ||
                        !presentNames.Contains(pair.AnionName)) continue;
                    try
                    {
                        var tr = _equilDb.GetTauAtT(pair.Salt, T);
                        sys.ENRTL.SetTau(pair.SolventName, pair.CationName, tr.TauWaterCa);
                        sys.ENRTL.SetTau(pair.CationName,  pair.SolventName, tr.TauCaWater);
                        sys.ENRTL.SetTau(pair.SolventName, pair.AnionName,  tr.TauWaterCa);
                        sys.ENRTL.SetTau(pair.AnionName,   pair.SolventName, tr.TauCaWater);
                    }
                    catch { }
                }
                // The cation–cation taus are the fixed values cached for pairs whose two cations
                // are both present.
                foreach (var ee in _equilCrossEE)
                {
                    if (!presentNames.Contains(ee.Cation1Name) ||
                        !presentNames.Contains(ee.Cation2Name)) continue;
                    sys.ENRTL.SetTau(ee.Cation1Name, ee.Cation2Name, ee.Tau12);
                    sys.ENRTL.SetTau(ee.Cation2Name, ee.Cation1Name, ee.Tau21);
                }
            }

            // Reactions
            foreach (var rxn in _equilReactions)
            {
                // The same K filtering as the (T, P) overload applies: a throw or a non-positive,
                // non-finite K drops the reaction.
                double K;
                try { K = rxn.DwReaction.EvaluateK(T, (WELNOLIO.Interfaces.IPropertyPackage)this); }
                catch { continue; }
                if (K <= 0 || double.IsNaN(K) || double.IsInfinity(K)) continue;
                var r = new EquilibriumSolver.Reaction(rxn.Name, rxn.Type, Math.Log10(K));
                foreach (var kv in rxn.Stoich) r.Stoich[kv.Key] = kv.Value;
                sys.AddReaction(r);
            }

            // Nothing else the solver reports is checked; its result goes back as is.
            return sys.Solve();
        }

        // ── Reaction type classifier ─────────────────────────────────────────

        /// <summary>
        /// Classifies a WELNOLIO equilibrium reaction based on which species it involves.
        /// Priority: Precipitation (solid salt) > VLE (gas) > AcidBase (H+/OH−) > Complexation (default).
        /// </summary>
        private static EquilibriumSolver.ReactionType ClassifyEquilibriumReaction(
            System.Collections.Generic.IEnumerable<string> compNames,
            System.Collections.Generic.IEnumerable<ResolvedSpecies> systemSpecies)
        {
            // Names are keyed ignoring case; duplicate names make ToDictionary throw, and the
            // caller's try block then drops the rest of the reactions.
            var byName = systemSpecies
                .ToDictionary(s => s.Name, StringComparer.OrdinalIgnoreCase);

            // Reaction components missing from the species list are ignored when looking for
            // solids or gases.
            bool hasSolid = compNames.Any(k => byName.TryGetValue(k, out var s) && s.IsSolid);
            bool hasGas = compNames.Any(k => byName.TryGetValue(k, out var s) && s.IsGas);
            // Acid–base detection is by name only: H+, H3O+ or OH-, ignoring case.
            bool hasProton = compNames.Any(k =>
                k.Equals("H+", StringComparison.OrdinalIgnoreCase) ||
                k.Equals("H3O+", StringComparison.OrdinalIgnoreCase) ||
                k.Equals("OH-", StringComparison.OrdinalIgnoreCase));

            // Checks run in order, so a reaction with both a solid and H+ is classed as
            // Precipitation.
            if (hasSolid) return EquilibriumSolver.ReactionType.Precipitation;
            if (hasGas) return EquilibriumSolver.ReactionType.VLE;
            if (hasProton) return EquilibriumSolver.ReactionType.AcidBase;
            return EquilibriumSolver.ReactionType.Complexation;
        }

        // ---------------------------------------------------------------
        // Equilibrium cache builder — called from RunPostMaterialStreamSetRoutine
        // ---------------------------------------------------------------
        private void BuildEquilibriumCache()
        {
            // Every cache is reset before any work, so an early return or a caught failure leaves
            // it empty or partly filled, never holding data from an earlier stream.
            _equilDb = null;
            _equilSolventName = "Water";
            _equilSpecies = new List<ResolvedSpecies>();
            _equilTauPairs = new List<ResolvedTauPair>();
            _equilCrossEE = new List<ResolvedCrossEE>();
            _equilReactions = new List<ResolvedReaction>();

            // An empty cache leaves DW_CalcFugCoeff without tau overrides and makes the x overload
            // throw.
            if (ConstProps == null || ConstProps.Count == 0) return;

            // Any null along the chain from stream to compound list yields null and stops the
            // build.
            var flowCompounds = CurrentMaterialStream?.Phases?[0]?.Compounds?.Values?.ToList();
            if (flowCompounds == null || flowCompounds.Count == 0) return;
            int nComp = flowCompounds.Count;

            // 1. Formula lookup: compound name → formula string
            var formulaMap = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            // Only the shorter of the two lists is covered; a null formula is stored as an empty
            // string, which the ion maps below ignore.
            for (int i = 0; i < Math.Min(nComp, ConstProps.Count); i++)
                formulaMap[ConstProps[i].Name] = ConstProps[i].Formula ?? "";

            // 2. XML parameter database
            try
            {
                // The parameter set is turned into JSON and loaded as a database; any failure is
                // swallowed and leaves _equilDb null.
                var xml = ElectrolyteNRTLParameterExtensions.Parameters(this);
                _equilDb = ENRTLData.ENRTLDatabase.LoadFromJson(xml.ToJson());
            }
            catch { }

            // 3. Solvent set
            var solventSet = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "Water", "H2O" };

            // 4. Resolved species list + ion maps
            double totalMoles = 1.0;
            // Ions are looked up by compound name first; the formula maps are a fallback for
            // database entries written as formulas.
            var cationMap = new Dictionary<string, ResolvedSpecies>(StringComparer.OrdinalIgnoreCase);
            var anionMap = new Dictionary<string, ResolvedSpecies>(StringComparer.OrdinalIgnoreCase);
            // Each ion is stored under its raw formula, which overwrites earlier entries, and
            // under its normalized form only when that key is still free.
            var cationFormMap = new Dictionary<string, ResolvedSpecies>(StringComparer.OrdinalIgnoreCase);
            var anionFormMap = new Dictionary<string, ResolvedSpecies>(StringComparer.OrdinalIgnoreCase);

            // Each stream compound becomes one cached species, in the stream's compound order.
            foreach (var comp in flowCompounds)
            {
                var cp = comp.ConstantProperties;
                // With totalMoles 1, each amount is the compound's mole fraction; a missing mole
                // fraction gives 0, which becomes 1e-20 below.
                double moles = totalMoles * comp.MoleFraction.GetValueOrDefault();
                int charge = cp.Charge;

                EquilibriumSolver.SpeciesType stype;
                EquilibriumSolver.Phase phase;

                // Name comes first, then the sign of the charge, then a zero-charge salt, which is
                // classed as a solid; anything else is neutral and aqueous. Example: a +1 compound
                // becomes an aqueous cation, and an uncharged salt becomes a solid.
                if (solventSet.Contains(comp.Name))
                { stype = EquilibriumSolver.SpeciesType.Solvent; phase = EquilibriumSolver.Phase.Aqueous; }
                else if (charge > 0)
                { stype = EquilibriumSolver.SpeciesType.Cation; phase = EquilibriumSolver.Phase.Aqueous; }
                else if (charge < 0)
                { stype = EquilibriumSolver.SpeciesType.Anion; phase = EquilibriumSolver.Phase.Aqueous; }
                else if (cp.IsSalt)
                { stype = EquilibriumSolver.SpeciesType.Solid; phase = EquilibriumSolver.Phase.Solid; }
                else
                { stype = EquilibriumSolver.SpeciesType.Neutral; phase = EquilibriumSolver.Phase.Aqueous; }

                // The species is built the same way whatever its type; only Type and Phase differ.
                var rs = new ResolvedSpecies
                {
                    Name = comp.Name,
                    Type = stype,
                    Phase = phase,
                    Charge = charge,
                    MolarWeight = cp.Molar_Weight,
                    DeltaGf0 = cp.IG_Gibbs_Energy_of_Formation_25C * 1000.0,   // host kJ/mol to J/mol
                    Amount = Math.Max(moles, 1e-20)
                };
                // Every compound goes into the list, including solids and neutrals; only ions also
                // enter the lookup maps below.
                _equilSpecies.Add(rs);

                if (stype == EquilibriumSolver.SpeciesType.Cation)
                {
                    cationMap[comp.Name] = rs;
                    if (formulaMap.TryGetValue(comp.Name, out var f) && !string.IsNullOrEmpty(f))
                    {
                        cationFormMap[f] = rs;
                        var nf = BaseElectrolytePropertyPackage.NormalizeIonFormula(f);
                        if (!cationFormMap.ContainsKey(nf)) cationFormMap[nf] = rs;
                    }
                }
                else if (stype == EquilibriumSolver.SpeciesType.Anion)
                {
                    anionMap[comp.Name] = rs;
                    if (formulaMap.TryGetValue(comp.Name, out var f) && !string.IsNullOrEmpty(f))
                    {
                        anionFormMap[f] = rs;
                        var nf = BaseElectrolytePropertyPackage.NormalizeIonFormula(f);
                        if (!anionFormMap.ContainsKey(nf)) anionFormMap[nf] = rs;
                    }
                }
            }

            // The first cached solvent gives the name that every tau pair uses, with Water as the
            // default when none exists.
            string solventName = _equilSpecies
                .FirstOrDefault(s => s.Type == EquilibriumSolver.SpeciesType.Solvent)?.Name ?? "Water";
            _equilSolventName = solventName;

            // 5. Water–electrolyte tau pairs (for all salt pairs in DB that match flowsheet ions)
            if (_equilDb != null)
            {
                // Records the salts that matched, in database order, for the cation–cation step
                // below.
                var addedSalts = new List<string>();
                foreach (var salt in _equilDb.AllSalts)
                {
                    try
                    {
                        // GetPair can throw for a salt; any such failure skips only that salt.
                        var pair = _equilDb.GetPair(salt);
                        // Lookup falls back from compound name to raw formula to normalized
                        // formula; a failed TryGetValue leaves cat null, so a salt with no
                        // matching cation is skipped.
                        if (!cationMap.TryGetValue(pair.Cation, out var cat) &&
                            !cationFormMap.TryGetValue(pair.Cation, out cat))
                            cationFormMap.TryGetValue(BaseElectrolytePropertyPackage.NormalizeIonFormula(pair.Cation), out cat);
                        // The anion goes through the same three-step lookup; the salt is added
                        // only when both of its ions resolve.
                        if (cat == null) continue;

                        if (!anionMap.TryGetValue(pair.Anion, out var ani) &&
                            !anionFormMap.TryGetValue(pair.Anion, out ani))
                            anionFormMap.TryGetValue(BaseElectrolytePropertyPackage.NormalizeIonFormula(pair.Anion), out ani);
                        if (ani == null) continue;

                        _equilTauPairs.Add(new ResolvedTauPair
                        {
                            SolventName = solventName,
                            CationName = cat.Name,
                            AnionName = ani.Name,
                            Salt = salt
                        });
                        // Only salts with both ions resolved take part in the cation–cation
                        // pairing below.
                        addedSalts.Add(salt);
                    }
                    catch { }
                }

                // 6. Cation–cation cross taus from EE DB (for Ca2+, Fe2+, etc.)
                for (int i = 0; i < addedSalts.Count; i++)
                {
                    // Each unordered pair of matched salts is visited once; three salts give three
                    // checks.
                    for (int j = i + 1; j < addedSalts.Count; j++)
                    {
                        // Pairs without an electrolyte–electrolyte record in the database are
                        // skipped before any lookup.
                        if (!_equilDb.HasElectrolytePair(addedSalts[i], addedSalts[j])) continue;
                        try
                        {
                            var ep = _equilDb.GetElectrolytePair(addedSalts[i], addedSalts[j]);
                            var p1 = _equilDb.GetPair(addedSalts[i]);
                            var p2 = _equilDb.GetPair(addedSalts[j]);

                            // Cation1 comes from the earlier salt in the list and cation2 from the
                            // later one, resolved the same way as the tau pairs.
                            if (!cationMap.TryGetValue(p1.Cation, out var cat1) &&
                                !cationFormMap.TryGetValue(p1.Cation, out cat1))
                                cationFormMap.TryGetValue(BaseElectrolytePropertyPackage.NormalizeIonFormula(p1.Cation), out cat1);

                            if (!cationMap.TryGetValue(p2.Cation, out var cat2) &&
                                !cationFormMap.TryGetValue(p2.Cation, out cat2))
                                cationFormMap.TryGetValue(BaseElectrolytePropertyPackage.NormalizeIonFormula(p2.Cation), out cat2);

                            // A pair is cached only when both cations resolve.
                            if (cat1 == null || cat2 == null) continue;

                            _equilCrossEE.Add(new ResolvedCrossEE
                            {
                                Cation1Name = cat1.Name,
                                Cation2Name = cat2.Name,
                                Tau12 = ep.Tau12,
                                Tau21 = ep.Tau21
                            });
                        }
                        catch { }
                    }
                }
            }

            // 7. Reactions from flowsheet
            try
            {
                // Reactions are read from the flowsheet; an exception anywhere in this step keeps
                // the reactions added so far and drops the rest.
                var reactions = Flowsheet?.Reactions;
                if (reactions != null)
                {
                    var systemNames = new HashSet<string>(
                        _equilSpecies.Select(s => s.Name), StringComparer.OrdinalIgnoreCase);

                    foreach (var kv in reactions)
                    {
                        var rxn = kv.Value;
                        // Only equilibrium reactions are kept, and only when every component they
                        // name is one of the cached species, ignoring case.
                        if (rxn.ReactionType != ReactionType.Equilibrium) continue;
                        // Only include if ALL reaction components are in this equilibrium system
                        if (!rxn.Components.Keys.All(k => systemNames.Contains(k))) continue;

                        // Coefficients are copied into a case-insensitive map, so later calls read
                        // this copy rather than the reaction's component list.
                        var stoich = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
                        foreach (var c in rxn.Components) stoich[c.Key] = c.Value.StoichCoeff;

                        // The type is chosen once, here, from the cached species' phases and the
                        // reaction's component names.
                        _equilReactions.Add(new ResolvedReaction
                        {
                            Name = rxn.Name,
                            Type = ClassifyEquilibriumReaction(rxn.Components.Keys, _equilSpecies),
                            Stoich = stoich,
                            DwReaction = rxn
                        });
                    }
                }
            }
            catch { }
        }
    }
}
