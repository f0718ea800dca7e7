/*
 * Gives the SRK-CPA phase a set of public overrides. Each one passes its arguments unchanged to
 * the inherited implementation through base and returns that result, or returns nothing for the
 * void ones. None of these methods reads or writes a field of its own, so any state they touch
 * belongs to the inherited phase and to whatever the base methods update. A base call binds
 * non-virtually, so it skips the override declared here. Any virtual call made inside the base
 * method still dispatches on this instance's runtime type. Preconditions, ranges and failure
 * behaviour for every member below are therefore exactly those of the base implementation.
 */
using System;
using System.Runtime.CompilerServices;
using IKVM.Attributes;
using IKVM.Runtime;
using ikvm.@internal;
using java.io;
using java.lang;
using neqsim.thermo;
using neqsim.thermo.component;
using neqsim.thermo.system;

namespace neqsim.thermo.phase
{
	public partial class PhaseSrkCPA : PhaseSrkEos, PhaseCPAInterface, PhaseEosInterface, PhaseInterface, ThermodynamicConstantsInterface, Serializable.__Interface, Cloneable.__Interface
	{
		/// <summary>
		/// NoInlining stops the JIT from folding this one-line forwarder into its callers, so every
		/// call passes through this method. The two-index form goes only to the base's two-index
		/// overload and never to the single-index form below.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getActivityCoefficient(int i, int j)
		{
			return base.getActivityCoefficient(i, j);
		}

		/// <summary>
		/// Forwarded on its own. Changing one activity-coefficient overload here has no effect on
		/// the other.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getActivityCoefficient(int k)
		{
			return base.getActivityCoefficient(k);
		}

		/// <summary>
		/// The flag goes straight through, so whether and when the volume correction applies is
		/// decided entirely by the base. Nothing is recorded on this class.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void useVolumeCorrection(bool useVolumeCorrection)
		{
			base.useVolumeCorrection(useVolumeCorrection);
		}

		/// <summary>
		/// No range check on i is added, so an out-of-range component index fails or succeeds
		/// exactly as the base does.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double dFdN(int i)
		{
			return base.dFdN(i);
		}

		/// <summary>
		/// Takes no arguments and caches nothing, so every call reaches the base afresh.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double fVVV()
		{
			return base.fVVV();
		}

		/// <summary>
		/// The index form and the name form below are separate forwards. How an unknown index or
		/// name is handled is left to each base overload.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getWtFrac(int i)
		{
			return base.getWtFrac(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getWtFrac(string str)
		{
			return base.getWtFrac(str);
		}

		/// <summary>
		/// Phase, beta and temperature keep their positions on the way to the base. Reordering them
		/// here would silently feed the base wrong values, because all three doubles share a type
		/// the compiler cannot tell apart.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcAT(PhaseInterface phase2, double beta, double temperature, int component_number)
		{
			return base.calcAT(phase2, beta, temperature, component_number);
		}

		/// <summary>
		/// The component index appears both first and last. Both are forwarded in the same slots,
		/// so swapping component_number and component_number_2 would change which component the
		/// base uses without any compile error.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcAT(int component_number, PhaseInterface phase2, double beta, double temperature, int component_number_2)
		{
			return base.calcAT(component_number, phase2, beta, temperature, component_number_2);
		}

		/// <summary>
		/// Arrays are reference types, so the base receives the caller's own five jagged arrays
		/// rather than copies. Edits the caller makes to them afterwards are visible wherever the
		/// base stores them.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void setParams(PhaseInterface phase, double[][] alpha, double[][] a, double[][] b, string[][] type, double[][] c)
		{
			base.setParams(phase, alpha, a, b, type, c);
		}

		/// <summary>
		/// The phase passed in is forwarded as given and need not be this instance. Which phase the
		/// result describes depends on that argument.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getdUdVdVSn(PhaseInterface phase)
		{
			return base.getdUdVdVSn(phase);
		}

		/// <summary>
		/// The model name comes back exactly as the base supplies it. Nothing specific to this
		/// class is added to it.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override string getThermoPropertyModelName()
		{
			return base.getThermoPropertyModelName();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getCvres()
		{
			return base.getCvres();
		}

		/// <summary>
		/// The caller's array reference is handed on unchanged. Whatever ownership the base takes
		/// of it applies to that same array.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void setComponentArray(ComponentInterface[] arrayOfComponents)
		{
			base.setComponentArray(arrayOfComponents);
		}

		/// <summary>
		/// All six arguments keep their order. As with calcAT, i, j and component_number are all
		/// ints, so a reordering would compile and still give the wrong pair or component.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcAij(int i, int j, PhaseInterface phase, double beta, double temperature, int component_number)
		{
			return base.calcAij(i, j, phase, beta, temperature, component_number);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getMixGibbsEnergy()
		{
			return base.getMixGibbsEnergy();
		}

		/// <summary>
		/// The init type is stored or acted on only by the base. getInitType further down reads
		/// back whatever the base holds.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void setInitType(int initType)
		{
			base.setInitType(initType);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getExessGibbsEnergy()
		{
			return base.getExessGibbsEnergy();
		}

		/// <summary>
		/// The string overload and the parameterless overload below are independent forwards. A
		/// phase-type string the base does not recognise is handled there.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getCv(string phasetype)
		{
			return base.getCv(phasetype);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getCv()
		{
			return base.getCv();
		}

		/// <summary>
		/// Only the base's repulsive pressure is returned. Nothing about association is added in
		/// this method.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getPressureRepulsive()
		{
			return base.getPressureRepulsive();
		}

		/// <summary>
		/// The members named with short capitals forward with no arguments. Their values come
		/// wholly from the base and are not combined here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FDV()
		{
			return base.FDV();
		}

		/// <summary>
		/// Same argument layout as calcA and calcAT, with the component index first and last,
		/// forwarded in place.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcAiT(int component_number, PhaseInterface phase2, double beta, double temperature, int component_number_2)
		{
			return base.calcAiT(component_number, phase2, beta, temperature, component_number_2);
		}

		/// <summary>
		/// The string form and the plain form of getCp are separate forwards to separate base
		/// overloads.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getCp(string str)
		{
			return base.getCp(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getCp()
		{
			return base.getCp();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FDT()
		{
			return base.FDT();
		}

		/// <summary>
		/// The two-index and one-index forms forward separately. Neither range-checks its indices.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getInfiniteDiluteFugacity(int i, int j)
		{
			return base.getInfiniteDiluteFugacity(i, j);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getInfiniteDiluteFugacity(int i)
		{
			return base.getInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// The returned array is the object the base returns, passed back without copying. Whether
		/// it is shared or fresh on each call is the base's choice.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double[] dFdxMatrix()
		{
			return base.dFdxMatrix();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void setPhaseTypeName(string name)
		{
			base.setPhaseTypeName(name);
		}

		/// <summary>
		/// The same applies to this two-dimensional result: the reference the base returns is
		/// handed back unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double[][] dFdxdxMatrix()
		{
			return base.dFdxdxMatrix();
		}

		/// <summary>
		/// A name lookup forwarded as-is, so matching rules such as case handling are the base's.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override bool hasComponent(string name)
		{
			return base.hasComponent(name);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getBi()
		{
			return base.getBi();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FBV()
		{
			return base.FBV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getEnthalpydT()
		{
			return base.getEnthalpydT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FBT()
		{
			return base.FBT();
		}

		/// <summary>
		/// calcf and calcg return base values unchanged. Nothing here combines them with the other
		/// short-named terms.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcf()
		{
			return base.calcf();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcg()
		{
			return base.calcg();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getEnthalpydP()
		{
			return base.getEnthalpydP();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getdUdSVn()
		{
			return base.getdUdSVn();
		}

		/// <summary>
		/// The three-argument form forwards oldPhaseFrac as well. The two-argument form below is
		/// not routed through it here, so the two overloads can behave differently if the base
		/// versions differ.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void addMolesChemReac(int i, double molesAdd, double oldPhaseFrac)
		{
			base.addMolesChemReac(i, molesAdd, oldPhaseFrac);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void addMolesChemReac(int i, double molesAdd)
		{
			base.addMolesChemReac(i, molesAdd);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double Fn()
		{
			return base.Fn();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FBD()
		{
			return base.FBD();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FBB()
		{
			return base.FBB();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double gBV()
		{
			return base.gBV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getAresTV()
		{
			return base.getAresTV();
		}

		/// <summary>
		/// Returns the value last given to setInitType, unless the base changes it elsewhere.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override int getInitType()
		{
			return base.getInitType();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcR()
		{
			return base.calcR();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getAT()
		{
			return base.getAT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getActivityCoefficientSymetric(int k)
		{
			return base.getActivityCoefficientSymetric(k);
		}

		/// <summary>
		/// The amount is forwarded unchanged. Any sign or zero handling is done by the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void addcomponent(double molesAdd)
		{
			base.addcomponent(molesAdd);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FV()
		{
			return base.FV();
		}

		/// <summary>
		/// The system argument goes straight to the base, which decides how this phase's weight
		/// fraction relates to that system.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getWtFraction(SystemInterface system)
		{
			return base.getWtFraction(system);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FT()
		{
			return base.FT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double gBB()
		{
			return base.gBB();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getSresTV()
		{
			return base.getSresTV();
		}

		/// <summary>
		/// The argument order matches calcAT and calcAiT, and the first and last ints stay in their
		/// positions.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcA(int component_number, PhaseInterface phase2, double beta, double temperature, int component_number_2)
		{
			return base.calcA(component_number, phase2, beta, temperature, component_number_2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getSresTP()
		{
			return base.getSresTP();
		}

		/// <summary>
		/// Normalisation of composition, if any, happens in the base. This override adds no
		/// rescaling.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void normalize()
		{
			base.normalize();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FD()
		{
			return base.FD();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double FB()
		{
			return base.FB();
		}

		/// <summary>
		/// The pH comes from the base as-is. This phase does not adjust it for association.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getpH()
		{
			return base.getpH();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getCpres()
		{
			return base.getCpres();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getPseudoCriticalPressure()
		{
			return base.getPseudoCriticalPressure();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override bool hasPlusFraction()
		{
			return base.hasPlusFraction();
		}

		/// <summary>
		/// When no component has that index, the caller gets whatever the base returns or throws.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override ComponentInterface getComponentWithIndex(int compNumb)
		{
			return base.getComponentWithIndex(compNumb);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getdPdVTn()
		{
			return base.getdPdVTn();
		}

		/// <summary>
		/// The flag is stored only by the base. Reads of it elsewhere see the base's value.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override void setMixingRuleDefined(bool mixingRuleDefined)
		{
			base.setMixingRuleDefined(mixingRuleDefined);
		}

		/// <summary>
		/// T is forwarded as given and is not replaced by this phase's own temperature.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double calcDiElectricConstantdTdT(double T)
		{
			return base.calcDiElectricConstantdTdT(T);
		}

		/// <summary>
		/// The name selects the kind of composition in the base. Unknown names behave as the base
		/// defines.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double[] getComposition(string name)
		{
			return base.getComposition(name);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double[] getMolarComposition()
		{
			return base.getMolarComposition();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getOsmoticCoefficientOfWater()
		{
			return base.getOsmoticCoefficientOfWater();
		}

		/// <summary>
		/// Forwarded with no arguments, so any GERG-2008 handling and its preconditions belong to
		/// the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getDensity_GERG2008()
		{
			return base.getDensity_GERG2008();
		}

		/// <summary>
		/// The component-index derivatives forward i, or i and j, unchanged and without bounds
		/// checks.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double dFdNdV(int i)
		{
			return base.dFdNdV(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double dFdNdT(int i)
		{
			return base.dFdNdT(i);
		}

		/// <summary>
		/// i and j are passed in the same order. If the base result is not symmetric in them,
		/// swapping them here would change the value.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double dFdNdN(int i, int j)
		{
			return base.dFdNdN(i, j);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getExessGibbsEnergySymetric()
		{
			return base.getExessGibbsEnergySymetric();
		}

		/// <summary>
		/// The phase-type string is forwarded unchanged. Its accepted values are those the base
		/// enthalpy overload recognises.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[LineNumberTable(1)]
		public override double getEnthalpy(string phasetype)
		{
			return base.getEnthalpy(phasetype);
		}
	}
}
