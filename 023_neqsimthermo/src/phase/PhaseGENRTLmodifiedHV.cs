/*
 * Extends PhaseGENRTL into a GE-model phase whose component slots hold ComponentGENRTLmodifiedHV
 * objects, and which, when the type flag is 1, passes an extra DijT matrix into each component's
 * activity-coefficient call. The constructor used, or a later setParams call, sets that flag. The
 * six-argument constructor and setParams set it to 1, and the other constructors leave it at 0.
 * getExessGibbsEnergy adds up mole fraction times log gamma over the components and scales the sum
 * by R, temperature and phase moles. getGibbsEnergy and getHresTP instead sum the components'
 * stored fugacity results. setParams keeps the caller's arrays by reference, while setDijT copies
 * values into the matrix already held, and nearly every other member forwards unchanged to the
 * base class.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using IKVM.Attributes;
using IKVM.Runtime;
using neqsim.physicalProperties.physicalPropertySystem;
using neqsim.thermo;
using neqsim.thermo.component;
using neqsim.thermo.system;

namespace neqsim.thermo.phase
{
	/// <summary>
	/// A phase whose activity coefficients come from ComponentGENRTLmodifiedHV entries. The type
	/// field decides whether the component gamma call also receives DijT.
	/// </summary>
	[Implements(new string[] { "neqsim.thermo.phase.PhaseInterface" })]
	[Serializable]
	public class PhaseGENRTLmodifiedHV : PhaseGENRTL
	{
		private const long serialVersionUID = 1000L;

		// Extra interaction matrix that is handed to the component gamma call only when type is 1.
		// The six-argument constructor, setParams and setMixingRule replace the reference, and
		// setDijT overwrites its contents in place.
		internal double[][] DijT;

		// Selects the gamma overload in getExessGibbsEnergy: 0 uses the interface call without
		// DijT, and 1 uses the ComponentGENRTLmodifiedHV call with DijT. With any other value no
		// branch runs, the sum stays 0 and the method returns 0.
		internal int type;

		[LineNumberTable(new byte[] { 159, 191, 239, 39, 231, 90, 111, 103, 100, 121, 109, 109, 242, 61, 33, 235, 70 })]
		public PhaseGENRTLmodifiedHV(PhaseInterface phase, double[][] alpha, double[][] Dij, string[][] mixRule, double[][] intparam)
			: base(phase, alpha, Dij, mixRule, intparam)
		{
			type = 0;
			// The number of columns in alpha's first row sets the component count. The source
			// phase must therefore have at least alpha[0].Length components, or the loop below
			// indexes past its component array.
			base.componentArray = new ComponentGENRTLmodifiedHV[alpha[0].Length];
			type = 0;
			// Each slot is rebuilt from the source phase's component at the same index, copying
			// its name, total moles, moles in phase and component number. Only those four values
			// carry over into the new objects.
			for (int i = 0; i < alpha[0].Length; i++)
			{
				base.componentArray[i] = new ComponentGENRTLmodifiedHV(phase.getComponents()[i].getName(), phase.getComponents()[i].getNumberOfmoles(), phase.getComponents()[i].getNumberOfMolesInPhase(), phase.getComponents()[i].getComponentNumber());
			}
		}

		[LineNumberTable(new byte[]
		{
			80, 108, 103, 104, 116, 111, 63, 0, 42, 168,
			107, 116, 111, 63, 6, 42, 232, 58, 235, 75
		})]
		public override double getExessGibbsEnergy(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype)
		{
			// GE is a field, not a local, so every call resets it and leaves the latest sum behind
			// for other code reading that field.
			GE = 0.0;
			for (int i = 0; i < numberOfComponents; i++)
			{
				// The branch is checked per component, but type does not change inside the loop,
				// so all components use the same gamma overload in one call.
				if (type == 0)
				{
					// Mole fractions come from the phase argument's components, while gamma comes
					// from this object's own componentArray. Both arrays must line up index by
					// index for the sum to pair the right x with the right gamma.
					GE += phase.getComponents()[i].getx() * java.lang.Math.log(((ComponentGEInterface)base.componentArray[i]).getGamma(phase, numberOfComponents, temperature, pressure, phasetype, alpha, Dij, intparam, mixRule));
				}
				else if (type == 1)
				{
					GE += phase.getComponents()[i].getx() * java.lang.Math.log(((ComponentGENRTLmodifiedHV)base.componentArray[i]).getGamma(phase, numberOfComponents, temperature, pressure, phasetype, alpha, Dij, DijT, intparam, mixRule));
				}
			}
			// The result is R·T·n·Σ x_i ln γ_i, with T read from the phase argument rather than
			// the temperature parameter. For example, x = 0.5 and 0.5 with γ = 2 and 1 gives GE =
			// 0.5·ln 2 ≈ 0.347, which is then multiplied by R, T and the phase moles.
			return R * phase.getTemperature() * GE * phase.getNumberOfMolesInPhase();
		}

		[LineNumberTable(new byte[] { 24, 239, 14, 231, 115, 111, 103, 104, 100, 121, 109, 109, 242, 61, 33, 235, 70 })]
		public PhaseGENRTLmodifiedHV(PhaseInterface phase, double[][] alpha, double[][] Dij, double[][] DijT, string[][] mixRule, double[][] intparam)
			: base(phase, alpha, Dij, mixRule, intparam)
		{
			type = 0;
			base.componentArray = new ComponentGENRTLmodifiedHV[alpha[0].Length];
			// Setting type to 1 makes getExessGibbsEnergy use the gamma overload that takes DijT.
			// The reference is stored on the next line, so the caller's matrix and this phase
			// share the same array.
			type = 1;
			this.DijT = DijT;
			// As in the five-argument constructor, the count comes from alpha[0].Length and each
			// slot copies name, moles, moles in phase and number from the source phase's
			// component.
			for (int i = 0; i < alpha[0].Length; i++)
			{
				base.componentArray[i] = new ComponentGENRTLmodifiedHV(phase.getComponents()[i].getName(), phase.getComponents()[i].getNumberOfmoles(), phase.getComponents()[i].getNumberOfMolesInPhase(), phase.getComponents()[i].getComponentNumber());
			}
		}

		[LineNumberTable(new byte[] { 71, 100, 54, 169 })]
		public override void setDijT(double[][] DijT)
		{
			// Copies values into the matrix already held rather than replacing the reference, so
			// other holders of this.DijT see the new values. Every row copies DijT[0].Length
			// entries, so each destination row must already exist and be at least that long, and
			// the input may have no more rows than the held matrix.
			for (int i = 0; i < DijT.Length; i++)
			{
				Array.Copy(DijT[i], 0, this.DijT[i], 0, DijT[0].Length);
			}
		}

		public override void setProperties(PhaseInterface pi)
		{
			base.setProperties(pi);
		}

		public override double getNumberOfMolesInPhase()
		{
			return base.getNumberOfMolesInPhase();
		}

		public override ComponentInterface[] getComponents()
		{
			return base.getComponents();
		}

		public override ComponentInterface getComponent(int i)
		{
			return base.getComponent(i);
		}

		[LineNumberTable(new byte[] { 159, 174, 232, 56, 231, 73, 114 })]
		public PhaseGENRTLmodifiedHV()
		{
			type = 0;
			// The default constructor only sets type to 0 and asks the mixing-rule selector for
			// rule number 1. Interaction matrices and components are filled later, for example
			// through setMixingRule and addcomponent.
			mixRuleEos = mixSelect.getMixingRule(1);
		}

		[LineNumberTable(new byte[] { 40, 104, 104, 44, 129 })]
		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			// The base call runs first, then the slot at compNumber is overwritten. Whatever that
			// slot held before, it ends up as a ComponentGENRTLmodifiedHV built from the given
			// name, moles and number.
			base.addcomponent(molesInPhase);
			base.componentArray[compNumber] = new ComponentGENRTLmodifiedHV(componentName, moles, molesInPhase, compNumber);
		}

		[LineNumberTable(new byte[] { 48, 103, 113, 113, 113, 113, 113 })]
		public override void setMixingRule(int type)
		{
			// The base mixing rule is applied first so that mixSelect is set up before the HV
			// matrices are read from it. The assignments that follow then replace this phase's
			// alpha, Dij, DijT, intparam and mixRule.
			base.setMixingRule(type);
			// type is not changed here, so whether getExessGibbsEnergy passes DijT still depends
			// on the constructor or setParams call that ran before.
			DijT = mixSelect.getHVDijT();
			intparam = mixSelect.getSRKbinaryInteractionParameters();
			alpha = mixSelect.getHValpha();
			mixRule = mixSelect.getClassicOrHV();
			Dij = mixSelect.getHVDij();
		}

		public override void setParams(PhaseInterface phase, double[][] alpha, double[][] Dij, double[][] DijT, string[][] mixRule, double[][] intparam)
		{
			// Each array is stored by reference, so later changes the caller makes to these arrays
			// show up directly in this phase's calculations.
			this.mixRule = mixRule;
			this.alpha = alpha;
			this.Dij = Dij;
			// Calling setParams always switches the phase to the DijT-aware gamma path, even on an
			// object built with type 0.
			type = 1;
			this.DijT = DijT;
			this.intparam = intparam;
		}

		[LineNumberTable(new byte[] { 98, 102, 100, 97, 28, 205 })]
		public override double getGibbsEnergy()
		{
			double sum = 0.0;
			// Sums n_i·ln φ_i over the stored components, using each component's current log
			// fugacity coefficient. Those values must already be computed, because this method
			// only reads them.
			for (int i = 0; i < base.numberOfComponents; i++)
			{
				sum += getComponent(i).getNumberOfMolesInPhase() * getComponent(i).getLogFugacityCoefficient();
			}
			// G = R·T·(Σ n_i ln φ_i + n·ln P). For example, with n = 2 moles, all ln φ_i = 0 and P
			// = 1, both terms vanish and G is 0. At P = 10 the result is R·T·2·ln 10.
			return R * temperature * (sum + java.lang.Math.log(pressure) * base.numberOfMolesInPhase);
		}

		[LineNumberTable(new byte[] { 109, 102, 100, 61, 173 })]
		public override double getHresTP()
		{
			double sum = 0.0;
			for (int i = 0; i < base.numberOfComponents; i++)
			{
				// Subtracts n_i times each component's temperature derivative of its fugacity
				// term, so the sum carries the minus sign of H_res = −R·T²·Σ n_i ∂ln φ_i/∂T.
				sum -= getComponent(i).getNumberOfMolesInPhase() * getComponent(i).getdfugdt();
			}
			// Temperature and R come from the base fields. For example, a sum of −0.01 at T = 300
			// gives H_res = R·90000·(−0.01) = −900·R.
			return R * temperature * temperature * sum;
		}

		// From here through FnV, every override only calls the same member on the base class and
		// returns its result. These members behave exactly as in PhaseGENRTL, so any change to the
		// base applies to this phase too.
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

		public override ComponentInterface[] getcomponentArray()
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

		// Returns the base clone typed as Phase. cnu further down exposes the same call with an
		// object return type.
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

		public override PhysicalPropertiesInterface getPhysicalProperties()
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

		public override ComponentInterface getComponentWithIndex(int i)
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

		public override double getWtFraction(SystemInterface si)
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

		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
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

		public override ComponentInterface getComponent(string str)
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

		public override void setComponentArray(ComponentInterface[] ciarr)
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

		// Static method with an empty body that is marked as never inlined.
		[HideFromJava]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static void cnt()
		{
		}

		// Returns clone() as object, so callers see exactly the base clone result.
		[HideFromJava]
		[NameSig("clone", "()Lneqsim.thermo.phase.Phase;")]
		public object cnu()
		{
			return clone();
		}

		// The type initializer invokes PhaseGENRTL.cnq once, before this class is first used.
		[HideFromJava]
		static PhaseGENRTLmodifiedHV()
		{
			PhaseGENRTL.cnq();
		}

		// Serialization constructor that passes everything to the base serialization constructor.
		// Its own body restores nothing.
		[HideFromJava]
		protected PhaseGENRTLmodifiedHV(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
