/*
 * Gives PhasePCSAFTRahmat a set of public overrides that each pass their arguments unchanged to
 * the PhasePCSAFT implementation and return its result as is. No state is held here, so every call
 * reads and updates only what the base class keeps, and call order matters only as the base class
 * requires. A protected constructor rebuilds an instance from .NET serialization data through the
 * base constructor. Two clone entry points, one typed for Phase and one for PhaseEos, both route
 * to the same copy routine.
 */
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using IKVM.Attributes;
using IKVM.Runtime;
using java.io;
using java.lang;
using java.util;
using neqsim.thermo;
using neqsim.thermo.component;
using neqsim.thermo.phase;
namespace neqsim.thermo.phase
{

	public partial class PhasePCSAFTRahmat : PhasePCSAFT
	{
		/// <summary>
		/// The Modifiers attribute marks each forwarder in this file as a public bridge, synthetic
		/// member, and NoInlining keeps each one a separate call that the JIT will not fold into
		/// its caller. To change what any of these methods compute, edit PhasePCSAFT or replace the
		/// body here.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double dFdTdT()
		{
			return base.dFdTdT();
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double dFdTdV()
		{
			return base.dFdTdV();
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setMixingRule(int num)
		{
			base.setMixingRule(num);
		}

		/// <summary>
		/// The value comes straight from the base class, so it reflects whatever state the base
		/// class last computed.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getf_loc()
		{
			return base.getf_loc();
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double fBV()
		{
			return base.fBV();
		}

		/// <summary>
		/// Both getLogInfiniteDiluteFugacity overloads forward. C# picks the overload by argument
		/// count, so a call with two indices reaches only the two-argument base version.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getLogInfiniteDiluteFugacity(int comp1, int comp2)
		{
			return base.getLogInfiniteDiluteFugacity(comp1, comp2);
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getLogInfiniteDiluteFugacity(int i)
		{
			return base.getLogInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// The model string reaches the base method untouched, so any null or unknown name is
		/// handled there.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setMixingRuleGEModel(string model)
		{
			base.setMixingRuleGEModel(model);
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double fBB()
		{
			return base.fBB();
		}

		/// <summary>
		/// The pt flag is passed through as given, so its meaning is set entirely by the base
		/// class.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void calcMolarVolume(bool pt)
		{
			base.calcMolarVolume(pt);
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getTemperature()
		{
			return base.getTemperature();
		}

		/// <summary>
		/// All four arguments are forwarded in the same order, so the name, fraction, total moles
		/// and reaction number must already match what the base method expects.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void removeComponent(string compname, double frac, double totMoles, int reacNo)
		{
			base.removeComponent(compname, frac, totMoles, reacNo);
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double[] groupTBPfractions()
		{
			return base.groupTBPfractions();
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getDensity(string props)
		{
			return base.getDensity(props);
		}

		/// <summary>
		/// The parameterless getDensity and the string overload above are separate forwarders that
		/// both delegate, so overriding one does not change the other.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getDensity()
		{
			return base.getDensity();
		}

		/// <summary>
		/// Like getDensity, both setPhysicalProperties overloads forward separately: the integer
		/// package number is passed through unchanged, and the parameterless form calls its own
		/// base overload.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setPhysicalProperties(int propertyPackageNumber)
		{
			base.setPhysicalProperties(propertyPackageNumber);
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setPhysicalProperties()
		{
			base.setPhysicalProperties();
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double[] getProperties_GERG2008()
		{
			return base.getProperties_GERG2008();
		}

		/// <summary>
		/// The argument named pr is handed over unchanged as the value for setTotalVolume.
		/// </summary>
		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setTotalVolume(double pr)
		{
			base.setTotalVolume(pr);
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getdrhodT()
		{
			return base.getdrhodT();
		}

		[LineNumberTable(1)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getSoundSpeed()
		{
			return base.getSoundSpeed();
		}

		/// <summary>
		/// The constructor does nothing beyond the base constructor, which receives the
		/// SerializationInfo and StreamingContext as is. Any field added to this class would not be
		/// restored here unless it is handled explicitly.
		/// </summary>
		[HideFromJava]
		protected PhasePCSAFTRahmat(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		/// <summary>
		/// NameSig exposes sem under the name clone with a Phase return type. It returns whatever
		/// the shared method __n5a29863c39811c002e3c2751 produces.
		/// </summary>
		[HideFromJava]
		[NameSig("clone", "()Lneqsim.thermo.phase.Phase;")]
		public object sem()
		{
			return __n5a29863c39811c002e3c2751();
		}

		/// <summary>
		/// sen is the PhaseEos-typed clone entry. It calls the same method as sem, so both give the
		/// same kind of copy.
		/// </summary>
		[HideFromJava]
		[NameSig("clone", "()Lneqsim.thermo.phase.PhaseEos;")]
		public object sen()
		{
			return __n5a29863c39811c002e3c2751();
		}
	}
}
