/*
 * Wraps an Extended UNIQUAC activity model as an electrolyte property package and connects it to a
 * separate chemical-equilibrium solver. After the material stream is set,
 * RunPostMaterialStreamSetRoutine rebuilds the activity model's species and interaction table. It
 * then calls BuildEquilibriumCache, which takes species, binary parameters and equilibrium
 * reactions from the custom parameter database and the flowsheet and stores them in private lists.
 * DW_CalcFugCoeff uses the rebuilt model to turn activity coefficients into fugacity coefficients
 * for each phase. Both CalculateChemicalEquilibria overloads copy the cached lists into a new
 * EquilibriumSystem and solve it, so both depend on that routine having run against the current
 * stream.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Thermodynamics.PropertyPackages;
using ExUNIQUACData;
using Eto.Forms;
using EquilibriumSolver;
using ExtendedUNIQUAC;
using Reaction = EquilibriumSolver.Reaction;
using ReactionType = EquilibriumSolver.ReactionType;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages
{
	[Serializable]
	[Guid("10E3CFEE-8604-436C-99F1-A7B09141DBF8")]
	public class ExtendedUNIQUACPropertyPackage : BaseElectrolytePropertyPackage
	{
		/// <summary>
		/// Same value as the Guid attribute on the class; changing one without the other makes the
		/// two identifiers disagree.
		/// </summary>
		public const string ClassId = "10E3CFEE-8604-436C-99F1-A7B09141DBF8";

		/// <summary>
		/// Constant properties in stream compound order, refreshed by
		/// RunPostMaterialStreamSetRoutine. They are read by index next to the stream's compound
		/// list, so both lists are taken to share one order. When this is null or empty,
		/// BuildEquilibriumCache leaves every cache list empty.
		/// </summary>
		private List<ICompoundConstantProperties> ConstProps;

		// Custom parameter editor
		public bool UseCustomParameters { get; set; } = false;
		public string CustomParametersJson { get; set; } = "";

		/// <summary>
		/// Replaced with a new instance on every RunPostMaterialStreamSetRoutine. Its Species list
		/// leaves out neutral salts, so its indices do not line up with stream indices and every
		/// lookup goes through species names.
		/// </summary>
		private ExtendedUNIQUACModel Model = new ExtendedUNIQUACModel();

		// ── Equilibrium-system cache (populated in RunPostMaterialStreamSetRoutine) ──
		private List<ResolvedSpecies> _equilSpecies = new List<ResolvedSpecies>();
		/// <summary>
		/// Holds compound names, not parameter formulas; only pairs whose two formulas both map to
		/// a compound in the stream are kept.
		/// </summary>
		private List<ResolvedInteraction> _equilInteractions = new List<ResolvedInteraction>();
		/// <summary>
		/// Holds only flowsheet equilibrium reactions whose components are all present in the
		/// stream. Each keeps a live reaction reference so K can be evaluated again at every solve
		/// temperature.
		/// </summary>
		private List<ResolvedReaction> _equilReactions = new List<ResolvedReaction>();

		/// <summary>Lightweight species record extracted from WELNOLIO compound constants.</summary>
		private sealed class ResolvedSpecies
		{
			public string                        Name        { get; init; }
			public EquilibriumSolver.SpeciesType Type        { get; init; }
			public EquilibriumSolver.Phase       Phase       { get; init; }
			public int    Charge                             { get; init; }
			public double MolarWeight                        { get; init; }
			public double DeltaGf0                         { get; init; }
			/// <summary>
			/// Mole fraction in the first phase when the cache was built, floored at 1e-20; the (T,
			/// P) overload uses it directly as the amount.
			/// </summary>
			public double Amount                           { get; init; }
			public double UNIQUAC_r                        { get; init; }
			public double UNIQUAC_q                        { get; init; }
			/// <summary>
			/// These two flags drive the phase tests in ClassifyEquilibriumReaction.
			/// </summary>
			public bool IsSolid => Phase == EquilibriumSolver.Phase.Solid;
			public bool IsGas   => Phase == EquilibriumSolver.Phase.Gas;
		}

		/// <summary>Resolved binary ExtUNIQUAC interaction between compound names.</summary>
		private sealed class ResolvedInteraction
		{
			public string Name1 { get; init; }
			public string Name2 { get; init; }
			public double U0    { get; init; }
			public double UT    { get; init; }
		}

		/// <summary>Resolved WELNOLIO equilibrium reaction.</summary>
		private sealed class ResolvedReaction
		{
			public string Name      { get; init; }
			/// <summary>Classified reaction type.</summary>
			public ReactionType Type { get; init; }
			/// <summary>species → stoichiometric coefficient (positive = product, negative = reactant).</summary>
			public Dictionary<string, double> Stoich { get; init; }
			/// <summary>Live reference to the WELNOLIO reaction; used to call EvaluateK() at solve time.</summary>
			public WELNOLIO.Interfaces.IReaction DwReaction { get; init; }
		}

		/// <summary>
		/// comode is passed unchanged to the base; both constructors set the same display name and
		/// description.
		/// </summary>
		public ExtendedUNIQUACPropertyPackage(bool comode) : base(comode)
		{
			this.ComponentName = "Extended UNIQUAC (Aqueous Electrolytes)";
			this.ComponentDescription = "Extended UNIQUAC model";
		}

		public ExtendedUNIQUACPropertyPackage()
		{
			this.ComponentName = "Extended UNIQUAC (Aqueous Electrolytes)";
			this.ComponentDescription = "Extended UNIQUAC model";
		}

		// ── Cross-platform (Eto) editor ──────────────────────────────────────

		public override bool ImplementsCrossPlatformEditor => true;

		/// <summary>
		/// The container must be an Eto DynamicLayout, otherwise the cast throws. The button opens
		/// a non-modal editor window and shows any failure to create it in a message box rather
		/// than letting the exception propagate.
		/// </summary>
		public override void PopulateCrossPlatformEditor(object container)
		{
			var layout = (DynamicLayout)container;
			WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout,
				"Extended UNIQUAC Property Package");
			WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(layout,
				"Thomsen (1997) Extended UNIQUAC model for aqueous electrolyte solutions. " +
				"Click below to edit species properties (r, q), binary interaction parameters " +
				"(u⁰, uᵀ) and Debye-Hückel constants.", false);
			WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(layout,
				"Open Extended UNIQUAC Parameter Editor...", null,
				(btn, e2) =>
				{
					try
					{
						var form = new FormsEto.FormExUNIQUACEditorEto(this);
						form.Show();
					}
					catch (Exception ex)
					{
						Eto.Forms.MessageBox.Show("Failed to open editor:\n\n" + ex.Message,
							"Error", MessageBoxType.Error);
					}
				});
		}
		// ───────────────────────────────────────────────────────────────────

		public override void DisplayEditingForm()
		{
			// In CAPE-OPEN mode no editor is shown; otherwise ShowDialog is modal and returns only
			// once the form closes.
			if (WELNOLIO.GlobalSettings.Settings.CAPEOPENMode) return;
			var form = new Forms.FormExUNIQUACEditor { PropertyPackage = this };
			form.ShowDialog();
		}

		public override System.Windows.Forms.Form GetEditingForm()
		{
			return new Forms.FormExUNIQUACEditor { PropertyPackage = this };
		}

		/// <summary>
		/// Ignores typename and always returns a new package built by the default constructor.
		/// </summary>
		public override object ReturnInstance(string typename)
		{
			return new ExtendedUNIQUACPropertyPackage();
		}

		public override List<XElement> SaveData()
		{
			// Below access level 3 saving is refused by throwing, so callers get an exception
			// rather than an empty list.
			if (WELNOLIO.Support.Initialization.GetAccessLevel() < 3)
			{
				throw new Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save " +
					$"data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.");
			}
			else
			{
				return base.SaveData();
			}
		}

		public override PropertyPackage Clone()
		{
			// Calls base.SaveData directly, so cloning skips the access-level check in SaveData.
			// The copy is created by reflection on the runtime type, loaded from those elements,
			// and then given a new "PP-" UniqueID so it does not share the original's identity.
			var data = base.SaveData();
			var pp = (PropertyPackage)Activator.CreateInstance(this.GetType());
			pp.LoadData(data);
			pp.UniqueID = "PP-" + Guid.NewGuid().ToString();
			return pp;
		}

		public override bool MobileCompatible => false;

		public override void RunPostMaterialStreamSetRoutine()
		{
			base.RunPostMaterialStreamSetRoutine();

			// Grab constant properties for important things (like charge)
			ConstProps = DW_GetConstantProperties();
			var comps = CurrentMaterialStream.Phases[0].Compounds.Values.ToList();

			// Resolve custom parameters
			ExUNIQUACDatabase customDb = null;
			// Any failure to read or parse the custom parameters leaves customDb null. Every
			// species then falls back to r = q = 1.0, and the cache built below has no
			// interactions.
			try { customDb = ExUNIQUACJsonHelper.LoadFromJson(this.Parameters().ToJson()); } catch { }

			// Populate model properties
			Model = new ExtendedUNIQUACModel();
			var waterNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "Water", "H2O" };

			for (int j = 0; j < comps.Count; ++j)
			{
				var si = comps[j];
				var cp = si.ConstantProperties;
				// Formula from the constant properties at the same index, or empty when ConstProps
				// is shorter than the compound list.
				var cpFormula = (j < ConstProps.Count ? ConstProps[j].Formula : null) ?? "";

				// Resolve r, q from custom parameters (default 1.0)
				ExUNIQUACSpeciesEntry speciesEntry = null;
				if (customDb != null)
				{
					// The first entry that matches wins, tested by formula against the compound
					// name, then by formula against the constant-property formula, then by name.
					speciesEntry = customDb.Species.Find(s =>
						FormulaEquals(s.Formula, si.Name) ||
						FormulaEquals(s.Formula, cpFormula) ||
						NameEquals(s.Name, si.Name));
				}

				double r = speciesEntry?.R ?? 1.0;
				double q = speciesEntry?.Q ?? 1.0;

				// Branch order matters. A compound named Water or H2O counts as water whatever its
				// charge, and a neutral salt matches no branch and is left out of the model. That
				// is why salts keep an activity coefficient of 1 in DW_CalcFugCoeff.
				if (waterNames.Contains(si.Name))
				{
					Model.Species.Add(new ExtendedUNIQUAC.Species(si.Name, ExtendedUNIQUAC.SpeciesType.Water, 0.0, r, q));
				}
				else if (cp.Charge < 0)
				{
					Model.Species.Add(new ExtendedUNIQUAC.Species(si.Name, ExtendedUNIQUAC.SpeciesType.Anion, cp.Charge, r, q));
				}
				else if (cp.Charge > 0)
				{
					Model.Species.Add(new ExtendedUNIQUAC.Species(si.Name, ExtendedUNIQUAC.SpeciesType.Cation, cp.Charge, r, q));
				}
				else if (!cp.IsSalt)
				{
					Model.Species.Add(new ExtendedUNIQUAC.Species(si.Name, ExtendedUNIQUAC.SpeciesType.NonElectrolyte, 0.0, r, q));
				}
			}

			// Build equilibrium cache
			BuildEquilibriumCache();

			// The fugacity model takes the same resolved interaction parameters (u⁰, uᵀ).
			foreach (var ia in _equilInteractions)
			{
				// Maps interaction names to positions in Model.Species; a pair involving a
				// compound left out of the model, such as a neutral salt, gives -1 and is skipped.
				int i = Model.Species.FindIndex(s => s.Name == ia.Name1), k = Model.Species.FindIndex(s => s.Name == ia.Name2);
				if (i >= 0 && k >= 0) Model.Interactions.Set(i, k, ia.U0, ia.UT);
			}
		}

		public override double[] DW_CalcFugCoeff(Array Vx, double T, double P, WELNOLIO.Thermodynamics.PropertyPackages.State st)
		{
			// Vx holds one value per stream compound, and n is its last index.
			var n = Vx.Length - 1;
			var xs = new double[n + 1];
			var fc = new double[n + 1];
			// Critical temperatures for each compound; the liquid branch compares T against them
			// to choose a Henry-type term or vapour pressure.
			var Tcvc = RET_VTC();

			var comps = new List<ICompoundConstantProperties>();
			foreach (var c in CurrentMaterialStream.Phases[0].Compounds.Values)
			{
				comps.Add(c.ConstantProperties);
			}

			if (st == WELNOLIO.Thermodynamics.PropertyPackages.State.Liquid)
			{
				// Solvent mass in kg (Water, MEA, DEA)
				double Wsolv = 0;
				// Sums the solvent mass in kg from Vx times molar weight over 1000. Example: water
				// at 0.9 with molar weight 18.015 gives 0.9 × 18.015 / 1000 ≈ 0.0162 kg.
				for (int i = 0; i <= n; i++)
				{
					string name = comps[i].Name;
					if (name == "Water" || name == "Monoethanolamine" || name == "Diethanolamine")
					{
						Wsolv += (double)Vx.GetValue(i) * comps[i].Molar_Weight / 1000;
					}
				}

				var xsolv = new double[n + 1];
				for (int i = 0; i <= n; i++)
				{
					// Amount per kg of solvent for each compound. With Wsolv at 0.0162, an ion at
					// 0.05 gives about 3.09. A solvent mass of zero gives zeros throughout.
					xsolv[i] = Wsolv > 0 ? (double)Vx.GetValue(i) / Wsolv : 0;
				}

				// Activity coefficients are in stream order, one per entry of Vx; the model holds no
				// salt compounds, so it gets the other fractions renormalised and salts keep 1.
				var names = comps.Select(c => c.Name).ToList();
				// Model fractions are taken from Vx by name and divided by their sum. Example: if
				// a salt holds 0.1 of Vx, every model fraction is divided by 0.9.
				var xm = Model.Species.Select(s => (double)Vx.GetValue(names.IndexOf(s.Name))).ToArray();
				double sumXm = xm.Sum();
				var gm = Model.CalcActivityCoefficients(T, xm.Select(v => v / sumXm).ToArray(), null);
				// Entries start at 1.0, so salts stay ideal; entries the model covers are then
				// overwritten with its coefficients in stream position.
				xs = Enumerable.Repeat(1.0, n + 1).ToArray();
				for (int k = 0; k < xm.Length; k++) xs[names.IndexOf(Model.Species[k].Name)] = (double)gm.GetValue(k);

				for (int i = 0; i <= n; i++)
				{
					// For ions and salts the coefficient is the per-kg-solvent amount times the
					// activity coefficient.
					if (comps[i].IsIon || comps[i].IsSalt)
					{
						fc[i] = xsolv[i] * xs[i];
					}
					else if (T / Tcvc[i] >= 1.0)
					{
						// At or above the critical temperature a Henry-type constant over P is
						// used. Hydrogen sulfide and carbon dioxide have explicit correlations of
						// ln in T, and any other compound uses AUX_KHenry.
						string name = comps[i].Name;
						if (name == "Hydrogen sulfide")
							fc[i] = Math.Exp(358.138 - 13236.8 / T - 55.0551 * Math.Log(T) + 0.059565 * T) / P;
						else if (name == "Carbon dioxide")
							fc[i] = Math.Exp(170.7126 - 8477.711 / T - 21.95743 * Math.Log(T) + 0.005781 * T) / P;
						else
							fc[i] = AUX_KHenry(RET_VNAMES()[i], T) / P;
					}
					else
					{
						// Below the critical temperature the coefficient is the activity
						// coefficient times vapour pressure over P.
						fc[i] = xs[i] * AUX_PVAPi(i, T) / P;
					}
				}
			}
			else if (st == WELNOLIO.Thermodynamics.PropertyPackages.State.Vapor)
			{
				for (int i = 0; i <= n; i++)
				{
					// Ions and salts get 1e10, which effectively keeps them out of the vapour;
					// every other compound is treated as ideal with 1.
					fc[i] = (comps[i].IsIon || comps[i].IsSalt) ? 1e10 : 1.0;
				}
			}
			else if (st == WELNOLIO.Thermodynamics.PropertyPackages.State.Solid)
			{
				for (int i = 0; i <= n; i++)
				{
					// 0.00831447 is the gas constant in kJ/(mol·K). At T equal to the fusion
					// temperature the exponent is zero and the coefficient is 1; a fusion
					// temperature of zero also gives 1.
					fc[i] = comps[i].TemperatureOfFusion != 0 ? Math.Exp(-comps[i].EnthalpyOfFusionAtTf / (0.00831447 * T) * (1 - T / comps[i].TemperatureOfFusion)) : 1;
				}
			}

			return fc;
		}

		// ═══════════════════════════════════════════════════════════════════
		// Equilibrium Solver Bridge — Electrolyte-Capable
		// Builds an EquilibriumSystem from the cached species, interactions
		// and reactions and solves it.
		// ═══════════════════════════════════════════════════════════════════

		public override EquilibriumSolver.EquilibriumResult CalculateChemicalEquilibria(double T, double P)
		{
			// This overload solves on the amounts stored at cache build time. The pressure floor
			// of 1e-6 bar keeps zero or negative input positive.
			var sys = new EquilibriumSolver.EquilibriumSystem
			{
				Temperature = T,
				Pressure = Math.Max(P / 100000.0, 1e-6), // P da WELNOLIO é sempre em Pa, convertemos para bar
				ActivityModel = EquilibriumSolver.ActivityModel.ExtendedUNIQUAC,
				Verbose = false,
				SuppressPrecipitation = SuppressPrecipitation
			};

			// Species
			foreach (var si in _equilSpecies)
			{
				// Amounts at or below 1e-15 are marked as not present.
				sys.AddSpecies(new EquilibriumSolver.ChemSpecies(si.Name, si.Type, si.Phase, si.Charge, si.MolarWeight, 0)
				{
					Amount = si.Amount,
					Present = si.Amount > 1e-15,
					DeltaGf0 = si.DeltaGf0,
					UNIQUAC_r = si.UNIQUAC_r,
					UNIQUAC_q = si.UNIQUAC_q
				});
			}

			// ExtUNIQUAC interactions
			foreach (var ia in _equilInteractions)
			{
				sys.ExtUNIQUAC.Interactions.Set(ia.Name1, ia.Name2, ia.U0, ia.UT);
			}

			// Reactions — K evaluated at current T via EvaluateK().
			foreach (var rxn in _equilReactions)
			{
				double K;
				try
				{
					// K is evaluated again at T on every call. A reaction that throws or gives K ≤
					// 0, NaN or infinity has no usable log10 and is dropped from this solve only;
					// the cached list is unchanged.
					K = rxn.DwReaction.EvaluateK(T, this);
				}
				catch
				{
					continue; // invalid reaction — skip silently
				}

				if (K <= 0 || double.IsNaN(K) || double.IsInfinity(K))
					continue;

				// The solver takes log10 K; for example, K = 1e-7 becomes -7.
				double log10K = Math.Log10(K);

				var eqRxn = new EquilibriumSolver.Reaction(rxn.Name, rxn.Type, log10K, 0.0);
				foreach (var kvp in rxn.Stoich)
					eqRxn.Stoich[kvp.Key] = kvp.Value;

				sys.AddReaction(eqRxn);
			}

			return sys.Solve();
		}

		public override EquilibriumSolver.EquilibriumResult CalculateChemicalEquilibria(double T, double P, double[] x)
		{
			// The cache must already be built, and x must hold one entry per cached species in
			// cache order, which is stream order.
			if (_equilSpecies == null || _equilSpecies.Count == 0)
				throw new InvalidOperationException(
					"Cache não inicializado. Chame RunPostMaterialStreamSetRoutine() primeiro.");
			if (x == null || x.Length != _equilSpecies.Count)
				throw new ArgumentException(
					$"x deve ter {_equilSpecies.Count} elementos (um por espécie no cache).", nameof(x));

			// x holds mole fractions; they are scaled so that the solvent water
			// amounts to 1 kg (≈55.5 mol).

			// Solvent (water) is the chemical species of type Solvent when found.
			int waterIdx = _equilSpecies.FindIndex(s => s.Type == EquilibriumSolver.SpeciesType.Solvent);
			// Fraction of the first Solvent species, or zero when none is cached.
			double nWater = waterIdx >= 0 ? x[waterIdx] : 0.0;

			// Guard against a degenerate zero-water input.
			double scaleFactor = nWater > 1e-15 ? 1.0 / (0.018015 * nWater) : 1.0;

			var sys = new EquilibriumSolver.EquilibriumSystem
			{
				Temperature = T,
				Pressure  = Math.Max(P / 100000.0, 1e-6),
				ActivityModel = EquilibriumSolver.ActivityModel.ExtendedUNIQUAC,
				Verbose = false,
				SuppressPrecipitation = SuppressPrecipitation
			};

			for (int i = 0; i < _equilSpecies.Count; i++)
			{
				var si = _equilSpecies[i];
				// The amount floor of 1e-20 keeps Amount positive, while Present tests the
				// unfloored value, so a zero input still counts as absent.
				double molarAmount = scaleFactor * x[i];
				sys.AddSpecies(new EquilibriumSolver.ChemSpecies(si.Name, si.Type, si.Phase, si.Charge, si.MolarWeight, 0)
				{
					Amount     = Math.Max(molarAmount, 1e-20),
					Present    = molarAmount > 1e-15,
					DeltaGf0   = si.DeltaGf0,
					UNIQUAC_r  = si.UNIQUAC_r,
					UNIQUAC_q  = si.UNIQUAC_q
				});
			}

			// Interaction and reaction setup is the same as in the (T, P) overload; only the
			// species amounts differ.
			foreach (var ia in _equilInteractions)
				sys.ExtUNIQUAC.Interactions.Set(ia.Name1, ia.Name2, ia.U0, ia.UT);

			foreach (var rxn in _equilReactions)
			{
				double K;
				try
				{
					K = rxn.DwReaction.EvaluateK(T, this);
				}
				catch
				{
					continue; // invalid reaction — skip silently
				}

				if (K <= 0 || double.IsNaN(K) || double.IsInfinity(K))
					continue;

				double log10K = Math.Log10(K);
				var eqRxn = new EquilibriumSolver.Reaction(rxn.Name, rxn.Type, log10K, 0.0);
				foreach (var kvp in rxn.Stoich)
					eqRxn.Stoich[kvp.Key] = kvp.Value;

				sys.AddReaction(eqRxn);
			}

			return sys.Solve();
		}

		// ── Auto type-classification ──────────────────────────────────────────────

		/// <summary>
		/// Determines ReactionType from the phases of the species involved.
		/// Priority: Precipitation > VLE > AcidBase > Complexation.
		/// </summary>
		private static ReactionType ClassifyEquilibriumReaction(
			IEnumerable<string> compNames,
			IEnumerable<ResolvedSpecies> systemSpecies)
		{
			// Throws on names that are duplicates under case-insensitive comparison. In
			// BuildEquilibriumCache that throw is caught around the reaction loop before any
			// reaction is added, so the reaction list stays empty.
			var byName = systemSpecies.ToDictionary(s => s.Name, StringComparer.OrdinalIgnoreCase);

			// A solid species takes part in the reaction
			bool involvesSolid = compNames.Any(k =>
				byName.TryGetValue(k, out var sp) && sp.IsSolid);

			// A gas species takes part in the reaction
			bool involvesGas = compNames.Any(k =>
				byName.TryGetValue(k, out var sp) && sp.IsGas);

			// H+, H3O+ or OH- → acid-base reaction
			bool involvesIon = compNames.Any(k =>
				k.Equals("H+",  StringComparison.OrdinalIgnoreCase) ||
				k.Equals("H3O+", StringComparison.OrdinalIgnoreCase) ||
				k.Equals("OH-",  StringComparison.OrdinalIgnoreCase));

			// Tests run in priority order, so a reaction with a solid and H+ is Precipitation.
			// Example: CaCO3(s) ⇌ Ca+2 + CO3-2 is Precipitation, while HCO3- ⇌ H+ + CO3-2 with no
			// solid or gas is AcidBase. Ion names are matched literally, so Ca+2 alone does not
			// make a reaction AcidBase.
			if (involvesSolid)  return ReactionType.Precipitation;
			if (involvesGas)    return ReactionType.VLE;            // aq ↔ gas
			if (involvesIon)    return ReactionType.AcidBase;
			                    return ReactionType.Complexation;
		}

		// ── Cache builder ─────────────────────────────────────────────────────────

		private void BuildEquilibriumCache()
		{
			// The lists are replaced rather than cleared, so each rebuild starts empty, and the
			// early returns below leave all three empty.
			_equilSpecies = new List<ResolvedSpecies>();
			_equilInteractions = new List<ResolvedInteraction>();
			_equilReactions = new List<ResolvedReaction>();

			if (ConstProps == null || ConstProps.Count == 0)
				return;

			var compsAq = CurrentMaterialStream?.Phases?[0]?.Compounds?.Values?.ToList();
			if (compsAq == null || compsAq.Count == 0)
				return;
			int nc = compsAq.Count;

			// ── Scaling factor applied to the mole fractions ──
			double waterMolFrac = 1.0;

			// ── Load custom parameters extension if present ───────────────────
			ExUNIQUACDatabase customDb = null;
			try { customDb = ExUNIQUACJsonHelper.LoadFromJson(this.Parameters().ToJson()); } catch { }

			// ── Resolve species ──────────────────────────────────────────────
			var waterNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "Water", "H2O" };

			// Parameter formula → compound name, and compound name → parameter entry
			var formulaToName = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			// Keyed by compound name, so a later match never overwrites the first entry found.
			var entryByName = new Dictionary<string, ExUNIQUACSpeciesEntry>(StringComparer.OrdinalIgnoreCase);

			if (customDb != null)
			{
				for (int i = 0; i < nc; i++)
				{
					var ic      = compsAq[i];
					var cpFm    = i < ConstProps.Count ? (ConstProps[i].Formula ?? "") : "";
					// Uses the same first-match rule as RunPostMaterialStreamSetRoutine, so the
					// activity model and the cache agree on r and q.
					var pkEntry = customDb.Species.Find(s =>
						FormulaEquals(s.Formula, ic.Name)  ||
						FormulaEquals(s.Formula, cpFm)      ||
						NameEquals(s.Name, ic.Name));

					if (pkEntry != null)
					{
						// Also key by normalized ion formula
						string normF = NormalizeIonFormula(pkEntry.Formula);
						// The first compound mapped to a formula keeps it. Both the raw and the
						// normalised formula are keyed, so an interaction written either way
						// resolves.
						if (!formulaToName.ContainsKey(pkEntry.Formula))
							formulaToName[pkEntry.Formula] = ic.Name;
						if (!formulaToName.ContainsKey(normF))
							formulaToName[normF] = ic.Name;
						if (!entryByName.ContainsKey(ic.Name))
							entryByName[ic.Name] = pkEntry;
					}
				}
			}

			// ── Build species list ────────────────────────────────────────────
			foreach (var ic in compsAq)
			{
				var cp   = ic.ConstantProperties;
				// A null mole fraction counts as 0 and then gets the 1e-20 floor below.
				double molFrac = waterMolFrac * (double)(ic.MoleFraction ?? 0.0);
				double mw      = cp.Molar_Weight;
				int    charge  = cp.Charge;

				EquilibriumSolver.SpeciesType type;
				EquilibriumSolver.Phase        phase;

				// Unlike the activity model, a neutral salt becomes a Solid species here rather
				// than being dropped. Water is typed Solvent, which the x overload relies on to
				// find it.
				if (waterNames.Contains(ic.Name))
				{
					type  = EquilibriumSolver.SpeciesType.Solvent;
					phase = EquilibriumSolver.Phase.Aqueous;
				}
				else if (charge > 0)
				{
					type  = EquilibriumSolver.SpeciesType.Cation;
					phase = EquilibriumSolver.Phase.Aqueous;
				}
				else if (charge < 0)
				{
					type  = EquilibriumSolver.SpeciesType.Anion;
					phase = EquilibriumSolver.Phase.Aqueous;
				}
				else if (cp.IsSalt)
				{
					type  = EquilibriumSolver.SpeciesType.Solid;
					phase = EquilibriumSolver.Phase.Solid;
				}
				else
				{
					type  = EquilibriumSolver.SpeciesType.Neutral;
					phase = EquilibriumSolver.Phase.Aqueous;
				}

				// r, q from the matched parameter entry (default 1.0)
				double resolvedR = 1.0, resolvedQ = 1.0;
				// A compound with no matched entry keeps r = q = 1.0.
				if (entryByName.TryGetValue(ic.Name, out var entry))
				{
					resolvedR = entry.R ?? 1.0;
					resolvedQ = entry.Q ?? 1.0;
				}

				// Near-zero-fraction species are kept in the cache so that
				// CalculateChemicalEquilibria(T, P, x) can re-use them; Amount has
				// a 1e-20 floor.
				_equilSpecies.Add(new ResolvedSpecies
				{
					Name        = ic.Name,
					Type        = type,
					Phase       = phase,
					Charge      = charge,
					MolarWeight = mw,
					DeltaGf0    = cp.IG_Gibbs_Energy_of_Formation_25C,
					Amount      = Math.Max(molFrac, 1e-20),
					UNIQUAC_r   = resolvedR,
					UNIQUAC_q   = resolvedQ
				});
			}

			// ── Resolve ExUNIQUAC interactions ───
			if (customDb != null)
			{
				foreach (var ia in customDb.Interactions)
				{
					// An entry missing either parameter is skipped. Each side is looked up by raw
					// formula first and then normalised, and the pair is dropped if either side
					// has no compound.
					if (!ia.U0.HasValue || !ia.UT.HasValue) continue;
					// Resolve formulas against the species present in this system
					if (!formulaToName.TryGetValue(ia.Species1, out string resolved1) &&
						!formulaToName.TryGetValue(NormalizeIonFormula(ia.Species1), out resolved1))
						continue;
					if (!formulaToName.TryGetValue(ia.Species2, out string resolved2) &&
						!formulaToName.TryGetValue(NormalizeIonFormula(ia.Species2), out resolved2))
						continue;

					_equilInteractions.Add(new ResolvedInteraction
					{
						Name1 = resolved1,
						Name2 = resolved2,
						U0    = ia.U0.Value,
						UT    = ia.UT.Value
					});
				}
			}

			// ── Resolve equilibrium reactions from the flowsheet ──────────
			try
			{
				// With no flowsheet or no reactions, nothing is cached. Any exception in this
				// stage is swallowed, keeping only the reactions added before it.
				var flowsheet = Flowsheet;
				if (flowsheet?.Reactions != null && flowsheet.Reactions.Count > 0)
				{
					// Build set of species names present in this system
					var speciesNames = _equilSpecies.Select(s => s.Name)
						.ToHashSet(StringComparer.OrdinalIgnoreCase);

					foreach (var kv in flowsheet.Reactions)
					{
						var rxn = kv.Value;
						if (rxn.ReactionType != WELNOLIO.Interfaces.Enums.ReactionType.Equilibrium)
							continue;

						// Include if ALL reaction components are present in this system's species.
						bool allPresent = rxn.Components.Keys.All(k => speciesNames.Contains(k));
						if (!allPresent) continue;

						var stoich = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
						foreach (var c in rxn.Components)
							stoich[c.Key] = c.Value.StoichCoeff;

						var type = ClassifyEquilibriumReaction(rxn.Components.Keys, _equilSpecies);
						_equilReactions.Add(new ResolvedReaction
						{
							Name       = rxn.Name,
							Type       = type,
							Stoich     = stoich,
							DwReaction = rxn
						});
					}
				}
			}
			catch { }
		}
	}

	// Extension methods for easy access to parameters
	public static class ExUNIQUACParameterExtensions
	{
		/// <summary>Get parameter editor for this package instance</summary>
		public static ExUNIQUACParameterEditor Parameters(this ExtendedUNIQUACPropertyPackage pp)
		{
			// Creates a new editor on every call, so each Parameters() call in this file works on
			// a separate instance.
			return new ExUNIQUACParameterEditor(pp);
		}
	}
}
