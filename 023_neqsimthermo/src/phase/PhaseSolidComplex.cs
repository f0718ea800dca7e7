/*
 * Defines a solid phase that takes all of its thermodynamic behaviour from PhaseSolid and changes
 * one thing: after the base init has run, it sets the phase type name to solidComplex. Every other
 * member overrides a base member, passes its arguments on unchanged in the same order, and returns
 * the base result as is. Fugacities, energy derivatives, densities, mixing rules and component
 * handling therefore all come from PhaseSolid and its ancestors. The class declares no instance
 * fields, so all state it reads or changes is inherited. Every member is marked NoInlining, so the
 * runtime keeps each one as its own call frame.
 */
using System;
using System.Runtime.CompilerServices;

using neqsim.physicalProperties.physicalPropertySystem;
using neqsim.thermo;
using neqsim.thermo.component;
using neqsim.thermo.mixingRule;
using neqsim.thermo.system;
using neqsim.util.exception;

namespace neqsim.thermo.phase
{
	/// <summary>
	/// Serializable lets .NET serializers include instances of this type; for that to succeed, the
	/// fields inherited from PhaseSolid must be serializable too.
	/// </summary>
	[Serializable]
	public class PhaseSolidComplex : PhaseSolid
	{
		/// <summary>
		/// Because this is a const, it is compiled into any code that refers to it and is not
		/// stored in each instance.
		/// </summary>
		private const long serialVersionUID = 1000L;

		/// <summary>
		/// Gets a copy from the base clone and casts it back to this type. If the base call throws,
		/// or its result is not a PhaseSolidComplex, the exception is logged and null is returned.
		/// Callers must therefore be ready for a null copy.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public virtual PhaseSolidComplex clone()
		{
			// Starting at null means a failed base clone or cast makes the method return null
			// rather than leave the variable unassigned.
			PhaseSolidComplex phase = null;
			try
			{
				// The cast throws InvalidCastException if the base returns an object of another
				// type, and the catch below turns that into a null result.
				phase = (PhaseSolidComplex)base.clone();
			}
			catch (System.Exception ex)
			{
				// The exception object goes to the inherited logger along with the message, so its
				// stack trace is kept even though the method swallows the error.
				logger.error("Cloning failed.", ex);
			}
			return phase;
		}

		/// <summary>
		/// The constructor does nothing beyond the base constructor. The name solidComplex is set
		/// only when the five-argument init runs, so before that the phase type name is whatever
		/// the base left in place.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public PhaseSolidComplex()
		{
		}

		/// <summary>
		/// The base init runs in full first, and only then is phaseTypeName assigned. When this
		/// method returns, the name is solidComplex whatever the base init set it to.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
		{
			base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
			// The parameterless init further down does not make this assignment, so only this
			// overload sets the name.
			this.phaseTypeName = "solidComplex";
		}

		/// <summary>
		/// NoInlining, used on every member here, stops the JIT from folding this override into its
		/// callers. Stack traces and profilers therefore show a PhaseSolidComplex frame before the
		/// PhaseSolid one.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdrhodP()
		{
			return base.getdrhodP();
		}

		/// <summary>
		/// Pressure is read from the base. setPressure further down also only forwards, so the
		/// value is held entirely in inherited state.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getPressure()
		{
			return base.getPressure();
		}

		/// <summary>
		/// Like getdrhodP above and getdrhodT at the end of the class, this density derivative
		/// comes straight from the base with no scaling here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdrhodN()
		{
			return base.getdrhodN();
		}

		/// <summary>
		/// The value is whatever the base holds or computes; setMolarVolume below forwards too, so
		/// the two stay consistent with each other only through the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getMolarVolume()
		{
			return base.getMolarVolume();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getAiT()
		{
			return base.getAiT();
		}

		/// <summary>
		/// The string reaches the base as given, including null or an empty string; this override
		/// adds no checks.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void initPhysicalProperties(string str)
		{
			base.initPhysicalProperties(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void initPhysicalProperties()
		{
			base.initPhysicalProperties();
		}

		/// <summary>
		/// The integer type code goes to the base without any range check here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setPhysicalPropertyType(int i)
		{
			base.setPhysicalPropertyType(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getPressureAttractive()
		{
			return base.getPressureAttractive();
		}

		/// <summary>
		/// The array returned is the same object the base produced; this override neither copies
		/// nor wraps it, so a caller that changes an element changes that object.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[][] dFdxdxMatrixSimple()
		{
			return base.dFdxdxMatrixSimple();
		}

		/// <summary>
		/// As with the other matrix accessors, the jagged array reference is handed back as the
		/// base returns it.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[][] getUSVHessianMatrix()
		{
			return base.getUSVHessianMatrix();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] dFdxMatrixSimple()
		{
			return base.dFdxMatrixSimple();
		}

		/// <summary>
		/// The two indices keep their order, which matters if the base treats the pair
		/// asymmetrically.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getMolalMeanIonicActivity(int i1, int i2)
		{
			return base.getMolalMeanIonicActivity(i1, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double gVVV()
		{
			return base.gVVV();
		}

		/// <summary>
		/// The flag is held entirely by the base; isConstantPhaseVolume reads it back through the
		/// base as well.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setConstantPhaseVolume(bool constantPhaseVolume)
		{
			base.setConstantPhaseVolume(constantPhaseVolume);
		}

		/// <summary>
		/// Looks up the fugacity by name through the base; the int overload below does the same by
		/// index. Neither checks its argument here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getFugacity(string str)
		{
			return base.getFugacity(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getFugacity(int i)
		{
			return base.getFugacity(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getFlowRate(string str)
		{
			return base.getFlowRate(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fVV()
		{
			return base.fVV();
		}

		/// <summary>
		/// This override calls nothing besides base.setTemperature. Any recalculation of dependent
		/// quantities depends solely on what the base setter does.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setTemperature(double d)
		{
			base.setTemperature(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool isMixingRuleDefined()
		{
			return base.isMixingRuleDefined();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdVdrho()
		{
			return base.getdVdrho();
		}

		/// <summary>
		/// The index and the phase object go to the base unchanged; the array overload below passes
		/// the caller's array reference, not a copy.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setRefPhase(int i, PhaseInterface phaseinterface)
		{
			base.setRefPhase(i, phaseinterface);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setRefPhase(PhaseInterface[] phaseinterfaces)
		{
			base.setRefPhase(phaseinterfaces);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getNumberOfMolesInPhase()
		{
			return base.getNumberOfMolesInPhase();
		}

		/// <summary>
		/// The name read here is solidComplex after the five-argument init, unless setPhaseTypeName
		/// has been called since then.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override string getPhaseTypeName()
		{
			return base.getPhaseTypeName();
		}

		/// <summary>
		/// Works with getMolarVolume above; both go straight through to the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setMolarVolume(double d)
		{
			base.setMolarVolume(d);
		}

		/// <summary>
		/// The result depends on the flag given to useVolumeCorrection, which this class also
		/// forwards to the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCorrectedVolume()
		{
			return base.getCorrectedVolume();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getPureComponentFugacity(int i, bool b)
		{
			// The component index is passed on without a range check here.
			return base.getPureComponentFugacity(i, b);
		}

		/// <summary>
		/// The single-argument form passes only the index. Which default the base uses for the
		/// missing flag is decided there.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getPureComponentFugacity(int i)
		{
			return base.getPureComponentFugacity(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getMoleFraction()
		{
			return base.getMoleFraction();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getThermalConductivity(string str)
		{
			return base.getThermalConductivity(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getThermalConductivity()
		{
			return base.getThermalConductivity();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCp0()
		{
			return base.getCp0();
		}

		/// <summary>
		/// All six arguments, including the phase and the two doubles, reach the base in the order
		/// given.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcBij(int i1, int i2, PhaseInterface phaseinterface, double d1, double d2, int i3)
		{
			return base.calcBij(i1, i2, phaseinterface, d1, d2, i3);
		}

		/// <summary>
		/// The mixing rule object returned is the base's own instance, not a copy.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override EosMixingRulesInterface getMixingRule()
		{
			return base.getMixingRule();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FVVV()
		{
			return base.FVVV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override PhaseInterface getPhase()
		{
			return base.getPhase();
		}

		/// <summary>
		/// Changes the component count only through the base; this class keeps no count of its own
		/// that could fall out of step.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setNumberOfComponents(int i)
		{
			base.setNumberOfComponents(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdPdTVn()
		{
			return base.getdPdTVn();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getJouleThomsonCoefficient()
		{
			return base.getJouleThomsonCoefficient();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getJouleThomsonCoefficient(string str)
		{
			return base.getJouleThomsonCoefficient(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getMass()
		{
			return base.getMass();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double gb()
		{
			return base.gb();
		}

		/// <summary>
		/// molarVolume2 further down follows the same pattern, so both solvers return exactly what
		/// PhaseSolid computes for the same five inputs.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		
		public override double molarVolume(double d1, double d2, double d3, double d4, int i)
		{
			return base.molarVolume(d1, d2, d3, d4, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getViscosity(string str)
		{
			return base.getViscosity(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getViscosity()
		{
			return base.getViscosity();
		}

		/// <summary>
		/// The indexed getter and the array getter below both return what the base holds; the array
		/// is the base's reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override PhaseInterface getRefPhase(int i)
		{
			return base.getRefPhase(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override PhaseInterface[] getRefPhase()
		{
			return base.getRefPhase();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdVdVdV()
		{
			return base.dFdVdVdV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fv()
		{
			return base.fv();
		}

		/// <summary>
		/// Unlike the five-argument overload, this parameterless init does not set phaseTypeName.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void init()
		{
			base.init();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double gV()
		{
			return base.gV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getg()
		{
			return base.getg();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getHID()
		{
			return base.getHID();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getb(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.getb(pi, d1, d2, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double geta(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.geta(pi, d1, d2, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fb()
		{
			return base.fb();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getZ()
		{
			return base.getZ();
		}

		/// <summary>
		/// Lookup by name and, in the next overload, by index are both done by the base; a missing
		/// name or an out-of-range index is handled there, not here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override ComponentInterface getComponent(string str)
		{
			return base.getComponent(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override ComponentInterface getComponent(int i)
		{
			return base.getComponent(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getKappa()
		{
			return base.getKappa();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getOsmoticCoefficient(int i)
		{
			return base.getOsmoticCoefficient(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] getGradientVector()
		{
			return base.getGradientVector();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getMeanIonicActivity(int i1, int i2)
		{
			return base.getMeanIonicActivity(i1, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getInternalEnergy()
		{
			return base.getInternalEnergy();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdVdV()
		{
			return base.dFdVdV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getGresTP()
		{
			return base.getGresTP();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getF()
		{
			return base.getF();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getB()
		{
			return base.getB();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getA()
		{
			return base.getA();
		}

		/// <summary>
		/// Returns the base's component array reference; getcomponentArray and setComponentArray
		/// further down go through the base in the same way.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override ComponentInterface[] getComponents()
		{
			return base.getComponents();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getAntoineVaporPressure(double d)
		{
			return base.getAntoineVaporPressure(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcPressuredV()
		{
			return base.calcPressuredV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getGibbsEnergy()
		{
			return base.getGibbsEnergy();
		}

		/// <summary>
		/// Clearing the fluid affects only inherited state, since this class has no fields of its
		/// own to reset.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setEmptyFluid()
		{
			base.setEmptyFluid();
		}

		/// <summary>
		/// The argument order matches calcAi and calcAiT further down: index, phase, two doubles,
		/// then an integer, all forwarded unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcBi(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcBi(i1, pi, d1, d2, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdUdSdSVn()
		{
			return base.getdUdSdSVn();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcDiElectricConstantdT(double d)
		{
			return base.calcDiElectricConstantdT(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcATT(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcATT(pi, d1, d2, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdPdrho()
		{
			return base.getdPdrho();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getpH_old()
		{
			return base.getpH_old();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override string getMixingRuleName()
		{
			return base.getMixingRuleName();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getHresTP()
		{
			return base.getHresTP();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcAi(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAi(i1, pi, d1, d2, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getActivityCoefficient(int i1, int i2)
		{
			return base.getActivityCoefficient(i1, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getActivityCoefficient(int i)
		{
			return base.getActivityCoefficient(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdV()
		{
			return base.dFdV();
		}

		/// <summary>
		/// The flag is stored by the base and affects what getCorrectedVolume above returns.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		
		public override void useVolumeCorrection(bool b)
		{
			base.useVolumeCorrection(b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdT()
		{
			return base.dFdT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdN(int i)
		{
			return base.dFdN(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fVVV()
		{
			return base.fVVV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getWtFrac(int i)
		{
			return base.getWtFrac(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getWtFrac(string str)
		{
			return base.getWtFrac(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcAT(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcAT(pi, d1, d2, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcAT(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAT(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// The five arrays are passed by reference, so the base sees the caller's arrays, and any
		/// later change by the caller is visible to it.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setParams(PhaseInterface pi, double[][] darr1, double[][] darr2, double[][] darr3, string[][] strarr, double[][] darr4)
		{
			base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdUdVdVSn(PhaseInterface pi)
		{
			return base.getdUdVdVSn(pi);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double molarVolume2(double d1, double d2, double d3, double d4, int i)
		{
			return base.molarVolume2(d1, d2, d3, d4, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override string getThermoPropertyModelName()
		{
			return base.getThermoPropertyModelName();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCvres()
		{
			return base.getCvres();
		}

		/// <summary>
		/// The caller's array reference reaches the base as is; no copy is made here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setComponentArray(ComponentInterface[] ciarr)
		{
			base.setComponentArray(ciarr);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcAij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcAij(i1, i2, pi, d1, d2, i3);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getMixGibbsEnergy()
		{
			return base.getMixGibbsEnergy();
		}

		/// <summary>
		/// The init type set here is the one getInitType reads back, both through the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setInitType(int i)
		{
			base.setInitType(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getExessGibbsEnergy()
		{
			return base.getExessGibbsEnergy();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCv(string str)
		{
			return base.getCv(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCv()
		{
			return base.getCv();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getPressureRepulsive()
		{
			return base.getPressureRepulsive();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FDV()
		{
			return base.FDV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcAiT(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAiT(i1, pi, d1, d2, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCp(string str)
		{
			return base.getCp(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCp()
		{
			return base.getCp();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FDT()
		{
			return base.FDT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getInfiniteDiluteFugacity(i1, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getInfiniteDiluteFugacity(int i)
		{
			return base.getInfiniteDiluteFugacity(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] dFdxMatrix()
		{
			return base.dFdxMatrix();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setPhaseTypeName(string str)
		{
			base.setPhaseTypeName(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[][] dFdxdxMatrix()
		{
			return base.dFdxdxMatrix();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool hasComponent(string str)
		{
			return base.hasComponent(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getBi()
		{
			return base.getBi();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool isConstantPhaseVolume()
		{
			return base.isConstantPhaseVolume();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FBV()
		{
			return base.FBV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getEnthalpydT()
		{
			return base.getEnthalpydT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FBT()
		{
			return base.FBT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcf()
		{
			return base.calcf();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcg()
		{
			return base.calcg();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getEnthalpydP()
		{
			return base.getEnthalpydP();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdUdSVn()
		{
			return base.getdUdSVn();
		}

		/// <summary>
		/// The three-argument and two-argument overloads both add moles through the base, and
		/// neither checks the index here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void addMolesChemReac(int i, double d1, double d2)
		{
			base.addMolesChemReac(i, d1, d2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void addMolesChemReac(int i, double d)
		{
			base.addMolesChemReac(i, d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double Fn()
		{
			return base.Fn();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FBD()
		{
			return base.FBD();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FBB()
		{
			return base.FBB();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double gBV()
		{
			return base.gBV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcR()
		{
			return base.calcR();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getAresTV()
		{
			return base.getAresTV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override int getInitType()
		{
			return base.getInitType();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getAT()
		{
			return base.getAT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getActivityCoefficientSymetric(int i)
		{
			return base.getActivityCoefficientSymetric(i);
		}

		/// <summary>
		/// The amount goes to the base without a sign or range check in this override.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void addcomponent(double d)
		{
			base.addcomponent(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FV()
		{
			return base.FV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getWtFraction(SystemInterface si)
		{
			return base.getWtFraction(si);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FT()
		{
			return base.FT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcB(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcB(pi, d1, d2, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double gBB()
		{
			return base.gBB();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getSresTV()
		{
			return base.getSresTV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcA(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcA(pi, d1, d2, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcA(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcA(i1, pi, d1, d2, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getSresTP()
		{
			return base.getSresTP();
		}

		/// <summary>
		/// Normalization of mole fractions is done wholly in the base; this class adds no step
		/// before or after it.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void normalize()
		{
			base.normalize();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FD()
		{
			return base.FD();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FB()
		{
			return base.FB();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getpH()
		{
			return base.getpH();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcPressure()
		{
			return base.calcPressure();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCpres()
		{
			return base.getCpres();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getPseudoCriticalPressure()
		{
			return base.getPseudoCriticalPressure();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool hasPlusFraction()
		{
			return base.hasPlusFraction();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override ComponentInterface getComponentWithIndex(int i)
		{
			return base.getComponentWithIndex(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdPdVTn()
		{
			return base.getdPdVTn();
		}

		/// <summary>
		/// Pairs with isMixingRuleDefined near the top; the flag lives only in inherited state.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		
		public override void setMixingRuleDefined(bool b)
		{
			base.setMixingRuleDefined(b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcDiElectricConstantdTdT(double d)
		{
			return base.calcDiElectricConstantdTdT(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] getComposition(string str)
		{
			return base.getComposition(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] getMolarComposition()
		{
			return base.getMolarComposition();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getOsmoticCoefficientOfWater()
		{
			return base.getOsmoticCoefficientOfWater();
		}

		/// <summary>
		/// The GERG-2008 density, the AGA8 density further down and the GERG-2008 property array
		/// are all taken from the base unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getDensity_GERG2008()
		{
			return base.getDensity_GERG2008();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdNdV(int i)
		{
			return base.dFdNdV(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdNdT(int i)
		{
			return base.dFdNdT(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdNdN(int i1, int i2)
		{
			return base.dFdNdN(i1, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getExessGibbsEnergySymetric()
		{
			return base.getExessGibbsEnergySymetric();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getEnthalpy(string str)
		{
			return base.getEnthalpy(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FnV()
		{
			return base.FnV();
		}

		/// <summary>
		/// Obsolete makes the compiler warn any caller of this overload; the base implementation
		/// still runs.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Obsolete]
		public override double getConductivity(string str)
		{
			return base.getConductivity(str);
		}

		/// <summary>
		/// This parameterless overload carries the same Obsolete attribute, so calls to it also
		/// raise a compiler warning.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[Obsolete]
		public override double getConductivity()
		{
			return base.getConductivity();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getHresdP()
		{
			return base.getHresdP();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override PhysicalPropertiesInterface getPhysicalProperties()
		{
			return base.getPhysicalProperties();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FVV()
		{
			return base.FVV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[][] getdTVndSVnJaobiMatrix()
		{
			return base.getdTVndSVnJaobiMatrix();
		}

		/// <summary>
		/// The string reaches the base as given; whatever output or formatting follows is done
		/// there.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void displayInteractionCoefficients(string str)
		{
			base.displayInteractionCoefficients(str);
		}

		/// <summary>
		/// Properties are copied from the given phase by the base; this override neither checks the
		/// argument nor adds any fields to copy.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setProperties(PhaseInterface pi)
		{
			base.setProperties(pi);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override ComponentInterface[] getcomponentArray()
		{
			return base.getcomponentArray();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FnB()
		{
			return base.FnB();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getActivityCoefficientUnSymetric(int i)
		{
			return base.getActivityCoefficientUnSymetric(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double gVV()
		{
			return base.gVV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void initRefPhases(bool isGibbsMinimization, string phase)
		{
			// The phase string is passed as given, null included.
			base.initRefPhases(isGibbsMinimization, phase);
		}

		/// <summary>
		/// The one-argument overload passes only the flag; the existing comment on the two-argument
		/// overload covers the phase string.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void initRefPhases(bool isGibbsMinimization)
		{
			base.initRefPhases(isGibbsMinimization);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool hasTBPFraction()
		{
			return base.hasTBPFraction();
		}

		/// <summary>
		/// Resetting physical properties touches only inherited state; initPhysicalProperties and
		/// setPhysicalProperties also forward to the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void resetPhysicalProperties()
		{
			base.resetPhysicalProperties();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getEntropydT()
		{
			return base.getEntropydT();
		}

		/// <summary>
		/// The index and amount are forwarded with no bounds or sign check in this class.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		
		public override void addMoles(int i, double d)
		{
			base.addMoles(i, d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getEntropydP()
		{
			return base.getEntropydP();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getDensity_AGA8()
		{
			return base.getDensity_AGA8();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdUdVSn()
		{
			return base.getdUdVSn();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FTV()
		{
			return base.FTV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double FTT()
		{
			return base.FTT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getGamma()
		{
			return base.getGamma();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getTotalVolume()
		{
			return base.getTotalVolume();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double F()
		{
			return base.F();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdUdSdVn(PhaseInterface pi)
		{
			return base.getdUdSdVn(pi);
		}

		/// <summary>
		/// resetMixingRule, setMixingRule and setMixingRuleGEModel all pass their arguments
		/// straight to the base, so the selected rule is stored there.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void resetMixingRule(int i)
		{
			base.resetMixingRule(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getLogActivityCoefficient(int i1, int i2)
		{
			return base.getLogActivityCoefficient(i1, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setPressure(double d)
		{
			base.setPressure(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double calcDiElectricConstant(double d)
		{
			return base.calcDiElectricConstant(d);
		}

		/// <summary>
		/// The caller's array goes to the base by reference, with no length check against the
		/// component count in this override.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setMoleFractions(double[] darr)
		{
			base.setMoleFractions(darr);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getPseudoCriticalTemperature()
		{
			return base.getPseudoCriticalTemperature();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getVolume(string str)
		{
			return base.getVolume(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getVolume()
		{
			return base.getVolume();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getWtFractionOfWaxFormingComponents()
		{
			return base.getWtFractionOfWaxFormingComponents();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getHelmholtzEnergy()
		{
			return base.getHelmholtzEnergy();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setAttractiveTerm(int i)
		{
			base.setAttractiveTerm(i);
		}

		/// <summary>
		/// As with getPureComponentFugacity, the overload without the flag follows directly and
		/// leaves the default to the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getLogPureComponentFugacity(int i, bool b)
		{
			// The index goes on unchecked.
			return base.getLogPureComponentFugacity(i, b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getLogPureComponentFugacity(int i)
		{
			return base.getLogPureComponentFugacity(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getEntropy(string str)
		{
			return base.getEntropy(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getEntropy()
		{
			return base.getEntropy();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getATT()
		{
			return base.getATT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdTdV()
		{
			return base.dFdTdV();
		}

		/// <summary>
		/// The integer rule code goes to the base unchecked; getMixingRuleName and getMixingRule
		/// read back what the base then holds.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setMixingRule(int i)
		{
			base.setMixingRule(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getf_loc()
		{
			return base.getf_loc();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double dFdTdT()
		{
			return base.dFdTdT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fBV()
		{
			return base.fBV();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getLogInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getLogInfiniteDiluteFugacity(i1, i2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getLogInfiniteDiluteFugacity(int i)
		{
			return base.getLogInfiniteDiluteFugacity(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setMixingRuleGEModel(string str)
		{
			base.setMixingRuleGEModel(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fBB()
		{
			return base.fBB();
		}

		/// <summary>
		/// The flag reaches the base unchanged; any effect on the molar volume reported by
		/// getMolarVolume comes from the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		
		public override void calcMolarVolume(bool b)
		{
			base.calcMolarVolume(b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getTemperature()
		{
			return base.getTemperature();
		}

		/// <summary>
		/// All four arguments reach the base in order; the name is not looked up or checked here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void removeComponent(string str, double d1, double d2, int i)
		{
			base.removeComponent(str, d1, d2, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] groupTBPfractions()
		{
			return base.groupTBPfractions();
		}

		/// <summary>
		/// Both overloads of setPhysicalProperties forward to the base, the parameterless one with
		/// no argument added here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setPhysicalProperties(int i)
		{
			base.setPhysicalProperties(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setPhysicalProperties()
		{
			base.setPhysicalProperties();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] getProperties_GERG2008()
		{
			return base.getProperties_GERG2008();
		}

		/// <summary>
		/// Pairs with getTotalVolume; the value set here is stored only through the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setTotalVolume(double d)
		{
			base.setTotalVolume(d);
		}

		/// <summary>
		/// The unit string passes through unchanged; the parameterless overload below returns the
		/// base's default-unit density.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getDensity(string str)
		{
			return base.getDensity(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getDensity()
		{
			return base.getDensity();
		}

		/// <summary>
		/// Speed of sound comes from the base with no correction specific to this phase.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getSoundSpeed()
		{
			return base.getSoundSpeed();
		}

		/// <summary>
		/// The temperature derivative of density closes the set of density derivatives, all
		/// forwarded to PhaseSolid.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdrhodT()
		{
			return base.getdrhodT();
		}
	}
}
