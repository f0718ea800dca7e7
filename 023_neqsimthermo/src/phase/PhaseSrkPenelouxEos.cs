/*
 * Defines a serializable SRK phase subtype whose own logic covers only cloning and adding
 * components; every calculation comes from PhaseSrkEos. addcomponent first lets the parent's
 * one-argument addcomponent take the in-phase moles, then places a new ComponentSrkPeneloux in the
 * inherited componentArray at the given index, so phases of this type hold that component class.
 * clone copies through the parent's clone and, on a failure that maps to a java.lang.Exception,
 * logs it and hands back null. Apart from the empty constructor and an empty static method, each
 * remaining override passes its arguments in order to the same-named parent member through base
 * and returns that member's result untouched. Because base calls are not virtual, a parent routine
 * that calls one of these virtual members lands here and goes straight back into the parent body
 * without looping, and all state sits in inherited fields.
 */
namespace neqsim.thermo.phase
{
	/// <summary>
	/// SerializableAttribute is not inherited by subclasses, so the parent's marking alone would
	/// not make this type serializable; removing the attribute here unmarks only this subclass.
	/// </summary>
	[global::System.Serializable]
	public class PhaseSrkPenelouxEos : PhaseSrkEos
	{
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::System.Runtime.CompilerServices.SpecialName]
		public static void ctt()
		{
		}

		/// <summary>
		/// Being const, the value is a static compile-time constant rather than an instance field,
		/// so it holds no per-object state and is not among the fields written when an instance is
		/// serialized.
		/// </summary>
		private const long serialVersionUID = 1000L;

		/// <summary>
		/// Copies the phase by delegating to the parent's clone and narrowing the result to this
		/// type. It adds no deep copy of its own, so any sharing between original and copy that the
		/// parent's clone leaves in place remains. On a failure that maps to a java.lang.Exception
		/// it logs and returns null instead of throwing, so callers must be ready for a null copy.
		/// Traced: if the parent clone returns a copy and the cast succeeds, the copy comes back;
		/// if the parent clone throws a mapped exception, the local stays null, the error is logged
		/// and null comes back.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.LineNumberTable(new byte[]
		{
			159, 170, 130, 127, 4, 
			99, 176
		})]
		public virtual global::neqsim.thermo.phase.PhaseSrkPenelouxEos clone()
		{
			// Starts as null so that the return after a logged failure yields null and not an
			// unassigned local, which C# would reject at build time.
			global::neqsim.thermo.phase.PhaseSrkPenelouxEos phaseSrkPenelouxEos = null;
			// The try covers both the parent call and the cast, so a failure in either one takes
			// the same catch path.
			try
			{
				// The cast succeeds only when the parent's result is this type or a subtype of it;
				// otherwise an InvalidCastException is raised inside the try and handled below
				// like any other failure.
				phaseSrkPenelouxEos = ((global::neqsim.thermo.phase.PhaseSrkPenelouxEos)base.clone()
					);
			}
			catch (global::System.Exception exception)
			{
				// Asks the runtime helper for a java.lang.Exception view of the caught exception,
				// with no mapping flags; a null answer means the exception has no such view.
				global::java.lang.Exception ex = global::IKVM.Runtime.ByteCodeHelper.MapException<global::java.lang.Exception>(exception, global::IKVM.Runtime.ByteCodeHelper.MapFlags.None);
				if (ex == null)
				{
					// A bare throw rethrows the same exception object with its original stack
					// trace, so a failure with no java.lang.Exception view escapes clone instead
					// of being logged.
					throw;
				}
				// The logger is a static field declared on PhaseEos and is therefore shared by
				// every phase instance; after logging, control leaves the catch and the method
				// returns the still-null local.
				global::neqsim.thermo.phase.PhaseEos.logger.error("Cloning failed.", ex);
			}
			// Holds the cast copy on success and null after a logged failure; no path returns a
			// partly built object.
			return phaseSrkPenelouxEos;
		}

		/// <summary>
		/// The body is empty, so construction consists only of the parameterless PhaseSrkEos
		/// constructor, which C# runs first; nothing is set or allocated by this type itself.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.LineNumberTable(new byte[]
		{
			159, 164, 104
		})]
		public PhaseSrkPenelouxEos()
		{
		}

		/// <summary>
		/// Adds one component in two steps: the parent's one-argument addcomponent receives the
		/// in-phase moles, then a ComponentSrkPeneloux built from all four arguments fills the slot
		/// at compNumber. Traced: addcomponent("x", 1.0, 0.4, 2) passes 0.4 to the parent, then
		/// builds the component from "x", 1.0, 0.4 and 2 and stores it at index 2, replacing
		/// whatever that slot held before.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.LineNumberTable(new byte[]
		{
			159, 184, 104, 104, 44, 
			129
		})]
		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			// Only molesInPhase goes up; componentName, moles and compNumber reach the new
			// component alone. The base call is not virtual, so it runs PhaseSrkEos's one-argument
			// addcomponent directly, skipping both the forwarding override of that overload in
			// this class and any override a subclass might add.
			base.addcomponent(molesInPhase);
			// The cast reaches the componentArray field declared on Phase. The field is read after
			// the parent call, so if that call put a new array in place, the new one is the array
			// written to.
			// A fresh component object is built on every call. Calling twice with the same
			// compNumber replaces the first component with the second. Nothing here checks for a
			// repeated name.
			// compNumber must lie from 0 to length minus 1 of the current array. Otherwise the
			// store throws IndexOutOfRangeException, and the parent call above has already run and
			// its effects stay. A null array throws NullReferenceException at the same point.
			((global::neqsim.thermo.phase.Phase)this).componentArray[compNumber] = new global::neqsim.thermo.component.ComponentSrkPeneloux(componentName, moles, molesInPhase, compNumber);
		}

		/// <summary>
		/// Takes no input and returns the parent's getdrhodP result unchanged; nothing is cached
		/// here, so every call runs the parent's code again.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdrhodP()
		{
			return base.getdrhodP();
		}

		/// <summary>
		/// Reports the pressure the parent holds or computes, with no unit change or correction in
		/// this override; a subclass of this type that overrides getPressure changes what parent
		/// code sees, since parent calls reach this virtual member first.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPressure()
		{
			return base.getPressure();
		}

		/// <summary>
		/// Forwards to the parent's getdrhodN and returns its value as is; no composition or state
		/// check happens here before the call.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdrhodN()
		{
			return base.getdrhodN();
		}

		/// <summary>
		/// Hands back the parent's molar volume with no adjustment in this class, so any correction
		/// carried by the value comes from parent code, not from this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMolarVolume()
		{
			return base.getMolarVolume();
		}

		/// <summary>
		/// Returns the parent's getAiT value untouched; the result can depend only on parent state,
		/// as this class adds no fields that could feed it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getAiT()
		{
			return base.getAiT();
		}

		/// <summary>
		/// The string goes to the parent's one-argument initPhysicalProperties unchanged; a null or
		/// unknown string meets the parent's handling, not any check here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void initPhysicalProperties(string str)
		{
			base.initPhysicalProperties(str);
		}

		/// <summary>
		/// Calls the parent's parameterless initPhysicalProperties; it does not pass through the
		/// string overload in this class, so the two overrides reach the parent separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void initPhysicalProperties()
		{
			base.initPhysicalProperties();
		}

		/// <summary>
		/// The int is handed to the parent as given; this override keeps no copy, so reading the
		/// chosen type back depends wholly on the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPhysicalPropertyType(int i)
		{
			base.setPhysicalPropertyType(i);
		}

		/// <summary>
		/// Returns the parent's getPressureAttractive result with no scaling; getPressureRepulsive
		/// also forwards, so any relation between the two values is set by the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPressureAttractive()
		{
			return base.getPressureAttractive();
		}

		/// <summary>
		/// Returns the parent's two-dimensional array as the same reference; this override makes no
		/// copy, so the caller receives exactly the object the parent handed out.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[][] dFdxdxMatrixSimple()
		{
			return base.dFdxdxMatrixSimple();
		}

		/// <summary>
		/// Passes the parent's getUSVHessianMatrix array through as the same reference, with no
		/// copy, reshaping or size check in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[][] getUSVHessianMatrix()
		{
			return base.getUSVHessianMatrix();
		}

		/// <summary>
		/// Returns the parent's one-dimensional array as the same reference; this override neither
		/// copies it nor checks its length against the component count.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] dFdxMatrixSimple()
		{
			return base.dFdxMatrixSimple();
		}

		/// <summary>
		/// Both indices pass to the parent in their given order; nothing here sorts, swaps or
		/// range-checks them, so their meaning and limits are set by the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMolalMeanIonicActivity(int i1, int i2)
		{
			return base.getMolalMeanIonicActivity(i1, i2);
		}

		/// <summary>
		/// Forwards with no arguments to the parent's gVVV; C# names are case-sensitive, so only
		/// the exactly spelled parent gVVV is reached, not any member differing by case.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gVVV()
		{
			return base.gVVV();
		}

		/// <summary>
		/// The flag goes to the parent unchanged; isConstantPhaseVolume also forwards, so reading
		/// the setting back goes entirely through the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setConstantPhaseVolume(bool b)
		{
			base.setConstantPhaseVolume(b);
		}

		/// <summary>
		/// Looks a component up by name only inside the parent; the string is not trimmed,
		/// case-folded or null-checked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getFugacity(string str)
		{
			return base.getFugacity(str);
		}

		/// <summary>
		/// Uses the int overload of the parent's getFugacity; the index is not range-checked here,
		/// so an index outside the component count meets whatever the parent does with it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getFugacity(int i)
		{
			return base.getFugacity(i);
		}

		/// <summary>
		/// The unit string is forwarded exactly as given; any unit conversion, and the response to
		/// an unsupported unit, happen in the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getFlowRate(string str)
		{
			return base.getFlowRate(str);
		}

		/// <summary>
		/// Returns the parent's fVV result; because names differ by case, fVV and FVV are separate
		/// overrides here, each tied to its own parent member.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fVV()
		{
			return base.fVV();
		}

		/// <summary>
		/// The double reaches the parent unchanged, so setTemperature(300.0) hands 300.0 to the
		/// parent with no unit conversion or range check; a later getTemperature, also forwarded,
		/// reflects whatever the parent did with it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setTemperature(double d)
		{
			base.setTemperature(d);
		}

		/// <summary>
		/// Reports the parent's answer on whether a mixing rule is defined; this class keeps no
		/// flag of its own, so the answer changes only when parent state does.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool isMixingRuleDefined()
		{
			return base.isMixingRuleDefined();
		}

		/// <summary>
		/// Returns the parent's getdVdrho value; no division, inversion or other arithmetic happens
		/// in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdVdrho()
		{
			return base.getdVdrho();
		}

		/// <summary>
		/// Sets one reference phase by index through the parent; neither the index nor the phase
		/// object is checked here, and the same object reference is passed on.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setRefPhase(int i, global::neqsim.thermo.phase.PhaseInterface pi)
		{
			base.setRefPhase(i, pi);
		}

		/// <summary>
		/// Passes the whole array reference to the parent as given, so the parent receives the
		/// caller's array object itself and a null array reaches it unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setRefPhase(global::neqsim.thermo.phase.PhaseInterface[] piarr)
		{
			base.setRefPhase(piarr);
		}

		/// <summary>
		/// Returns the parent's mole count for the phase; this class keeps no count of its own, so
		/// the value rests entirely on parent state, including whatever the parent did with
		/// molesInPhase in addcomponent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getNumberOfMolesInPhase()
		{
			return base.getNumberOfMolesInPhase();
		}

		/// <summary>
		/// Returns the parent's phase type name string; nothing here supplies a default, so the
		/// value reflects setPhaseTypeName calls only as far as the parent records them.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override string getPhaseTypeName()
		{
			return base.getPhaseTypeName();
		}

		/// <summary>
		/// The molar volume is passed to the parent unchanged; this override neither validates the
		/// value nor clears any stored result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMolarVolume(double d)
		{
			base.setMolarVolume(d);
		}

		/// <summary>
		/// Returns the parent's getCorrectedVolume result; the override applies no correction of
		/// its own, so any correction comes from parent code or from the components it reads.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCorrectedVolume()
		{
			return base.getCorrectedVolume();
		}

		/// <summary>
		/// The flag b travels to the parent beside the index, unchanged and unread here; its effect
		/// is decided by the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPureComponentFugacity(int i, bool b)
		{
			// The index i goes to the parent unchecked, so any range check is the parent's.
			return base.getPureComponentFugacity(i, b);
		}

		/// <summary>
		/// The one-argument overload goes to the parent's one-argument version, not through the
		/// two-argument override in this class, so any default the parent uses for the missing flag
		/// is the parent's.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPureComponentFugacity(int i)
		{
			return base.getPureComponentFugacity(i);
		}

		/// <summary>
		/// Returns the parent's getMoleFraction value; this class does not normalize it or check it
		/// against other phases.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMoleFraction()
		{
			return base.getMoleFraction();
		}

		/// <summary>
		/// The unit string is forwarded as given to the parent's getThermalConductivity overload;
		/// no unit handling happens here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getThermalConductivity(string str)
		{
			return base.getThermalConductivity(str);
		}

		/// <summary>
		/// The no-argument form reaches the parent's no-argument overload directly and does not
		/// call the string overload in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getThermalConductivity()
		{
			return base.getThermalConductivity();
		}

		/// <summary>
		/// Returns the parent's getCp0 result unchanged; nothing is summed or weighted across
		/// components in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCp0()
		{
			return base.getCp0();
		}

		/// <summary>
		/// All six arguments go to the parent in the same order; the two ints, the phase, the two
		/// doubles and the trailing int are neither checked nor reordered, so the parent alone
		/// defines what they mean.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcBij(int i1, int i2, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcBij(i1, i2, pi, d1, d2, i3);
		}

		/// <summary>
		/// Returns the mixing rule object the parent holds or creates, as the same reference;
		/// whatever the parent returns when no rule is set is what callers get here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.mixingRule.EosMixingRulesInterface getMixingRule()
		{
			return base.getMixingRule();
		}

		/// <summary>
		/// Forwards to the parent's FVVV, which is distinct from fVVV because C# is case-sensitive;
		/// each of the two overrides here calls only its own exact parent name.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FVVV()
		{
			return base.FVVV();
		}

		/// <summary>
		/// Returns the parent's getPhase result as the same PhaseInterface reference; no new phase
		/// is built here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.phase.PhaseInterface getPhase()
		{
			return base.getPhase();
		}

		/// <summary>
		/// The count goes to the parent unchanged; the inherited componentArray is not resized or
		/// compared with it in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setNumberOfComponents(int i)
		{
			base.setNumberOfComponents(i);
		}

		/// <summary>
		/// Returns the parent's getdPdTVn result; no finite difference or other calculation happens
		/// in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdPdTVn()
		{
			return base.getdPdTVn();
		}

		/// <summary>
		/// Reaches the parent's no-argument getJouleThomsonCoefficient directly, not through the
		/// string overload in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getJouleThomsonCoefficient()
		{
			return base.getJouleThomsonCoefficient();
		}

		/// <summary>
		/// The unit string is forwarded untouched; the parent decides which strings it accepts and
		/// what happens with others.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getJouleThomsonCoefficient(string str)
		{
			return base.getJouleThomsonCoefficient(str);
		}

		/// <summary>
		/// Returns the parent's getMass result; this class holds no masses of its own, so the value
		/// rests on parent state.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMass()
		{
			return base.getMass();
		}

		/// <summary>
		/// Calls the parent's gb with no arguments and returns its value; this class adds no field
		/// that could change it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gb()
		{
			return base.gb();
		}

		/// <summary>
		/// All five arguments go to the parent unchanged. The declared IsNaNException and
		/// TooManyIterationsException are not caught here, so if the parent raises one it reaches
		/// the caller as raised.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.Throws(new string[]
		{
			"neqsim.util.exception.IsNaNException",
			"neqsim.util.exception.TooManyIterationsException"
		})]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double molarVolume(double d1, double d2, double d3, double d4, int i)
		{
			return base.molarVolume(d1, d2, d3, d4, i);
		}

		/// <summary>
		/// The unit string reaches the parent's getViscosity overload as given; no conversion or
		/// default unit is applied here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getViscosity(string str)
		{
			return base.getViscosity(str);
		}

		/// <summary>
		/// Calls the parent's no-argument getViscosity directly; the string overload in this class
		/// is not involved, so the two can differ only where the parent makes them differ.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getViscosity()
		{
			return base.getViscosity();
		}

		/// <summary>
		/// Fetches one reference phase from the parent by index; the index is not checked here and
		/// the returned reference is passed through as the same object.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.phase.PhaseInterface getRefPhase(int i)
		{
			return base.getRefPhase(i);
		}

		/// <summary>
		/// Returns the parent's array of reference phases as the same reference with no copy, so a
		/// caller writing into it writes into the object the parent handed out.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.phase.PhaseInterface[] getRefPhase()
		{
			return base.getRefPhase();
		}

		/// <summary>
		/// Returns the parent's dFdVdVdV value unchanged; it is not combined with dFdVdV or dFdV,
		/// each of which forwards on its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdVdVdV()
		{
			return base.dFdVdVdV();
		}

		/// <summary>
		/// Calls the parent's fv and returns its value; fv and FV are separate members by case,
		/// each forwarded to its own exact name.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fv()
		{
			return base.fv();
		}

		/// <summary>
		/// The five arguments pass to the parent in the given order, doubles and ints alike; none
		/// is checked here, so the parent alone defines the valid values and whatever setup it
		/// performs.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void init(double d1, int i1, int i2, int i3, double d2)
		{
			base.init(d1, i1, i2, i3, d2);
		}

		/// <summary>
		/// The parameterless init reaches the parent's parameterless overload; if that parent
		/// method calls the five-argument init virtually, the call comes back through the
		/// forwarding override here and then on to the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void init()
		{
			base.init();
		}

		/// <summary>
		/// Returns the parent's gV value; this override caches nothing, so each call runs the
		/// parent's code.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gV()
		{
			return base.gV();
		}

		/// <summary>
		/// Returns the parent's getg value unchanged; no field in this class feeds it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getg()
		{
			return base.getg();
		}

		/// <summary>
		/// Returns the parent's getHID result; this class has no data of its own that could alter
		/// it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getHID()
		{
			return base.getHID();
		}

		/// <summary>
		/// The phase and the remaining arguments go to the parent unchanged; the result is not
		/// scaled or cached here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getb(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.getb(pi, d1, d2, i);
		}

		/// <summary>
		/// Same forwarding pattern as getb: the PhaseInterface, the two doubles and the int pass
		/// through untouched and the parent's number comes back as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double geta(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.geta(pi, d1, d2, i);
		}

		/// <summary>
		/// Calls the parent's fb; fb and FB are different members by case, and this one reaches
		/// only the lower-case parent fb.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fb()
		{
			return base.fb();
		}

		/// <summary>
		/// Returns the parent's getZ value; the override does no arithmetic of its own on pressure,
		/// volume or temperature.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getZ()
		{
			return base.getZ();
		}

		/// <summary>
		/// Looks up the component by name in the parent; the name is not null-checked or normalized
		/// here, and the reference returned is the parent's own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface getComponent(string str)
		{
			return base.getComponent(str);
		}

		/// <summary>
		/// Gets a component by index from the parent, unchecked here; the object returned is the
		/// same reference the parent gives.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface getComponent(int i)
		{
			return base.getComponent(i);
		}

		/// <summary>
		/// Returns the parent's getKappa result unchanged; nothing in this class can alter it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getKappa()
		{
			return base.getKappa();
		}

		/// <summary>
		/// The index goes to the parent as given; no range check happens in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getOsmoticCoefficient(int i)
		{
			return base.getOsmoticCoefficient(i);
		}

		/// <summary>
		/// Returns the parent's gradient array as the same reference, with no copy or length check
		/// here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] getGradientVector()
		{
			return base.getGradientVector();
		}

		/// <summary>
		/// Forwards both indices, in order, to the parent's getMeanIonicActivity; the override
		/// neither checks them nor treats a repeated index specially.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMeanIonicActivity(int i1, int i2)
		{
			return base.getMeanIonicActivity(i1, i2);
		}

		/// <summary>
		/// Returns the parent's internal energy value; no unit conversion happens here, and this
		/// class has no string overload for it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getInternalEnergy()
		{
			return base.getInternalEnergy();
		}

		/// <summary>
		/// Returns the parent's dFdVdV result; it does not call dFdV or dFdVdVdV here, each of
		/// which forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdVdV()
		{
			return base.dFdVdV();
		}

		/// <summary>
		/// Returns the parent's getGresTP value unchanged; this class contributes no term to it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getGresTP()
		{
			return base.getGresTP();
		}

		/// <summary>
		/// Returns the parent's getF value; getF and F are separate overrides here, and this one
		/// reaches only the parent's getF.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getF()
		{
			return base.getF();
		}

		/// <summary>
		/// Returns the parent's getB value; getB and getb differ by case and by parameters, and
		/// each forwards only to its own parent member.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getB()
		{
			return base.getB();
		}

		/// <summary>
		/// Returns the parent's getA value; like getB, it is distinct from the lower-case geta,
		/// which takes a phase and three more arguments.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getA()
		{
			return base.getA();
		}

		/// <summary>
		/// Returns the parent's component array as the same reference; the override neither copies
		/// nor filters it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface[] getComponents()
		{
			return base.getComponents();
		}

		/// <summary>
		/// The double goes to the parent unchanged; no unit or range check is applied here before
		/// the parent's code runs.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getAntoineVaporPressure(double d)
		{
			return base.getAntoineVaporPressure(d);
		}

		/// <summary>
		/// Returns the parent's calcPressuredV value; each call runs the parent code afresh, as
		/// nothing is stored here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcPressuredV()
		{
			return base.calcPressuredV();
		}

		/// <summary>
		/// Returns the parent's Gibbs energy value; this class has no string-unit overload for it,
		/// so any units are the parent's.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getGibbsEnergy()
		{
			return base.getGibbsEnergy();
		}

		/// <summary>
		/// Runs the parent's setEmptyFluid with no arguments; any clearing of components, including
		/// ComponentSrkPeneloux objects stored by addcomponent, is done or not done by the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setEmptyFluid()
		{
			base.setEmptyFluid();
		}

		/// <summary>
		/// Passes the component index, the phase, two doubles and the last int straight to the
		/// parent, unchecked and in order, and returns the parent's value as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcBi(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcBi(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// Returns the parent's getdUdSdSVn value; no arguments are taken and nothing is cached in
		/// this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdSdSVn()
		{
			return base.getdUdSdSVn();
		}

		/// <summary>
		/// The double goes to the parent's calcDiElectricConstantdT unchanged;
		/// calcDiElectricConstant forwards separately and is not called or differenced here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcDiElectricConstantdT(double d)
		{
			return base.calcDiElectricConstantdT(d);
		}

		/// <summary>
		/// All four arguments go to the parent in order; the returned number is neither scaled nor
		/// checked for NaN here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcATT(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcATT(pi, d1, d2, i);
		}

		/// <summary>
		/// Returns the parent's getdPdrho value; it is not derived here from getdrhodP or any other
		/// override in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdPdrho()
		{
			return base.getdPdrho();
		}

		/// <summary>
		/// Returns the parent's getpH_old value; getpH_old and getpH are separate forwarding
		/// overrides, and neither calls the other here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getpH_old()
		{
			return base.getpH_old();
		}

		/// <summary>
		/// Returns the parent's mixing rule name string; no default name is supplied here when none
		/// is set.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override string getMixingRuleName()
		{
			return base.getMixingRuleName();
		}

		/// <summary>
		/// Returns the parent's getHresTP value; no reference state or unit is applied in this
		/// override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getHresTP()
		{
			return base.getHresTP();
		}

		/// <summary>
		/// Forwards the index, phase, two doubles and final int unchanged; any bounds or null
		/// handling of the phase belongs to the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAi(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAi(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// Passes both indices to the parent's two-argument getActivityCoefficient in the order
		/// given; neither is checked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getActivityCoefficient(int i1, int i2)
		{
			return base.getActivityCoefficient(i1, i2);
		}

		/// <summary>
		/// The one-argument form reaches the parent's one-argument overload directly, not the
		/// two-argument override in this class, so any default second index comes from the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getActivityCoefficient(int i)
		{
			return base.getActivityCoefficient(i);
		}

		/// <summary>
		/// Returns the parent's dFdV value; no numerical derivative is formed here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdV()
		{
			return base.dFdV();
		}

		/// <summary>
		/// The flag goes to the parent unchanged; this class keeps no correction setting of its
		/// own, so the effect on volume results is entirely the parent's.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void useVolumeCorrection(bool b)
		{
			base.useVolumeCorrection(b);
		}

		/// <summary>
		/// Returns the parent's dFdT value; it is separate from dFdTdT and dFdTdV, each forwarded
		/// on its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdT()
		{
			return base.dFdT();
		}

		/// <summary>
		/// The component index is passed unchecked to the parent's dFdN; an index outside the
		/// component range meets the parent's own handling.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdN(int i)
		{
			return base.dFdN(i);
		}

		/// <summary>
		/// Calls the parent's fVVV; by case this is a different member from FVVV, and it reaches
		/// only the lower-case parent method.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fVVV()
		{
			return base.fVVV();
		}

		/// <summary>
		/// The index goes to the parent's getWtFrac(int); no range check happens here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getWtFrac(int i)
		{
			return base.getWtFrac(i);
		}

		/// <summary>
		/// The string goes to the parent's getWtFrac(string) as given; it is not turned into an
		/// index here, and the int overload is not called.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getWtFrac(string str)
		{
			return base.getWtFrac(str);
		}

		/// <summary>
		/// The four-argument calcAT forwards the phase, two doubles and int to the parent's
		/// matching overload; it does not call the five-argument calcAT in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAT(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcAT(pi, d1, d2, i);
		}

		/// <summary>
		/// The five-argument calcAT adds a leading index and goes to the parent's five-argument
		/// overload; the two calcAT overrides never call each other here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAT(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAT(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// All six arguments, including the four double arrays and the string array, are passed as
		/// the same references; nothing here copies them, checks their shapes or rejects nulls, so
		/// the parent sees the caller's own arrays.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setParams(global::neqsim.thermo.phase.PhaseInterface pi, double[][] darr1, double[][] darr2, double[][] darr3, string[][] strarr, double[][] darr4)
		{
			base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
		}

		/// <summary>
		/// The phase argument reaches the parent unchanged and the parent's number comes back as
		/// is; a null phase is not caught here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdVdVSn(global::neqsim.thermo.phase.PhaseInterface pi)
		{
			return base.getdUdVdVSn(pi);
		}

		/// <summary>
		/// Same contract as molarVolume: the five arguments pass through in order, and an
		/// IsNaNException or TooManyIterationsException from the parent reaches the caller
		/// uncaught.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.Throws(new string[]
		{
			"neqsim.util.exception.IsNaNException",
			"neqsim.util.exception.TooManyIterationsException"
		})]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double molarVolume2(double d1, double d2, double d3, double d4, int i)
		{
			return base.molarVolume2(d1, d2, d3, d4, i);
		}

		/// <summary>
		/// Returns the parent's model name string; this class supplies no name of its own, so it
		/// reports the same name the parent does.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override string getThermoPropertyModelName()
		{
			return base.getThermoPropertyModelName();
		}

		/// <summary>
		/// Returns the parent's getCvres value; this class adds no term of its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCvres()
		{
			return base.getCvres();
		}

		/// <summary>
		/// The array reference goes to the parent unchanged; entries are not checked to be
		/// ComponentSrkPeneloux objects here, so this override accepts an array holding any
		/// ComponentInterface implementation.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setComponentArray(global::neqsim.thermo.component.ComponentInterface[] ciarr)
		{
			base.setComponentArray(ciarr);
		}

		/// <summary>
		/// The two indices, phase, two doubles and final int pass to the parent in order; calcAij
		/// does not reuse calcAi here, and each forwards independently.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAij(int i1, int i2, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcAij(i1, i2, pi, d1, d2, i3);
		}

		/// <summary>
		/// Returns the parent's getMixGibbsEnergy value unchanged, with no extra term from this
		/// class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMixGibbsEnergy()
		{
			return base.getMixGibbsEnergy();
		}

		/// <summary>
		/// The int goes to the parent as given; getInitType, also forwarded, reads it back only
		/// through whatever the parent keeps.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setInitType(int i)
		{
			base.setInitType(i);
		}

		/// <summary>
		/// Returns the parent's getExessGibbsEnergy value; the name is used as spelled, and the
		/// symmetric variant forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getExessGibbsEnergy()
		{
			return base.getExessGibbsEnergy();
		}

		/// <summary>
		/// The unit string is forwarded as given to the parent's getCv overload; no unit check or
		/// conversion happens here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCv(string str)
		{
			return base.getCv(str);
		}

		/// <summary>
		/// The no-argument getCv goes to the parent's matching overload, not through the string
		/// overload in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCv()
		{
			return base.getCv();
		}

		/// <summary>
		/// Returns the parent's getPressureRepulsive result unchanged; getPressureAttractive
		/// forwards separately, and no sum of the two is formed here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPressureRepulsive()
		{
			return base.getPressureRepulsive();
		}

		/// <summary>
		/// Calls the parent's FDV and returns the result with no change; nothing here caches it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FDV()
		{
			return base.FDV();
		}

		/// <summary>
		/// Forwards the index, phase, two doubles and last int to the parent's calcAiT; none is
		/// checked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAiT(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAiT(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// The unit string reaches the parent's getCp overload unchanged; the parent decides which
		/// strings it accepts.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCp(string str)
		{
			return base.getCp(str);
		}

		/// <summary>
		/// Calls the parent's no-argument getCp directly; the string overload in this class is not
		/// used on this path.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCp()
		{
			return base.getCp();
		}

		/// <summary>
		/// Calls the parent's FDT and returns its number as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FDT()
		{
			return base.FDT();
		}

		/// <summary>
		/// Both indices go to the parent's two-argument getInfiniteDiluteFugacity in order,
		/// unchecked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getInfiniteDiluteFugacity(i1, i2);
		}

		/// <summary>
		/// The single-index form reaches the parent's one-argument overload directly, not the
		/// two-argument override in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getInfiniteDiluteFugacity(int i)
		{
			return base.getInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// Returns the parent's dFdxMatrix array as the same reference; no copy is made, so if the
		/// parent reuses one array across calls, callers share it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] dFdxMatrix()
		{
			return base.dFdxMatrix();
		}

		/// <summary>
		/// The name string goes to the parent unchanged, null included; no validation or trimming
		/// is done here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPhaseTypeName(string str)
		{
			base.setPhaseTypeName(str);
		}

		/// <summary>
		/// Returns the parent's two-dimensional dFdxdxMatrix as the same reference, with no copy or
		/// symmetry check in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[][] dFdxdxMatrix()
		{
			return base.dFdxdxMatrix();
		}

		/// <summary>
		/// Asks the parent whether a component with this name is present; the string is passed as
		/// given, so matching rules such as case are the parent's.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool hasComponent(string str)
		{
			return base.hasComponent(str);
		}

		/// <summary>
		/// Returns the parent's getBi value; it is separate from getB and getb, each forwarding on
		/// its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getBi()
		{
			return base.getBi();
		}

		/// <summary>
		/// Reports the parent's constant-volume setting; setConstantPhaseVolume here also forwards,
		/// so both sides of the setting live in the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool isConstantPhaseVolume()
		{
			return base.isConstantPhaseVolume();
		}

		/// <summary>
		/// Calls the parent's FBV; because case matters, it is a different member from fBV, which
		/// forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FBV()
		{
			return base.FBV();
		}

		/// <summary>
		/// Returns the parent's getEnthalpydT value; no temperature step or difference is taken
		/// here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEnthalpydT()
		{
			return base.getEnthalpydT();
		}

		/// <summary>
		/// Calls the parent's FBT and passes back its value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FBT()
		{
			return base.FBT();
		}

		/// <summary>
		/// Returns the parent's calcf value; calcf and calcg are separate forwarding overrides that
		/// do not call each other here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcf()
		{
			return base.calcf();
		}

		/// <summary>
		/// Returns the parent's calcg value, run afresh on each call since nothing is cached in
		/// this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcg()
		{
			return base.calcg();
		}

		/// <summary>
		/// Returns the parent's getEnthalpydP value; no pressure step is taken here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEnthalpydP()
		{
			return base.getEnthalpydP();
		}

		/// <summary>
		/// Returns the parent's getdUdSVn value unchanged, with no input taken and nothing stored.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdSVn()
		{
			return base.getdUdSVn();
		}

		/// <summary>
		/// The index and both doubles reach the parent's three-argument addMolesChemReac in order;
		/// no sign or range check is made, so a negative change is passed on as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void addMolesChemReac(int i, double d1, double d2)
		{
			base.addMolesChemReac(i, d1, d2);
		}

		/// <summary>
		/// The two-argument form calls the parent's two-argument overload directly, not through the
		/// three-argument override in this class, so any default for the missing value is the
		/// parent's.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void addMolesChemReac(int i, double d)
		{
			base.addMolesChemReac(i, d);
		}

		/// <summary>
		/// Calls the parent's Fn and returns its result; Fn, FnV and FnB are separate overrides,
		/// each tied to its own parent member.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double Fn()
		{
			return base.Fn();
		}

		/// <summary>
		/// Calls the parent's FBD and returns the value untouched.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FBD()
		{
			return base.FBD();
		}

		/// <summary>
		/// Calls the parent's FBB; it differs by case from fBB and reaches only the upper-case
		/// parent method.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FBB()
		{
			return base.FBB();
		}

		/// <summary>
		/// Calls the parent's gBV and returns its value; gBV and gBB forward separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gBV()
		{
			return base.gBV();
		}

		/// <summary>
		/// Returns the parent's getAresTV value; this override adds no term for the
		/// ComponentSrkPeneloux objects.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getAresTV()
		{
			return base.getAresTV();
		}

		/// <summary>
		/// Returns the int the parent reports; setInitType forwards too, so the pair agree only as
		/// far as the parent stores the value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override int getInitType()
		{
			return base.getInitType();
		}

		/// <summary>
		/// Calls the parent's calcR and returns its value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcR()
		{
			return base.calcR();
		}

		/// <summary>
		/// Returns the parent's getAT value; it is distinct from getATT and getAiT, each forwarded
		/// separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getAT()
		{
			return base.getAT();
		}

		/// <summary>
		/// The index goes unchecked to the parent's getActivityCoefficientSymetric, spelled as the
		/// parent spells it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getActivityCoefficientSymetric(int i)
		{
			return base.getActivityCoefficientSymetric(i);
		}

		/// <summary>
		/// The four-argument addcomponent also calls this overload's parent, but through base, so
		/// this override is skipped on that path; it is reached only by outside or virtual calls,
		/// which then go on to the parent.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void addcomponent(double d)
		{
			base.addcomponent(d);
		}

		/// <summary>
		/// Calls the parent's FV; by case it is separate from fv, and each reaches only its own
		/// parent name.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FV()
		{
			return base.FV();
		}

		/// <summary>
		/// The system reference passes to the parent unchanged; a null system is not caught here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getWtFraction(global::neqsim.thermo.system.SystemInterface si)
		{
			return base.getWtFraction(si);
		}

		/// <summary>
		/// Calls the parent's FT and returns its value; FT, FTT and FTV forward separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FT()
		{
			return base.FT();
		}

		/// <summary>
		/// Forwards the phase, two doubles and int to the parent's calcB; calcB, calcBi and calcBij
		/// never call each other in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcB(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcB(pi, d1, d2, i);
		}

		/// <summary>
		/// Calls the parent's gBB and passes back its result unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gBB()
		{
			return base.gBB();
		}

		/// <summary>
		/// Returns the parent's getSresTV value unchanged; getSresTP forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getSresTV()
		{
			return base.getSresTV();
		}

		/// <summary>
		/// The four-argument calcA goes to the parent's matching overload with the phase, two
		/// doubles and int in order.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcA(global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcA(pi, d1, d2, i);
		}

		/// <summary>
		/// The five-argument calcA, with its leading index, goes to the parent's five-argument
		/// overload; the two calcA overrides here do not call each other.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcA(int i1, global::neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcA(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// Returns the parent's getSresTP value; it is not derived here from getSresTV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getSresTP()
		{
			return base.getSresTP();
		}

		/// <summary>
		/// Runs the parent's normalize with no extra step before or after, so its effect is the
		/// parent's alone.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void normalize()
		{
			base.normalize();
		}

		/// <summary>
		/// Calls the parent's FD and returns its value as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FD()
		{
			return base.FD();
		}

		/// <summary>
		/// Calls the parent's FB; it differs by case from fb and reaches only the upper-case parent
		/// method.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FB()
		{
			return base.FB();
		}

		/// <summary>
		/// Returns the parent's getpH value; getpH_old forwards separately and is not consulted
		/// here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getpH()
		{
			return base.getpH();
		}

		/// <summary>
		/// Returns the parent's calcPressure result; this override and getPressure, which also
		/// forwards, are reached by different names and do not call each other here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcPressure()
		{
			return base.calcPressure();
		}

		/// <summary>
		/// Returns the parent's getCpres value unchanged; it is not combined here with getCp0.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCpres()
		{
			return base.getCpres();
		}

		/// <summary>
		/// Returns the parent's pseudo-critical pressure value; no averaging over components
		/// happens in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPseudoCriticalPressure()
		{
			return base.getPseudoCriticalPressure();
		}

		/// <summary>
		/// Reports the parent's answer on plus fractions; this class keeps no flag of its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool hasPlusFraction()
		{
			return base.hasPlusFraction();
		}

		/// <summary>
		/// Fetches a component by index from the parent; the index is unchecked here and the
		/// reference comes back as the parent returns it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface getComponentWithIndex(int i)
		{
			return base.getComponentWithIndex(i);
		}

		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdPdVTn()
		{
			return base.getdPdVTn();
		}

		/// <summary>
		/// No mixing rule is checked or built here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMixingRuleDefined(bool b)
		{
			// The flag goes to the parent unchanged, so isMixingRuleDefined, also forwarded, can
			// report it only through parent state.
			base.setMixingRuleDefined(b);
		}

		/// <summary>
		/// The double goes to the parent's calcDiElectricConstantdTdT unchanged; the dT and plain
		/// forms forward separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcDiElectricConstantdTdT(double d)
		{
			return base.calcDiElectricConstantdTdT(d);
		}

		/// <summary>
		/// The string goes to the parent as given, and the parent's array comes back as the same
		/// reference with no copy made here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] getComposition(string str)
		{
			return base.getComposition(str);
		}

		/// <summary>
		/// Returns the parent's molar composition array as the same reference; it is not normalized
		/// or copied here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] getMolarComposition()
		{
			return base.getMolarComposition();
		}

		/// <summary>
		/// Returns the parent's getOsmoticCoefficientOfWater value; no component lookup by name
		/// happens in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getOsmoticCoefficientOfWater()
		{
			return base.getOsmoticCoefficientOfWater();
		}

		/// <summary>
		/// Returns the parent's getDensity_GERG2008 value; this override does not pass through
		/// getDensity, which forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getDensity_GERG2008()
		{
			return base.getDensity_GERG2008();
		}

		/// <summary>
		/// The index goes to the parent's dFdNdV unchecked, and the result comes back unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdNdV(int i)
		{
			return base.dFdNdV(i);
		}

		/// <summary>
		/// The index goes to the parent's dFdNdT unchecked; no temperature step is taken here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdNdT(int i)
		{
			return base.dFdNdT(i);
		}

		/// <summary>
		/// Both indices pass to the parent's dFdNdN in order; equal indices are passed like any
		/// others, with no special case here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdNdN(int i1, int i2)
		{
			return base.dFdNdN(i1, i2);
		}

		/// <summary>
		/// Returns the parent's getExessGibbsEnergySymetric value, spelled as the parent spells it;
		/// it does not call getExessGibbsEnergy here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getExessGibbsEnergySymetric()
		{
			return base.getExessGibbsEnergySymetric();
		}

		/// <summary>
		/// The unit string is forwarded as given to the parent's getEnthalpy overload, with no
		/// conversion here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEnthalpy(string str)
		{
			return base.getEnthalpy(str);
		}

		/// <summary>
		/// The no-argument getEnthalpy reaches the parent's no-argument overload directly,
		/// bypassing the string overload in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEnthalpy()
		{
			return base.getEnthalpy();
		}

		/// <summary>
		/// Calls the parent's FnV and returns its number unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FnV()
		{
			return base.FnV();
		}

		/// <summary>
		/// Marked Obsolete, so C# code that calls it draws an obsolete warning; the unit string
		/// still goes to the parent as given and the parent's value comes back.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::System.Obsolete]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getConductivity(string str)
		{
			return base.getConductivity(str);
		}

		/// <summary>
		/// Also marked Obsolete; it reaches the parent's no-argument getConductivity directly, not
		/// the string overload here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::System.Obsolete]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getConductivity()
		{
			return base.getConductivity();
		}

		/// <summary>
		/// Returns the parent's getHresdP value; no pressure step is taken here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getHresdP()
		{
			return base.getHresdP();
		}

		/// <summary>
		/// Returns the parent's physical property object as the same reference; no new object is
		/// made and no setup is run here before returning it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.physicalProperties.physicalPropertySystem.PhysicalPropertiesInterface getPhysicalProperties()
		{
			return base.getPhysicalProperties();
		}

		/// <summary>
		/// Calls the parent's FVV; by case it is separate from fVV, each reaching only its own
		/// parent name.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FVV()
		{
			return base.FVV();
		}

		/// <summary>
		/// Returns the parent's two-dimensional array under the parent's spelling of the name, as
		/// the same reference with no copy.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[][] getdTVndSVnJaobiMatrix()
		{
			return base.getdTVndSVnJaobiMatrix();
		}

		/// <summary>
		/// The string goes to the parent unchanged; whatever the parent displays, this override
		/// adds nothing to it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void displayInteractionCoefficients(string str)
		{
			base.displayInteractionCoefficients(str);
		}

		/// <summary>
		/// Passes the phase to the parent's setProperties as the same reference; nothing is read
		/// from it or copied here, so a null phase is not caught by this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setProperties(global::neqsim.thermo.phase.PhaseInterface pi)
		{
			base.setProperties(pi);
		}

		/// <summary>
		/// Returns the parent's component array reference under the lower-case getcomponentArray
		/// name; it is a separate override from getComponents, and neither calls the other here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface[] getcomponentArray()
		{
			return base.getcomponentArray();
		}

		/// <summary>
		/// Calls the parent's FnB and returns its value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FnB()
		{
			return base.FnB();
		}

		/// <summary>
		/// The index goes unchecked to the parent's getActivityCoefficientUnSymetric, spelled as
		/// the parent spells it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getActivityCoefficientUnSymetric(int i)
		{
			return base.getActivityCoefficientUnSymetric(i);
		}

		/// <summary>
		/// Calls the parent's gVV and returns its value; gV, gVV and gVVV forward independently.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gVV()
		{
			return base.gVV();
		}

		/// <summary>
		/// The flag and string go to the parent's two-argument initRefPhases in order; the string
		/// is not checked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void initRefPhases(bool b, string str)
		{
			base.initRefPhases(b, str);
		}

		/// <summary>
		/// The one-flag form reaches the parent's one-argument overload directly, not the
		/// two-argument override in this class, so any default string is the parent's.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void initRefPhases(bool b)
		{
			base.initRefPhases(b);
		}

		/// <summary>
		/// Reports the parent's answer on TBP fractions; no component scan happens here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool hasTBPFraction()
		{
			return base.hasTBPFraction();
		}

		/// <summary>
		/// Runs the parent's resetPhysicalProperties; nothing in this class is reset along with it,
		/// as the class holds no state of its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void resetPhysicalProperties()
		{
			base.resetPhysicalProperties();
		}

		/// <summary>
		/// Returns the parent's getEntropydT value; no temperature step is taken here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEntropydT()
		{
			return base.getEntropydT();
		}

		/// <summary>
		/// The index and amount go to the parent's addMoles unchanged; a negative amount or
		/// out-of-range index is passed on as is, with no check here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void addMoles(int i, double d)
		{
			base.addMoles(i, d);
		}

		/// <summary>
		/// Returns the parent's getEntropydP value unchanged, with no pressure step taken here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEntropydP()
		{
			return base.getEntropydP();
		}

		/// <summary>
		/// Returns the parent's getDensity_AGA8 value; it is not linked here to getDensity or
		/// getDensity_GERG2008.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getDensity_AGA8()
		{
			return base.getDensity_AGA8();
		}

		/// <summary>
		/// Returns the parent's getdUdVSn value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdVSn()
		{
			return base.getdUdVSn();
		}

		/// <summary>
		/// Calls the parent's FTV and returns its value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FTV()
		{
			return base.FTV();
		}

		/// <summary>
		/// Calls the parent's FTT and returns its value as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FTT()
		{
			return base.FTT();
		}

		/// <summary>
		/// Returns the parent's getGamma result; no ratio is formed here from getCp and getCv,
		/// which forward separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getGamma()
		{
			return base.getGamma();
		}

		/// <summary>
		/// Returns the parent's total volume; getVolume forwards separately, and this override
		/// reaches only the parent's getTotalVolume.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getTotalVolume()
		{
			return base.getTotalVolume();
		}

		/// <summary>
		/// Calls the parent's F and returns its value; F is distinct from getF, which also
		/// forwards.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double F()
		{
			return base.F();
		}

		/// <summary>
		/// The phase reference goes to the parent unchanged; a null phase is passed on, not caught
		/// here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdSdVn(global::neqsim.thermo.phase.PhaseInterface pi)
		{
			return base.getdUdSdVn(pi);
		}

		/// <summary>
		/// The int goes to the parent's resetMixingRule as given; setMixingRule forwards separately
		/// and is not called here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void resetMixingRule(int i)
		{
			base.resetMixingRule(i);
		}

		/// <summary>
		/// Both indices reach the parent's getLogActivityCoefficient in order; no logarithm of
		/// getActivityCoefficient is taken here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogActivityCoefficient(int i1, int i2)
		{
			return base.getLogActivityCoefficient(i1, i2);
		}

		/// <summary>
		/// The value goes to the parent unchanged, so setPressure(50.0) hands 50.0 on with no unit
		/// conversion or sign check; getPressure, also forwarded, sees it only through parent
		/// state.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPressure(double d)
		{
			base.setPressure(d);
		}

		/// <summary>
		/// The double goes to the parent's calcDiElectricConstant unchanged, with no range check
		/// here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcDiElectricConstant(double d)
		{
			return base.calcDiElectricConstant(d);
		}

		/// <summary>
		/// The array reference goes to the parent as given; its length is not compared with the
		/// component count and its values are not normalized here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMoleFractions(double[] darr)
		{
			base.setMoleFractions(darr);
		}

		/// <summary>
		/// Returns the parent's pseudo-critical temperature value; nothing is averaged over
		/// components in this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPseudoCriticalTemperature()
		{
			return base.getPseudoCriticalTemperature();
		}

		/// <summary>
		/// The unit string reaches the parent's getVolume overload unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getVolume(string str)
		{
			return base.getVolume(str);
		}

		/// <summary>
		/// The no-argument getVolume goes to the parent's matching overload directly, not through
		/// the string overload here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getVolume()
		{
			return base.getVolume();
		}

		/// <summary>
		/// Returns the parent's getWtFractionOfWaxFormingComponents value; no components are
		/// selected or summed here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getWtFractionOfWaxFormingComponents()
		{
			return base.getWtFractionOfWaxFormingComponents();
		}

		/// <summary>
		/// Returns the parent's Helmholtz energy value unchanged; this class adds no term.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getHelmholtzEnergy()
		{
			return base.getHelmholtzEnergy();
		}

		/// <summary>
		/// The int goes to the parent's setAttractiveTerm as given; this override does not check it
		/// against any list of allowed values.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setAttractiveTerm(int i)
		{
			base.setAttractiveTerm(i);
		}

		/// <summary>
		/// The index passes through unchecked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogPureComponentFugacity(int i, bool b)
		{
			// The flag b, like the index, is forwarded unread; this two-argument form does not
			// call the one-argument override in this class.
			return base.getLogPureComponentFugacity(i, b);
		}

		/// <summary>
		/// The one-argument form reaches the parent's one-argument overload directly; no logarithm
		/// of getPureComponentFugacity is taken here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogPureComponentFugacity(int i)
		{
			return base.getLogPureComponentFugacity(i);
		}

		/// <summary>
		/// The unit string reaches the parent's getEntropy overload as given.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEntropy(string str)
		{
			return base.getEntropy(str);
		}

		/// <summary>
		/// The no-argument getEntropy calls the parent's matching overload directly, not the string
		/// overload here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEntropy()
		{
			return base.getEntropy();
		}

		/// <summary>
		/// Returns the parent's getATT value; it is separate from getAT, which forwards on its own.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getATT()
		{
			return base.getATT();
		}

		/// <summary>
		/// Returns the parent's dFdTdV value unchanged, with nothing cached between calls.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdTdV()
		{
			return base.dFdTdV();
		}

		/// <summary>
		/// The int goes to the parent's setMixingRule unchanged; any building of the rule that
		/// getMixingRule later returns happens in the parent, not here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMixingRule(int i)
		{
			base.setMixingRule(i);
		}

		/// <summary>
		/// Returns the parent's getf_loc value unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getf_loc()
		{
			return base.getf_loc();
		}

		/// <summary>
		/// Returns the parent's dFdTdT value; it is not formed here from dFdT.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdTdT()
		{
			return base.dFdTdT();
		}

		/// <summary>
		/// Calls the parent's fBV; by case it is separate from FBV, each reaching only its own
		/// parent name.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fBV()
		{
			return base.fBV();
		}

		/// <summary>
		/// Both indices go to the parent's two-argument getLogInfiniteDiluteFugacity in order,
		/// unchecked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getLogInfiniteDiluteFugacity(i1, i2);
		}

		/// <summary>
		/// The one-index form reaches the parent's one-argument overload directly, not the
		/// two-argument override in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogInfiniteDiluteFugacity(int i)
		{
			return base.getLogInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// The string goes to the parent's setMixingRuleGEModel unchanged; no check against known
		/// names happens here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMixingRuleGEModel(string str)
		{
			base.setMixingRuleGEModel(str);
		}

		/// <summary>
		/// Calls the parent's fBB; it differs by case from FBB and reaches only the lower-case
		/// parent method.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fBB()
		{
			return base.fBB();
		}

		/// <summary>
		/// The flag goes to the parent's calcMolarVolume unchanged; the method returns nothing, so
		/// any result is left in parent state.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void calcMolarVolume(bool b)
		{
			base.calcMolarVolume(b);
		}

		/// <summary>
		/// Returns the parent's temperature value with no unit conversion here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getTemperature()
		{
			return base.getTemperature();
		}

		/// <summary>
		/// The name, both doubles and the index pass to the parent in order; no check is made here
		/// that the name and index refer to the same component.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void removeComponent(string str, double d1, double d2, int i)
		{
			base.removeComponent(str, d1, d2, i);
		}

		/// <summary>
		/// Returns the int the parent reports; this class keeps no separate count, even though
		/// addcomponent writes into the inherited array.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
		}

		/// <summary>
		/// Returns the parent's array as the same reference, with no copy or grouping done here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] groupTBPfractions()
		{
			return base.groupTBPfractions();
		}

		/// <summary>
		/// The int goes to the parent's one-argument setPhysicalProperties as given.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPhysicalProperties(int i)
		{
			base.setPhysicalProperties(i);
		}

		/// <summary>
		/// The no-argument form reaches the parent's no-argument overload directly, not the int
		/// overload in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPhysicalProperties()
		{
			base.setPhysicalProperties();
		}

		/// <summary>
		/// Returns the parent's property array as the same reference; its length and order are
		/// whatever the parent produces.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] getProperties_GERG2008()
		{
			return base.getProperties_GERG2008();
		}

		/// <summary>
		/// The value goes to the parent's setTotalVolume unchanged; no check against getVolume or
		/// getTotalVolume happens here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setTotalVolume(double d)
		{
			base.setTotalVolume(d);
		}

		/// <summary>
		/// The unit string reaches the parent's getDensity overload as given.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getDensity(string str)
		{
			return base.getDensity(str);
		}

		/// <summary>
		/// The no-argument getDensity calls the parent's matching overload directly, not the string
		/// overload or either named-density method in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getDensity()
		{
			return base.getDensity();
		}

		/// <summary>
		/// Returns the parent's getSoundSpeed result; no ratio is formed here from the forwarded
		/// derivative or heat-capacity members.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getSoundSpeed()
		{
			return base.getSoundSpeed();
		}

		/// <summary>
		/// Returns the parent's getdrhodT value unchanged, caching nothing between calls.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdrhodT()
		{
			return base.getdrhodT();
		}
	}
}
