using System;

using neqsim.physicalProperties.physicalPropertySystem;

using neqsim.thermo.component;

using neqsim.thermo.system;

namespace neqsim.thermo.phase
{


	/// <summary>
	/// Implementation of the amendment of the Pitzer model.
	/// </summary>
	///  <seealso cref= PhaseInterface </seealso>
	///  <seealso cref= Phase </seealso>
	///  <seealso cref= PhaseGE </seealso>
	[Serializable]
	public class PhaseDuanSun : PhaseGE
	{
		/// <summary>
		/// Differs from PhaseGE only in component creation, the mixing-rule parameter arrays, and
		/// the excess and total Gibbs energy; every other override forwards to the base unchanged.
		/// </summary>
		private const long serialVersionUID = 1000;
		/// <summary>
		/// NRTL alpha values taken from the mixing rule in setMixingRule; null until then.
		/// </summary>
		internal double[][] alpha;
		internal string[][] mixRule;
		internal double[][] intparam;
		/// <summary>
		/// NRTL Dij values taken from the mixing rule in setMixingRule; null until then.
		/// </summary>
		internal double[][] Dij;
		internal double GE;
		public PhaseDuanSun()
		{

			// Starts at zero so the cached getters return a defined value before any excess Gibbs
			// calculation has run.
			GE = 0;
		}
		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			base.addcomponent(molesInPhase);
			// The base call receives only molesInPhase. This slot is then filled with a
			// ComponentGeDuanSun, the type getExessGibbsEnergy casts each entry to. compNumber
			// must lie inside componentArray.
			this.componentArray[compNumber] = new ComponentGeDuanSun(componentName, moles, molesInPhase, compNumber);
		}
		public override void setMixingRule(int type)
		{
			base.setMixingRule(type);
			// Fetched only after base.setMixingRule(type) has run. setAlpha and setDij write into
			// these arrays, so both fail until this method has been called.
			alpha = mixSelect.getNRTLalpha();
			Dij = mixSelect.getNRTLDij();
		}
		public override void setAlpha(double[][] alpha)
		{
			for (int i = 0; i < alpha.Length; i++)
			{
				// Copies into the existing rows instead of replacing the array, so the array
				// fetched in setMixingRule stays the one in use. setMixingRule must have run
				// first, or this.alpha is null. Each row copies alpha[0].Length values, so every
				// incoming row needs at least that length and every target row room for it, or
				// Array.Copy throws ArgumentException. The incoming array must not have more rows
				// than this.alpha.
				Array.Copy(alpha[i], 0, this.alpha[i], 0, alpha[0].Length);
			}
		}
		public override void setDij(double[][] Dij)
		{
			for (int i = 0; i < Dij.Length; i++)
			{
				// Same rules as setAlpha: setMixingRule must run first, the row length is set by
				// Dij[0], and the incoming array may have no more rows than this.Dij holds.
				Array.Copy(Dij[i], 0, this.Dij[i], 0, Dij[0].Length);
			}
		}
		/// <summary>
		/// Computes the excess Gibbs energy from per-component gamma values at the ionic strength
		/// found below. Pressure and phasetype are only passed on to getGammaPitzer.
		/// numberOfComponents bounds both loops and must not exceed the component count of either
		/// the phase argument or this object.
		/// </summary>
		public override double getExessGibbsEnergy(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype)
		{
			// GE is a field, reset here and then read by getGibbsEnergy and by the parameterless
			// getExessGibbsEnergy. Those return results from the most recent call of this method,
			// not from the current composition.
			GE = 0.0;
			double IS = 0.0;
			int i = 0;
			for (; i < numberOfComponents; i++)
			{
				// Only ions add to IS. With no ion in the phase, IS stays 0.0 and the water lookup
				// never runs, so a salt-free phase needs no water component.
				if (phase.getComponents()[i].isIsIon())
				{
					// Adds this ion's moles per unit mass of water, that is its molality, to IS.
					// Each ion counts once with weight one, and its charge is not used. Example:
					// 55.51 mol water with a molar mass of 0.018015 per mole is 1.0 in mass units,
					// so 1 mol Na+ and 1 mol Cl- give IS = 2.0. The phase must hold a component
					// named "water". If the water moles are zero, the division gives positive
					// infinity for a nonzero ion amount and NaN for a zero one, and that value
					// goes on into every gamma call.
					IS = IS + phase.getComponents()[i].getNumberOfMolesInPhase() / (phase.getComponent("water").getNumberOfMolesInPhase() * phase.getComponent("water").getMolarMass());
				}
			}

			// This loop must come after the ionic-strength loop, because every getGammaPitzer call
			// gets the finished IS. Merging the loops would pass partial sums.
			for (i = 0; i < numberOfComponents; i++)
			{
				// GE becomes the mole-fraction-weighted sum of ln gamma, a dimensionless per-mole
				// value. Mole fractions come from the phase passed in, but gamma comes from this
				// object's componentArray, so index i must name the same component in both. Every
				// entry must be a ComponentGeDuanSun, as addcomponent creates, or the cast throws
				// InvalidCastException. A gamma of zero gives negative infinity and a negative one
				// gives NaN. Example: x = 0.9 with gamma = 1.0 and x = 0.1 with gamma = 0.5 give
				// GE = 0.1 * ln 0.5 = -0.0693.
				GE = GE + phase.getComponents()[i].getx() * Math.Log(((ComponentGeDuanSun)componentArray[i]).getGammaPitzer(phase, numberOfComponents, temperature, pressure, phasetype, IS));
			}

			// R = 8.3144621 is the gas constant in J/(mol K). The result is R*T*n*GE, scaled by this
			// object's mole count rather than that of the phase argument, while the field GE keeps
			// the unscaled sum. Example: T = 298.15 K, n = 1 mol and GE = -0.0693 give about
			// -171.8 J.
			return R * temperature * numberOfMolesInPhase * GE;
		}
		public override double getGibbsEnergy()
		{
			// Uses the cached GE from the last getExessGibbsEnergy(phase, ...) call, or 0 if none
			// has run yet, plus ln of the pressure, with the same R*T*n scaling. A pressure of
			// zero gives negative infinity and a negative one gives NaN. Example: GE = -0.0693, P
			// = 1, T = 298.15 K and n = 1 mol give about -171.8 J, since ln 1 = 0.
			return R * temperature * numberOfMolesInPhase * (GE + Math.Log(pressure));
		}
		public override double getExessGibbsEnergy()
		{
			// Returns the unscaled dimensionless sum, unlike the overload above, which returns
			// R*T*n times it; the two values are not interchangeable.
			return GE;
		}

		/// <summary>
		/// getdPdTVn.
		/// </summary>
		public override double getdPdTVn()
		{
			// This and each override that follows only forwards to PhaseGE with the same arguments
			// and adds no behaviour of its own.
			return base.getdPdTVn();
		}

		/// <summary>
		/// getPseudoCriticalPressure.
		/// </summary>
		public override double getPseudoCriticalPressure()
		{
			return base.getPseudoCriticalPressure();
		}

		/// <summary>
		/// FVV.
		/// </summary>
		public override double FVV()
		{
			return base.FVV();
		}

		/// <summary>
		/// getDensity.
		/// </summary>
		public override double getDensity(string str)
		{
			return base.getDensity(str);
		}

		/// <summary>
		/// getAiT.
		/// </summary>
		public override double getAiT()
		{
			return base.getAiT();
		}

		/// <summary>
		/// getSresTV.
		/// </summary>
		public override double getSresTV()
		{
			return base.getSresTV();
		}

		/// <summary>
		/// FnB.
		/// </summary>
		public override double FnB()
		{
			return base.FnB();
		}

		/// <summary>
		/// getThermalConductivity.
		/// </summary>
		public override double getThermalConductivity(string str)
		{
			return base.getThermalConductivity(str);
		}

		/// <summary>
		/// getThermalConductivity.
		/// </summary>
		public override double getThermalConductivity()
		{
			return base.getThermalConductivity();
		}

		/// <summary>
		/// setParams.
		/// </summary>
		public override void setParams(PhaseInterface pi, double[][] darr1, double[][] darr2, double[][] darr3, string[][] strarr, double[][] darr4)
		{
			base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
		}

		/// <summary>
		/// getDensity_AGA8.
		/// </summary>
		public override double getDensity_AGA8()
		{
			return base.getDensity_AGA8();
		}

		/// <summary>
		/// getSresTP.
		/// </summary>
		public override double getSresTP()
		{
			return base.getSresTP();
		}

		/// <summary>
		/// init.
		/// </summary>
		public override void init()
		{
			base.init();
		}

		/// <summary>
		/// getMoleFraction.
		/// </summary>
		public override double getMoleFraction()
		{
			return base.getMoleFraction();
		}

		/// <summary>
		/// getGresTP.
		/// </summary>
		public override double getGresTP()
		{
			return base.getGresTP();
		}

		/// <summary>
		/// hasComponent.
		/// </summary>
		public override bool hasComponent(string str)
		{
			return base.hasComponent(str);
		}

		/// <summary>
		/// getg.
		/// </summary>
		public override double getg()
		{
			return base.getg();
		}

		/// <summary>
		/// removeComponent.
		/// </summary>
		public override void removeComponent(string str, double d1, double d2, int i)
		{
			base.removeComponent(str, d1, d2, i);
		}

		/// <summary>
		/// getPureComponentFugacity.
		/// </summary>
		public override double getPureComponentFugacity(int i, bool b)
		{
			return base.getPureComponentFugacity(i, b);
		}

		/// <summary>
		/// getPureComponentFugacity.
		/// </summary>
		public override double getPureComponentFugacity(int i)
		{
			return base.getPureComponentFugacity(i);
		}

		/// <summary>
		/// getb.
		/// </summary>
		public override double getb(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.getb(pi, d1, d2, i);
		}

		/// <summary>
		/// geta.
		/// </summary>
		public override double geta(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.geta(pi, d1, d2, i);
		}

		/// <summary>
		/// getcomponentArray.
		/// </summary>
		public override ComponentInterface[] getcomponentArray()
		{
			return base.getcomponentArray();
		}

		/// <summary>
		/// getActivityCoefficientUnSymetric.
		/// </summary>
		public override double getActivityCoefficientUnSymetric(int i)
		{
			return base.getActivityCoefficientUnSymetric(i);
		}

		/// <summary>
		/// getConductivity.
		/// </summary>
		[Obsolete]
		public override double getConductivity(string str)
		{
			return base.getConductivity(str);
		}

		/// <summary>
		/// getConductivity.
		/// </summary>
		[Obsolete]
		public override double getConductivity()
		{
			return base.getConductivity();
		}

		/// <summary>
		/// getHresdP.
		/// </summary>
		public override double getHresdP()
		{
			return base.getHresdP();
		}

		/// <summary>
		/// Fn.
		/// </summary>
		public override double Fn()
		{
			return base.Fn();
		}

		/// <summary>
		/// getMolalMeanIonicActivity.
		/// </summary>
		public override double getMolalMeanIonicActivity(int i1, int i2)
		{
			return base.getMolalMeanIonicActivity(i1, i2);
		}

		/// <summary>
		/// clone.
		/// </summary>
		public override Phase clone()
		{
			return base.clone();
		}

		/// <summary>
		/// setNumberOfComponents.
		/// </summary>
		public override void setNumberOfComponents(int i)
		{
			base.setNumberOfComponents(i);
		}

		/// <summary>
		/// dFdT.
		/// </summary>
		public override double dFdT()
		{
			return base.dFdT();
		}

		/// <summary>
		/// normalize.
		/// </summary>
		public override void normalize()
		{
			base.normalize();
		}

		/// <summary>
		/// dFdV.
		/// </summary>
		public override double dFdV()
		{
			return base.dFdV();
		}

		/// <summary>
		/// getB.
		/// </summary>
		public override double getB()
		{
			return base.getB();
		}

		/// <summary>
		/// getActivityCoefficient.
		/// </summary>
		public override double getActivityCoefficient(int i1, int i2)
		{
			return base.getActivityCoefficient(i1, i2);
		}

		/// <summary>
		/// getA.
		/// </summary>
		public override double getA()
		{
			return base.getA();
		}

		/// <summary>
		/// FTV.
		/// </summary>
		public override double FTV()
		{
			return base.FTV();
		}

		/// <summary>
		/// setConstantPhaseVolume.
		/// </summary>
		public override void setConstantPhaseVolume(bool b)
		{
			base.setConstantPhaseVolume(b);
		}

		/// <summary>
		/// getHelmholtzEnergy.
		/// </summary>
		public override double getHelmholtzEnergy()
		{
			return base.getHelmholtzEnergy();
		}

		/// <summary>
		/// getPhysicalProperties.
		/// </summary>
		public override PhysicalPropertiesInterface getPhysicalProperties()
		{
			return base.getPhysicalProperties();
		}

		/// <summary>
		/// FTT.
		/// </summary>
		public override double FTT()
		{
			return base.FTT();
		}

		/// <summary>
		/// getTotalVolume.
		/// </summary>
		public override double getTotalVolume()
		{
			return base.getTotalVolume();
		}

		/// <summary>
		/// setTotalVolume.
		/// </summary>
		public override void setTotalVolume(double d)
		{
			base.setTotalVolume(d);
		}

		/// <summary>
		/// FV.
		/// </summary>
		public override double FV()
		{
			return base.FV();
		}

		/// <summary>
		/// getComponents.
		/// </summary>
		public override ComponentInterface[] getComponents()
		{
			return base.getComponents();
		}

		/// <summary>
		/// getGamma.
		/// </summary>
		public override double getGamma()
		{
			return base.getGamma();
		}

		/// <summary>
		/// setMixingRuleDefined.
		/// </summary>
		public override void setMixingRuleDefined(bool b)
		{
			base.setMixingRuleDefined(b);
		}

		/// <summary>
		/// fVV.
		/// </summary>
		public override double fVV()
		{
			return base.fVV();
		}

		/// <summary>
		/// FT.
		/// </summary>
		public override double FT()
		{
			return base.FT();
		}

		/// <summary>
		/// initRefPhases.
		/// </summary>
		public override void initRefPhases(bool b, string str)
		{
			base.initRefPhases(b, str);
		}

		/// <summary>
		/// initRefPhases.
		/// </summary>
		public override void initRefPhases(bool b)
		{
			base.initRefPhases(b);
		}

		/// <summary>
		/// getJouleThomsonCoefficient.
		/// </summary>
		public override double getJouleThomsonCoefficient(string str)
		{
			return base.getJouleThomsonCoefficient(str);
		}

		/// <summary>
		/// getCv.
		/// </summary>
		public override double getCv(string str)
		{
			return base.getCv(str);
		}

		/// <summary>
		/// setPressure.
		/// </summary>
		public override void setPressure(double d)
		{
			base.setPressure(d);
		}

		/// <summary>
		/// getPhase.
		/// </summary>
		public override PhaseInterface getPhase()
		{
			return base.getPhase();
		}

		/// <summary>
		/// getCp.
		/// </summary>
		public override double getCp(string str)
		{
			return base.getCp(str);
		}

		/// <summary>
		/// FD.
		/// </summary>
		public override double FD()
		{
			return base.FD();
		}

		/// <summary>
		/// getMolarComposition.
		/// </summary>
		public override double[] getMolarComposition()
		{
			return base.getMolarComposition();
		}

		/// <summary>
		/// addMolesChemReac.
		/// </summary>
		public override void addMolesChemReac(int i, double d1, double d2)
		{
			base.addMolesChemReac(i, d1, d2);
		}

		/// <summary>
		/// addMolesChemReac.
		/// </summary>
		public override void addMolesChemReac(int i, double d)
		{
			base.addMolesChemReac(i, d);
		}

		/// <summary>
		/// FB.
		/// </summary>
		public override double FB()
		{
			return base.FB();
		}

		/// <summary>
		/// calcAij.
		/// </summary>
		public override double calcAij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcAij(i1, i2, pi, d1, d2, i3);
		}

		/// <summary>
		/// gBV.
		/// </summary>
		public override double gBV()
		{
			return base.gBV();
		}

		/// <summary>
		/// getCp0.
		/// </summary>
		public override double getCp0()
		{
			return base.getCp0();
		}

		/// <summary>
		/// getMass.
		/// </summary>
		public override double getMass()
		{
			return base.getMass();
		}

		/// <summary>
		/// getPressure.
		/// </summary>
		public override double getPressure()
		{
			return base.getPressure();
		}

		/// <summary>
		/// calcAiT.
		/// </summary>
		public override double calcAiT(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAiT(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// gBB.
		/// </summary>
		public override double gBB()
		{
			return base.gBB();
		}

		/// <summary>
		/// getTemperature.
		/// </summary>
		public override double getTemperature()
		{
			return base.getTemperature();
		}

		/// <summary>
		/// useVolumeCorrection.
		/// </summary>
		public override void useVolumeCorrection(bool b)
		{
			base.useVolumeCorrection(b);
		}

		/// <summary>
		/// setTemperature.
		/// </summary>
		public override void setTemperature(double d)
		{
			base.setTemperature(d);
		}

		/// <summary>
		/// calcDiElectricConstant.
		/// </summary>
		public override double calcDiElectricConstant(double d)
		{
			return base.calcDiElectricConstant(d);
		}

		/// <summary>
		/// getBi.
		/// </summary>
		public override double getBi()
		{
			return base.getBi();
		}

		/// <summary>
		/// setPhysicalPropertyType.
		/// </summary>
		public override void setPhysicalPropertyType(int i)
		{
			base.setPhysicalPropertyType(i);
		}

		/// <summary>
		/// getLogInfiniteDiluteFugacity.
		/// </summary>
		public override double getLogInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getLogInfiniteDiluteFugacity(i1, i2);
		}

		/// <summary>
		/// getLogInfiniteDiluteFugacity.
		/// </summary>
		public override double getLogInfiniteDiluteFugacity(int i)
		{
			return base.getLogInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// getPhaseTypeName.
		/// </summary>
		public override string getPhaseTypeName()
		{
			return base.getPhaseTypeName();
		}

		/// <summary>
		/// gb.
		/// </summary>
		public override double gb()
		{
			return base.gb();
		}

		/// <summary>
		/// getMixGibbsEnergy.
		/// </summary>
		public override double getMixGibbsEnergy()
		{
			return base.getMixGibbsEnergy();
		}

		/// <summary>
		/// resetPhysicalProperties.
		/// </summary>
		public override void resetPhysicalProperties()
		{
			base.resetPhysicalProperties();
		}

		/// <summary>
		/// getFugacity.
		/// </summary>
		public override double getFugacity(string str)
		{
			return base.getFugacity(str);
		}

		/// <summary>
		/// getFugacity.
		/// </summary>
		public override double getFugacity(int i)
		{
			return base.getFugacity(i);
		}

		/// <summary>
		/// calcMolarVolume.
		/// </summary>
		public override void calcMolarVolume(bool b)
		{
			base.calcMolarVolume(b);
		}

		/// <summary>
		/// fv.
		/// </summary>
		public override double fv()
		{
			return base.fv();
		}

		/// <summary>
		/// gV.
		/// </summary>
		public override double gV()
		{
			return base.gV();
		}

		/// <summary>
		/// getInternalEnergy.
		/// </summary>
		public override double getInternalEnergy()
		{
			return base.getInternalEnergy();
		}

		/// <summary>
		/// getLogActivityCoefficient.
		/// </summary>
		public override double getLogActivityCoefficient(int i1, int i2)
		{
			return base.getLogActivityCoefficient(i1, i2);
		}

		/// <summary>
		/// getComponentWithIndex.
		/// </summary>
		public override ComponentInterface getComponentWithIndex(int i)
		{
			return base.getComponentWithIndex(i);
		}

		/// <summary>
		/// getHID.
		/// </summary>
		public override double getHID()
		{
			return base.getHID();
		}

		/// <summary>
		/// isMixingRuleDefined.
		/// </summary>
		public override bool isMixingRuleDefined()
		{
			return base.isMixingRuleDefined();
		}

		/// <summary>
		/// setAttractiveTerm.
		/// </summary>
		public override void setAttractiveTerm(int i)
		{
			base.setAttractiveTerm(i);
		}

		/// <summary>
		/// fb.
		/// </summary>
		public override double fb()
		{
			return base.fb();
		}

		/// <summary>
		/// getKappa.
		/// </summary>
		public override double getKappa()
		{
			return base.getKappa();
		}

		/// <summary>
		/// getHresTP.
		/// </summary>
		public override double getHresTP()
		{
			return base.getHresTP();
		}

		/// <summary>
		/// getAT.
		/// </summary>
		public override double getAT()
		{
			return base.getAT();
		}

		/// <summary>
		/// setMolarVolume.
		/// </summary>
		public override void setMolarVolume(double d)
		{
			base.setMolarVolume(d);
		}

		/// <summary>
		/// FDV.
		/// </summary>
		public override double FDV()
		{
			return base.FDV();
		}

		/// <summary>
		/// FDT.
		/// </summary>
		public override double FDT()
		{
			return base.FDT();
		}

		/// <summary>
		/// initPhysicalProperties.
		/// </summary>
		public override void initPhysicalProperties(string str)
		{
			base.initPhysicalProperties(str);
		}

		/// <summary>
		/// initPhysicalProperties.
		/// </summary>
		public override void initPhysicalProperties()
		{
			base.initPhysicalProperties();
		}

		/// <summary>
		/// getpH_old.
		/// </summary>
		public override double getpH_old()
		{
			return base.getpH_old();
		}

		/// <summary>
		/// getInfiniteDiluteFugacity.
		/// </summary>
		public override double getInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getInfiniteDiluteFugacity(i1, i2);
		}

		/// <summary>
		/// getInfiniteDiluteFugacity.
		/// </summary>
		public override double getInfiniteDiluteFugacity(int i)
		{
			return base.getInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// getComposition.
		/// </summary>
		public override double[] getComposition(string str)
		{
			return base.getComposition(str);
		}

		/// <summary>
		/// getpH.
		/// </summary>
		public override double getpH()
		{
			return base.getpH();
		}

		/// <summary>
		/// groupTBPfractions.
		/// </summary>
		public override double[] groupTBPfractions()
		{
			return base.groupTBPfractions();
		}

		/// <summary>
		/// getProperties_GERG2008.
		/// </summary>
		public override double[] getProperties_GERG2008()
		{
			return base.getProperties_GERG2008();
		}

		/// <summary>
		/// dFdVdV.
		/// </summary>
		public override double dFdVdV()
		{
			return base.dFdVdV();
		}

		/// <summary>
		/// getOsmoticCoefficient.
		/// </summary>
		public override double getOsmoticCoefficient(int i)
		{
			return base.getOsmoticCoefficient(i);
		}

		/// <summary>
		/// getThermoPropertyModelName.
		/// </summary>
		public override string getThermoPropertyModelName()
		{
			return base.getThermoPropertyModelName();
		}

		/// <summary>
		/// calcBi.
		/// </summary>
		public override double calcBi(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcBi(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// getWtFraction.
		/// </summary>
		public override double getWtFraction(SystemInterface si)
		{
			return base.getWtFraction(si);
		}

		/// <summary>
		/// gVV.
		/// </summary>
		public override double gVV()
		{
			return base.gVV();
		}

		/// <summary>
		/// getMeanIonicActivity.
		/// </summary>
		public override double getMeanIonicActivity(int i1, int i2)
		{
			return base.getMeanIonicActivity(i1, i2);
		}

		/// <summary>
		/// setMoleFractions.
		/// </summary>
		public override void setMoleFractions(double[] darr)
		{
			base.setMoleFractions(darr);
		}

		/// <summary>
		/// isConstantPhaseVolume.
		/// </summary>
		public override bool isConstantPhaseVolume()
		{
			return base.isConstantPhaseVolume();
		}

		/// <summary>
		/// getNumberOfComponents.
		/// </summary>
		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
		}

		/// <summary>
		/// setProperties.
		/// </summary>
		public override void setProperties(PhaseInterface pi)
		{
			base.setProperties(pi);
		}

		/// <summary>
		/// addMoles.
		/// </summary>
		public override void addMoles(int i, double d)
		{
			base.addMoles(i, d);
		}

		/// <summary>
		/// calcBij.
		/// </summary>
		public override double calcBij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcBij(i1, i2, pi, d1, d2, i3);
		}

		/// <summary>
		/// getEnthalpy.
		/// </summary>
		public override double getEnthalpy(string str)
		{
			return base.getEnthalpy(str);
		}

		/// <summary>
		/// calcDiElectricConstantdT.
		/// </summary>
		public override double calcDiElectricConstantdT(double d)
		{
			return base.calcDiElectricConstantdT(d);
		}

		/// <summary>
		/// getExessGibbsEnergySymetric.
		/// </summary>
		public override double getExessGibbsEnergySymetric()
		{
			return base.getExessGibbsEnergySymetric();
		}

		/// <summary>
		/// getdrhodT.
		/// </summary>
		public override double getdrhodT()
		{
			return base.getdrhodT();
		}

		/// <summary>
		/// calcAi.
		/// </summary>
		public override double calcAi(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAi(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// setInitType.
		/// </summary>
		public override void setInitType(int i)
		{
			base.setInitType(i);
		}

		/// <summary>
		/// getdrhodP.
		/// </summary>
		public override double getdrhodP()
		{
			return base.getdrhodP();
		}

		/// <summary>
		/// getdrhodN.
		/// </summary>
		public override double getdrhodN()
		{
			return base.getdrhodN();
		}

		/// <summary>
		/// FBT.
		/// </summary>
		public override double FBT()
		{
			return base.FBT();
		}

		/// <summary>
		/// FBV.
		/// </summary>
		public override double FBV()
		{
			return base.FBV();
		}

		/// <summary>
		/// getAntoineVaporPressure.
		/// </summary>
		public override double getAntoineVaporPressure(double d)
		{
			return base.getAntoineVaporPressure(d);
		}

		/// <summary>
		/// getEnthalpydT.
		/// </summary>
		public override double getEnthalpydT()
		{
			return base.getEnthalpydT();
		}

		/// <summary>
		/// setEmptyFluid.
		/// </summary>
		public override void setEmptyFluid()
		{
			base.setEmptyFluid();
		}

		/// <summary>
		/// setPhysicalProperties.
		/// </summary>
		public override void setPhysicalProperties(int i)
		{
			base.setPhysicalProperties(i);
		}

		/// <summary>
		/// setPhysicalProperties.
		/// </summary>
		public override void setPhysicalProperties()
		{
			base.setPhysicalProperties();
		}

		/// <summary>
		/// getEnthalpydP.
		/// </summary>
		public override double getEnthalpydP()
		{
			return base.getEnthalpydP();
		}

		/// <summary>
		/// getCvres.
		/// </summary>
		public override double getCvres()
		{
			return base.getCvres();
		}

		/// <summary>
		/// getNumberOfMolesInPhase.
		/// </summary>
		public override double getNumberOfMolesInPhase()
		{
			return base.getNumberOfMolesInPhase();
		}

		/// <summary>
		/// calcAT.
		/// </summary>
		public override double calcAT(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAT(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// setPhaseTypeName.
		/// </summary>
		public override void setPhaseTypeName(string str)
		{
			base.setPhaseTypeName(str);
		}

		/// <summary>
		/// FBD.
		/// </summary>
		public override double FBD()
		{
			return base.FBD();
		}

		/// <summary>
		/// setMixingRuleGEModel.
		/// </summary>
		public override void setMixingRuleGEModel(string str)
		{
			base.setMixingRuleGEModel(str);
		}

		/// <summary>
		/// getInitType.
		/// </summary>
		public override int getInitType()
		{
			return base.getInitType();
		}

		/// <summary>
		/// FBB.
		/// </summary>
		public override double FBB()
		{
			return base.FBB();
		}

		/// <summary>
		/// calcDiElectricConstantdTdT.
		/// </summary>
		public override double calcDiElectricConstantdTdT(double d)
		{
			return base.calcDiElectricConstantdTdT(d);
		}

		/// <summary>
		/// getCpres.
		/// </summary>
		public override double getCpres()
		{
			return base.getCpres();
		}

		/// <summary>
		/// getWtFrac.
		/// </summary>
		public override double getWtFrac(int i)
		{
			return base.getWtFrac(i);
		}

		/// <summary>
		/// getWtFrac.
		/// </summary>
		public override double getWtFrac(string str)
		{
			return base.getWtFrac(str);
		}

		/// <summary>
		/// getATT.
		/// </summary>
		public override double getATT()
		{
			return base.getATT();
		}

		/// <summary>
		/// getLogPureComponentFugacity.
		/// </summary>
		public override double getLogPureComponentFugacity(int i, bool b)
		{
			return base.getLogPureComponentFugacity(i, b);
		}

		/// <summary>
		/// getLogPureComponentFugacity.
		/// </summary>
		public override double getLogPureComponentFugacity(int i)
		{
			return base.getLogPureComponentFugacity(i);
		}

		/// <summary>
		/// dFdTdV.
		/// </summary>
		public override double dFdTdV()
		{
			return base.dFdTdV();
		}

		/// <summary>
		/// setRefPhase.
		/// </summary>
		public override void setRefPhase(int i, PhaseInterface pi)
		{
			base.setRefPhase(i, pi);
		}

		/// <summary>
		/// setRefPhase.
		/// </summary>
		public override void setRefPhase(PhaseInterface[] piarr)
		{
			base.setRefPhase(piarr);
		}

		/// <summary>
		/// dFdTdT.
		/// </summary>
		public override double dFdTdT()
		{
			return base.dFdTdT();
		}

		/// <summary>
		/// getWtFractionOfWaxFormingComponents.
		/// </summary>
		public override double getWtFractionOfWaxFormingComponents()
		{
			return base.getWtFractionOfWaxFormingComponents();
		}

		/// <summary>
		/// addcomponent.
		/// </summary>
		public override void addcomponent(double d)
		{
			base.addcomponent(d);
		}

		/// <summary>
		/// getFlowRate.
		/// </summary>
		public override double getFlowRate(string str)
		{
			return base.getFlowRate(str);
		}

		/// <summary>
		/// getVolume.
		/// </summary>
		public override double getVolume(string str)
		{
			return base.getVolume(str);
		}

		/// <summary>
		/// getVolume.
		/// </summary>
		public override double getVolume()
		{
			return base.getVolume();
		}

		/// <summary>
		/// hasPlusFraction.
		/// </summary>
		public override bool hasPlusFraction()
		{
			return base.hasPlusFraction();
		}

		/// <summary>
		/// getRefPhase.
		/// </summary>
		public override PhaseInterface getRefPhase(int i)
		{
			return base.getRefPhase(i);
		}

		/// <summary>
		/// getRefPhase.
		/// </summary>
		public override PhaseInterface[] getRefPhase()
		{
			return base.getRefPhase();
		}

		/// <summary>
		/// calcR.
		/// </summary>
		public override double calcR()
		{
			return base.calcR();
		}

		/// <summary>
		/// getdPdrho.
		/// </summary>
		public override double getdPdrho()
		{
			return base.getdPdrho();
		}

		/// <summary>
		/// fBV.
		/// </summary>
		public override double fBV()
		{
			return base.fBV();
		}

		/// <summary>
		/// getComponent.
		/// </summary>
		public override ComponentInterface getComponent(string str)
		{
			return base.getComponent(str);
		}

		/// <summary>
		/// getComponent.
		/// </summary>
		public override ComponentInterface getComponent(int i)
		{
			return base.getComponent(i);
		}

		/// <summary>
		/// getDensity_GERG2008.
		/// </summary>
		public override double getDensity_GERG2008()
		{
			return base.getDensity_GERG2008();
		}

		/// <summary>
		/// getdPdVTn.
		/// </summary>
		public override double getdPdVTn()
		{
			return base.getdPdVTn();
		}

		/// <summary>
		/// getEntropydT.
		/// </summary>
		public override double getEntropydT()
		{
			return base.getEntropydT();
		}

		/// <summary>
		/// getEntropydP.
		/// </summary>
		public override double getEntropydP()
		{
			return base.getEntropydP();
		}

		/// <summary>
		/// calcB.
		/// </summary>
		public override double calcB(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcB(pi, d1, d2, i);
		}

		/// <summary>
		/// getViscosity.
		/// </summary>
		public override double getViscosity(string str)
		{
			return base.getViscosity(str);
		}

		/// <summary>
		/// getViscosity.
		/// </summary>
		public override double getViscosity()
		{
			return base.getViscosity();
		}

		/// <summary>
		/// calcA.
		/// </summary>
		public override double calcA(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcA(i1, pi, d1, d2, i2);
		}

		/// <summary>
		/// calcA.
		/// </summary>
		public override double calcA(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcA(pi, d1, d2, i);
		}

		/// <summary>
		/// getEntropy.
		/// </summary>
		public override double getEntropy(string str)
		{
			return base.getEntropy(str);
		}

		/// <summary>
		/// getPseudoCriticalTemperature.
		/// </summary>
		public override double getPseudoCriticalTemperature()
		{
			return base.getPseudoCriticalTemperature();
		}

		/// <summary>
		/// fBB.
		/// </summary>
		public override double fBB()
		{
			return base.fBB();
		}

		/// <summary>
		/// getCorrectedVolume.
		/// </summary>
		public override double getCorrectedVolume()
		{
			return base.getCorrectedVolume();
		}

		/// <summary>
		/// setComponentArray.
		/// </summary>
		public override void setComponentArray(ComponentInterface[] ciarr)
		{
			base.setComponentArray(ciarr);
		}

		/// <summary>
		/// hasTBPFraction.
		/// </summary>
		public override bool hasTBPFraction()
		{
			return base.hasTBPFraction();
		}

		/// <summary>
		/// getOsmoticCoefficientOfWater.
		/// </summary>
		public override double getOsmoticCoefficientOfWater()
		{
			return base.getOsmoticCoefficientOfWater();
		}

		/// <summary>
		/// FnV.
		/// </summary>
		public override double FnV()
		{
			return base.FnV();
		}
	}

}
