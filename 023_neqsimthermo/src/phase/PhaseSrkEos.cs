/*
 * Defines the SRK cubic equation-of-state phase as a thin layer over PhaseEos. The constructor
 * names the model "SRK-EoS" and sets uEOS=1, wEOS=0, delta1=1 and delta2=0, and addcomponent
 * places ComponentSrk objects into componentArray. Nearly every other method and property forwards
 * unchanged to PhaseEos or reads and writes its fields, so this class and its base share one set
 * of state. Both object-returning clone bridges route through cloneAsPhaseEos into clone, which
 * logs a mapped failure and then returns null. The static constructor runs PhaseEos.cnj before the
 * type is first used.
 */
#pragma warning disable 1591

namespace neqsim.thermo.phase
{
	/// <summary>
	/// Serializable for .NET runtime serialization. The protected constructor that takes
	/// SerializationInfo and StreamingContext passes both straight to PhaseEos and restores nothing
	/// itself, so every serialized value is read back by the base.
	/// </summary>
	[global::System.Serializable]
	public class PhaseSrkEos : neqsim.thermo.phase.PhaseEos
	{
		/// <summary>
		/// Private compile-time long constant equal to 1000. Because it is const, its value is
		/// fixed at build time and it takes no per-instance storage.
		/// </summary>
		private const long serialVersionUID = 1000L;

		/// <summary>
		/// Returns PhaseEos's getF result unchanged. Like every forwarding override here,
		/// NoInlining keeps it as its own call frame, and ModifiersAttribute marks it public,
		/// bridge and synthetic for the Java-side view. To give SRK its own value, replace the body
		/// rather than the attributes.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getF()
		{
			return base.getF();
		}
		
		/// <summary>
		/// Returns the base getB value as is. This layer adds no caching, so each call asks
		/// PhaseEos afresh.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getB()
		{
			return base.getB();
		}
		
		/// <summary>
		/// Reports the phase's mole total from PhaseEos. The numberOfMolesInPhase property further
		/// down reads and writes that same base field directly, so the two always agree.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getNumberOfMolesInPhase()
		{
			return base.getNumberOfMolesInPhase();
		}
		
		/// <summary>
		/// Returns the base getA value untouched. The SRK settings made in the constructor reach it
		/// only through whatever PhaseEos does with them.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getA()
		{
			return base.getA();
		}
		
		/// <summary>
		/// Looks up a component by position through PhaseEos. The index is not range-checked at
		/// this level, so an out-of-range i is handled by the base however it chooses.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface getComponent(int i)
		{
			return base.getComponent(i);
		}
		
		/// <summary>
		/// Forwards the temperature read to PhaseEos. setTemperature below writes through the same
		/// base path, so a value set there is what this returns.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getTemperature()
		{
			return base.getTemperature();
		}
		
		/// <summary>
		/// Returns PhaseEos's dFdT unchanged. It belongs to the set of derivative accessors whose
		/// values come entirely from the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdT()
		{
			return base.dFdT();
		}
		
		/// <summary>
		/// Returns PhaseEos's dFdV. dFdVdV and dFdVdVdV further down forward in the same way, so
		/// the whole chain is computed by the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdV()
		{
			return base.dFdV();
		}
		
		/// <summary>
		/// Returns the molar volume held or computed by PhaseEos. setMolarVolume and
		/// calcMolarVolume, both further down, act on it through the base as well.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMolarVolume()
		{
			return base.getMolarVolume();
		}
		
		/// <summary>
		/// Returns the component array reference that PhaseEos hands back. Whether it is a shared
		/// array or a copy is decided there; callers should not assume either at this level.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface[] getComponents()
		{
			return base.getComponents();
		}
		
		/// <summary>
		/// Copies this phase through PhaseEos and narrows the copy to PhaseSrkEos. On a failure
		/// that maps to a java.lang.Exception, it logs "Cloning failed." and returns null, so every
		/// caller, including the bridge methods, must allow for a null result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.LineNumberTable(
			new byte[] { 159, 182, 130, 127, 4, 99, 176 })]
		public virtual global::neqsim.thermo.phase.PhaseSrkEos clone()
		{
			// Starts as null so that the catch path falls through to return null when no copy was
			// made.
			global::neqsim.thermo.phase.PhaseSrkEos phaseSrkEos = null;
			try
			{
				// The cast assumes the base returns an object of this runtime type. If it does
				// not, the resulting InvalidCastException goes through the same catch and mapping
				// as any other failure.
				phaseSrkEos = (global::neqsim.thermo.phase.PhaseSrkEos)base.clone();
			}
			catch (global::System.Exception exception)
			{
				// Turns the .NET exception into its java.lang.Exception view with no special
				// flags. A null result means the exception is not one that this handler should
				// absorb.
				global::java.lang.Exception ex = global::IKVM.Runtime.ByteCodeHelper.MapException<global::java.lang.Exception>(exception, global::IKVM.Runtime.ByteCodeHelper.MapFlags.None);
				if (ex == null)
				{
					// A bare throw rethrows the caught exception with its stack trace intact, so
					// failures outside the java.lang.Exception family reach the caller instead of
					// being logged.
					throw;
				}
				// Uses the static logger inherited from PhaseEos. The mapped exception is attached
				// to the log entry so its details are kept, even though the method then returns
				// null.
				global::neqsim.thermo.phase.PhaseEos.logger.error("Cloning failed.", ex);
			}
			// Holds the cast copy on success and null after a logged failure.
			return phaseSrkEos;
		}
		
		/// <summary>
		/// Builds an empty SRK phase. After the base constructor runs, it overwrites the model name
		/// and the cubic parameters, so anything PhaseEos set for these four fields is replaced
		/// here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.LineNumberTable(
			new byte[] { 159, 170, 136, 107, 108, 108, 108, 108 })]
		public PhaseSrkEos() : base()
		{
			// Sets the label that getThermoPropertyModelName later returns through the base.
			base.thermoPropertyModelName = "SRK-EoS";
			// Sets u to 1 and w (next line) to 0. These match delta1 and delta2, since u equals
			// delta1 plus delta2 (1 + 0 = 1) and w equals delta1 times delta2 (1 × 0 = 0).
			// Changing either pair alone would leave the two descriptions of the cubic out of
			// step.
			this.uEOS = 1f;
			this.wEOS = 0f;
			// With delta1=1 and delta2=0, the attractive denominator (V + delta1·b)(V + delta2·b)
			// becomes V(V + b), which is the SRK form. The float literals 1f and 0f widen to the
			// double-typed delta properties exactly.
			this.delta1 = 1f;
			this.delta2 = 0f;
		}
		
		/// <summary>
		/// Adds a component by first letting PhaseEos account for molesInPhase, then storing a new
		/// ComponentSrk at slot compNumber. For example, with a three-slot array and compNumber 2,
		/// slot 2 is replaced and any previous object there is dropped, while compNumber 3 throws
		/// IndexOutOfRangeException. The moles argument goes only to ComponentSrk.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.LineNumberTable(
			new byte[] { 4, 104, 117 })]
		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			// Calls PhaseEos's one-argument overload directly rather than the addcomponent(double)
			// override further down; that override only forwards to the same base method, so the
			// outcome is the same. Only molesInPhase reaches the base here.
			base.addcomponent(molesInPhase);
			// Goes through the componentArray property, which returns base.componentArray, so the
			// new entry lands in the base's array. A null array would raise NullReferenceException
			// here.
			this.componentArray[compNumber] = new neqsim.thermo.component.ComponentSrk(componentName, moles, molesInPhase, compNumber);
		}
		
		/// <summary>
		/// Returns PhaseEos's getdrhodP result as is. Its partners getdrhodT and getdrhodN also
		/// forward, so all three density derivatives come from the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdrhodP()
		{
			return base.getdrhodP();
		}
		
		/// <summary>
		/// Reads pressure through PhaseEos. The hiding getPressure(string) near the end is a
		/// separate overload that binds to Phase's member through a cast.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPressure()
		{
			return base.getPressure();
		}
		
		/// <summary>
		/// Returns the base getdrhodN value with no change at this level.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdrhodN()
		{
			return base.getdrhodN();
		}
		
		/// <summary>
		/// Forwards getAiT to PhaseEos. The related calcAiT further down also forwards, so neither
		/// is computed here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getAiT()
		{
			return base.getAiT();
		}
		
		/// <summary>
		/// Passes the string straight to PhaseEos's initPhysicalProperties. This layer neither
		/// inspects str nor rejects null.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void initPhysicalProperties(string str)
		{
			base.initPhysicalProperties(str);
		}
		
		/// <summary>
		/// No-argument form of initPhysicalProperties. It forwards to the base the same way as the
		/// string overload above, but without a selector.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void initPhysicalProperties()
		{
			base.initPhysicalProperties();
		}
		
		/// <summary>
		/// Forwards the integer to PhaseEos with no range check. The physicalPropertyType property
		/// further down exposes the base field of that name directly.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPhysicalPropertyType(int i)
		{
			base.setPhysicalPropertyType(i);
		}
		
		/// <summary>
		/// Returns the base's attractive pressure term. getPressureRepulsive forwards the same way,
		/// so any split between the two is decided by PhaseEos.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPressureAttractive()
		{
			return base.getPressureAttractive();
		}
		
		/// <summary>
		/// Returns the two-dimensional array built by PhaseEos. The array is passed back as given,
		/// with no copying or shape check here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[][] dFdxdxMatrixSimple()
		{
			return base.dFdxdxMatrixSimple();
		}
		
		/// <summary>
		/// Returns the matrix from PhaseEos's getUSVHessianMatrix unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[][] getUSVHessianMatrix()
		{
			return base.getUSVHessianMatrix();
		}
		
		/// <summary>
		/// Returns the one-dimensional array from PhaseEos. dFdxMatrix further down is a separate
		/// forwarding member and is not related to this one at this level.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] dFdxMatrixSimple()
		{
			return base.dFdxMatrixSimple();
		}
		
		/// <summary>
		/// Forwards both indices to PhaseEos in the given order. Swapping i1 and i2 here would
		/// change which pair the base evaluates.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMolalMeanIonicActivity(int i1, int i2)
		{
			return base.getMolalMeanIonicActivity(i1, i2);
		}
		
		/// <summary>
		/// Returns PhaseEos's gVVV. gV and gVV also forward, so this class adds nothing to that
		/// chain.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gVVV()
		{
			return base.gVVV();
		}
		
		/// <summary>
		/// Passes the flag to PhaseEos. isConstantPhaseVolume further down reads the result back
		/// through the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setConstantPhaseVolume(bool b)
		{
			base.setConstantPhaseVolume(b);
		}
		
		/// <summary>
		/// Fugacity by component name, forwarded with the string untouched. A name that matches no
		/// component is handled by the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getFugacity(string str)
		{
			return base.getFugacity(str);
		}
		
		/// <summary>
		/// Fugacity by index, forwarded with no bounds check at this level.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getFugacity(int i)
		{
			return base.getFugacity(i);
		}
		
		/// <summary>
		/// Passes the string to PhaseEos unchanged. The string is not examined here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getFlowRate(string str)
		{
			return base.getFlowRate(str);
		}
		
		/// <summary>
		/// Returns the base fVV. The upper-case FVV further down is a different member with its own
		/// forwarding body; the two are not aliases in this class.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fVV()
		{
			return base.fVV();
		}
		
		/// <summary>
		/// Writes temperature through PhaseEos with no validation here, so zero, negative or NaN
		/// values reach the base as given.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setTemperature(double d)
		{
			base.setTemperature(d);
		}
		
		/// <summary>
		/// Reads the base's flag through its method. The mixingRuleDefined property further down
		/// touches the same base field directly, and setMixingRuleDefined writes it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool isMixingRuleDefined()
		{
			return base.isMixingRuleDefined();
		}
		
		/// <summary>
		/// Returns PhaseEos's getdVdrho unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdVdrho()
		{
			return base.getdVdrho();
		}
		
		/// <summary>
		/// Stores one reference phase at index i through the base. The index and the phase are not
		/// checked here, so a null pi reaches PhaseEos as given.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setRefPhase(int i, neqsim.thermo.phase.PhaseInterface pi)
		{
			base.setRefPhase(i, pi);
		}
		
		/// <summary>
		/// Replaces the reference phases with the given array through the base. The refPhase
		/// property further down reads and writes the same base field.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setRefPhase(neqsim.thermo.phase.PhaseInterface[] piarr)
		{
			base.setRefPhase(piarr);
		}
		
		/// <summary>
		/// Returns the phase type label from PhaseEos. setPhaseTypeName and the phaseTypeName
		/// property act on it through the base as well.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override string getPhaseTypeName()
		{
			return base.getPhaseTypeName();
		}
		
		/// <summary>
		/// Writes molar volume through PhaseEos, with no range check at this level.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMolarVolume(double d)
		{
			base.setMolarVolume(d);
		}
		
		/// <summary>
		/// Returns the base's corrected volume. Whether a correction applies depends on
		/// useVolumeCorrection, which also forwards.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCorrectedVolume()
		{
			return base.getCorrectedVolume();
		}
		
		/// <summary>
		/// Pure-component fugacity with an extra flag. Both arguments are forwarded unchanged, and
		/// the flag's meaning is left to PhaseEos.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPureComponentFugacity(int i, bool b)
		{
			return base.getPureComponentFugacity(i, b);
		}
		
		/// <summary>
		/// Single-argument overload. It forwards the index alone and lets the base choose its
		/// default behaviour.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPureComponentFugacity(int i)
		{
			return base.getPureComponentFugacity(i);
		}
		
		/// <summary>
		/// Returns PhaseEos's getMoleFraction unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMoleFraction()
		{
			return base.getMoleFraction();
		}
		
		/// <summary>
		/// Thermal conductivity with a string selector that is passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getThermalConductivity(string str)
		{
			return base.getThermalConductivity(str);
		}
		
		/// <summary>
		/// No-argument thermal conductivity, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getThermalConductivity()
		{
			return base.getThermalConductivity();
		}
		
		/// <summary>
		/// Returns the base getCp0 value. getCp and getCpres further down forward separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCp0()
		{
			return base.getCp0();
		}
		
		/// <summary>
		/// Forwards all six arguments in order to PhaseEos's calcBij. The phase argument pi may be
		/// a different phase from this one.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcBij(int i1, int i2, neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcBij(i1, i2, pi, d1, d2, i3);
		}
		
		/// <summary>
		/// Exposes clone with a PhaseEos return type for the bridge methods below.
		/// EditorBrowsable(Never) hides it from code completion, but it stays callable, and it
		/// returns null whenever clone does.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public virtual global::neqsim.thermo.phase.PhaseEos cloneAsPhaseEos()
		{
			return this.clone();
		}
		
		/// <summary>
		/// Returns the mixing-rule object held by PhaseEos. The mixRule property further down reads
		/// and writes that same base field.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.mixingRule.EosMixingRulesInterface getMixingRule()
		{
			return base.getMixingRule();
		}
		
		/// <summary>
		/// Returns the base FVVV value. The lower-case fVVV is a separate forwarding member.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FVVV()
		{
			return base.FVVV();
		}
		
		/// <summary>
		/// Returns the phase object reported by PhaseEos. It may be this instance or another, as
		/// the base decides.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override neqsim.thermo.phase.PhaseInterface getPhase()
		{
			return base.getPhase();
		}
		
		/// <summary>
		/// Sets the component count through the base. This layer does not resize componentArray to
		/// match.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setNumberOfComponents(int i)
		{
			base.setNumberOfComponents(i);
		}
		
		/// <summary>
		/// Returns PhaseEos's getdPdTVn. getdPdVTn further down forwards the same way.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdPdTVn()
		{
			return base.getdPdTVn();
		}
		
		/// <summary>
		/// Joule-Thomson coefficient from the base, with no selector.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getJouleThomsonCoefficient()
		{
			return base.getJouleThomsonCoefficient();
		}
		
		/// <summary>
		/// String overload of the Joule-Thomson coefficient. The string is passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getJouleThomsonCoefficient(string str)
		{
			return base.getJouleThomsonCoefficient(str);
		}
		
		/// <summary>
		/// Returns the mass figure from PhaseEos unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMass()
		{
			return base.getMass();
		}
		
		/// <summary>
		/// Returns PhaseEos's gb unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gb()
		{
			return base.gb();
		}
		
		/// <summary>
		/// Solves for molar volume through PhaseEos, passing all five arguments in their given
		/// order. The Throws attribute records IsNaNException and TooManyIterationsException from
		/// neqsim's utilities; nothing here catches them, so they reach the caller.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Throws(@"neqsim.util.exception.IsNaNException",
			@"neqsim.util.exception.TooManyIterationsException")]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double molarVolume(double d1, double d2, double d3, double d4, int i)
		{
			return base.molarVolume(d1, d2, d3, d4, i);
		}
		
		/// <summary>
		/// Viscosity with a string selector, forwarded unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getViscosity(string str)
		{
			return base.getViscosity(str);
		}
		
		/// <summary>
		/// No-argument viscosity, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getViscosity()
		{
			return base.getViscosity();
		}
		
		/// <summary>
		/// Returns the reference phase at index i from PhaseEos, with no bounds check here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override neqsim.thermo.phase.PhaseInterface getRefPhase(int i)
		{
			return base.getRefPhase(i);
		}
		
		/// <summary>
		/// Returns the whole reference-phase array reference from the base. Writes through it may
		/// affect the stored array, depending on what PhaseEos hands back.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override neqsim.thermo.phase.PhaseInterface[] getRefPhase()
		{
			return base.getRefPhase();
		}
		
		/// <summary>
		/// Third volume derivative in the dFdV chain, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdVdVdV()
		{
			return base.dFdVdVdV();
		}
		
		/// <summary>
		/// Returns PhaseEos's fv unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fv()
		{
			return base.fv();
		}
		
		/// <summary>
		/// Five-argument initialisation, forwarded in order. Since this class keeps no state of its
		/// own, all the work it triggers happens in PhaseEos and the components it manages.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void init(double d1, int i1, int i2, int i3, double d2)
		{
			base.init(d1, i1, i2, i3, d2);
		}
		
		/// <summary>
		/// No-argument init, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void init()
		{
			base.init();
		}
		
		/// <summary>
		/// Returns PhaseEos's gV unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gV()
		{
			return base.gV();
		}
		
		/// <summary>
		/// Returns the base getg value. calcg further down is a separate forwarding member.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getg()
		{
			return base.getg();
		}
		
		/// <summary>
		/// Returns PhaseEos's getHID unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getHID()
		{
			return base.getHID();
		}
		
		/// <summary>
		/// Forwards getb with the given phase, two doubles and an int, in order. For SRK, the b
		/// value itself comes from the base and the ComponentSrk entries.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getb(neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.getb(pi, d1, d2, i);
		}
		
		/// <summary>
		/// Forwards geta in the same argument order as getb above.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double geta(neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.geta(pi, d1, d2, i);
		}
		
		/// <summary>
		/// Returns PhaseEos's fb unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fb()
		{
			return base.fb();
		}
		
		/// <summary>
		/// Returns the compressibility value reported by PhaseEos.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getZ()
		{
			return base.getZ();
		}
		
		/// <summary>
		/// Looks up a component by name through the base. An unknown or null name is handled by
		/// PhaseEos, not here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface getComponent(string str)
		{
			return base.getComponent(str);
		}
		
		/// <summary>
		/// Returns the base getKappa value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getKappa()
		{
			return base.getKappa();
		}
		
		/// <summary>
		/// Forwards the index to PhaseEos's getOsmoticCoefficient without checking it.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getOsmoticCoefficient(int i)
		{
			return base.getOsmoticCoefficient(i);
		}
		
		/// <summary>
		/// Returns the gradient array from PhaseEos as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] getGradientVector()
		{
			return base.getGradientVector();
		}
		
		/// <summary>
		/// Forwards the two indices in order to the base's mean ionic activity.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMeanIonicActivity(int i1, int i2)
		{
			return base.getMeanIonicActivity(i1, i2);
		}
		
		/// <summary>
		/// Returns PhaseEos's internal energy.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getInternalEnergy()
		{
			return base.getInternalEnergy();
		}
		
		/// <summary>
		/// Second volume derivative in the dFdV chain, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdVdV()
		{
			return base.dFdVdV();
		}
		
		/// <summary>
		/// Returns the base getGresTP value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getGresTP()
		{
			return base.getGresTP();
		}
		
		/// <summary>
		/// Forwards the double argument to PhaseEos's getAntoineVaporPressure.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getAntoineVaporPressure(double d)
		{
			return base.getAntoineVaporPressure(d);
		}
		
		/// <summary>
		/// Returns PhaseEos's calcPressuredV. calcPressure further down forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcPressuredV()
		{
			return base.calcPressuredV();
		}
		
		/// <summary>
		/// Returns the base Gibbs energy.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getGibbsEnergy()
		{
			return base.getGibbsEnergy();
		}
		
		/// <summary>
		/// Forwards setEmptyFluid to PhaseEos. Any clearing of moles or components happens there.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setEmptyFluid()
		{
			base.setEmptyFluid();
		}
		
		/// <summary>
		/// Forwards calcBi with all five arguments in order.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcBi(int i1, neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcBi(i1, pi, d1, d2, i2);
		}
		
		/// <summary>
		/// Returns PhaseEos's getdUdSdSVn.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdSdSVn()
		{
			return base.getdUdSdSVn();
		}
		
		/// <summary>
		/// Forwards the double to the base's calcDiElectricConstantdT. calcDiElectricConstant and
		/// its dTdT partner forward likewise.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcDiElectricConstantdT(double d)
		{
			return base.calcDiElectricConstantdT(d);
		}
		
		/// <summary>
		/// Forwards calcATT with its phase, two doubles and an int.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcATT(neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcATT(pi, d1, d2, i);
		}
		
		/// <summary>
		/// Returns the base getdPdrho value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdPdrho()
		{
			return base.getdPdrho();
		}
		
		/// <summary>
		/// Returns PhaseEos's getpH_old. getpH further down forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getpH_old()
		{
			return base.getpH_old();
		}
		
		/// <summary>
		/// Returns the mixing-rule name string from the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override string getMixingRuleName()
		{
			return base.getMixingRuleName();
		}
		
		/// <summary>
		/// Returns the base getHresTP value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getHresTP()
		{
			return base.getHresTP();
		}
		
		/// <summary>
		/// Forwards calcAi with its five arguments in their given order.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAi(int i1, neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAi(i1, pi, d1, d2, i2);
		}
		
		/// <summary>
		/// Two-index activity coefficient, forwarded in order.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getActivityCoefficient(int i1, int i2)
		{
			return base.getActivityCoefficient(i1, i2);
		}
		
		/// <summary>
		/// Single-index activity coefficient. It is a separate base overload from the two-index
		/// form above.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getActivityCoefficient(int i)
		{
			return base.getActivityCoefficient(i);
		}
		
		/// <summary>
		/// Passes the flag to PhaseEos. The hiding useVolumeCorrection() near the end has no
		/// parameter and reaches Phase's member instead.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void useVolumeCorrection(bool b)
		{
			base.useVolumeCorrection(b);
		}
		
		/// <summary>
		/// Forwards the component index to the base's dFdN. dFdNdV, dFdNdT and dFdNdN further down
		/// build on the same index scheme.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdN(int i)
		{
			return base.dFdN(i);
		}
		
		/// <summary>
		/// Returns PhaseEos's fVVV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fVVV()
		{
			return base.fVVV();
		}
		
		/// <summary>
		/// Weight fraction by index, forwarded without checks.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getWtFrac(int i)
		{
			return base.getWtFrac(i);
		}
		
		/// <summary>
		/// Weight fraction by string, passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getWtFrac(string str)
		{
			return base.getWtFrac(str);
		}
		
		/// <summary>
		/// Forwards calcAT for the phase as a whole, using four arguments.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAT(neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcAT(pi, d1, d2, i);
		}
		
		/// <summary>
		/// Forwards calcAT for a single component index i1, using five arguments. It is distinct
		/// from the four-argument overload above.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAT(int i1, neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAT(i1, pi, d1, d2, i2);
		}
		
		/// <summary>
		/// Passes the phase and the five parameter tables to PhaseEos unchanged. Array shapes are
		/// not checked here, and the base sees the caller's own arrays.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setParams(neqsim.thermo.phase.PhaseInterface pi, double[][] darr1, double[][] darr2, double[][] darr3, string[][] strarr, double[][] darr4)
		{
			base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
		}
		
		/// <summary>
		/// Forwards the phase argument to the base's getdUdVdVSn.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdVdVSn(neqsim.thermo.phase.PhaseInterface pi)
		{
			return base.getdUdVdVSn(pi);
		}
		
		/// <summary>
		/// A second molar-volume solver, forwarded the same way as molarVolume. It declares the
		/// same two neqsim exceptions and catches neither.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.Throws(@"neqsim.util.exception.IsNaNException",
			@"neqsim.util.exception.TooManyIterationsException")]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double molarVolume2(double d1, double d2, double d3, double d4, int i)
		{
			return base.molarVolume2(d1, d2, d3, d4, i);
		}
		
		/// <summary>
		/// Returns "SRK-EoS" unless the thermoPropertyModelName field has been changed since
		/// construction, because it reads that base field through PhaseEos.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override string getThermoPropertyModelName()
		{
			return base.getThermoPropertyModelName();
		}
		
		/// <summary>
		/// Returns the base getCvres value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCvres()
		{
			return base.getCvres();
		}
		
		/// <summary>
		/// Replaces the base component array with ciarr. The array length and numberOfComponents
		/// are not reconciled at this level.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setComponentArray(global::neqsim.thermo.component.ComponentInterface[] ciarr)
		{
			base.setComponentArray(ciarr);
		}
		
		/// <summary>
		/// Forwards calcAij with its six arguments in their given order.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAij(int i1, int i2, neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcAij(i1, i2, pi, d1, d2, i3);
		}
		
		/// <summary>
		/// Returns PhaseEos's getMixGibbsEnergy.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getMixGibbsEnergy()
		{
			return base.getMixGibbsEnergy();
		}
		
		/// <summary>
		/// Writes the init type through the base. getInitType reads it back the same way.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setInitType(int i)
		{
			base.setInitType(i);
		}
		
		/// <summary>
		/// Returns the base getExessGibbsEnergy value; the member name is spelled as it stands.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getExessGibbsEnergy()
		{
			return base.getExessGibbsEnergy();
		}
		
		/// <summary>
		/// Cv with a string selector, passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCv(string str)
		{
			return base.getCv(str);
		}
		
		/// <summary>
		/// No-argument Cv, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCv()
		{
			return base.getCv();
		}
		
		/// <summary>
		/// Returns the base's repulsive pressure term, the partner of getPressureAttractive.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPressureRepulsive()
		{
			return base.getPressureRepulsive();
		}
		
		/// <summary>
		/// Returns PhaseEos's FDV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FDV()
		{
			return base.FDV();
		}
		
		/// <summary>
		/// Forwards calcAiT with its five arguments in order.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcAiT(int i1, neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAiT(i1, pi, d1, d2, i2);
		}
		
		/// <summary>
		/// Cp with a string selector, passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCp(string str)
		{
			return base.getCp(str);
		}
		
		/// <summary>
		/// No-argument Cp, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCp()
		{
			return base.getCp();
		}
		
		/// <summary>
		/// Returns PhaseEos's FDT.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FDT()
		{
			return base.FDT();
		}
		
		/// <summary>
		/// Forwards the two indices in order to the base's infinite-dilution fugacity.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getInfiniteDiluteFugacity(i1, i2);
		}
		
		/// <summary>
		/// Single-index infinite-dilution fugacity, a separate base overload.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getInfiniteDiluteFugacity(int i)
		{
			return base.getInfiniteDiluteFugacity(i);
		}
		
		/// <summary>
		/// Returns the one-dimensional array from PhaseEos's dFdxMatrix.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] dFdxMatrix()
		{
			return base.dFdxMatrix();
		}
		
		/// <summary>
		/// Writes the phase type label through the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPhaseTypeName(string str)
		{
			base.setPhaseTypeName(str);
		}
		
		/// <summary>
		/// Returns the two-dimensional array from PhaseEos's dFdxdxMatrix.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[][] dFdxdxMatrix()
		{
			return base.dFdxdxMatrix();
		}
		
		/// <summary>
		/// Asks PhaseEos whether a component with the given name exists. A null name is not checked
		/// here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool hasComponent(string str)
		{
			return base.hasComponent(str);
		}
		
		/// <summary>
		/// Returns the base getBi value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getBi()
		{
			return base.getBi();
		}
		
		/// <summary>
		/// Reads back the flag set through setConstantPhaseVolume.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool isConstantPhaseVolume()
		{
			return base.isConstantPhaseVolume();
		}
		
		/// <summary>
		/// Returns PhaseEos's FBV. The lower-case fBV further down is separate.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FBV()
		{
			return base.FBV();
		}
		
		/// <summary>
		/// Returns the base enthalpy temperature derivative.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEnthalpydT()
		{
			return base.getEnthalpydT();
		}
		
		/// <summary>
		/// Returns PhaseEos's FBT.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FBT()
		{
			return base.FBT();
		}
		
		/// <summary>
		/// Returns the base calcf value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcf()
		{
			return base.calcf();
		}
		
		/// <summary>
		/// Returns the base calcg value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcg()
		{
			return base.calcg();
		}
		
		/// <summary>
		/// Returns the base enthalpy pressure derivative.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEnthalpydP()
		{
			return base.getEnthalpydP();
		}
		
		/// <summary>
		/// Returns PhaseEos's getdUdSVn.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdSVn()
		{
			return base.getdUdSVn();
		}
		
		/// <summary>
		/// Three-argument reaction mole update, forwarded in order to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void addMolesChemReac(int i, double d1, double d2)
		{
			base.addMolesChemReac(i, d1, d2);
		}
		
		/// <summary>
		/// Two-argument reaction mole update. It is a separate base overload from the one above.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void addMolesChemReac(int i, double d)
		{
			base.addMolesChemReac(i, d);
		}
		
		/// <summary>
		/// Returns PhaseEos's Fn.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double Fn()
		{
			return base.Fn();
		}
		
		/// <summary>
		/// Returns PhaseEos's FBD.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FBD()
		{
			return base.FBD();
		}
		
		/// <summary>
		/// Returns PhaseEos's FBB. The lower-case fBB is separate.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FBB()
		{
			return base.FBB();
		}
		
		/// <summary>
		/// Returns PhaseEos's gBV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gBV()
		{
			return base.gBV();
		}
		
		/// <summary>
		/// Returns the base getAresTV value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getAresTV()
		{
			return base.getAresTV();
		}
		
		/// <summary>
		/// Reads the init type from the base, matching what setInitType stored.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override int getInitType()
		{
			return base.getInitType();
		}
		
		/// <summary>
		/// Returns PhaseEos's calcR.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcR()
		{
			return base.calcR();
		}
		
		/// <summary>
		/// Returns the base getAT value. getATT further down forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getAT()
		{
			return base.getAT();
		}
		
		/// <summary>
		/// Forwards the index to the base's symmetric activity coefficient.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getActivityCoefficientSymetric(int i)
		{
			return base.getActivityCoefficientSymetric(i);
		}
		
		/// <summary>
		/// Single-argument addcomponent, forwarded to PhaseEos. The four-argument addcomponent
		/// above calls the base version directly, so it does not pass through this override.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void addcomponent(double d)
		{
			base.addcomponent(d);
		}
		
		/// <summary>
		/// Returns PhaseEos's FV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FV()
		{
			return base.FV();
		}
		
		/// <summary>
		/// Forwards the system reference to the base's getWtFraction. A null system is not checked
		/// here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getWtFraction(neqsim.thermo.system.SystemInterface si)
		{
			return base.getWtFraction(si);
		}
		
		/// <summary>
		/// Returns PhaseEos's FT.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FT()
		{
			return base.FT();
		}
		
		/// <summary>
		/// Forwards calcB with its phase, two doubles and an int.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcB(neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcB(pi, d1, d2, i);
		}
		
		/// <summary>
		/// Returns PhaseEos's gBB.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gBB()
		{
			return base.gBB();
		}
		
		/// <summary>
		/// Returns the base getSresTV value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getSresTV()
		{
			return base.getSresTV();
		}
		
		/// <summary>
		/// Whole-phase calcA with four arguments, forwarded in order.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcA(neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcA(pi, d1, d2, i);
		}
		
		/// <summary>
		/// Per-component calcA with an extra leading index. It is a different base overload from
		/// the one above.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcA(int i1, neqsim.thermo.phase.PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcA(i1, pi, d1, d2, i2);
		}
		
		/// <summary>
		/// Returns the base getSresTP value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getSresTP()
		{
			return base.getSresTP();
		}
		
		/// <summary>
		/// Forwards normalize to PhaseEos. Any rescaling of compositions happens there.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void normalize()
		{
			base.normalize();
		}
		
		/// <summary>
		/// Returns PhaseEos's FD.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FD()
		{
			return base.FD();
		}
		
		/// <summary>
		/// Returns PhaseEos's FB.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FB()
		{
			return base.FB();
		}
		
		/// <summary>
		/// Returns the base getpH value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getpH()
		{
			return base.getpH();
		}
		
		/// <summary>
		/// Returns PhaseEos's calcPressure.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcPressure()
		{
			return base.calcPressure();
		}
		
		/// <summary>
		/// Returns the base getCpres value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getCpres()
		{
			return base.getCpres();
		}
		
		/// <summary>
		/// Returns the base pseudo-critical pressure.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPseudoCriticalPressure()
		{
			return base.getPseudoCriticalPressure();
		}
		
		/// <summary>
		/// Reports the base's hasPlusFraction answer.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool hasPlusFraction()
		{
			return base.hasPlusFraction();
		}
		
		/// <summary>
		/// Index-based component lookup through getComponentWithIndex. It is a different base
		/// member from getComponent(int), and this layer does not relate the two.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface getComponentWithIndex(int i)
		{
			return base.getComponentWithIndex(i);
		}
		
		/// <summary>
		/// Returns PhaseEos's getdPdVTn.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdPdVTn()
		{
			return base.getdPdVTn();
		}
		
		/// <summary>
		/// Writes the base flag that isMixingRuleDefined and the mixingRuleDefined property read.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMixingRuleDefined(bool b)
		{
			base.setMixingRuleDefined(b);
		}
		
		/// <summary>
		/// Forwards the double to the base's calcDiElectricConstantdTdT.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcDiElectricConstantdTdT(double d)
		{
			return base.calcDiElectricConstantdTdT(d);
		}
		
		/// <summary>
		/// Composition array with a string selector. The array reference from the base is returned
		/// as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] getComposition(string str)
		{
			return base.getComposition(str);
		}
		
		/// <summary>
		/// Returns the base molar composition array as is.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] getMolarComposition()
		{
			return base.getMolarComposition();
		}
		
		/// <summary>
		/// Returns the base getOsmoticCoefficientOfWater value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getOsmoticCoefficientOfWater()
		{
			return base.getOsmoticCoefficientOfWater();
		}
		
		/// <summary>
		/// Returns the base getDensity_GERG2008 value. getProperties_GERG2008 further down forwards
		/// separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getDensity_GERG2008()
		{
			return base.getDensity_GERG2008();
		}
		
		/// <summary>
		/// Forwards the component index to dFdNdV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdNdV(int i)
		{
			return base.dFdNdV(i);
		}
		
		/// <summary>
		/// Forwards the component index to dFdNdT.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdNdT(int i)
		{
			return base.dFdNdT(i);
		}
		
		/// <summary>
		/// Forwards both component indices in order to dFdNdN. Swapping them here would change
		/// which pair the base evaluates.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdNdN(int i1, int i2)
		{
			return base.dFdNdN(i1, i2);
		}
		
		/// <summary>
		/// Returns the base getExessGibbsEnergySymetric value; the name is spelled as it stands.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getExessGibbsEnergySymetric()
		{
			return base.getExessGibbsEnergySymetric();
		}
		
		/// <summary>
		/// Enthalpy with a string selector, passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEnthalpy(string str)
		{
			return base.getEnthalpy(str);
		}
		
		/// <summary>
		/// No-argument enthalpy, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEnthalpy()
		{
			return base.getEnthalpy();
		}
		
		/// <summary>
		/// Returns PhaseEos's FnV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FnV()
		{
			return base.FnV();
		}
		
		/// <summary>
		/// Marked Obsolete, so code that calls it gets an obsolete-member warning. The string goes
		/// to the base unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::System.Obsolete]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getConductivity(string str)
		{
			return base.getConductivity(str);
		}
		
		/// <summary>
		/// No-argument conductivity, also marked Obsolete and forwarded unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::System.Obsolete]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getConductivity()
		{
			return base.getConductivity();
		}
		
		/// <summary>
		/// Returns the base getHresdP value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getHresdP()
		{
			return base.getHresdP();
		}
		
		/// <summary>
		/// Returns the physical-properties object from PhaseEos. The physicalPropertyHandler
		/// property further down is a separate base field.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.physicalProperties.physicalPropertySystem.PhysicalPropertiesInterface getPhysicalProperties()
		{
			return base.getPhysicalProperties();
		}
		
		/// <summary>
		/// Returns PhaseEos's FVV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FVV()
		{
			return base.FVV();
		}
		
		/// <summary>
		/// Returns the base matrix from getdTVndSVnJaobiMatrix; the name is spelled as it stands.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[][] getdTVndSVnJaobiMatrix()
		{
			return base.getdTVndSVnJaobiMatrix();
		}
		
		/// <summary>
		/// Passes the string to the base's displayInteractionCoefficients unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void displayInteractionCoefficients(string str)
		{
			base.displayInteractionCoefficients(str);
		}
		
		/// <summary>
		/// Forwards another phase to PhaseEos's setProperties. A null phase is not checked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setProperties(neqsim.thermo.phase.PhaseInterface pi)
		{
			base.setProperties(pi);
		}
		
		/// <summary>
		/// Method form of the componentArray property. It returns the base's array through the base
		/// method, not through the property below.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override global::neqsim.thermo.component.ComponentInterface[] getcomponentArray()
		{
			return base.getcomponentArray();
		}
		
		/// <summary>
		/// Returns PhaseEos's FnB.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FnB()
		{
			return base.FnB();
		}
		
		/// <summary>
		/// Forwards the index to the base's unsymmetric activity coefficient.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getActivityCoefficientUnSymetric(int i)
		{
			return base.getActivityCoefficientUnSymetric(i);
		}
		
		/// <summary>
		/// Returns PhaseEos's gVV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double gVV()
		{
			return base.gVV();
		}
		
		/// <summary>
		/// Forwards the flag and the string to the base's initRefPhases. setRefPhase and
		/// getRefPhase act on the same reference phases.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void initRefPhases(bool b, string str)
		{
			// str is passed through as given.
			base.initRefPhases(b, str);
		}
		
		/// <summary>
		/// Flag-only initRefPhases, a separate base overload from the one above.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void initRefPhases(bool b)
		{
			base.initRefPhases(b);
		}
		
		/// <summary>
		/// Reports the base's hasTBPFraction answer. groupTBPfractions further down forwards
		/// separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override bool hasTBPFraction()
		{
			return base.hasTBPFraction();
		}
		
		/// <summary>
		/// Forwards resetPhysicalProperties to PhaseEos.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void resetPhysicalProperties()
		{
			base.resetPhysicalProperties();
		}
		
		/// <summary>
		/// Returns the base entropy temperature derivative.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEntropydT()
		{
			return base.getEntropydT();
		}
		
		/// <summary>
		/// Adds moles for component i through PhaseEos. Neither the index nor the sign of d is
		/// checked here.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void addMoles(int i, double d)
		{
			base.addMoles(i, d);
		}
		
		/// <summary>
		/// Returns the base entropy pressure derivative.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEntropydP()
		{
			return base.getEntropydP();
		}
		
		/// <summary>
		/// Returns the base getDensity_AGA8 value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getDensity_AGA8()
		{
			return base.getDensity_AGA8();
		}
		
		/// <summary>
		/// Returns PhaseEos's getdUdVSn.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdVSn()
		{
			return base.getdUdVSn();
		}
		
		/// <summary>
		/// Returns PhaseEos's FTV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FTV()
		{
			return base.FTV();
		}
		
		/// <summary>
		/// Returns PhaseEos's FTT.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double FTT()
		{
			return base.FTT();
		}
		
		/// <summary>
		/// Returns the base getGamma value. getGamma2 near the end is reached by a different route.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getGamma()
		{
			return base.getGamma();
		}
		
		/// <summary>
		/// Returns the base total volume. setTotalVolume writes through the same base path.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getTotalVolume()
		{
			return base.getTotalVolume();
		}
		
		/// <summary>
		/// Returns PhaseEos's F. getF at the top forwards separately.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double F()
		{
			return base.F();
		}
		
		/// <summary>
		/// Forwards the phase argument to getdUdSdVn.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdUdSdVn(neqsim.thermo.phase.PhaseInterface pi)
		{
			return base.getdUdSdVn(pi);
		}
		
		/// <summary>
		/// Forwards the integer to the base's resetMixingRule.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void resetMixingRule(int i)
		{
			base.resetMixingRule(i);
		}
		
		/// <summary>
		/// Forwards both indices in order to the base's log activity coefficient.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogActivityCoefficient(int i1, int i2)
		{
			return base.getLogActivityCoefficient(i1, i2);
		}
		
		/// <summary>
		/// Writes pressure through PhaseEos with no range check, so zero, negative or NaN values
		/// reach the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPressure(double d)
		{
			base.setPressure(d);
		}
		
		/// <summary>
		/// Forwards the double to calcDiElectricConstant. The diElectricConstant property further
		/// down exposes the base field.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double calcDiElectricConstant(double d)
		{
			return base.calcDiElectricConstant(d);
		}
		
		/// <summary>
		/// Passes the array to PhaseEos as given. Its length is not compared with the component
		/// count here, and the base receives the caller's own array.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMoleFractions(double[] darr)
		{
			base.setMoleFractions(darr);
		}
		
		/// <summary>
		/// Returns the base pseudo-critical temperature.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getPseudoCriticalTemperature()
		{
			return base.getPseudoCriticalTemperature();
		}
		
		/// <summary>
		/// Volume with a string selector, passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getVolume(string str)
		{
			return base.getVolume(str);
		}
		
		/// <summary>
		/// No-argument volume, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getVolume()
		{
			return base.getVolume();
		}
		
		/// <summary>
		/// Returns the base's wax-forming weight fraction.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getWtFractionOfWaxFormingComponents()
		{
			return base.getWtFractionOfWaxFormingComponents();
		}
		
		/// <summary>
		/// Returns the base Helmholtz energy.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getHelmholtzEnergy()
		{
			return base.getHelmholtzEnergy();
		}
		
		/// <summary>
		/// Forwards the integer to setAttractiveTerm with no range check.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setAttractiveTerm(int i)
		{
			base.setAttractiveTerm(i);
		}
		
		/// <summary>
		/// Log pure-component fugacity with a flag, both forwarded unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogPureComponentFugacity(int i, bool b)
		{
			return base.getLogPureComponentFugacity(i, b);
		}
		
		/// <summary>
		/// Single-argument log pure-component fugacity.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogPureComponentFugacity(int i)
		{
			return base.getLogPureComponentFugacity(i);
		}
		
		/// <summary>
		/// Entropy with a string selector, passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEntropy(string str)
		{
			return base.getEntropy(str);
		}
		
		/// <summary>
		/// No-argument entropy, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getEntropy()
		{
			return base.getEntropy();
		}
		
		/// <summary>
		/// Returns the base getATT value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getATT()
		{
			return base.getATT();
		}
		
		/// <summary>
		/// Returns PhaseEos's mixed temperature-volume derivative dFdTdV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdTdV()
		{
			return base.dFdTdV();
		}
		
		/// <summary>
		/// Selects a mixing rule by integer through the base. getMixingRule and getMixingRuleName
		/// report the result.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMixingRule(int i)
		{
			base.setMixingRule(i);
		}
		
		/// <summary>
		/// Returns PhaseEos's getf_loc.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getf_loc()
		{
			return base.getf_loc();
		}
		
		/// <summary>
		/// Returns PhaseEos's second temperature derivative dFdTdT.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double dFdTdT()
		{
			return base.dFdTdT();
		}
		
		/// <summary>
		/// Returns PhaseEos's fBV.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fBV()
		{
			return base.fBV();
		}
		
		/// <summary>
		/// Forwards both indices in order to the log infinite-dilution fugacity.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getLogInfiniteDiluteFugacity(i1, i2);
		}
		
		/// <summary>
		/// Single-index log infinite-dilution fugacity.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getLogInfiniteDiluteFugacity(int i)
		{
			return base.getLogInfiniteDiluteFugacity(i);
		}
		
		/// <summary>
		/// Passes the string to setMixingRuleGEModel unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setMixingRuleGEModel(string str)
		{
			base.setMixingRuleGEModel(str);
		}
		
		/// <summary>
		/// Returns PhaseEos's fBB.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double fBB()
		{
			return base.fBB();
		}
		
		/// <summary>
		/// Triggers the base molar-volume calculation. It may raise whatever the base raises, since
		/// nothing here catches.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void calcMolarVolume(bool b)
		{
			// The base decides what the flag does.
			base.calcMolarVolume(b);
		}
		
		/// <summary>
		/// Forwards the name, the two doubles and the index to PhaseEos. componentArray entries are
		/// not touched at this level.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void removeComponent(string str, double d1, double d2, int i)
		{
			base.removeComponent(str, d1, d2, i);
		}
		
		/// <summary>
		/// Returns the base component count. The numberOfComponents property further down reads the
		/// same field.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
		}
		
		/// <summary>
		/// Returns the base array from groupTBPfractions.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] groupTBPfractions()
		{
			return base.groupTBPfractions();
		}
		
		/// <summary>
		/// Integer form of setPhysicalProperties, forwarded unchanged.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPhysicalProperties(int i)
		{
			base.setPhysicalProperties(i);
		}
		
		/// <summary>
		/// No-argument setPhysicalProperties, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setPhysicalProperties()
		{
			base.setPhysicalProperties();
		}
		
		/// <summary>
		/// Returns the base array from getProperties_GERG2008.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double[] getProperties_GERG2008()
		{
			return base.getProperties_GERG2008();
		}
		
		/// <summary>
		/// Writes the total volume through PhaseEos with no check.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override void setTotalVolume(double d)
		{
			base.setTotalVolume(d);
		}
		
		/// <summary>
		/// Density with a string selector, passed through unread.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getDensity(string str)
		{
			return base.getDensity(str);
		}
		
		/// <summary>
		/// No-argument density, forwarded to the base.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getDensity()
		{
			return base.getDensity();
		}
		
		/// <summary>
		/// Returns the base sound speed.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getSoundSpeed()
		{
			return base.getSoundSpeed();
		}
		
		/// <summary>
		/// Returns the base getdrhodT value.
		/// </summary>
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[global::IKVM.Attributes.ModifiersAttribute(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
		[global::IKVM.Attributes.LineNumberTable(1)]
		public override double getdrhodT()
		{
			return base.getdrhodT();
		}
		
		/// <summary>
		/// Runs once, before the first instance is built or any static member of this type is
		/// accessed, and calls PhaseEos.cnj at that point. HideFromJava keeps it out of the
		/// Java-side view.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava]
		static PhaseSrkEos()
		{
			global::neqsim.thermo.phase.PhaseEos.cnj();
		}
		
		/// <summary>
		/// Deserialization constructor. It passes info and context to PhaseEos and does no work of
		/// its own, so the constructor's SRK settings are not re-applied here; the values come from
		/// the serialized base state.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava]
		protected PhaseSrkEos(global::System.Runtime.Serialization.SerializationInfo info, global::System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
		}
#pragma warning restore 1591

#pragma warning disable 1591, 672, 809

		/// <summary>
		/// Exposes the base delta1 field as a property. The constructor sets it to 1; the hide
		/// flags keep it out of Java reflection, stack walks and stack traces.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public double delta1
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base field directly, with no copy or conversion.
				return base.delta1;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes straight into the base field, so a change here also changes what PhaseEos
				// sees. uEOS and wEOS are not updated to match.
				base.delta1 = value;
			}
		}
		
		/// <summary>
		/// Exposes the base delta2 field. The constructor sets it to 0.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public double delta2
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base field directly.
				return base.delta2;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base field. Nothing here keeps uEOS and wEOS in step with a new
				// value.
				base.delta2 = value;
			}
		}
		
		/// <summary>
		/// Exposes the base mixSelect field, typed as the concrete EosMixingRules. Unlike mixRule
		/// below, it is not typed by the interface.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		protected internal global::neqsim.thermo.mixingRule.EosMixingRules mixSelect
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Returns the base field as is.
				return base.mixSelect;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base field directly.
				base.mixSelect = value;
			}
		}
		
		/// <summary>
		/// Exposes the base mixRule field, the same object that getMixingRule returns through
		/// PhaseEos.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		protected internal global::neqsim.thermo.mixingRule.EosMixingRulesInterface mixRule
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Returns the base field as is.
				return base.mixRule;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base field directly, bypassing setMixingRule.
				base.mixRule = value;
			}
		}
		
		/// <summary>
		/// Exposes the base component array. addcomponent writes through this property, so an entry
		/// stored there is visible to PhaseEos.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public global::neqsim.thermo.component.ComponentInterface[] componentArray
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Returns the base array reference itself, not a copy.
				return base.componentArray;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Replaces the base array reference with no length check.
				base.componentArray = value;
			}
		}
		
		/// <summary>
		/// Exposes the base mixingRuleDefined field that isMixingRuleDefined reports.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public bool mixingRuleDefined
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base flag directly.
				return base.mixingRuleDefined;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base flag directly, bypassing setMixingRuleDefined.
				base.mixingRuleDefined = value;
			}
		}
		
		/// <summary>
		/// Exposes the base component count as a field-backed property.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public int numberOfComponents
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base count directly.
				return base.numberOfComponents;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base count without resizing componentArray.
				base.numberOfComponents = value;
			}
		}
		
		/// <summary>
		/// Exposes the base physicalPropertyType field.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public int physicalPropertyType
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base field directly.
				return base.physicalPropertyType;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base field directly, bypassing setPhysicalPropertyType.
				base.physicalPropertyType = value;
			}
		}
		
		/// <summary>
		/// Exposes the base field clq under the name z_, reading and writing it with no conversion.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		protected internal bool z_
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Returns base.clq as is.
				return base.clq;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes base.clq directly.
				base.clq = value;
			}
		}
		
		/// <summary>
		/// Exposes the base physicalPropertyHandler field.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public global::neqsim.physicalProperties.PhysicalPropertyHandler physicalPropertyHandler
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Returns the base reference as is.
				return base.physicalPropertyHandler;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Replaces the base reference directly.
				base.physicalPropertyHandler = value;
			}
		}
		
		/// <summary>
		/// Exposes the same base field that getNumberOfMolesInPhase reports.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public double numberOfMolesInPhase
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base mole total directly.
				return base.numberOfMolesInPhase;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base mole total. Component mole figures are not adjusted to match.
				base.numberOfMolesInPhase = value;
			}
		}
		
		/// <summary>
		/// Exposes the base field clr under the name aa_, with no conversion.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		protected internal double aa_
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Returns base.clr as is.
				return base.clr;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes base.clr directly.
				base.clr = value;
			}
		}

		/// <summary>
		/// Exposes the base phaseVolume field.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		protected internal double phaseVolume
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base field directly.
				return base.phaseVolume;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base field directly, bypassing setTotalVolume and setMolarVolume.
				base.phaseVolume = value;
			}
		}
		
		/// <summary>
		/// Exposes the base chemSyst flag.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public bool chemSyst
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base flag directly.
				return base.chemSyst;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base flag directly.
				base.chemSyst = value;
			}
		}
		
		/// <summary>
		/// Exposes the base diElectricConstant field.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		protected internal double diElectricConstant
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base field directly.
				return base.diElectricConstant;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base field without recalculating it.
				base.diElectricConstant = value;
			}
		}
		
		/// <summary>
		/// Exposes the model-name field. The constructor sets it to "SRK-EoS", and
		/// getThermoPropertyModelName reports it.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		public string thermoPropertyModelName
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base field directly.
				return base.thermoPropertyModelName;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base field, which changes what getThermoPropertyModelName returns
				// afterwards.
				base.thermoPropertyModelName = value;
			}
		}
		
		/// <summary>
		/// Exposes the base reference-phase array.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		protected internal global::neqsim.thermo.phase.PhaseInterface[] refPhase
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Returns the array reference itself.
				return base.refPhase;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Replaces the base array reference, the same effect as
				// setRefPhase(PhaseInterface[]) through a different route.
				base.refPhase = value;
			}
		}
		
		/// <summary>
		/// Exposes the base phaseTypeName field.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		protected internal string phaseTypeName
		{
			[global::IKVM.Attributes.HideFromJava]
			get
			{
				// Reads the base field directly.
				return base.phaseTypeName;
			}
			[global::IKVM.Attributes.HideFromJava]
			set
			{
				// Writes the base field directly, bypassing setPhaseTypeName.
				base.phaseTypeName = value;
			}
		}

		/// <summary>
		/// Java-side clone that returns PhaseEos, mapped by NameSig to the descriptor
		/// "()Lneqsim.thermo.phase.PhaseEos;" (no parameters, returns PhaseEos). It returns null
		/// whenever clone logs a failure.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava]
		[global::IKVM.Attributes.NameSig("clone", "()Lneqsim.thermo.phase.PhaseEos;")]
		public object clonePhaseEosBridge()
		{
			// Goes through cloneAsPhaseEos, so the copy is made and narrowed by clone.
			return cloneAsPhaseEos();
		}
		
		/// <summary>
		/// Java-side clone that returns Phase, with the descriptor "()Lneqsim.thermo.phase.Phase;".
		/// It ends in the same clone call as the bridge above, so both give the same kind of copy
		/// or the same null.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava]
		[global::IKVM.Attributes.NameSig("clone", "()Lneqsim.thermo.phase.Phase;")]
		public object clonePhaseBridge()
		{
			// Shares its path with clonePhaseEosBridge. A change to clone affects both bridges.
			return cloneAsPhaseEos();
		}
		
		/// <summary>
		/// Hides the inherited getGamma2 with new. NameSig maps it to getGamma2 with descriptor
		/// "()D", meaning no parameters and a double result.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>2|getGamma2", "()D")]
		public new double getGamma2()
		{
			// The cast makes the call bind to the PhaseEos member rather than this hiding one, so
			// the method does not call itself.
			return ((global::neqsim.thermo.phase.PhaseEos)this).getGamma2();
		}
		
		/// <summary>
		/// Calls PhaseEos's getGamma2 body through base, which binds directly and never reaches an
		/// override further down the hierarchy.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava]
		protected internal double getGamma2FromBase()
		{
			return base.getGamma2();
		}

		/// <summary>
		/// Hides a string overload of getPressure. The descriptor "(Ljava.lang.String;)D" means it
		/// takes one string and returns a double.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>3|getPressure", "(Ljava.lang.String;)D")]
		public new double getPressure(string a)
		{
			// The cast to Phase selects Phase's member, so this does not recurse. getPressure()
			// without arguments remains the separate forwarding override above.
			return ((global::neqsim.thermo.phase.Phase)this).getPressure(a);
		}
		
		/// <summary>
		/// Hides the molecular component count. The descriptor "()I" means no parameters and an int
		/// result.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>4|getNumberOfMolecularComponents", "()I")]
		public new int getNumberOfMolecularComponents()
		{
			// The cast to Phase routes the call to Phase's member instead of back into this
			// method.
			return ((global::neqsim.thermo.phase.Phase)this).getNumberOfMolecularComponents();
		}
		
		/// <summary>
		/// Hides the ionic component count, with the same "()I" shape as the molecular count above.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>5|getNumberOfIonicComponents", "()I")]
		public new int getNumberOfIonicComponents()
		{
			// The cast to Phase routes the call to Phase's member.
			return ((global::neqsim.thermo.phase.Phase)this).getNumberOfIonicComponents();
		}
		
		/// <summary>
		/// Hides getPhaseType, which returns an int per its descriptor.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>6|getPhaseType", "()I")]
		public new int getPhaseType()
		{
			// The cast to Phase prevents self-recursion.
			return ((global::neqsim.thermo.phase.Phase)this).getPhaseType();
		}
		
		/// <summary>
		/// Hides getMolarMass, which returns a double per "()D".
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>7|getMolarMass", "()D")]
		public new double getMolarMass()
		{
			// The cast to Phase routes the call to Phase's member.
			return ((global::neqsim.thermo.phase.Phase)this).getMolarMass();
		}
		
		/// <summary>
		/// Hides getPhaseFraction, "()D".
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>8|getPhaseFraction", "()D")]
		public new double getPhaseFraction()
		{
			// The cast to Phase routes the call to Phase's member.
			return ((global::neqsim.thermo.phase.Phase)this).getPhaseFraction();
		}
		
		/// <summary>
		/// Hides getBeta, "()D". setBeta below writes the value it reads.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>9|getBeta", "()D")]
		public new double getBeta()
		{
			// The cast to Phase routes the call to Phase's member.
			return ((global::neqsim.thermo.phase.Phase)this).getBeta();
		}
		
		/// <summary>
		/// Hides getDiElectricConstant, "()D". The diElectricConstant property above touches the
		/// base field directly instead.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>10|getDiElectricConstant", "()D")]
		public new double getDiElectricConstant()
		{
			// The cast to Phase routes the call to Phase's member.
			return ((global::neqsim.thermo.phase.Phase)this).getDiElectricConstant();
		}
		
		/// <summary>
		/// Hides getMixingRuleNumber, "()I".
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>11|getMixingRuleNumber", "()I")]
		public new int getMixingRuleNumber()
		{
			// The cast to Phase routes the call to Phase's member.
			return ((global::neqsim.thermo.phase.Phase)this).getMixingRuleNumber();
		}
		
		/// <summary>
		/// Hides getPhysicalPropertyType, "()I". It matches the physicalPropertyType property
		/// above.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>12|getPhysicalPropertyType", "()I")]
		public new int getPhysicalPropertyType()
		{
			// The cast to Phase routes the call to Phase's member.
			return ((global::neqsim.thermo.phase.Phase)this).getPhysicalPropertyType();
		}
		
		/// <summary>
		/// Hides the parameterless useVolumeCorrection; "()Z" means it returns a boolean. It sits
		/// beside the bool-taking override above as a different overload.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>13|useVolumeCorrection", "()Z")]
		public new bool useVolumeCorrection()
		{
			// The cast to Phase routes the call to Phase's member rather than this method or the
			// override that takes a bool.
			return ((global::neqsim.thermo.phase.Phase)this).useVolumeCorrection();
		}
		
		/// <summary>
		/// Hides setBeta; "(D)V" means it takes one double and returns nothing. The value is passed
		/// on unchecked through a cast to Phase.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>14|setBeta", "(D)V")]
		public new void setBeta(double a)
		{
			((global::neqsim.thermo.phase.Phase)this).setBeta(a);
		}
		
		/// <summary>
		/// Hides setPhaseType; "(I)V" means it takes one int and returns nothing. The cast to Phase
		/// sends the call to Phase's member without checking the value.
		/// </summary>
		[global::IKVM.Attributes.HideFromJava(global::IKVM.Attributes.HideFromJavaFlags.Reflection | global::IKVM.Attributes.HideFromJavaFlags.StackWalk | global::IKVM.Attributes.HideFromJavaFlags.StackTrace)]
		[global::IKVM.Attributes.NameSig("<accessstub>15|setPhaseType", "(I)V")]
		public new void setPhaseType(int a)
		{
			((global::neqsim.thermo.phase.Phase)this).setPhaseType(a);
		}

#pragma warning restore 1591, 672, 809
	}
}
