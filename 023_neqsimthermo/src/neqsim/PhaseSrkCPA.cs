/*
 * Declares part of the CPA phase class as overrides that pass each call straight to the inherited
 * SRK implementation, with the same arguments in the same order, and return its result unchanged.
 * This part therefore adds no fields, shares no state and needs no call order beyond what the base
 * requires. The one exception is clonePhaseSrkEos, which calls clone() on the current instance
 * rather than through base. Because every forwarder stays an override, a class deriving from
 * PhaseSrkCPA can replace any of them again, and calls made through PhaseSrkEos or any listed
 * interface reach these methods first.
 */
#pragma warning disable 1591

namespace neqsim
{
	namespace thermo
	{
		namespace phase
		{
			public partial class PhaseSrkCPA : PhaseSrkEos, PhaseCPAInterface, PhaseEosInterface, PhaseInterface, ThermodynamicConstantsInterface, global::java.io.Serializable.__Interface, global::java.lang.Cloneable.__Interface
			{
				/// <summary>
				/// Only base.initPhysicalProperties() runs here, so CPA-specific setup happens here
				/// only if the base method performs it.
				/// </summary>
				public override void initPhysicalProperties()
				{
					base.initPhysicalProperties();
				}

				public override void setPhysicalPropertyType(int i)
				{
					base.setPhysicalPropertyType(i);
				}

				public override double getPressureAttractive()
				{
					return base.getPressureAttractive();
				}

				public override double[][] dFdxdxMatrixSimple()
				{
					return base.dFdxdxMatrixSimple();
				}

				public override double[][] getUSVHessianMatrix()
				{
					return base.getUSVHessianMatrix();
				}

				public override double[] dFdxMatrixSimple()
				{
					return base.dFdxMatrixSimple();
				}

				public override double getMolalMeanIonicActivity(int i1, int i2)
				{
					return base.getMolalMeanIonicActivity(i1, i2);
				}

				public override double gVVV()
				{
					return base.gVVV();
				}

				public override void setConstantPhaseVolume(bool b)
				{
					base.setConstantPhaseVolume(b);
				}

				/// <summary>
				/// Both getFugacity overloads forward separately, so lookup by name and lookup by
				/// index each keep whatever base rules apply to unknown names or out-of-range
				/// indices.
				/// </summary>
				public override double getFugacity(string str)
				{
					return base.getFugacity(str);
				}

				public override double getFugacity(int i)
				{
					return base.getFugacity(i);
				}

				public override double getFlowRate(string str)
				{
					return base.getFlowRate(str);
				}

				public override double fVV()
				{
					return base.fVV();
				}

				public override void setTemperature(double d)
				{
					base.setTemperature(d);
				}

				public override bool isMixingRuleDefined()
				{
					return base.isMixingRuleDefined();
				}

				public override double getdVdrho()
				{
					return base.getdVdrho();
				}

				/// <summary>
				/// The two setRefPhase overloads forward independently. The overload is chosen from
				/// the argument's static type: one PhaseInterface with an index, or a whole array.
				/// </summary>
				public override void setRefPhase(int i, PhaseInterface pi)
				{
					base.setRefPhase(i, pi);
				}

				public override void setRefPhase(PhaseInterface[] piarr)
				{
					base.setRefPhase(piarr);
				}

				public override double getNumberOfMolesInPhase()
				{
					return base.getNumberOfMolesInPhase();
				}

				public override string getPhaseTypeName()
				{
					return base.getPhaseTypeName();
				}

				public override double getCorrectedVolume()
				{
					return base.getCorrectedVolume();
				}

				public override double getPureComponentFugacity(int i, bool b)
				{
					return base.getPureComponentFugacity(i, b);
				}

				public override double getPureComponentFugacity(int i)
				{
					return base.getPureComponentFugacity(i);
				}

				public override double getMoleFraction()
				{
					return base.getMoleFraction();
				}

				public override double getThermalConductivity(string str)
				{
					return base.getThermalConductivity(str);
				}

				public override double getThermalConductivity()
				{
					return base.getThermalConductivity();
				}

				public override double getCp0()
				{
					return base.getCp0();
				}

				/// <summary>
				/// calcBij adds no validation of the indices, the phase or the numeric arguments.
				/// Null or out-of-range input behaves exactly as in the base implementation.
				/// </summary>
				public override double calcBij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
				{
					return base.calcBij(i1, i2, pi, d1, d2, i3);
				}

				/// <summary>
				/// Calls clone() without base, so virtual dispatch picks the most-derived clone
				/// override available on this object. The result is returned as PhaseSrkEos, and no
				/// copy is made here.
				/// </summary>
				public virtual PhaseSrkEos clonePhaseSrkEos()
				{
					return clone();
				}

				public override global::neqsim.thermo.mixingRule.EosMixingRulesInterface getMixingRule()
				{
					return base.getMixingRule();
				}

				public override double FVVV()
				{
					return base.FVVV();
				}

				public override PhaseInterface getPhase()
				{
					return base.getPhase();
				}

				public override void setNumberOfComponents(int i)
				{
					base.setNumberOfComponents(i);
				}

				public override double getdPdTVn()
				{
					return base.getdPdTVn();
				}

				/// <summary>
				/// The plain and string-argument Joule-Thomson overloads each delegate on their
				/// own, so changing one does not affect the other.
				/// </summary>
				public override double getJouleThomsonCoefficient()
				{
					return base.getJouleThomsonCoefficient();
				}

				public override double getJouleThomsonCoefficient(string str)
				{
					return base.getJouleThomsonCoefficient(str);
				}

				public override double getMass()
				{
					return base.getMass();
				}

				public override double gb()
				{
					return base.gb();
				}

				public override double getViscosity(string str)
				{
					return base.getViscosity(str);
				}

				public override double getViscosity()
				{
					return base.getViscosity();
				}

				/// <summary>
				/// Returns whatever phase or array the base hands back. No copy is taken here, so a
				/// caller that edits the returned array sees the same object base returns.
				/// </summary>
				public override PhaseInterface getRefPhase(int i)
				{
					return base.getRefPhase(i);
				}

				public override PhaseInterface[] getRefPhase()
				{
					return base.getRefPhase();
				}

				public override double fv()
				{
					return base.fv();
				}

				/// <summary>
				/// Overriding init only to call base keeps the inherited initialisation order
				/// intact. An added step belongs before or after that call, depending on whether it
				/// needs the base state.
				/// </summary>
				public override void init()
				{
					base.init();
				}

				public override double gV()
				{
					return base.gV();
				}

				public override double getg()
				{
					return base.getg();
				}

				public override double getHID()
				{
					return base.getHID();
				}

				/// <summary>
				/// getb and geta forward all four arguments untouched, so the phase passed in, not
				/// this instance, supplies whatever base reads from it.
				/// </summary>
				public override double getb(PhaseInterface pi, double d1, double d2, int i)
				{
					return base.getb(pi, d1, d2, i);
				}

				public override double geta(PhaseInterface pi, double d1, double d2, int i)
				{
					return base.geta(pi, d1, d2, i);
				}

				public override double fb()
				{
					return base.fb();
				}

				public override double getZ()
				{
					return base.getZ();
				}

				public override global::neqsim.thermo.component.ComponentInterface getComponent(string str)
				{
					return base.getComponent(str);
				}

				public override double getKappa()
				{
					return base.getKappa();
				}

				public override double getOsmoticCoefficient(int i)
				{
					return base.getOsmoticCoefficient(i);
				}

				public override double[] getGradientVector()
				{
					return base.getGradientVector();
				}

				public override double getMeanIonicActivity(int i1, int i2)
				{
					return base.getMeanIonicActivity(i1, i2);
				}

				public override double getInternalEnergy()
				{
					return base.getInternalEnergy();
				}

				public override double getGresTP()
				{
					return base.getGresTP();
				}

				public override double getA()
				{
					return base.getA();
				}

				public override global::neqsim.thermo.component.ComponentInterface[] getComponents()
				{
					return base.getComponents();
				}

				public override double getAntoineVaporPressure(double d)
				{
					return base.getAntoineVaporPressure(d);
				}

				public override double calcPressuredV()
				{
					return base.calcPressuredV();
				}

				public override double getGibbsEnergy()
				{
					return base.getGibbsEnergy();
				}

				/// <summary>
				/// setEmptyFluid resets only what the base resets, because this part holds no
				/// fields of its own to clear.
				/// </summary>
				public override void setEmptyFluid()
				{
					base.setEmptyFluid();
				}

				public override double calcBi(int i1, PhaseInterface pi, double d1, double d2, int i2)
				{
					return base.calcBi(i1, pi, d1, d2, i2);
				}

				public override double getdUdSdSVn()
				{
					return base.getdUdSdSVn();
				}

				public override double calcDiElectricConstantdT(double d)
				{
					return base.calcDiElectricConstantdT(d);
				}

				public override double calcATT(PhaseInterface pi, double d1, double d2, int i)
				{
					return base.calcATT(pi, d1, d2, i);
				}

				public override double getdPdrho()
				{
					return base.getdPdrho();
				}

				public override double getpH_old()
				{
					return base.getpH_old();
				}

				public override string getMixingRuleName()
				{
					return base.getMixingRuleName();
				}

				public override double getHresTP()
				{
					return base.getHresTP();
				}

				/// <summary>
				/// calcAi, like calcBi above, passes the component index first and the trailing int
				/// last, matching the base signature one for one.
				/// </summary>
				public override double calcAi(int i1, PhaseInterface pi, double d1, double d2, int i2)
				{
					return base.calcAi(i1, pi, d1, d2, i2);
				}
			}
		}
	}
}
