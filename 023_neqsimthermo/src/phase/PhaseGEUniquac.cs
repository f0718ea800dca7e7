/*
 * Computes the excess Gibbs energy of a phase by summing each component's mole fraction times the
 * log of its activity coefficient. Each component is a ComponentGEUniquac that returns its gamma
 * from four parameter tables (alpha, Dij, intparam, mixRule) held by this phase. The five-argument
 * getExessGibbsEnergy must run first, because it refreshes the dimensionless GE field that
 * getGibbsEnergy and the no-argument getExessGibbsEnergy read. Almost every other override passes
 * straight through to PhaseGE.
 */
using System;

namespace neqsim.thermo.phase;

[Serializable]
public class PhaseGEUniquac : PhaseGE
{
	private const long serialVersionUID = 1000L;

	/// <summary>
	/// The length of the first row sets how many components the parameterised constructor builds.
	/// For example, a 3×3 table gives three components. The constructor stores the caller's array
	/// reference, not a copy, so later edits to that array reach every getGamma call.
	/// </summary>
	internal double[][] alpha;

	/// <summary>
	/// Stored by reference like alpha and passed unchanged to each component's getGamma. Only the
	/// parameterised constructor assigns it, so it stays null after the default constructor.
	/// </summary>
	internal string[][] mixRule;

	/// <summary>
	/// Passed to getGamma alongside the other tables. Only the parameterised constructor assigns
	/// it, so it is null after the default or serialization constructor.
	/// </summary>
	internal double[][] intparam;

	/// <summary>
	/// A matrix forwarded to getGamma with alpha. The caller's array is kept by reference, so it
	/// must stay at least as large as the component count used in the sum.
	/// </summary>
	internal double[][] Dij;

	/// <summary>
	/// Holds the dimensionless sum x_i·ln(gamma_i) from the last five-argument getExessGibbsEnergy
	/// call. It is 0.0 until that call, and later changes to temperature, pressure or composition
	/// leave it stale.
	/// </summary>
	internal double GE;

	/// <summary>
	/// Pure forwarder to PhaseGE. The index must lie within the component array, which has 100
	/// slots after the default constructor and exactly alpha[0].Length after the parameterised one.
	/// </summary>
	public override neqsim.thermo.component.ComponentInterface getComponent(int i)
	{
		return base.getComponent(i);
	}

	/// <summary>
	/// The excess-energy sum does not consult this count. It loops over its own numberOfComponents
	/// argument instead.
	/// </summary>
	public override int getNumberOfComponents()
	{
		return base.getNumberOfComponents();
	}

	/// <summary>
	/// Gives room for 100 components that addcomponent fills one slot at a time. A compNumber of
	/// 100 or more throws IndexOutOfRangeException. The parameter tables stay null, so
	/// getExessGibbsEnergy hands null tables to getGamma.
	/// </summary>
	public PhaseGEUniquac()
	{
		GE = 0.0;
		this.componentArray = new neqsim.thermo.component.ComponentGEInterface[100];
	}

	/// <summary>
	/// Copies name, total moles, moles in phase and component number from each of the first
	/// alpha[0].Length components of the source phase. The source phase must have at least that
	/// many, or indexing getComponents() fails.
	/// </summary>
	public PhaseGEUniquac(PhaseInterface phase, double[][] alpha, double[][] Dij, string[][] mixRule, double[][] intparam)
	{
		GE = 0.0;
		// Sized exactly to the component count. Unlike the default constructor, it leaves no spare
		// slots for later addcomponent calls beyond that count.
		this.componentArray = new neqsim.thermo.component.ComponentGEUniquac[alpha[0].Length];
		this.mixRule = mixRule;
		this.alpha = alpha;
		this.Dij = Dij;
		this.intparam = intparam;
		// For example, a 2×2 alpha runs j = 0 and 1. That builds two components and raises
		// numberOfComponents by two from its starting value.
		for (int j = 0; j < alpha[0].Length; j++)
		{
			// Incremented once per built component. This keeps the inherited count in step with
			// the filled slots.
			this.numberOfComponents++;
			// Components go in position order j, while each keeps the source's own component
			// number. The sum later pairs phase.getComponents()[i] with componentArray[i], so both
			// arrays must list components in the same order.
			this.componentArray[j] = new neqsim.thermo.component.ComponentGEUniquac(phase.getComponents()[j].getName(), phase.getComponents()[j].getNumberOfmoles(), phase.getComponents()[j].getNumberOfMolesInPhase(), phase.getComponents()[j].getComponentNumber());
		}
	}

	/// <summary>
	/// PhaseGE's bookkeeping for molesInPhase runs first. Then the slot at compNumber is replaced
	/// by a UNIQUAC component. Reusing a compNumber overwrites the earlier component rather than
	/// adding one.
	/// </summary>
	public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
	{
		base.addcomponent(molesInPhase);
		this.componentArray[compNumber] = new neqsim.thermo.component.ComponentGEUniquac(componentName, moles, molesInPhase, compNumber);
	}

	/// <summary>
	/// Forwards the mixing-rule type to PhaseGE only. This override sets none of the parameter
	/// tables held here.
	/// </summary>
	public override void setMixingRule(int type)
	{
		base.setMixingRule(type);
	}

	/// <summary>
	/// Initialisation is left to PhaseGE. It does not recompute GE, so the five-argument
	/// getExessGibbsEnergy is still needed afterwards.
	/// </summary>
	public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
	{
		base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
	}

	/// <summary>
	/// Resets GE, then adds x_i·ln(gamma_i) for i below the numberOfComponents argument. Mole
	/// fractions come from the passed phase, while gamma comes from this phase's own component at
	/// the same index. A count larger than either array throws IndexOutOfRangeException.
	/// </summary>
	public override double getExessGibbsEnergy(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype)
	{
		GE = 0.0;
		for (int i = 0; i < numberOfComponents; i++)
		{
			// Each component must implement ComponentGEInterface, or the cast throws
			// InvalidCastException. A gamma of 0 gives ln = -Infinity and a negative gamma gives
			// NaN, and either value carries into GE and the result.
			GE += phase.getComponents()[i].getx() * Math.Log(((neqsim.thermo.component.ComponentGEInterface)this.componentArray[i]).getGamma(phase, numberOfComponents, temperature, pressure, phasetype, alpha, Dij, intparam, mixRule));
		}
		// R = 8.3144621 is the gas constant in J/(mol·K). The field GE stays dimensionless, and only
		// this return value is scaled by R·T·n. For example, x = 0.5/0.5 with gamma = 2/1 gives GE
		// = 0.5·ln 2 ≈ 0.3466. At T = 300 and n = 1 mol, the result is 8.3144621·300·0.3466 ≈
		// 864.5.
		return R * temperature * this.numberOfMolesInPhase * GE;
	}

	/// <summary>
	/// Reads the stored GE with the temperature, pressure and numberOfMolesInPhase fields at call
	/// time. With GE = 0.3466, T = 300, n = 1 and P = 10, it gives 8.3144621·300·(0.3466 + ln 10 ≈
	/// 2.6492) ≈ 6608. At P = 1 the log term vanishes, leaving ≈ 864.5. A pressure of 0 or below
	/// makes the log -Infinity or NaN.
	/// </summary>
	public override double getGibbsEnergy()
	{
		return R * temperature * this.numberOfMolesInPhase * (GE + Math.Log(pressure));
	}

	/// <summary>
	/// Returns the unscaled dimensionless GE, not R·T·n·GE as the five-argument overload does. It
	/// gives 0.0 if that overload has never run.
	/// </summary>
	public override double getExessGibbsEnergy()
	{
		return GE;
	}

	public override double getdPdTVn()
	{
		return base.getdPdTVn();
	}

	public override double getPseudoCriticalPressure()
	{
		return base.getPseudoCriticalPressure();
	}

	public override double FVV()
	{
		return base.FVV();
	}

	public override double getDensity(string str)
	{
		return base.getDensity(str);
	}

	public override double getAiT()
	{
		return base.getAiT();
	}

	public override double getSresTV()
	{
		return base.getSresTV();
	}

	public override double FnB()
	{
		return base.FnB();
	}

	public override double getThermalConductivity(string str)
	{
		return base.getThermalConductivity(str);
	}

	public override double getThermalConductivity()
	{
		return base.getThermalConductivity();
	}

	/// <summary>
	/// Passes the tables to PhaseGE. This override assigns none of this class's alpha, Dij, mixRule
	/// or intparam fields, so getExessGibbsEnergy keeps using the tables set by the constructor.
	/// </summary>
	public override void setParams(PhaseInterface pi, double[][] darr1, double[][] darr2, double[][] darr3, string[][] strarr, double[][] darr4)
	{
		base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
	}

	public override double getDensity_AGA8()
	{
		return base.getDensity_AGA8();
	}

	public override double getSresTP()
	{
		return base.getSresTP();
	}

	public override void init()
	{
		base.init();
	}

	public override double getMoleFraction()
	{
		return base.getMoleFraction();
	}

	public override double getGresTP()
	{
		return base.getGresTP();
	}

	public override bool hasComponent(string str)
	{
		return base.hasComponent(str);
	}

	public override double getg()
	{
		return base.getg();
	}

	public override void removeComponent(string str, double d1, double d2, int i)
	{
		base.removeComponent(str, d1, d2, i);
	}

	public override double getPureComponentFugacity(int i, bool b)
	{
		return base.getPureComponentFugacity(i, b);
	}

	public override double getPureComponentFugacity(int i)
	{
		return base.getPureComponentFugacity(i);
	}

	public override double getb(PhaseInterface pi, double d1, double d2, int i)
	{
		return base.getb(pi, d1, d2, i);
	}

	public override double geta(PhaseInterface pi, double d1, double d2, int i)
	{
		return base.geta(pi, d1, d2, i);
	}

	public override neqsim.thermo.component.ComponentInterface[] getcomponentArray()
	{
		return base.getcomponentArray();
	}

	public override double getActivityCoefficientUnSymetric(int i)
	{
		return base.getActivityCoefficientUnSymetric(i);
	}

	[Obsolete]
	public override double getConductivity(string str)
	{
		return base.getConductivity(str);
	}

	[Obsolete]
	public override double getConductivity()
	{
		return base.getConductivity();
	}

	public override double getHresdP()
	{
		return base.getHresdP();
	}

	public override double Fn()
	{
		return base.Fn();
	}

	public override double getMolalMeanIonicActivity(int i1, int i2)
	{
		return base.getMolalMeanIonicActivity(i1, i2);
	}

	/// <summary>
	/// Whatever PhaseGE.clone produces is returned as is. Nothing here copies the parameter tables
	/// or GE separately.
	/// </summary>
	public override Phase clone()
	{
		return base.clone();
	}

	public override void setNumberOfComponents(int i)
	{
		base.setNumberOfComponents(i);
	}

	public override double dFdT()
	{
		return base.dFdT();
	}

	public override void normalize()
	{
		base.normalize();
	}

	public override double dFdV()
	{
		return base.dFdV();
	}

	public override double getB()
	{
		return base.getB();
	}

	public override double getActivityCoefficient(int i1, int i2)
	{
		return base.getActivityCoefficient(i1, i2);
	}

	public override double getA()
	{
		return base.getA();
	}

	public override double FTV()
	{
		return base.FTV();
	}

	public override void setConstantPhaseVolume(bool b)
	{
		base.setConstantPhaseVolume(b);
	}

	public override double getHelmholtzEnergy()
	{
		return base.getHelmholtzEnergy();
	}

	public override neqsim.physicalProperties.physicalPropertySystem.PhysicalPropertiesInterface getPhysicalProperties()
	{
		return base.getPhysicalProperties();
	}

	public override double FTT()
	{
		return base.FTT();
	}

	public override double getTotalVolume()
	{
		return base.getTotalVolume();
	}

	public override void setTotalVolume(double d)
	{
		base.setTotalVolume(d);
	}

	public override double FV()
	{
		return base.FV();
	}

	public override neqsim.thermo.component.ComponentInterface[] getComponents()
	{
		return base.getComponents();
	}

	/// <summary>
	/// Comes from PhaseGE and does not use the per-component gamma values summed into GE here.
	/// </summary>
	public override double getGamma()
	{
		return base.getGamma();
	}

	public override void setMixingRuleDefined(bool b)
	{
		base.setMixingRuleDefined(b);
	}

	public override double fVV()
	{
		return base.fVV();
	}

	public override double FT()
	{
		return base.FT();
	}

	public override void initRefPhases(bool b, string str)
	{
		base.initRefPhases(b, str);
	}

	public override void initRefPhases(bool b)
	{
		base.initRefPhases(b);
	}

	public override double getJouleThomsonCoefficient(string str)
	{
		return base.getJouleThomsonCoefficient(str);
	}

	public override double getCv(string str)
	{
		return base.getCv(str);
	}

	/// <summary>
	/// getGibbsEnergy reads the pressure field when called, but GE keeps the value from the last
	/// excess-energy calculation. Changing pressure here does not recompute it.
	/// </summary>
	public override void setPressure(double d)
	{
		base.setPressure(d);
	}

	public override PhaseInterface getPhase()
	{
		return base.getPhase();
	}

	public override double getCp(string str)
	{
		return base.getCp(str);
	}

	public override double FD()
	{
		return base.FD();
	}

	public override double[] getMolarComposition()
	{
		return base.getMolarComposition();
	}

	public override void addMolesChemReac(int i, double d1, double d2)
	{
		base.addMolesChemReac(i, d1, d2);
	}

	public override void addMolesChemReac(int i, double d)
	{
		base.addMolesChemReac(i, d);
	}

	public override double FB()
	{
		return base.FB();
	}

	public override double calcAij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
	{
		return base.calcAij(i1, i2, pi, d1, d2, i3);
	}

	public override double gBV()
	{
		return base.gBV();
	}

	public override double getCp0()
	{
		return base.getCp0();
	}

	public override double getMass()
	{
		return base.getMass();
	}

	public override double getPressure()
	{
		return base.getPressure();
	}

	public override double calcAiT(int i1, PhaseInterface pi, double d1, double d2, int i2)
	{
		return base.calcAiT(i1, pi, d1, d2, i2);
	}

	public override double gBB()
	{
		return base.gBB();
	}

	public override double getTemperature()
	{
		return base.getTemperature();
	}

	public override void useVolumeCorrection(bool b)
	{
		base.useVolumeCorrection(b);
	}

	/// <summary>
	/// As with setPressure, a new temperature reaches getGibbsEnergy directly while GE stays as
	/// last computed. Calling the five-argument getExessGibbsEnergy again brings the two back in
	/// line.
	/// </summary>
	public override void setTemperature(double d)
	{
		base.setTemperature(d);
	}

	public override double calcDiElectricConstant(double d)
	{
		return base.calcDiElectricConstant(d);
	}

	public override double getBi()
	{
		return base.getBi();
	}

	public override void setPhysicalPropertyType(int i)
	{
		base.setPhysicalPropertyType(i);
	}

	public override double getLogInfiniteDiluteFugacity(int i1, int i2)
	{
		return base.getLogInfiniteDiluteFugacity(i1, i2);
	}

	public override double getLogInfiniteDiluteFugacity(int i)
	{
		return base.getLogInfiniteDiluteFugacity(i);
	}

	public override string getPhaseTypeName()
	{
		return base.getPhaseTypeName();
	}

	public override double gb()
	{
		return base.gb();
	}

	public override double getMixGibbsEnergy()
	{
		return base.getMixGibbsEnergy();
	}

	public override void resetPhysicalProperties()
	{
		base.resetPhysicalProperties();
	}

	public override double getFugacity(string str)
	{
		return base.getFugacity(str);
	}

	public override double getFugacity(int i)
	{
		return base.getFugacity(i);
	}

	public override void calcMolarVolume(bool b)
	{
		base.calcMolarVolume(b);
	}

	public override double fv()
	{
		return base.fv();
	}

	public override double gV()
	{
		return base.gV();
	}

	public override double getInternalEnergy()
	{
		return base.getInternalEnergy();
	}

	public override double getLogActivityCoefficient(int i1, int i2)
	{
		return base.getLogActivityCoefficient(i1, i2);
	}

	public override neqsim.thermo.component.ComponentInterface getComponentWithIndex(int i)
	{
		return base.getComponentWithIndex(i);
	}

	public override double getHID()
	{
		return base.getHID();
	}

	public override bool isMixingRuleDefined()
	{
		return base.isMixingRuleDefined();
	}

	public override void setAttractiveTerm(int i)
	{
		base.setAttractiveTerm(i);
	}

	public override double fb()
	{
		return base.fb();
	}

	public override double getKappa()
	{
		return base.getKappa();
	}

	public override double getHresTP()
	{
		return base.getHresTP();
	}

	public override double getAT()
	{
		return base.getAT();
	}

	public override void setMolarVolume(double d)
	{
		base.setMolarVolume(d);
	}

	public override double FDV()
	{
		return base.FDV();
	}

	public override double FDT()
	{
		return base.FDT();
	}

	public override void initPhysicalProperties(string str)
	{
		base.initPhysicalProperties(str);
	}

	public override void initPhysicalProperties()
	{
		base.initPhysicalProperties();
	}

	public override double getpH_old()
	{
		return base.getpH_old();
	}

	public override double getInfiniteDiluteFugacity(int i1, int i2)
	{
		return base.getInfiniteDiluteFugacity(i1, i2);
	}

	public override double getInfiniteDiluteFugacity(int i)
	{
		return base.getInfiniteDiluteFugacity(i);
	}

	public override double[] getComposition(string str)
	{
		return base.getComposition(str);
	}

	public override double getpH()
	{
		return base.getpH();
	}

	public override double[] groupTBPfractions()
	{
		return base.groupTBPfractions();
	}

	public override double[] getProperties_GERG2008()
	{
		return base.getProperties_GERG2008();
	}

	public override double dFdVdV()
	{
		return base.dFdVdV();
	}

	public override double getOsmoticCoefficient(int i)
	{
		return base.getOsmoticCoefficient(i);
	}

	public override string getThermoPropertyModelName()
	{
		return base.getThermoPropertyModelName();
	}

	public override double calcBi(int i1, PhaseInterface pi, double d1, double d2, int i2)
	{
		return base.calcBi(i1, pi, d1, d2, i2);
	}

	public override double getWtFraction(neqsim.thermo.system.SystemInterface si)
	{
		return base.getWtFraction(si);
	}

	public override double gVV()
	{
		return base.gVV();
	}

	public override double getMeanIonicActivity(int i1, int i2)
	{
		return base.getMeanIonicActivity(i1, i2);
	}

	public override void setMoleFractions(double[] darr)
	{
		base.setMoleFractions(darr);
	}

	public override bool isConstantPhaseVolume()
	{
		return base.isConstantPhaseVolume();
	}

	public override void setProperties(PhaseInterface pi)
	{
		base.setProperties(pi);
	}

	public override void addMoles(int i, double d)
	{
		base.addMoles(i, d);
	}

	public override double calcBij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
	{
		return base.calcBij(i1, i2, pi, d1, d2, i3);
	}

	public override double getEnthalpy(string str)
	{
		return base.getEnthalpy(str);
	}

	public override double calcDiElectricConstantdT(double d)
	{
		return base.calcDiElectricConstantdT(d);
	}

	/// <summary>
	/// Comes entirely from PhaseGE and not from the GE field summed in this class.
	/// </summary>
	public override double getExessGibbsEnergySymetric()
	{
		return base.getExessGibbsEnergySymetric();
	}

	public override double getdrhodT()
	{
		return base.getdrhodT();
	}

	public override double calcAi(int i1, PhaseInterface pi, double d1, double d2, int i2)
	{
		return base.calcAi(i1, pi, d1, d2, i2);
	}

	public override void setInitType(int i)
	{
		base.setInitType(i);
	}

	public override double getdrhodP()
	{
		return base.getdrhodP();
	}

	public override double getdrhodN()
	{
		return base.getdrhodN();
	}

	public override double FBT()
	{
		return base.FBT();
	}

	public override double FBV()
	{
		return base.FBV();
	}

	public override double getAntoineVaporPressure(double d)
	{
		return base.getAntoineVaporPressure(d);
	}

	public override double getEnthalpydT()
	{
		return base.getEnthalpydT();
	}

	public override void setEmptyFluid()
	{
		base.setEmptyFluid();
	}

	public override void setPhysicalProperties(int i)
	{
		base.setPhysicalProperties(i);
	}

	public override void setPhysicalProperties()
	{
		base.setPhysicalProperties();
	}

	public override double getEnthalpydP()
	{
		return base.getEnthalpydP();
	}

	public override double getCvres()
	{
		return base.getCvres();
	}

	/// <summary>
	/// The R·T·n scaling in both Gibbs-energy methods reads the numberOfMolesInPhase field
	/// directly, so it does not go through this getter.
	/// </summary>
	public override double getNumberOfMolesInPhase()
	{
		return base.getNumberOfMolesInPhase();
	}

	public override double calcAT(int i1, PhaseInterface pi, double d1, double d2, int i2)
	{
		return base.calcAT(i1, pi, d1, d2, i2);
	}

	public override void setPhaseTypeName(string str)
	{
		base.setPhaseTypeName(str);
	}

	public override double FBD()
	{
		return base.FBD();
	}

	public override void setMixingRuleGEModel(string str)
	{
		base.setMixingRuleGEModel(str);
	}

	public override int getInitType()
	{
		return base.getInitType();
	}

	public override double FBB()
	{
		return base.FBB();
	}

	public override double calcDiElectricConstantdTdT(double d)
	{
		return base.calcDiElectricConstantdTdT(d);
	}

	public override double getCpres()
	{
		return base.getCpres();
	}

	public override double getWtFrac(int i)
	{
		return base.getWtFrac(i);
	}

	public override double getWtFrac(string str)
	{
		return base.getWtFrac(str);
	}

	public override double getATT()
	{
		return base.getATT();
	}

	public override double getLogPureComponentFugacity(int i, bool b)
	{
		return base.getLogPureComponentFugacity(i, b);
	}

	public override double getLogPureComponentFugacity(int i)
	{
		return base.getLogPureComponentFugacity(i);
	}

	public override double dFdTdV()
	{
		return base.dFdTdV();
	}

	public override void setRefPhase(int i, PhaseInterface pi)
	{
		base.setRefPhase(i, pi);
	}

	public override void setRefPhase(PhaseInterface[] piarr)
	{
		base.setRefPhase(piarr);
	}

	public override double dFdTdT()
	{
		return base.dFdTdT();
	}

	public override double getWtFractionOfWaxFormingComponents()
	{
		return base.getWtFractionOfWaxFormingComponents();
	}

	public override void addcomponent(double d)
	{
		base.addcomponent(d);
	}

	public override double getFlowRate(string str)
	{
		return base.getFlowRate(str);
	}

	public override double getVolume(string str)
	{
		return base.getVolume(str);
	}

	public override double getVolume()
	{
		return base.getVolume();
	}

	public override bool hasPlusFraction()
	{
		return base.hasPlusFraction();
	}

	public override PhaseInterface getRefPhase(int i)
	{
		return base.getRefPhase(i);
	}

	public override PhaseInterface[] getRefPhase()
	{
		return base.getRefPhase();
	}

	public override double calcR()
	{
		return base.calcR();
	}

	public override double getdPdrho()
	{
		return base.getdPdrho();
	}

	public override double fBV()
	{
		return base.fBV();
	}

	public override neqsim.thermo.component.ComponentInterface getComponent(string str)
	{
		return base.getComponent(str);
	}

	public override double getDensity_GERG2008()
	{
		return base.getDensity_GERG2008();
	}

	public override double getdPdVTn()
	{
		return base.getdPdVTn();
	}

	public override double getEntropydT()
	{
		return base.getEntropydT();
	}

	public override double getEntropydP()
	{
		return base.getEntropydP();
	}

	public override double calcB(PhaseInterface pi, double d1, double d2, int i)
	{
		return base.calcB(pi, d1, d2, i);
	}

	public override double getViscosity(string str)
	{
		return base.getViscosity(str);
	}

	public override double getViscosity()
	{
		return base.getViscosity();
	}

	public override double calcA(int i1, PhaseInterface pi, double d1, double d2, int i2)
	{
		return base.calcA(i1, pi, d1, d2, i2);
	}

	public override double calcA(PhaseInterface pi, double d1, double d2, int i)
	{
		return base.calcA(pi, d1, d2, i);
	}

	public override double getEntropy(string str)
	{
		return base.getEntropy(str);
	}

	public override double getPseudoCriticalTemperature()
	{
		return base.getPseudoCriticalTemperature();
	}

	public override double fBB()
	{
		return base.fBB();
	}

	public override double getCorrectedVolume()
	{
		return base.getCorrectedVolume();
	}

	/// <summary>
	/// Any replacement array must hold ComponentGEInterface entries in the same order as the phase
	/// passed to getExessGibbsEnergy, or the cast or the pairing there breaks.
	/// </summary>
	public override void setComponentArray(neqsim.thermo.component.ComponentInterface[] ciarr)
	{
		base.setComponentArray(ciarr);
	}

	public override bool hasTBPFraction()
	{
		return base.hasTBPFraction();
	}

	public override double getOsmoticCoefficientOfWater()
	{
		return base.getOsmoticCoefficientOfWater();
	}

	public override double FnV()
	{
		return base.FnV();
	}

	// IKVM's class-initialisation trigger and deserialization constructor, as PhaseGEUniquac's
	// siblings have them; PhaseGEUniquacmodifiedHV calls both.
	public static void cop()
	{
	}

	/// <summary>
	/// The body assigns no field of this class. After this constructor, alpha, Dij, mixRule and
	/// intparam are null and GE is 0.0 until something sets them.
	/// </summary>
	protected PhaseGEUniquac(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		: base(info, context)
	{
	}
}
