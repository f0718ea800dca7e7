/*
 * Holds a phase whose excess Gibbs energy comes from per-component Wilson activity coefficients,
 * built on top of the PhaseGE base class. Either constructor fills componentArray with
 * ComponentGEWilson objects, and addcomponent places further ones by component number. The
 * five-argument getExessGibbsEnergy sums x times the log of each component's Wilson coefficient
 * into the shared field GE, then returns that sum scaled by R, temperature and moles. The
 * no-argument getExessGibbsEnergy and getGibbsEnergy later read the stored sum, so that
 * calculation must run first or they see 0. The remaining overrides hand their arguments unchanged
 * to PhaseGE.
 */
namespace neqsim.thermo.phase
{
	/// <summary>
	/// Lets .NET formatters persist instances. The protected SerializationInfo constructor near the
	/// end hands the stored data to PhaseGE rather than restoring anything itself.
	/// </summary>
	[global::System.Serializable]
	public class PhaseGEWilson : neqsim.thermo.phase.PhaseGE
	{
		private const long serialVersionUID = 1000L;

		/// <summary>
		/// Dimensionless sum of x_i ln gamma_i from the most recent five-argument
		/// getExessGibbsEnergy call. Only the constructors and that method write it, and nothing
		/// outside this class can reach it except code in the same assembly. getGibbsEnergy and the
		/// no-argument getExessGibbsEnergy only read it. They therefore report 0 before the first
		/// calculation, and the previous sum after the composition or temperature changes until the
		/// calculation runs again. The 0f float literal widens exactly to 0.0.
		/// </summary>
		internal double GE = 0f;

		/// <summary>
		/// Static method with an empty body, so calling it changes no state and returns nothing.
		/// NoInlining keeps each call a real call rather than letting the JIT fold it away.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::System.Runtime.CompilerServices.SpecialName]
		public static void cox()
		{
		}

		/// <summary>
		/// Builds a phase with no components yet but room for 100 of them. Components then arrive
		/// one by one through addcomponent, which indexes that array directly by component number.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(new byte[] {159, 166, 232, 56, 236, 73, 109})]
		public PhaseGEWilson() : base()
		{
			// Sets GE to 0 after the base constructor has run, so a read of the stored sum before
			// any calculation gives 0 rather than a leftover value.
			this.GE = 0f;
			// The array's runtime element type is ComponentGEWilson. Storing any other component
			// type in it throws ArrayTypeMismatchException even where the slot is typed more
			// broadly. The fixed length of 100 limits component numbers to 0 through 99.
			base.componentArray = new global::neqsim.thermo.component.ComponentGEWilson[100];
		}

		/// <summary>
		/// Copies the component list of an existing phase into new ComponentGEWilson objects, one
		/// per index. The count comes from alpha[0].Length, so alpha needs at least one row and
		/// phase needs at least that many components; otherwise the indexing throws
		/// IndexOutOfRangeException. Example: alpha[0] of length 3 copies components 0, 1 and 2 of
		/// phase, each with its name, total moles, moles in phase and component number.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(new byte[] {159, 183, 232, 39, 236, 90, 111, 100, 110, 121, 109, 109, 242, 61, 1, 235, 71})]
		public PhaseGEWilson(global::neqsim.thermo.phase.PhaseInterface phase, double[][] alpha, double[][] Dij, string[][] mixRule, double[][] intparam) : base()
		{
			// Sets GE to 0 after base() has run, as in the default constructor, so the stored sum
			// starts empty.
			this.GE = 0f;
			// Sizes the array exactly to the component count, unlike the default constructor's 100
			// slots. A later addcomponent must therefore use a number below alpha[0].Length or it
			// throws.
			base.componentArray = new global::neqsim.thermo.component.ComponentGEWilson[alpha[0].Length];
			// Index i runs over the same range for the source phase and for the new array, so both
			// must hold at least alpha[0].Length entries.
			for (int i = 0; i < alpha[0].Length; i++)
			{
				// Counts up once per copied component. The count ends at alpha[0].Length plus
				// whatever value the base constructor left in numberOfComponents.
				base.numberOfComponents++;
				// Static call on the component class made before each new component is built. Its
				// effect is defined in ComponentGEWilson, not here.
				global::neqsim.thermo.component.ComponentGEWilson.chm();
				// The new component keeps the source component's own component number as well as
				// landing at index i. The number and the index need not match, and addcomponent
				// later indexes by number.
				base.componentArray[i] = new global::neqsim.thermo.component.ComponentGEWilson(phase.getComponents()[i].getName(), phase.getComponents()[i].getNumberOfmoles(), phase.getComponents()[i].getNumberOfMolesInPhase(), phase.getComponents()[i].getComponentNumber());
			}
		}

		/// <summary>
		/// Registers one more component. The base overload that takes only the moles in phase runs
		/// first, and then the slot at compNumber receives a new ComponentGEWilson. A compNumber
		/// already in use is overwritten without any check. A compNumber outside the array throws
		/// IndexOutOfRangeException, but only after the base call has already run, so the base
		/// bookkeeping and the array then disagree.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(new byte[] {6, 104, 104, 44, 129})]
		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			// Calls PhaseGE's one-argument addcomponent directly, bypassing the forwarding
			// override of that overload further down. Both routes reach the same base code.
			base.addcomponent(molesInPhase);
			// The component is built from the four arguments alone. Its Wilson behaviour, and the
			// cast done in getExessGibbsEnergy, depend on this slot holding a ComponentGEWilson.
			base.componentArray[compNumber] = new global::neqsim.thermo.component.ComponentGEWilson(componentName, moles, molesInPhase, compNumber);
		}

		/// <summary>
		/// Passes the rule type straight to PhaseGE. Nothing Wilson-specific is set here and GE is
		/// not recomputed, so a rule change shows in the stored sum only after the next
		/// five-argument excess calculation.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(new byte[] {14, 105})]
		public override void setMixingRule(int type)
		{
			base.setMixingRule(type);
		}

		/// <summary>
		/// Forwards all five arguments to PhaseGE.init in the same order. It does not refresh GE,
		/// so after init the stored excess sum still reflects the earlier state until
		/// getExessGibbsEnergy is called again.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(new byte[] {21, 113})]
		public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
		{
			base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
		}

		/// <summary>
		/// Computes the excess Gibbs sum over the first numberOfComponents entries and returns it
		/// as a total energy. Mole fractions come from the phase argument, while the activity
		/// coefficients come from this object's own ComponentGEWilson entries, each evaluated
		/// against that same argument. A count of 0 skips the loop and returns 0. A count larger
		/// than either component array throws IndexOutOfRangeException. The dimensionless sum stays
		/// in GE for later reads.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(new byte[] {28, 108, 100, 116, 51, 45, 232, 69})]
		public override double getExessGibbsEnergy(global::neqsim.thermo.phase.PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype)
		{
			// Reset before summing so repeated calls do not add onto each other. A call that
			// throws partway through the loop leaves a partial sum in GE.
			this.GE = 0f;
			// The loop bound is the numberOfComponents parameter, which shadows the inherited
			// field of the same name, so the caller decides how many components count.
			for (int i = 0; i < numberOfComponents; i++)
			{
				// Each term is x_i ln gamma_i. A gamma_i of 1 adds 0, a gamma_i below 1 adds a
				// negative term, a gamma_i of 0 makes Math.Log return negative infinity, and a
				// negative gamma_i gives NaN. The cast needs slot i to hold a ComponentGEWilson,
				// and an empty slot throws NullReferenceException.
				this.GE += phase.getComponents()[i].getx() * global::System.Math.Log(((global::neqsim.thermo.component.ComponentGEWilson)this.componentArray[i]).getWilsonActivityCoefficient(phase));
			}
			// R = 8.3144621 is the gas constant in J/(mol K). It scales the dimensionless sum by T and
			// by the moles in this phase. Example: x = 0.5 and 0.5 with gamma = 1.2 and 1.5 gives
			// GE = 0.5*0.18232 + 0.5*0.40547 = 0.29389. At T = 300 and 2 mol this returns
			// 8.3144621*300*2*0.29389, about 1466.1. Temperature here comes from the argument,
			// while getGibbsEnergy uses the phase's temperature field, so the two results agree
			// only when those values match.
			return R * temperature * this.numberOfMolesInPhase * this.GE;
		}

		/// <summary>
		/// Returns R times temperature times moles times (GE plus ln pressure). It reads the
		/// temperature, pressure and mole fields directly and takes GE from the last five-argument
		/// excess calculation. Example: GE = 0.29389 and P = 10 give 0.29389 + 2.302585 = 2.596475;
		/// at T = 300 and 2 mol this is 8.3144621*600*2.596475, about 12953. A pressure of 1 drops
		/// the log term, a pressure of 0 gives negative infinity, and a negative pressure gives
		/// NaN.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(90)]
		public override double getGibbsEnergy()
		{
			return R * this.temperature * this.numberOfMolesInPhase * (this.GE + global::System.Math.Log(this.pressure));
		}

		/// <summary>
		/// Returns the stored dimensionless sum, not the energy that the five-argument overload
		/// returns. With the earlier two-component example it gives 0.29389 rather than about
		/// 1466.1. It gives 0 until that overload has run.
		/// </summary>
		public override double getExessGibbsEnergy()
		{
			return this.GE;
		}

		/// <summary>
		/// Hands the call to PhaseGE and returns its value unchanged. This override adds no
		/// Wilson-specific step before or after the base call.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getdPdTVn()
		{
			return base.getdPdTVn();
		}

		/// <summary>
		/// Returns the base class's pseudo-critical pressure as is. Neither GE nor the
		/// ComponentGEWilson entries are consulted here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getPseudoCriticalPressure()
		{
			return base.getPseudoCriticalPressure();
		}

		/// <summary>
		/// Forwards to PhaseGE's FVV with no arguments and no extra work, so its result is exactly
		/// the base result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FVV()
		{
			return base.FVV();
		}

		/// <summary>
		/// Passes the unit string through untouched to the base getDensity. Any check or conversion
		/// of that string happens there, not in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getDensity(string str)
		{
			return base.getDensity(str);
		}

		/// <summary>
		/// Returns PhaseGE's getAiT value directly. Nothing in this class changes the inputs that
		/// the base uses for it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getAiT()
		{
			return base.getAiT();
		}

		/// <summary>
		/// Delegates getSresTV to the base with nothing added. The stored excess sum GE plays no
		/// part in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getSresTV()
		{
			return base.getSresTV();
		}

		/// <summary>
		/// Forwards FnB to PhaseGE. Because it is an override, calls through a base or interface
		/// reference land here first and then run the base code.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FnB()
		{
			return base.FnB();
		}

		/// <summary>
		/// Sends the unit string straight on to the base getThermalConductivity and returns its
		/// value as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getThermalConductivity(string str)
		{
			return base.getThermalConductivity(str);
		}

		/// <summary>
		/// The no-argument overload also just forwards, so both thermal-conductivity overloads
		/// behave exactly as PhaseGE defines them.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getThermalConductivity()
		{
			return base.getThermalConductivity();
		}

		/// <summary>
		/// Hands all six arguments to PhaseGE.setParams in their original order. The Wilson
		/// constructor's arrays of the same shapes are not passed on from here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setParams(global::neqsim.thermo.phase.PhaseInterface pi, double[][] darr1, double[][] darr2, double[][] darr3, string[][] strarr, double[][] darr4)
		{
			base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
		}

		/// <summary>
		/// Forwards to PhaseGE.getDensity_AGA8 and returns the result without adjustment.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getDensity_AGA8()
		{
			return base.getDensity_AGA8();
		}

		/// <summary>
		/// Delegates getSresTP to the base. No Wilson-specific correction is added to the returned
		/// value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getSresTP()
		{
			return base.getSresTP();
		}

		/// <summary>
		/// The no-argument init runs PhaseGE.init() only. Like the five-argument version, it leaves
		/// GE at whatever the last excess calculation stored.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void init()
		{
			base.init();
		}

		/// <summary>
		/// Returns the base getMoleFraction result. getExessGibbsEnergy does not use this getter;
		/// it reads getx() from each component of the phase it is given.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getMoleFraction()
		{
			return base.getMoleFraction();
		}

		/// <summary>
		/// Passes getGresTP through to PhaseGE with no change to its inputs or its output.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getGresTP()
		{
			return base.getGresTP();
		}

		/// <summary>
		/// Forwards the name to the base lookup. A component whose slot was overwritten in
		/// addcomponent is reported however the base inspects its data.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override bool hasComponent(string str)
		{
			return base.hasComponent(str);
		}

		/// <summary>
		/// Returns PhaseGE's getg value unchanged. This override contributes nothing of its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getg()
		{
			return base.getg();
		}

		/// <summary>
		/// Forwards all four arguments to the base removeComponent. Nothing here clears the
		/// matching slot in componentArray or resets GE.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void removeComponent(string str, double d1, double d2, int i)
		{
			base.removeComponent(str, d1, d2, i);
		}

		/// <summary>
		/// Passes the index and flag to the base pure-component fugacity calculation and returns
		/// its result unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getPureComponentFugacity(int i, bool b)
		{
			return base.getPureComponentFugacity(i, b);
		}

		/// <summary>
		/// The single-argument overload forwards the index only. Any default that the base applies
		/// for the missing flag is decided there.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getPureComponentFugacity(int i)
		{
			return base.getPureComponentFugacity(i);
		}

		/// <summary>
		/// Hands pi, d1, d2 and i to PhaseGE.getb in the same order and returns the value as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getb(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.getb(pi, d1, d2, i);
		}

		/// <summary>
		/// Forwards pi, d1, d2 and i to PhaseGE.geta without modification.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double geta(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.geta(pi, d1, d2, i);
		}

		/// <summary>
		/// Returns whatever PhaseGE.getcomponentArray gives back. Entries that getExessGibbsEnergy
		/// later casts must be ComponentGEWilson objects.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.component.ComponentInterface[] getcomponentArray()
		{
			return base.getcomponentArray();
		}

		/// <summary>
		/// Forwards the component index to the base unsymmetric activity coefficient. It does not
		/// call getWilsonActivityCoefficient directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getActivityCoefficientUnSymetric(int i)
		{
			return base.getActivityCoefficientUnSymetric(i);
		}

        /// <summary>
        /// Marked Obsolete, so code calling it gets a compiler warning. The body only passes the
        /// string to the base version.
        /// </summary>
        [System.Obsolete]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getConductivity(string str)
		{
			return base.getConductivity(str);
		}

        /// <summary>
        /// Also marked Obsolete. The no-argument form returns PhaseGE.getConductivity() unchanged.
        /// </summary>
        [System.Obsolete]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getConductivity()
		{
			return base.getConductivity();
		}

		/// <summary>
		/// Delegates getHresdP to the base class. The Wilson excess sum is not added to or read by
		/// this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getHresdP()
		{
			return base.getHresdP();
		}

		/// <summary>
		/// Returns PhaseGE's Fn result with no work of its own around the call.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double Fn()
		{
			return base.Fn();
		}

		/// <summary>
		/// Passes both indices through, in order, to the base molal mean ionic activity
		/// calculation.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getMolalMeanIonicActivity(int i1, int i2)
		{
			return base.getMolalMeanIonicActivity(i1, i2);
		}

		/// <summary>
		/// Returns the base class's copy typed as Phase. coy at the end of the class reaches this
		/// same override through this.clone().
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.phase.Phase clone()
		{
			return base.clone();
		}

		/// <summary>
		/// Forwards the new count to PhaseGE. The length of componentArray is not changed here, so
		/// a count above that length makes later indexed loops throw.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setNumberOfComponents(int i)
		{
			base.setNumberOfComponents(i);
		}

		/// <summary>
		/// Hands dFdT to PhaseGE and returns its value directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double dFdT()
		{
			return base.dFdT();
		}

		/// <summary>
		/// Runs the base normalize with nothing added. GE is not recomputed afterwards, so the
		/// stored excess sum may reflect the composition from before normalizing.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void normalize()
		{
			base.normalize();
		}

		/// <summary>
		/// Returns PhaseGE's dFdV result unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double dFdV()
		{
			return base.dFdV();
		}

		/// <summary>
		/// Forwards getB to the base with no Wilson-specific change.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getB()
		{
			return base.getB();
		}

		/// <summary>
		/// Passes both indices through to PhaseGE.getActivityCoefficient. This class's own Wilson
		/// summation lives only in getExessGibbsEnergy.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getActivityCoefficient(int i1, int i2)
		{
			return base.getActivityCoefficient(i1, i2);
		}

		/// <summary>
		/// Returns the base getA value without adjustment.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getA()
		{
			return base.getA();
		}

		/// <summary>
		/// Delegates FTV to PhaseGE with no extra steps.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FTV()
		{
			return base.FTV();
		}

		/// <summary>
		/// Forwards the flag to the base setter. Nothing in this class reads it back.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setConstantPhaseVolume(bool b)
		{
			base.setConstantPhaseVolume(b);
		}

		/// <summary>
		/// Returns PhaseGE's Helmholtz energy directly. It is not derived from the Gibbs value
		/// computed in getGibbsEnergy here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getHelmholtzEnergy()
		{
			return base.getHelmholtzEnergy();
		}

		/// <summary>
		/// Hands back whatever physical-properties object the base class holds.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.physicalProperties.physicalPropertySystem.PhysicalPropertiesInterface getPhysicalProperties()
		{
			return base.getPhysicalProperties();
		}

		/// <summary>
		/// Forwards FTT to the base and returns its result unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FTT()
		{
			return base.FTT();
		}

		/// <summary>
		/// Returns the base total volume. Neither energy method in this class uses volume.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getTotalVolume()
		{
			return base.getTotalVolume();
		}

		/// <summary>
		/// Passes the new total volume to PhaseGE without range checks of its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setTotalVolume(double d)
		{
			base.setTotalVolume(d);
		}

		/// <summary>
		/// Returns PhaseGE's FV result as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FV()
		{
			return base.FV();
		}

		/// <summary>
		/// Returns the base component array. getExessGibbsEnergy calls getComponents on its
		/// argument, which may be this phase or another one.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.component.ComponentInterface[] getComponents()
		{
			return base.getComponents();
		}

		/// <summary>
		/// Forwards getGamma to PhaseGE. The per-component Wilson coefficients are not summed or
		/// combined here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getGamma()
		{
			return base.getGamma();
		}

		/// <summary>
		/// Passes the flag straight to the base setter. The mixing rule itself is set through
		/// setMixingRule or setMixingRuleGEModel.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setMixingRuleDefined(bool b)
		{
			base.setMixingRuleDefined(b);
		}

		/// <summary>
		/// Returns PhaseGE's fVV value with nothing added.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double fVV()
		{
			return base.fVV();
		}

		/// <summary>
		/// Forwards FT to the base class unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FT()
		{
			return base.FT();
		}

		/// <summary>
		/// Hands the flag and the string to the base initRefPhases in that order.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void initRefPhases(bool b, string str)
		{
			base.initRefPhases(b, str);
		}

		/// <summary>
		/// The single-flag overload forwards only the flag. What the base uses in place of the
		/// missing string is decided there.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void initRefPhases(bool b)
		{
			base.initRefPhases(b);
		}

		/// <summary>
		/// Forwards the unit string to the base Joule-Thomson calculation and returns the value as
		/// is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getJouleThomsonCoefficient(string str)
		{
			return base.getJouleThomsonCoefficient(str);
		}

		/// <summary>
		/// Passes the unit string through to PhaseGE.getCv without adding any Wilson term.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getCv(string str)
		{
			return base.getCv(str);
		}

		/// <summary>
		/// Forwards the new pressure to PhaseGE. getGibbsEnergy reads the pressure field directly,
		/// and GE is not recalculated by this call.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setPressure(double d)
		{
			base.setPressure(d);
		}

		/// <summary>
		/// Returns the phase object that the base class reports, unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.phase.PhaseInterface getPhase()
		{
			return base.getPhase();
		}

		/// <summary>
		/// Passes the unit string through to PhaseGE.getCp and returns its result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getCp(string str)
		{
			return base.getCp(str);
		}

		/// <summary>
		/// Returns PhaseGE's FD result with no work of its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FD()
		{
			return base.FD();
		}

		/// <summary>
		/// Forwards to the base composition getter. The returned array comes from PhaseGE, not from
		/// this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double[] getMolarComposition()
		{
			return base.getMolarComposition();
		}

		/// <summary>
		/// Hands i, d1 and d2 in order to the base addMolesChemReac. GE is not updated for the
		/// changed moles.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void addMolesChemReac(int i, double d1, double d2)
		{
			base.addMolesChemReac(i, d1, d2);
		}

		/// <summary>
		/// The two-argument overload forwards i and d only, leaving GE as it was.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void addMolesChemReac(int i, double d)
		{
			base.addMolesChemReac(i, d);
		}

		/// <summary>
		/// Returns PhaseGE's FB value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FB()
		{
			return base.FB();
		}

		/// <summary>
		/// Forwards all six arguments of calcAij, in their original order, to the base class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcAij(int i1, int i2, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcAij(i1, i2, pi, d1, d2, i3);
		}

		/// <summary>
		/// Delegates gBV to PhaseGE with nothing added.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double gBV()
		{
			return base.gBV();
		}

		/// <summary>
		/// Returns the base ideal-gas heat capacity value as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getCp0()
		{
			return base.getCp0();
		}

		/// <summary>
		/// Forwards getMass to PhaseGE and returns its result directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getMass()
		{
			return base.getMass();
		}

		/// <summary>
		/// Returns the base pressure getter's value. getGibbsEnergy reads the pressure field
		/// instead of calling this getter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getPressure()
		{
			return base.getPressure();
		}

		/// <summary>
		/// Passes i1, pi, d1, d2 and i2 through to PhaseGE.calcAiT unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcAiT(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAiT(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// Returns PhaseGE's gBB result with no extra steps.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double gBB()
		{
			return base.gBB();
		}

		/// <summary>
		/// getGibbsEnergy reads the temperature field rather than this getter, while the
		/// five-argument excess method takes temperature as an argument, so changing this getter
		/// alters neither result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getTemperature()
		{
			return base.getTemperature();
		}

		/// <summary>
		/// Forwards the flag to the base volume-correction setting.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void useVolumeCorrection(bool b)
		{
			base.useVolumeCorrection(b);
		}

		/// <summary>
		/// Passes the new temperature to PhaseGE. The stored GE is not refreshed, so the Wilson sum
		/// must be recalculated after a temperature change.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setTemperature(double d)
		{
			base.setTemperature(d);
		}

		/// <summary>
		/// Forwards the argument d to the base dielectric-constant calculation and returns its
		/// result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcDiElectricConstant(double d)
		{
			return base.calcDiElectricConstant(d);
		}

		/// <summary>
		/// Returns PhaseGE's getBi value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getBi()
		{
			return base.getBi();
		}

		/// <summary>
		/// Hands the type code straight to the base setter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setPhysicalPropertyType(int i)
		{
			base.setPhysicalPropertyType(i);
		}

		/// <summary>
		/// Passes both indices to the base log infinite-dilution fugacity and returns its result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getLogInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getLogInfiniteDiluteFugacity(i1, i2);
		}

		/// <summary>
		/// The single-index overload forwards i alone to the matching base overload.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getLogInfiniteDiluteFugacity(int i)
		{
			return base.getLogInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// Returns the name held by the base class, unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override string getPhaseTypeName()
		{
			return base.getPhaseTypeName();
		}

		/// <summary>
		/// Returns PhaseGE's gb result with nothing added.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double gb()
		{
			return base.gb();
		}

		/// <summary>
		/// Forwards to the base mixing Gibbs energy. It does not use GE or getGibbsEnergy from this
		/// class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getMixGibbsEnergy()
		{
			return base.getMixGibbsEnergy();
		}

		/// <summary>
		/// Runs the base reset of physical properties. GE is a separate field and is left untouched
		/// by this call.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void resetPhysicalProperties()
		{
			base.resetPhysicalProperties();
		}

		/// <summary>
		/// Forwards the component name to PhaseGE.getFugacity and returns its value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getFugacity(string str)
		{
			return base.getFugacity(str);
		}

		/// <summary>
		/// The index overload passes i to the base. Its range matches the component indexing the
		/// base uses.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getFugacity(int i)
		{
			return base.getFugacity(i);
		}

		/// <summary>
		/// Hands the flag to the base molar-volume routine. Nothing in this class reads the volume
		/// it computes.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void calcMolarVolume(bool b)
		{
			base.calcMolarVolume(b);
		}

		/// <summary>
		/// Returns PhaseGE's fv value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double fv()
		{
			return base.fv();
		}

		/// <summary>
		/// Returns PhaseGE's gV value with no work of its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double gV()
		{
			return base.gV();
		}

		/// <summary>
		/// Forwards to the base internal-energy getter. It is not derived from getGibbsEnergy here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getInternalEnergy()
		{
			return base.getInternalEnergy();
		}

		/// <summary>
		/// Passes both indices through to PhaseGE's log activity coefficient. getExessGibbsEnergy
		/// takes its logs from getWilsonActivityCoefficient instead.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getLogActivityCoefficient(int i1, int i2)
		{
			return base.getLogActivityCoefficient(i1, i2);
		}

		/// <summary>
		/// Returns the component that the base finds for index i. The element type is set by this
		/// class's constructors.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.component.ComponentInterface getComponentWithIndex(int i)
		{
			return base.getComponentWithIndex(i);
		}

		/// <summary>
		/// Delegates getHID to the base unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getHID()
		{
			return base.getHID();
		}

		/// <summary>
		/// Returns the base flag as is. setMixingRuleDefined is its matching setter in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override bool isMixingRuleDefined()
		{
			return base.isMixingRuleDefined();
		}

		/// <summary>
		/// Forwards the term code to the base attractive-term setter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setAttractiveTerm(int i)
		{
			base.setAttractiveTerm(i);
		}

		/// <summary>
		/// Returns PhaseGE's fb result directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double fb()
		{
			return base.fb();
		}

		/// <summary>
		/// Forwards getKappa to PhaseGE with no change.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getKappa()
		{
			return base.getKappa();
		}

		/// <summary>
		/// Returns the base residual enthalpy value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getHresTP()
		{
			return base.getHresTP();
		}

		/// <summary>
		/// Delegates getAT to PhaseGE without adjustment.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getAT()
		{
			return base.getAT();
		}

		/// <summary>
		/// Passes the molar volume straight to the base setter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setMolarVolume(double d)
		{
			base.setMolarVolume(d);
		}

		/// <summary>
		/// Returns PhaseGE's FDV result with nothing added.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FDV()
		{
			return base.FDV();
		}

		/// <summary>
		/// Returns PhaseGE's FDT result with nothing added.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FDT()
		{
			return base.FDT();
		}

		/// <summary>
		/// Forwards the string to the base physical-property setup.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void initPhysicalProperties(string str)
		{
			base.initPhysicalProperties(str);
		}

		/// <summary>
		/// The no-argument overload runs the base setup as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void initPhysicalProperties()
		{
			base.initPhysicalProperties();
		}

		/// <summary>
		/// Returns the base getpH_old value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getpH_old()
		{
			return base.getpH_old();
		}

		/// <summary>
		/// Passes both indices to the base infinite-dilution fugacity and returns its result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getInfiniteDiluteFugacity(i1, i2);
		}

		/// <summary>
		/// The single-index overload forwards i to the matching base method.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getInfiniteDiluteFugacity(int i)
		{
			return base.getInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// Forwards the unit string to PhaseGE.getComposition and returns the array the base
		/// builds.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double[] getComposition(string str)
		{
			return base.getComposition(str);
		}

		/// <summary>
		/// Returns PhaseGE's pH calculation unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getpH()
		{
			return base.getpH();
		}

		/// <summary>
		/// Forwards the grouping to the base and returns its array without change.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double[] groupTBPfractions()
		{
			return base.groupTBPfractions();
		}

		/// <summary>
		/// Returns the array that PhaseGE.getProperties_GERG2008 builds.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double[] getProperties_GERG2008()
		{
			return base.getProperties_GERG2008();
		}

		/// <summary>
		/// Delegates dFdVdV to the base class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double dFdVdV()
		{
			return base.dFdVdV();
		}

		/// <summary>
		/// Passes the index through to the base osmotic coefficient.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getOsmoticCoefficient(int i)
		{
			return base.getOsmoticCoefficient(i);
		}

		/// <summary>
		/// Returns the model name held by the base class, which this class does not set.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override string getThermoPropertyModelName()
		{
			return base.getThermoPropertyModelName();
		}

		/// <summary>
		/// Forwards i1, pi, d1, d2 and i2 in order to PhaseGE.calcBi.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcBi(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcBi(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// Passes the system object si to the base weight-fraction calculation unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getWtFraction(global::neqsim.thermo.system.SystemInterface si)
		{
			return base.getWtFraction(si);
		}

		/// <summary>
		/// Returns PhaseGE's gVV value directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double gVV()
		{
			return base.gVV();
		}

		/// <summary>
		/// Forwards both indices to the base mean ionic activity.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getMeanIonicActivity(int i1, int i2)
		{
			return base.getMeanIonicActivity(i1, i2);
		}

		/// <summary>
		/// Hands the mole-fraction array to PhaseGE. GE keeps its old value until the next
		/// five-argument excess calculation.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setMoleFractions(double[] darr)
		{
			base.setMoleFractions(darr);
		}

		/// <summary>
		/// Returns the base flag that setConstantPhaseVolume sets.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override bool isConstantPhaseVolume()
		{
			return base.isConstantPhaseVolume();
		}

		/// <summary>
		/// Reports the base count. getExessGibbsEnergy takes its loop count as a parameter rather
		/// than calling this getter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
		}

		/// <summary>
		/// Forwards pi to the base property copy. The Wilson-specific GE is not copied by this
		/// override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setProperties(global::neqsim.thermo.phase.PhaseInterface pi)
		{
			base.setProperties(pi);
		}

		/// <summary>
		/// Passes index i and amount d to the base addMoles, leaving GE unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void addMoles(int i, double d)
		{
			base.addMoles(i, d);
		}

		/// <summary>
		/// Forwards all six calcBij arguments in order to the base class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcBij(int i1, int i2, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcBij(i1, i2, pi, d1, d2, i3);
		}

		/// <summary>
		/// Passes the unit string through to the base enthalpy.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getEnthalpy(string str)
		{
			return base.getEnthalpy(str);
		}

		/// <summary>
		/// Forwards d to the base temperature derivative of the dielectric constant.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcDiElectricConstantdT(double d)
		{
			return base.calcDiElectricConstantdT(d);
		}

		/// <summary>
		/// Returns the base symmetric excess Gibbs value. It neither reads nor writes GE.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getExessGibbsEnergySymetric()
		{
			return base.getExessGibbsEnergySymetric();
		}

		/// <summary>
		/// Returns PhaseGE's getdrhodT result unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getdrhodT()
		{
			return base.getdrhodT();
		}

		/// <summary>
		/// Passes i1, pi, d1, d2 and i2 in order to PhaseGE.calcAi.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcAi(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAi(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// Hands the init type to the base setter, and getInitType reads it back from the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setInitType(int i)
		{
			base.setInitType(i);
		}

		/// <summary>
		/// Returns PhaseGE's getdrhodP value directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getdrhodP()
		{
			return base.getdrhodP();
		}

		/// <summary>
		/// Returns PhaseGE's getdrhodN value directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getdrhodN()
		{
			return base.getdrhodN();
		}

		/// <summary>
		/// Delegates FBT to the base with no change.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FBT()
		{
			return base.FBT();
		}

		/// <summary>
		/// Delegates FBV to the base with no change.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FBV()
		{
			return base.FBV();
		}

		/// <summary>
		/// Forwards d to the base Antoine vapour pressure and returns its value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getAntoineVaporPressure(double d)
		{
			return base.getAntoineVaporPressure(d);
		}

		/// <summary>
		/// Returns the base enthalpy temperature derivative as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getEnthalpydT()
		{
			return base.getEnthalpydT();
		}

		/// <summary>
		/// Runs the base setEmptyFluid. GE is not cleared by this call.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setEmptyFluid()
		{
			base.setEmptyFluid();
		}

		/// <summary>
		/// Forwards the type index to the base setter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setPhysicalProperties(int i)
		{
			base.setPhysicalProperties(i);
		}

		/// <summary>
		/// The no-argument overload lets the base choose its own default.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setPhysicalProperties()
		{
			base.setPhysicalProperties();
		}

		/// <summary>
		/// Returns the base enthalpy pressure derivative unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getEnthalpydP()
		{
			return base.getEnthalpydP();
		}

		/// <summary>
		/// Returns PhaseGE's residual Cv value directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getCvres()
		{
			return base.getCvres();
		}

		/// <summary>
		/// Returns the base mole count. Both energy methods here read the numberOfMolesInPhase
		/// field directly, and 0 mol makes them return 0.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getNumberOfMolesInPhase()
		{
			return base.getNumberOfMolesInPhase();
		}

		/// <summary>
		/// Passes i1, pi, d1, d2 and i2 to PhaseGE.calcAT unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcAT(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAT(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// Forwards the name to the base setter, and getPhaseTypeName reads it back.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setPhaseTypeName(string str)
		{
			base.setPhaseTypeName(str);
		}

		/// <summary>
		/// Returns PhaseGE's FBD result with nothing added.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FBD()
		{
			return base.FBD();
		}

		/// <summary>
		/// Passes the model name straight to the base GE mixing-rule setter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setMixingRuleGEModel(string str)
		{
			base.setMixingRuleGEModel(str);
		}

		/// <summary>
		/// Returns the value that setInitType stores through the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override int getInitType()
		{
			return base.getInitType();
		}

		/// <summary>
		/// Returns PhaseGE's FBB result directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FBB()
		{
			return base.FBB();
		}

		/// <summary>
		/// Forwards d to the base second temperature derivative of the dielectric constant.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcDiElectricConstantdTdT(double d)
		{
			return base.calcDiElectricConstantdTdT(d);
		}

		/// <summary>
		/// Returns the base residual Cp unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getCpres()
		{
			return base.getCpres();
		}

		/// <summary>
		/// Passes index i to the base weight fraction.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getWtFrac(int i)
		{
			return base.getWtFrac(i);
		}

		/// <summary>
		/// The name overload forwards str to the matching base method.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getWtFrac(string str)
		{
			return base.getWtFrac(str);
		}

		/// <summary>
		/// Returns PhaseGE's getATT value directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getATT()
		{
			return base.getATT();
		}

		/// <summary>
		/// Forwards the index and flag to the base log pure-component fugacity.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getLogPureComponentFugacity(int i, bool b)
		{
			return base.getLogPureComponentFugacity(i, b);
		}

		/// <summary>
		/// The single-index overload passes i only.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getLogPureComponentFugacity(int i)
		{
			return base.getLogPureComponentFugacity(i);
		}

		/// <summary>
		/// Returns PhaseGE's dFdTdV result unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double dFdTdV()
		{
			return base.dFdTdV();
		}

		/// <summary>
		/// Forwards the index and phase to the base reference-phase setter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setRefPhase(int i, global::neqsim.thermo.phase.PhaseInterface pi)
		{
			base.setRefPhase(i, pi);
		}

		/// <summary>
		/// The array overload hands the whole array piarr to the base as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setRefPhase(global::neqsim.thermo.phase.PhaseInterface[] piarr)
		{
			base.setRefPhase(piarr);
		}

		/// <summary>
		/// Returns PhaseGE's dFdTdT result unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double dFdTdT()
		{
			return base.dFdTdT();
		}

		/// <summary>
		/// Returns the base wax-forming weight fraction without change.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getWtFractionOfWaxFormingComponents()
		{
			return base.getWtFractionOfWaxFormingComponents();
		}

		/// <summary>
		/// Forwards the mole amount d to the base. The four-argument addcomponent calls PhaseGE's
		/// version of this overload directly, not this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void addcomponent(double d)
		{
			base.addcomponent(d);
		}

		/// <summary>
		/// Passes the unit string through to the base flow rate.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getFlowRate(string str)
		{
			return base.getFlowRate(str);
		}

		/// <summary>
		/// Forwards the unit string to PhaseGE.getVolume.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getVolume(string str)
		{
			return base.getVolume(str);
		}

		/// <summary>
		/// The no-argument overload returns the base volume as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getVolume()
		{
			return base.getVolume();
		}

		/// <summary>
		/// Returns the base plus-fraction flag unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override bool hasPlusFraction()
		{
			return base.hasPlusFraction();
		}

		/// <summary>
		/// Passes index i to the base reference-phase getter.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.phase.PhaseInterface getRefPhase(int i)
		{
			return base.getRefPhase(i);
		}

		/// <summary>
		/// Returns the base reference-phase array without copying it here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.phase.PhaseInterface[] getRefPhase()
		{
			return base.getRefPhase();
		}

		/// <summary>
		/// Forwards calcR to the base. Both energy methods here use the inherited R directly rather
		/// than calling calcR.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcR()
		{
			return base.calcR();
		}

		/// <summary>
		/// Returns PhaseGE's getdPdrho value directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getdPdrho()
		{
			return base.getdPdrho();
		}

		/// <summary>
		/// Returns PhaseGE's fBV result unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double fBV()
		{
			return base.fBV();
		}

		/// <summary>
		/// Passes the name to the base component lookup.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.component.ComponentInterface getComponent(string str)
		{
			return base.getComponent(str);
		}

		/// <summary>
		/// The index overload forwards i. Each entry comes from this class's constructors or from
		/// addcomponent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override global::neqsim.thermo.component.ComponentInterface getComponent(int i)
		{
			return base.getComponent(i);
		}

		/// <summary>
		/// Returns the base GERG-2008 density unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getDensity_GERG2008()
		{
			return base.getDensity_GERG2008();
		}

		/// <summary>
		/// Returns PhaseGE's getdPdVTn value directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getdPdVTn()
		{
			return base.getdPdVTn();
		}

		/// <summary>
		/// Returns the base entropy temperature derivative as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getEntropydT()
		{
			return base.getEntropydT();
		}

		/// <summary>
		/// Returns the base entropy pressure derivative as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getEntropydP()
		{
			return base.getEntropydP();
		}

		/// <summary>
		/// Passes pi, d1, d2 and i in order to PhaseGE.calcB.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcB(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcB(pi, d1, d2, i);
		}

		/// <summary>
		/// Forwards the unit string to the base viscosity.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getViscosity(string str)
		{
			return base.getViscosity(str);
		}

		/// <summary>
		/// The no-argument viscosity overload also just forwards.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getViscosity()
		{
			return base.getViscosity();
		}

		/// <summary>
		/// Forwards i1, pi, d1, d2 and i2 to the five-argument base calcA.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcA(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcA(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// The four-argument calcA passes pi, d1, d2 and i to its own base overload.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double calcA(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcA(pi, d1, d2, i);
		}

		/// <summary>
		/// Passes the unit string through to the base entropy.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getEntropy(string str)
		{
			return base.getEntropy(str);
		}

		/// <summary>
		/// Returns the base pseudo-critical temperature unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getPseudoCriticalTemperature()
		{
			return base.getPseudoCriticalTemperature();
		}

		/// <summary>
		/// Returns PhaseGE's fBB result directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double fBB()
		{
			return base.fBB();
		}

		/// <summary>
		/// Returns the base corrected volume as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getCorrectedVolume()
		{
			return base.getCorrectedVolume();
		}

		/// <summary>
		/// Forwards the new array to the base. getExessGibbsEnergy later casts the entries of
		/// componentArray, so the slots it sums must hold ComponentGEWilson objects.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override void setComponentArray(global::neqsim.thermo.component.ComponentInterface[] ciarr)
		{
			base.setComponentArray(ciarr);
		}

		/// <summary>
		/// Returns the base TBP-fraction flag unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override bool hasTBPFraction()
		{
			return base.hasTBPFraction();
		}

		/// <summary>
		/// Returns the base osmotic coefficient of water directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double getOsmoticCoefficientOfWater()
		{
			return base.getOsmoticCoefficientOfWater();
		}

		/// <summary>
		/// Returns PhaseGE's FnV result with nothing added.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining), global::IKVM.Attributes.LineNumberTable(1), global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		public override double FnV()
		{
			return base.FnV();
		}

		/// <summary>
		/// Static constructor that runs once, before the first instance is made or a static member
		/// is used, and calls a static method on PhaseGE.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava]
		static PhaseGEWilson()
		{
			neqsim.thermo.phase.PhaseGE.cnk();
		}

		/// <summary>
		/// Deserialization constructor. It hands info and context to PhaseGE and restores nothing
		/// itself, so GE gets no value of its own here.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava]
		protected PhaseGEWilson(global::System.Runtime.Serialization.SerializationInfo info, global::System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
		}

		/// <summary>
		/// Returns this.clone() typed as object. The NameSig attribute ties the method to the name
		/// clone with a Phase return, and the call reaches the override above that forwards to
		/// PhaseGE.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava, global::IKVM.Attributes.NameSig("clone", "()Lneqsim.thermo.phase.Phase;")]
		public object coy()
		{
			return this.clone();
		}
	}
}
