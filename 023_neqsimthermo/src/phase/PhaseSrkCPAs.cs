/*
 * Models a fluid phase with the SRK-CPA machinery of PhaseSrkCPA, but replaces the radial
 * distribution function used for association with g = 1/(1 − η), where η = 0.475·B/V, B comes from
 * getB and V from getTotalVolume. calc_g returns that value, and calc_lngV, calc_lngVV and
 * calc_lngVVV return the first, second and third derivatives of ln g with respect to total volume.
 * Each of the four recomputes η from the current B and V on every call rather than caching it.
 * Components added through the four-argument addcomponent are stored as ComponentSrkCPAs. Apart
 * from clone, every other override calls the parent with the same arguments, and the class holds
 * no instance state of its own.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Runtime.Versioning;
using IKVM.Attributes;
using IKVM.Runtime;
using ikvm.@internal;
using java.io;
using java.lang;
using neqsim.physicalProperties.physicalPropertySystem;
using neqsim.thermo.component;
using neqsim.thermo.mixingRule;
using neqsim.thermo.system;
using org.apache.logging.log4j;

namespace neqsim.thermo.phase
{
	/// <summary>
	/// Serializable phase type; because it declares no instance fields, all serialized state lives
	/// in the inherited classes, and the protected constructor at the end hands it straight to the
	/// base.
	/// </summary>
	[Serializable]
	public class PhaseSrkCPAs : PhaseSrkCPA
	{
		/// <summary>
		/// Returns a copy made by the parent's clone, cast to this type. When the parent throws a
		/// Java-mapped exception, the failure is logged and null is returned instead of
		/// propagating, so callers must be ready for a null result.
		/// </summary>
		[LineNumberTable(new byte[]
		{
			159, 172, 130, 127, 4, 99, 144
		})]
		public virtual PhaseSrkCPAs clone()
		{
			// Starts as null so that the logged-failure path below falls through to returning
			// null.
			PhaseSrkCPAs result = null;
			try
			{
				result = (PhaseSrkCPAs)base.clone();
			}
			catch (System.Exception ex)
			{
				// Converts the caught .NET exception to its java.lang.Exception form; a null
				// result means it is not one of those, and it is handled differently below.
				java.lang.Exception e = ByteCodeHelper.MapException<java.lang.Exception>(ex, ByteCodeHelper.MapFlags.None);
				if (e == null)
				{
					// Exceptions that do not map to java.lang.Exception leave the method unchanged
					// instead of being logged and swallowed.
					throw;
				}
				// Uses the logger declared on PhaseSrkCPA; after logging, control reaches the
				// return with result still null.
				PhaseSrkCPA.logger.error("Cloning failed.", e);
			}
			return result;
		}

		/// <summary>
		/// Creates an empty phase; all setup is left to the parent constructor it implicitly calls.
		/// </summary>
		[LineNumberTable(new byte[] { 159, 166, 104 })]
		public PhaseSrkCPAs()
		{
		}

		/// <summary>
		/// Adds a component the way the parent does, then makes the slot at compNumber hold a
		/// ComponentSrkCPAs built from the same name, moles, molesInPhase and index.
		/// </summary>
		[LineNumberTable(new byte[] { 159, 185, 109, 104, 44, 129 })]
		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			// The base call comes first, so anything it stores at compNumber is then overwritten
			// by the ComponentSrkCPAs on the next line; swapping the two lines would leave the
			// parent's entry in place.
			base.addcomponent(componentName, moles, molesInPhase, compNumber);
			((Phase)this).componentArray[compNumber] = new ComponentSrkCPAs(componentName, moles, molesInPhase, compNumber);
		}

		/// <summary>
		/// Radial distribution value g = 1/(1 − η). Example: with B = 1 and V = 4.75, η =
		/// 0.475·1/4.75 = 0.1 and g = 1/0.9 ≈ 1.1111.
		/// </summary>
		[LineNumberTable(new byte[] { 1, 121, 143 })]
		public override double calc_g()
		{
			// η grows as V shrinks; a finite, positive g needs V > 0.475·B, so that η stays below
			// 1.
			double eta = 0.475 * getB() / getTotalVolume();
			// At η = 1 the division by zero yields infinity in double arithmetic, and for η > 1
			// the result turns negative; nothing here guards against either.
			double g = 1.0 / (1.0 - eta);
			return g;
		}

		/// <summary>
		/// First volume derivative of ln g. With ln g = −ln(1 − η) and dη/dV = −η/V, the chain rule
		/// gives d ln g/dV = −η/(V·(1 − η)); the code builds the positive magnitude and negates it
		/// on return.
		/// </summary>
		[LineNumberTable(new byte[] { 10, 121, 114 })]
		public override double calc_lngV()
		{
			double eta = 0.475 * getB() / getTotalVolume();
			// Example: B = 1, V = 4.75 gives η = 0.1, so result = 0.1/4.75/0.9 ≈ 0.023392 and the
			// method returns about −0.023392.
			double result = eta / getTotalVolume() / (1.0 - eta);
			return -result;
		}

		/// <summary>
		/// Second volume derivative of ln g. It is obtained by differentiating η/(V·(1 − η)) with
		/// the product and quotient rules and negating the outcome, which equals 1/(V − 0.475·B)² −
		/// 1/V².
		/// </summary>
		[LineNumberTable(new byte[]
		{
			18, 121, 127, 1, 137, 125, 56, 131
		})]
		public override double calc_lngVV()
		{
			double eta = 0.475 * getB() / getTotalVolume();
			// This is dη/dV, which equals −η/V since η is proportional to 1/V with B held fixed.
			double etaDerivative = -0.475 * getB() / (getTotalVolume() * getTotalVolume());
			double oneMinusEta = 1.0 - eta;
			// The three terms are, in order, the derivatives of η/(V(1 − η)) taken through 1/V,
			// through η in the numerator, and through 1/(1 − η). Example: B = 1 and V = 4.75 give
			// dη/dV ≈ −0.021053 and terms ≈ −0.0049246, −0.0049246 and −0.00054718, so result ≈
			// −0.0103964 and the method returns about +0.0103964.
			double result = -eta / (getTotalVolume() * getTotalVolume() * oneMinusEta) + etaDerivative / (getTotalVolume() * oneMinusEta) - eta / (getTotalVolume() * oneMinusEta * oneMinusEta) * -1.0 * etaDerivative;
			return -result;
		}

		/// <summary>
		/// Third volume derivative of ln g, written in closed form as powers of B/V and 1/(1 − η).
		/// It equals 2/V³ − 2/(V − 0.475·B)³, which matches differentiating the second-derivative
		/// expression once more.
		/// </summary>
		[LineNumberTable(new byte[]
		{
			35, 104, 105, 133, 159, 0, 127, 9, 61, 129,
			20, 33, 195
		})]
		public override double calc_lngVVV()
		{
			double volume = getTotalVolume();
			// volume4 is V⁴ and volume5 is V⁵; the first term below divides by volume5·volume,
			// that is V⁶.
			double volume4 = volume * volume * volume * volume;
			double volume5 = volume4 * volume;
			// Same η as in the other methods, recomputed inline; it stays nonzero only while V
			// differs from 0.475·B.
			double oneMinusEta = 1.0 - 0.475 * getB() / getTotalVolume();
			// The constants are powers of the 0.475 factor: 0.21434375 = 2·0.475³, 1.35375 =
			// 6·0.475² and 2.85 = 6·0.475, so the terms read −2η³/((1−η)³V³), −6η²/((1−η)²V³) and
			// −6η/((1−η)V³). Example: B = 1 and V = 4.75 give terms ≈ −0.0000256, −0.00069116 and
			// −0.0062205, for a total of about −0.0069372, equal to 2/4.75³ − 2/4.275³.
			double result = -0.21434375 / (oneMinusEta * oneMinusEta * oneMinusEta) * getB() * getB() * getB() / (volume5 * volume) - 1.35375 / (oneMinusEta * oneMinusEta) * getB() * getB() / volume5 - 2.85 / oneMinusEta * getB() / volume4;
			return result;
		}

		/// <summary>
		/// Forwards to the parent. The four calc_ methods above read B only through this method, so
		/// any value the parent reports here is what sets η.
		/// </summary>
		[LineNumberTable(1)]
		public override double getB()
		{
			return base.getB();
		}

		/// <summary>
		/// Forwards to the parent. This is the V used in η by calc_g and its derivatives; V must be
		/// nonzero, or every one of those expressions divides by zero.
		/// </summary>
		[LineNumberTable(1)]
		public override double getTotalVolume()
		{
			return base.getTotalVolume();
		}

		[LineNumberTable(1)]
		public override double getdrhodP()
		{
			return base.getdrhodP();
		}

		[LineNumberTable(1)]
		public override double getPressure()
		{
			return base.getPressure();
		}

		[LineNumberTable(1)]
		public override double getdrhodN()
		{
			return base.getdrhodN();
		}

		[LineNumberTable(1)]
		public override double getMolarVolume()
		{
			return base.getMolarVolume();
		}

		[LineNumberTable(1)]
		public override double getAiT()
		{
			return base.getAiT();
		}

		/// <summary>
		/// This and the next overload forward unchanged; this class adds no physical-property
		/// handling of its own.
		/// </summary>
		[LineNumberTable(1)]
		public override void initPhysicalProperties(string str)
		{
			base.initPhysicalProperties(str);
		}

		[LineNumberTable(1)]
		public override void initPhysicalProperties()
		{
			base.initPhysicalProperties();
		}

		[LineNumberTable(1)]
		public override void setPhysicalPropertyType(int i)
		{
			base.setPhysicalPropertyType(i);
		}

		[LineNumberTable(1)]
		public override double getPressureAttractive()
		{
			return base.getPressureAttractive();
		}

		[LineNumberTable(1)]
		public override double[][] dFdxdxMatrixSimple()
		{
			return base.dFdxdxMatrixSimple();
		}

		[LineNumberTable(1)]
		public override double[][] getUSVHessianMatrix()
		{
			return base.getUSVHessianMatrix();
		}

		[LineNumberTable(1)]
		public override double[] dFdxMatrixSimple()
		{
			return base.dFdxMatrixSimple();
		}

		[LineNumberTable(1)]
		public override double getMolalMeanIonicActivity(int i1, int i2)
		{
			return base.getMolalMeanIonicActivity(i1, i2);
		}

		[LineNumberTable(1)]
		public override double getFlowRate(string str)
		{
			return base.getFlowRate(str);
		}

		[LineNumberTable(1)]
		public override double gVVV()
		{
			return base.gVVV();
		}

		[LineNumberTable(1)]
		public override void setConstantPhaseVolume(bool b)
		{
			base.setConstantPhaseVolume(b);
		}

		[LineNumberTable(1)]
		public override double getFugacity(string str)
		{
			return base.getFugacity(str);
		}

		[LineNumberTable(1)]
		public override double getFugacity(int i)
		{
			return base.getFugacity(i);
		}

		[LineNumberTable(1)]
		public override double fVV()
		{
			return base.fVV();
		}

		/// <summary>
		/// Forwards unchanged. Setters in this class never touch g or its derivatives directly;
		/// those are recomputed from getB and getTotalVolume whenever they are called.
		/// </summary>
		[LineNumberTable(1)]
		public override void setTemperature(double d)
		{
			base.setTemperature(d);
		}

		[LineNumberTable(1)]
		public override bool isMixingRuleDefined()
		{
			return base.isMixingRuleDefined();
		}

		[LineNumberTable(1)]
		public override double getdVdrho()
		{
			return base.getdVdrho();
		}

		[LineNumberTable(1)]
		public override void setRefPhase(int i, PhaseInterface pi)
		{
			base.setRefPhase(i, pi);
		}

		[LineNumberTable(1)]
		public override void setRefPhase(PhaseInterface[] piarr)
		{
			base.setRefPhase(piarr);
		}

		[LineNumberTable(1)]
		public override double getNumberOfMolesInPhase()
		{
			return base.getNumberOfMolesInPhase();
		}

		[LineNumberTable(1)]
		public override string getPhaseTypeName()
		{
			return base.getPhaseTypeName();
		}

		[LineNumberTable(1)]
		public override void setMolarVolume(double d)
		{
			base.setMolarVolume(d);
		}

		[LineNumberTable(1)]
		public override double getCorrectedVolume()
		{
			return base.getCorrectedVolume();
		}

		[LineNumberTable(1)]
		public override double getPureComponentFugacity(int i, bool b)
		{
			return base.getPureComponentFugacity(i, b);
		}

		[LineNumberTable(1)]
		public override double getPureComponentFugacity(int i)
		{
			return base.getPureComponentFugacity(i);
		}

		[LineNumberTable(1)]
		public override double getMoleFraction()
		{
			return base.getMoleFraction();
		}

		[LineNumberTable(1)]
		public override double getThermalConductivity(string str)
		{
			return base.getThermalConductivity(str);
		}

		[LineNumberTable(1)]
		public override double getThermalConductivity()
		{
			return base.getThermalConductivity();
		}

		[LineNumberTable(1)]
		public override double getCp0()
		{
			return base.getCp0();
		}

		[LineNumberTable(1)]
		public override double calcBij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcBij(i1, i2, pi, d1, d2, i3);
		}

		[LineNumberTable(1)]
		public override EosMixingRulesInterface getMixingRule()
		{
			return base.getMixingRule();
		}

		[LineNumberTable(1)]
		public override double FVVV()
		{
			return base.FVVV();
		}

		[LineNumberTable(1)]
		public override PhaseInterface getPhase()
		{
			return base.getPhase();
		}

		[LineNumberTable(1)]
		public override void setNumberOfComponents(int i)
		{
			base.setNumberOfComponents(i);
		}

		[LineNumberTable(1)]
		public override double getdPdTVn()
		{
			return base.getdPdTVn();
		}

		[LineNumberTable(1)]
		public override double getJouleThomsonCoefficient()
		{
			return base.getJouleThomsonCoefficient();
		}

		[LineNumberTable(1)]
		public override double getJouleThomsonCoefficient(string str)
		{
			return base.getJouleThomsonCoefficient(str);
		}

		[LineNumberTable(1)]
		public override double getMass()
		{
			return base.getMass();
		}

		[LineNumberTable(1)]
		public override double gb()
		{
			return base.gb();
		}

		[LineNumberTable(1)]
		public override double getViscosity(string str)
		{
			return base.getViscosity(str);
		}

		[LineNumberTable(1)]
		public override double getViscosity()
		{
			return base.getViscosity();
		}

		[LineNumberTable(1)]
		public override PhaseInterface getRefPhase(int i)
		{
			return base.getRefPhase(i);
		}

		[LineNumberTable(1)]
		public override PhaseInterface[] getRefPhase()
		{
			return base.getRefPhase();
		}

		[LineNumberTable(1)]
		public override double fv()
		{
			return base.fv();
		}

		[LineNumberTable(1)]
		public override void init()
		{
			base.init();
		}

		/// <summary>
		/// Forwards to the parent. It is a separate method from calc_lngV; nothing in this class
		/// connects the two.
		/// </summary>
		[LineNumberTable(1)]
		public override double gV()
		{
			return base.gV();
		}

		[LineNumberTable(1)]
		public override double getg()
		{
			return base.getg();
		}

		[LineNumberTable(1)]
		public override double getHID()
		{
			return base.getHID();
		}

		[LineNumberTable(1)]
		public override double getb(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.getb(pi, d1, d2, i);
		}

		[LineNumberTable(1)]
		public override double geta(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.geta(pi, d1, d2, i);
		}

		[LineNumberTable(1)]
		public override double fb()
		{
			return base.fb();
		}

		[LineNumberTable(1)]
		public override double getZ()
		{
			return base.getZ();
		}

		[LineNumberTable(1)]
		public override ComponentInterface getComponent(string str)
		{
			return base.getComponent(str);
		}

		[LineNumberTable(1)]
		public override ComponentInterface getComponent(int i)
		{
			return base.getComponent(i);
		}

		[LineNumberTable(1)]
		public override double getKappa()
		{
			return base.getKappa();
		}

		[LineNumberTable(1)]
		public override double getOsmoticCoefficient(int i)
		{
			return base.getOsmoticCoefficient(i);
		}

		[LineNumberTable(1)]
		public override double[] getGradientVector()
		{
			return base.getGradientVector();
		}

		[LineNumberTable(1)]
		public override double getMeanIonicActivity(int i1, int i2)
		{
			return base.getMeanIonicActivity(i1, i2);
		}

		[LineNumberTable(1)]
		public override double getInternalEnergy()
		{
			return base.getInternalEnergy();
		}

		[LineNumberTable(1)]
		public override double getGresTP()
		{
			return base.getGresTP();
		}

		[LineNumberTable(1)]
		public override double getA()
		{
			return base.getA();
		}

		[LineNumberTable(1)]
		public override ComponentInterface[] getComponents()
		{
			return base.getComponents();
		}

		[LineNumberTable(1)]
		public override double getAntoineVaporPressure(double d)
		{
			return base.getAntoineVaporPressure(d);
		}

		[LineNumberTable(1)]
		public override double calcPressuredV()
		{
			return base.calcPressuredV();
		}

		[LineNumberTable(1)]
		public override double getGibbsEnergy()
		{
			return base.getGibbsEnergy();
		}

		[LineNumberTable(1)]
		public override void setEmptyFluid()
		{
			base.setEmptyFluid();
		}

		[LineNumberTable(1)]
		public override double calcBi(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcBi(i1, pi, d1, d2, i2);
		}

		[LineNumberTable(1)]
		public override double getdUdSdSVn()
		{
			return base.getdUdSdSVn();
		}

		[LineNumberTable(1)]
		public override double calcDiElectricConstantdT(double d)
		{
			return base.calcDiElectricConstantdT(d);
		}

		[LineNumberTable(1)]
		public override double calcATT(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcATT(pi, d1, d2, i);
		}

		[LineNumberTable(1)]
		public override double getdPdrho()
		{
			return base.getdPdrho();
		}

		[LineNumberTable(1)]
		public override double getpH_old()
		{
			return base.getpH_old();
		}

		[LineNumberTable(1)]
		public override string getMixingRuleName()
		{
			return base.getMixingRuleName();
		}

		[LineNumberTable(1)]
		public override double getHresTP()
		{
			return base.getHresTP();
		}

		[LineNumberTable(1)]
		public override double calcAi(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAi(i1, pi, d1, d2, i2);
		}

		[LineNumberTable(1)]
		public override double getActivityCoefficient(int i1, int i2)
		{
			return base.getActivityCoefficient(i1, i2);
		}

		[LineNumberTable(1)]
		public override double getActivityCoefficient(int i)
		{
			return base.getActivityCoefficient(i);
		}

		[LineNumberTable(1)]
		public override void useVolumeCorrection(bool b)
		{
			base.useVolumeCorrection(b);
		}

		[LineNumberTable(1)]
		public override double dFdN(int i)
		{
			return base.dFdN(i);
		}

		[LineNumberTable(1)]
		public override double fVVV()
		{
			return base.fVVV();
		}

		[LineNumberTable(1)]
		public override double calcAT(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcAT(pi, d1, d2, i);
		}

		[LineNumberTable(1)]
		public override double calcAT(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAT(i1, pi, d1, d2, i2);
		}

		[LineNumberTable(1)]
		public override double getWtFrac(int i)
		{
			return base.getWtFrac(i);
		}

		[LineNumberTable(1)]
		public override double getWtFrac(string str)
		{
			return base.getWtFrac(str);
		}

		[LineNumberTable(1)]
		public override void setParams(PhaseInterface pi, double[][] darr1, double[][] darr2, double[][] darr3, string[][] strarr, double[][] darr4)
		{
			base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
		}

		[LineNumberTable(1)]
		public override double getdUdVdVSn(PhaseInterface pi)
		{
			return base.getdUdVdVSn(pi);
		}

		[LineNumberTable(1)]
		public override string getThermoPropertyModelName()
		{
			return base.getThermoPropertyModelName();
		}

		[LineNumberTable(1)]
		public override double getCvres()
		{
			return base.getCvres();
		}

		/// <summary>
		/// Stores whatever array the parent accepts; entries passed here are not converted to
		/// ComponentSrkCPAs, since only the four-argument addcomponent does that replacement.
		/// </summary>
		[LineNumberTable(1)]
		public override void setComponentArray(ComponentInterface[] ciarr)
		{
			base.setComponentArray(ciarr);
		}

		[LineNumberTable(1)]
		public override double calcAij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcAij(i1, i2, pi, d1, d2, i3);
		}

		[LineNumberTable(1)]
		public override double getMixGibbsEnergy()
		{
			return base.getMixGibbsEnergy();
		}

		[LineNumberTable(1)]
		public override void setInitType(int i)
		{
			base.setInitType(i);
		}

		[LineNumberTable(1)]
		public override double getExessGibbsEnergy()
		{
			return base.getExessGibbsEnergy();
		}

		[LineNumberTable(1)]
		public override double getCv(string str)
		{
			return base.getCv(str);
		}

		[LineNumberTable(1)]
		public override double getCv()
		{
			return base.getCv();
		}

		[LineNumberTable(1)]
		public override double getPressureRepulsive()
		{
			return base.getPressureRepulsive();
		}

		[LineNumberTable(1)]
		public override double getCp(string str)
		{
			return base.getCp(str);
		}

		[LineNumberTable(1)]
		public override double getCp()
		{
			return base.getCp();
		}

		[LineNumberTable(1)]
		public override double FDV()
		{
			return base.FDV();
		}

		[LineNumberTable(1)]
		public override double calcAiT(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAiT(i1, pi, d1, d2, i2);
		}

		[LineNumberTable(1)]
		public override double FDT()
		{
			return base.FDT();
		}

		[LineNumberTable(1)]
		public override double getInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getInfiniteDiluteFugacity(i1, i2);
		}

		[LineNumberTable(1)]
		public override double getInfiniteDiluteFugacity(int i)
		{
			return base.getInfiniteDiluteFugacity(i);
		}

		[LineNumberTable(1)]
		public override double[] dFdxMatrix()
		{
			return base.dFdxMatrix();
		}

		[LineNumberTable(1)]
		public override void setPhaseTypeName(string str)
		{
			base.setPhaseTypeName(str);
		}

		[LineNumberTable(1)]
		public override double[][] dFdxdxMatrix()
		{
			return base.dFdxdxMatrix();
		}

		[LineNumberTable(1)]
		public override bool hasComponent(string str)
		{
			return base.hasComponent(str);
		}

		[LineNumberTable(1)]
		public override double getBi()
		{
			return base.getBi();
		}

		[LineNumberTable(1)]
		public override bool isConstantPhaseVolume()
		{
			return base.isConstantPhaseVolume();
		}

		[LineNumberTable(1)]
		public override double FBV()
		{
			return base.FBV();
		}

		[LineNumberTable(1)]
		public override double getEnthalpydT()
		{
			return base.getEnthalpydT();
		}

		[LineNumberTable(1)]
		public override double FBT()
		{
			return base.FBT();
		}

		[LineNumberTable(1)]
		public override double getEnthalpydP()
		{
			return base.getEnthalpydP();
		}

		[LineNumberTable(1)]
		public override double calcg()
		{
			return base.calcg();
		}

		[LineNumberTable(1)]
		public override double calcf()
		{
			return base.calcf();
		}

		[LineNumberTable(1)]
		public override double getdUdSVn()
		{
			return base.getdUdSVn();
		}

		[LineNumberTable(1)]
		public override void addMolesChemReac(int i, double d1, double d2)
		{
			base.addMolesChemReac(i, d1, d2);
		}

		[LineNumberTable(1)]
		public override void addMolesChemReac(int i, double d)
		{
			base.addMolesChemReac(i, d);
		}

		[LineNumberTable(1)]
		public override double Fn()
		{
			return base.Fn();
		}

		[LineNumberTable(1)]
		public override double FBD()
		{
			return base.FBD();
		}

		[LineNumberTable(1)]
		public override double FBB()
		{
			return base.FBB();
		}

		[LineNumberTable(1)]
		public override double gBV()
		{
			return base.gBV();
		}

		[LineNumberTable(1)]
		public override double getAresTV()
		{
			return base.getAresTV();
		}

		[LineNumberTable(1)]
		public override int getInitType()
		{
			return base.getInitType();
		}

		[LineNumberTable(1)]
		public override double calcR()
		{
			return base.calcR();
		}

		[LineNumberTable(1)]
		public override double getAT()
		{
			return base.getAT();
		}

		[LineNumberTable(1)]
		public override double getActivityCoefficientSymetric(int i)
		{
			return base.getActivityCoefficientSymetric(i);
		}

		/// <summary>
		/// Unlike the four-argument overload above, this one performs no ComponentSrkCPAs
		/// replacement and relies entirely on the parent.
		/// </summary>
		[LineNumberTable(1)]
		public override void addcomponent(double d)
		{
			base.addcomponent(d);
		}

		[LineNumberTable(1)]
		public override double FV()
		{
			return base.FV();
		}

		[LineNumberTable(1)]
		public override double getWtFraction(SystemInterface si)
		{
			return base.getWtFraction(si);
		}

		[LineNumberTable(1)]
		public override double FT()
		{
			return base.FT();
		}

		[LineNumberTable(1)]
		public override double calcB(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcB(pi, d1, d2, i);
		}

		[LineNumberTable(1)]
		public override double gBB()
		{
			return base.gBB();
		}

		[LineNumberTable(1)]
		public override double getSresTV()
		{
			return base.getSresTV();
		}

		[LineNumberTable(1)]
		public override double calcA(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcA(pi, d1, d2, i);
		}

		[LineNumberTable(1)]
		public override double calcA(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcA(i1, pi, d1, d2, i2);
		}

		[LineNumberTable(1)]
		public override double getSresTP()
		{
			return base.getSresTP();
		}

		[LineNumberTable(1)]
		public override double FD()
		{
			return base.FD();
		}

		[LineNumberTable(1)]
		public override void normalize()
		{
			base.normalize();
		}

		[LineNumberTable(1)]
		public override double FB()
		{
			return base.FB();
		}

		[LineNumberTable(1)]
		public override double getpH()
		{
			return base.getpH();
		}

		[LineNumberTable(1)]
		public override double getCpres()
		{
			return base.getCpres();
		}

		[LineNumberTable(1)]
		public override double getPseudoCriticalPressure()
		{
			return base.getPseudoCriticalPressure();
		}

		[LineNumberTable(1)]
		public override bool hasPlusFraction()
		{
			return base.hasPlusFraction();
		}

		[LineNumberTable(1)]
		public override ComponentInterface getComponentWithIndex(int i)
		{
			return base.getComponentWithIndex(i);
		}

		[LineNumberTable(1)]
		public override double getdPdVTn()
		{
			return base.getdPdVTn();
		}

		[LineNumberTable(1)]
		public override void setMixingRuleDefined(bool b)
		{
			base.setMixingRuleDefined(b);
		}

		[LineNumberTable(1)]
		public override double calcDiElectricConstantdTdT(double d)
		{
			return base.calcDiElectricConstantdTdT(d);
		}

		[LineNumberTable(1)]
		public override double[] getComposition(string str)
		{
			return base.getComposition(str);
		}

		[LineNumberTable(1)]
		public override double[] getMolarComposition()
		{
			return base.getMolarComposition();
		}

		[LineNumberTable(1)]
		public override double getOsmoticCoefficientOfWater()
		{
			return base.getOsmoticCoefficientOfWater();
		}

		[LineNumberTable(1)]
		public override double getDensity_GERG2008()
		{
			return base.getDensity_GERG2008();
		}

		[LineNumberTable(1)]
		public override double dFdNdV(int i)
		{
			return base.dFdNdV(i);
		}

		[LineNumberTable(1)]
		public override double dFdNdT(int i)
		{
			return base.dFdNdT(i);
		}

		[LineNumberTable(1)]
		public override double dFdNdN(int i1, int i2)
		{
			return base.dFdNdN(i1, i2);
		}

		[LineNumberTable(1)]
		public override double getExessGibbsEnergySymetric()
		{
			return base.getExessGibbsEnergySymetric();
		}

		[LineNumberTable(1)]
		public override double getEnthalpy(string str)
		{
			return base.getEnthalpy(str);
		}

		[LineNumberTable(1)]
		public override double getEnthalpy()
		{
			return base.getEnthalpy();
		}

		[LineNumberTable(1)]
		public override double FnV()
		{
			return base.FnV();
		}

		/// <summary>
		/// Marked Obsolete, so callers get a compiler warning, but it still forwards to the
		/// parent's result.
		/// </summary>
		[Obsolete]
		[LineNumberTable(1)]
		public override double getConductivity(string str)
		{
			return base.getConductivity(str);
		}

		[Obsolete]
		[LineNumberTable(1)]
		public override double getConductivity()
		{
			return base.getConductivity();
		}

		[LineNumberTable(1)]
		public override double getHresdP()
		{
			return base.getHresdP();
		}

		[LineNumberTable(1)]
		public override PhysicalPropertiesInterface getPhysicalProperties()
		{
			return base.getPhysicalProperties();
		}

		[LineNumberTable(1)]
		public override double FVV()
		{
			return base.FVV();
		}

		[LineNumberTable(1)]
		public override double[][] getdTVndSVnJaobiMatrix()
		{
			return base.getdTVndSVnJaobiMatrix();
		}

		[LineNumberTable(1)]
		public override void displayInteractionCoefficients(string str)
		{
			base.displayInteractionCoefficients(str);
		}

		[LineNumberTable(1)]
		public override void setProperties(PhaseInterface pi)
		{
			base.setProperties(pi);
		}

		[LineNumberTable(1)]
		public override ComponentInterface[] getcomponentArray()
		{
			return base.getcomponentArray();
		}

		[LineNumberTable(1)]
		public override double FnB()
		{
			return base.FnB();
		}

		[LineNumberTable(1)]
		public override double getActivityCoefficientUnSymetric(int i)
		{
			return base.getActivityCoefficientUnSymetric(i);
		}

		[LineNumberTable(1)]
		public override double gVV()
		{
			return base.gVV();
		}

		[LineNumberTable(1)]
		public override void initRefPhases(bool b, string str)
		{
			base.initRefPhases(b, str);
		}

		[LineNumberTable(1)]
		public override void initRefPhases(bool b)
		{
			base.initRefPhases(b);
		}

		[LineNumberTable(1)]
		public override bool hasTBPFraction()
		{
			return base.hasTBPFraction();
		}

		[LineNumberTable(1)]
		public override void resetPhysicalProperties()
		{
			base.resetPhysicalProperties();
		}

		[LineNumberTable(1)]
		public override double getEntropydT()
		{
			return base.getEntropydT();
		}

		[LineNumberTable(1)]
		public override void addMoles(int i, double d)
		{
			base.addMoles(i, d);
		}

		[LineNumberTable(1)]
		public override double getEntropydP()
		{
			return base.getEntropydP();
		}

		[LineNumberTable(1)]
		public override double getDensity_AGA8()
		{
			return base.getDensity_AGA8();
		}

		[LineNumberTable(1)]
		public override double getdUdVSn()
		{
			return base.getdUdVSn();
		}

		[LineNumberTable(1)]
		public override double FTV()
		{
			return base.FTV();
		}

		[LineNumberTable(1)]
		public override double FTT()
		{
			return base.FTT();
		}

		[LineNumberTable(1)]
		public override double getGamma()
		{
			return base.getGamma();
		}

		[LineNumberTable(1)]
		public override double getLogActivityCoefficient(int i1, int i2)
		{
			return base.getLogActivityCoefficient(i1, i2);
		}

		[LineNumberTable(1)]
		public override double F()
		{
			return base.F();
		}

		[LineNumberTable(1)]
		public override double getdUdSdVn(PhaseInterface pi)
		{
			return base.getdUdSdVn(pi);
		}

		[LineNumberTable(1)]
		public override void resetMixingRule(int i)
		{
			base.resetMixingRule(i);
		}

		[LineNumberTable(1)]
		public override void setPressure(double d)
		{
			base.setPressure(d);
		}

		[LineNumberTable(1)]
		public override double calcDiElectricConstant(double d)
		{
			return base.calcDiElectricConstant(d);
		}

		[LineNumberTable(1)]
		public override void setMoleFractions(double[] darr)
		{
			base.setMoleFractions(darr);
		}

		[LineNumberTable(1)]
		public override double getPseudoCriticalTemperature()
		{
			return base.getPseudoCriticalTemperature();
		}

		[LineNumberTable(1)]
		public override double getVolume(string str)
		{
			return base.getVolume(str);
		}

		[LineNumberTable(1)]
		public override double getVolume()
		{
			return base.getVolume();
		}

		[LineNumberTable(1)]
		public override double getWtFractionOfWaxFormingComponents()
		{
			return base.getWtFractionOfWaxFormingComponents();
		}

		[LineNumberTable(1)]
		public override double getHelmholtzEnergy()
		{
			return base.getHelmholtzEnergy();
		}

		[LineNumberTable(1)]
		public override void setAttractiveTerm(int i)
		{
			base.setAttractiveTerm(i);
		}

		[LineNumberTable(1)]
		public override double getLogPureComponentFugacity(int i, bool b)
		{
			return base.getLogPureComponentFugacity(i, b);
		}

		[LineNumberTable(1)]
		public override double getLogPureComponentFugacity(int i)
		{
			return base.getLogPureComponentFugacity(i);
		}

		[LineNumberTable(1)]
		public override double getEntropy(string str)
		{
			return base.getEntropy(str);
		}

		[LineNumberTable(1)]
		public override double getEntropy()
		{
			return base.getEntropy();
		}

		[LineNumberTable(1)]
		public override double getATT()
		{
			return base.getATT();
		}

		[LineNumberTable(1)]
		public override double getf_loc()
		{
			return base.getf_loc();
		}

		[LineNumberTable(1)]
		public override double fBV()
		{
			return base.fBV();
		}

		[LineNumberTable(1)]
		public override double getLogInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getLogInfiniteDiluteFugacity(i1, i2);
		}

		[LineNumberTable(1)]
		public override double getLogInfiniteDiluteFugacity(int i)
		{
			return base.getLogInfiniteDiluteFugacity(i);
		}

		[LineNumberTable(1)]
		public override void setMixingRuleGEModel(string str)
		{
			base.setMixingRuleGEModel(str);
		}

		[LineNumberTable(1)]
		public override double fBB()
		{
			return base.fBB();
		}

		[LineNumberTable(1)]
		public override void calcMolarVolume(bool b)
		{
			base.calcMolarVolume(b);
		}

		[LineNumberTable(1)]
		public override double getTemperature()
		{
			return base.getTemperature();
		}

		/// <summary>
		/// Forwards unchanged; removal is handled entirely by the parent, with no step specific to
		/// ComponentSrkCPAs.
		/// </summary>
		[LineNumberTable(1)]
		public override void removeComponent(string str, double d1, double d2, int i)
		{
			base.removeComponent(str, d1, d2, i);
		}

		[LineNumberTable(1)]
		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
		}

		[LineNumberTable(1)]
		public override double getDensity(string str)
		{
			return base.getDensity(str);
		}

		[LineNumberTable(1)]
		public override double getDensity()
		{
			return base.getDensity();
		}

		[LineNumberTable(1)]
		public override double[] groupTBPfractions()
		{
			return base.groupTBPfractions();
		}

		[LineNumberTable(1)]
		public override void setPhysicalProperties(int i)
		{
			base.setPhysicalProperties(i);
		}

		[LineNumberTable(1)]
		public override void setPhysicalProperties()
		{
			base.setPhysicalProperties();
		}

		[LineNumberTable(1)]
		public override double[] getProperties_GERG2008()
		{
			return base.getProperties_GERG2008();
		}

		/// <summary>
		/// Forwards unchanged; total volume is kept by the inherited classes, not by this one.
		/// </summary>
		[LineNumberTable(1)]
		public override void setTotalVolume(double d)
		{
			base.setTotalVolume(d);
		}

		[LineNumberTable(1)]
		public override double getSoundSpeed()
		{
			return base.getSoundSpeed();
		}

		[LineNumberTable(1)]
		public override double getdrhodT()
		{
			return base.getdrhodT();
		}

		/// <summary>
		/// Rebuilds an instance during .NET serialization by passing info and context to the
		/// parent, which restores all state because this class has no fields of its own;
		/// HideFromJava keeps the constructor out of the Java-facing view.
		/// </summary>
		[HideFromJava]
		protected PhaseSrkCPAs(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// Serialization identifier for this type; it is a compile-time constant and not instance
		/// state.
		/// </summary>
		private const long serialVersionUID = 1000L;
	}
}
