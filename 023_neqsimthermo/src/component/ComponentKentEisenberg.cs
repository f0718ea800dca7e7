/*
 * Gives a component a fugacity coefficient taken from a pure vapor pressure or a Henry coefficient
 * rather than from the activity model it extends. The class derives from ComponentGeNRTL and runs
 * ComponentGeNRTL.cgg() from its static constructor. Its constructors only hand their arguments to
 * the base. fugcoef is the one member with logic of its own: it reads the reference-state type,
 * the ionic charge and the phase temperature and pressure, then writes the fugacity coefficient,
 * its natural log and the reference correction factor into inherited fields. Apart from the
 * constructors, the static setup and cloneAsObject, every other member is an override that passes
 * its arguments straight to the ComponentGeNRTL implementation and returns its result.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using IKVM.Attributes;
using neqsim.thermo;
using neqsim.thermo.atomElement;
using neqsim.thermo.component;
using neqsim.thermo.component.attractiveEosTerm;
using neqsim.thermo.mixingRule;
using neqsim.thermo.phase;
using neqsim.util.database;
using neqsim.util.exception;
using java.lang;

namespace neqsim.thermo.component
{
	/// <summary>
	/// Marked serializable for .NET; the class declares no instance fields of its own, so
	/// serialization adds nothing beyond the inherited state.
	/// </summary>
	[global::System.Serializable]
	public class ComponentKentEisenberg : ComponentGeNRTL
	{
		/// <summary>
		/// This is an explicit static constructor, so it runs exactly once, before the first
		/// instance is created or any static member is used. ComponentGeNRTL.cgg() has therefore
		/// run before fugcoef or any forwarded member executes.
		/// </summary>
		[HideFromJava]
		static ComponentKentEisenberg()
		{
			ComponentGeNRTL.cgg();
		}

		/// <summary>
		/// A compile-time constant, so its value is copied into any code that reads it; changing it
		/// here only takes effect in code rebuilt against this class.
		/// </summary>
		private const long serialVersionUID = 1000L;

		/// <summary>
		/// The body is empty; its only effect is that calling it triggers the static constructor
		/// above if that has not run yet.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static void InitializeClass()
		{
		}

		/// <summary>
		/// fugcoef calls this through virtual dispatch in its solvent branch, passing the phase
		/// temperature. A further subclass that overrides it therefore changes the solvent fugacity
		/// coefficient; here the value is the ComponentGeNRTL one. Like the other forwarding
		/// members, it is marked NoInlining, so it keeps its own stack frame, and it carries the
		/// Java modifiers Public, Bridge and Synthetic for the IKVM runtime.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getAntoineVaporPressure(double d) => base.getAntoineVaporPressure(d);

		/// <summary>
		/// fugcoef calls this through virtual dispatch for uncharged components outside the solvent
		/// reference state, so an override in a subclass changes that branch. Here the value comes
		/// from the base.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getHenryCoef(double d) => base.getHenryCoef(d);

		/// <summary>
		/// Passes the name, total moles, moles in this phase and component index to the
		/// ComponentGeNRTL constructor unchanged and sets nothing else. referenceStateType and
		/// ionicCharge, which fugcoef reads later, hold whatever the base leaves in them.
		/// </summary>
		[LineNumberTable(new byte[] { 159, 170, 111 })]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public ComponentKentEisenberg(string component_name, double moles, double molesInPhase, int compnumber)
			: base(component_name, moles, molesInPhase, compnumber)
		{
		}

		/// <summary>
		/// Chooses one of three rules, stores the result and returns it. With reference state
		/// "solvent", the coefficient is the vapor pressure at the phase temperature divided by the
		/// phase pressure. Otherwise, for ionicCharge 0, it is the Henry coefficient at that
		/// temperature divided by the phase pressure. For any nonzero charge, positive or negative,
		/// it is a fixed 100000000.0. It then stores the natural log in logFugacityCoefficient. No
		/// value from the base activity model enters the result, and each call recomputes from the
		/// phase, so the outcome does not depend on earlier calls.
		/// </summary>
		[LineNumberTable(new byte[]
		{
			159, 176, 102, 114, 97, 53, 134, 104, 98, 102,
			104, 97, 53, 134, 98, 144, 136, 146
		})]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fugcoef(PhaseInterface phase)
		{
			// A multiplier held at 1.0, so multiplying it into the vapor-pressure ratio leaves
			// that ratio unchanged. It is also the value recorded as gammaRefCor.
			double solventGamma = 1.0;
			// A Java String.equals comparison, so the match is exact and case-sensitive; any other
			// value, such as "Solvent", falls through to the solute branch.
			if (java.lang.String.instancehelper_equals(this.referenceStateType, "solvent"))
			{
				// Worked example: vapor pressure 0.5 and phase pressure 2.0 give 0.5 / 2.0 = 0.25,
				// whose log is about -1.386. With a phase pressure of 0, the double division
				// yields infinity for a positive vapor pressure instead of throwing.
				base.fugacityCoefficient = solventGamma * getAntoineVaporPressure(phase.getTemperature()) / phase.getPressure();
				// gammaRefCor ends up 1.0 on this path, the same as on the solute path below, so
				// its value after a call does not reveal which branch ran.
				this.gammaRefCor = solventGamma;
			}
			else
			{
				// Plays the same role as solventGamma: fixed at 1.0, so the Henry ratio passes
				// through unchanged.
				double soluteGamma = 1.0;
				// Only a charge of exactly zero counts as uncharged. The test reads the
				// ionicCharge field, not the isIsIon flag, so setIsIon alone does not move a
				// component between branches.
				if (base.ionicCharge == 0)
				{
					// Worked example: a Henry coefficient of 50 at the phase temperature and a
					// pressure of 10 give 50 / 10 = 5.0, whose log is about 1.609.
					base.fugacityCoefficient = soluteGamma * getHenryCoef(phase.getTemperature()) / phase.getPressure();
				}
				else
				{
					// Charged species get this constant whatever the temperature and pressure, so
					// its log, about 18.42, is fixed as well; getHenryCoef and
					// getAntoineVaporPressure are not called on this path.
					base.fugacityCoefficient = 100000000.0;
				}
				// Set for both charged and uncharged solutes, after the coefficient has been
				// chosen.
				this.gammaRefCor = soluteGamma;
			}
			// Computed from the value just stored, so the two fields agree when this method
			// returns. Java Math.log gives negative infinity for a coefficient of 0 and NaN for a
			// negative one, for example from a negative pressure.
			base.logFugacityCoefficient = java.lang.Math.log(base.fugacityCoefficient);
			// Returns the same value already written to fugacityCoefficient, so a caller may use
			// either the return value or the field.
			return base.fugacityCoefficient;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setStokesCationicDiameter(double d)
		{
			base.setStokesCationicDiameter(d);
		}

		/// <summary>
		/// fugcoef neither reads nor writes any density derivative, so this value is entirely the
		/// ComponentGeNRTL one.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdrhodN()
		{
			return base.getdrhodN();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setVolumeCorrectionT(double d)
		{
			base.setVolumeCorrectionT(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setSolidCheck(bool b)
		{
			base.setSolidCheck(b);
		}

		/// <summary>
		/// fugcoef uses only the vapor pressure itself; nothing in this class calls this
		/// temperature derivative.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getAntoineVaporPressuredT(double d)
		{
			return base.getAntoineVaporPressuredT(d);
		}

		/// <summary>
		/// Not specialized here: the phase, the component index and the two double arguments go to
		/// the base in the same order, and the numeric pressure derivative is whatever
		/// ComponentGeNRTL computes.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fugcoefDiffPresNumeric(PhaseInterface pi, int i, double d1, double d2)
		{
			return base.fugcoefDiffPresNumeric(pi, i, d1, d2);
		}

		/// <summary>
		/// The CAS number getter and setter both go to the base, so a value set through either
		/// class is read back from the same inherited storage.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override string getCASnumber()
		{
			return base.getCASnumber();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getVolumeCorrectionT_CPA()
		{
			return base.getVolumeCorrectionT_CPA();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setVoli(double d)
		{
			base.setVoli(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setCASnumber(string str)
		{
			base.setCASnumber(str);
		}

		/// <summary>
		/// fugcoef is the only member this class redefines; pressure derivatives such as this one
		/// come from ComponentGeNRTL unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double fugcoefDiffPres(PhaseInterface pi)
		{
			return base.fugcoefDiffPres(pi);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setRacketZ(double d)
		{
			base.setRacketZ(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getReferenceEnthalpy()
		{
			return base.getReferenceEnthalpy();
		}

		/// <summary>
		/// The wax-former getter here and the setter further down both use the base, and neither
		/// affects fugcoef's branch choice.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override bool isWaxFormer()
		{
			return base.isWaxFormer();
		}

		/// <summary>
		/// The string argument goes to the base unchanged, with no checking in this class; getRate
		/// and getTotalFlowRate below behave the same way.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getFlowRate(string str)
		{
			return base.getFlowRate(str);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setFormulae(string str)
		{
			base.setFormulae(str);
		}

		/// <summary>
		/// Like the pressure counterpart, the numeric temperature derivative is taken from the base
		/// with its arguments in the original order.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double fugcoefDiffTempNumeric(PhaseInterface pi, int i, double d1, double d2)
		{
			return base.fugcoefDiffTempNumeric(pi, i, d1, d2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setLiquidConductivityParameter(double d, int i)
		{
			base.setLiquidConductivityParameter(d, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getPureComponentLiquidDensity(double d)
		{
			return base.getPureComponentLiquidDensity(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getPureComponentCpSolid(double d)
		{
			return base.getPureComponentCpSolid(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setAssociationScheme(string str)
		{
			base.setAssociationScheme(str);
		}

		/// <summary>
		/// Sets the base component type. fugcoef branches on referenceStateType, not on this value,
		/// so changing the type does not by itself switch fugcoef between solvent and solute.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setComponentType(string str)
		{
			base.setComponentType(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getViscosityCorrectionFactor()
		{
			return base.getViscosityCorrectionFactor();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getSurfTensInfluenceParam(int i)
		{
			return base.getSurfTensInfluenceParam(i);
		}

		/// <summary>
		/// getCpA through getCpE, and the matching setters further down, each forward to the base
		/// one for one; their order in this class has no effect.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getCpB()
		{
			return base.getCpB();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCpC()
		{
			return base.getCpC();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCpE()
		{
			return base.getCpE();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCpD()
		{
			return base.getCpD();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setIsNormalComponent(bool b)
		{
			base.setIsNormalComponent(b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setAssociationEnergySAFT(double d)
		{
			base.setAssociationEnergySAFT(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCpA()
		{
			return base.getCpA();
		}

		/// <summary>
		/// fugcoef does not consult the hydrocarbon, inert, wax or hydrate flags; only the
		/// reference-state type and ionic charge decide its branch.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override bool isHydrocarbon()
		{
			return base.isHydrocarbon();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setLennardJonesMolecularDiameter(double d)
		{
			base.setLennardJonesMolecularDiameter(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getRacketZCPA()
		{
			return base.getRacketZCPA();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getVolumeCorrectionConst()
		{
			return base.getVolumeCorrectionConst();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getCriticalVolume()
		{
			return base.getCriticalVolume();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getLiquidConductivityParameter(int i)
		{
			return base.getLiquidConductivityParameter(i);
		}

		/// <summary>
		/// fugcoef decides charged versus uncharged from ionicCharge, so this flag and the branch
		/// taken there can disagree if the two are set separately.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override bool isIsIon()
		{
			return base.isIsIon();
		}

		/// <summary>
		/// The temperature derivative also comes from the base; fugcoef's only temperature input is
		/// the value it hands to getAntoineVaporPressure or getHenryCoef.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double fugcoefDiffTemp(PhaseInterface pi)
		{
			return base.fugcoefDiffTemp(pi);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getStokesCationicDiameter()
		{
			return base.getStokesCationicDiameter();
		}

		/// <summary>
		/// cloneAsObject at the end of the class calls this method, so both routes reach the same
		/// base clone and return the same kind of copy.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override Component clone()
		{
			return base.clone();
		}

		/// <summary>
		/// The fugacity derivatives read and written by getdfugdx, getdfugdt, getdfugdp, getdfugdn
		/// and their setters are inherited; fugcoef does not update any of them when it recomputes
		/// the coefficient.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getdfugdx(int i)
		{
			return base.getdfugdx(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getdfugdt()
		{
			return base.getdfugdt();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setCriticalViscosity(double d)
		{
			base.setCriticalViscosity(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdfugdp()
		{
			return base.getdfugdp();
		}

		/// <summary>
		/// The phase is passed straight to the base; fugcoef takes nothing from molarity or
		/// molality.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getMolarity(PhaseInterface pi)
		{
			return base.getMolarity(pi);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getdfugdn(int i)
		{
			return base.getdfugdn(i);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool isIsPlusFraction()
		{
			return base.isIsPlusFraction();
		}

		/// <summary>
		/// The string, the two doubles and the integer go to the base in order; this class adds no
		/// setup after base creation.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void createComponent(string str, double d1, double d2, int i)
		{
			base.createComponent(str, d1, d2, i);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getVolumeCorrection()
		{
			return base.getVolumeCorrection();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override string getFormulae()
		{
			return base.getFormulae();
		}

		/// <summary>
		/// Henry-coefficient parameters are kept only in the base; this class holds no copy of
		/// them, so the getter and setter at 710 act on the same base data.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] getHenryCoefParameter()
		{
			return base.getHenryCoefParameter();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setdfugdx(int i, double d)
		{
			base.setdfugdx(i, d);
		}

		/// <summary>
		/// This index-and-value overload and the whole-array overload below each go to their own
		/// base overload; neither is redirected to the other here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setMatiascopemanParams(int i, double d)
		{
			base.setMatiascopemanParams(i, d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setMatiascopemanParams(double[] darr)
		{
			base.setMatiascopemanParams(darr);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setdfugdn(int i, double d)
		{
			base.setdfugdn(i, d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setdfugdp(double d)
		{
			base.setdfugdp(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setdfugdt(double d)
		{
			base.setdfugdt(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setIsHydrateFormer(bool b)
		{
			base.setIsHydrateFormer(b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setWaxFormer(bool b)
		{
			base.setWaxFormer(b);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getmSAFTi()
		{
			return base.getmSAFTi();
		}

		/// <summary>
		/// No state of this class needs initializing here: fugcoef rereads the phase and inherited
		/// fields on every call, so this and Finit only run the base behaviour.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void init(double d1, double d2, double d3, double d4, int i)
		{
			base.init(d1, d2, d3, d4, i);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setTriplePointTemperature(double d)
		{
			base.setTriplePointTemperature(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getAssociationVolumeSAFT()
		{
			return base.getAssociationVolumeSAFT();
		}

		/// <summary>
		/// Returns the base component type, which is separate from referenceStateType, the field
		/// fugcoef compares against "solvent".
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override string getComponentType()
		{
			return base.getComponentType();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setCriticalCompressibilityFactor(double d)
		{
			base.setCriticalCompressibilityFactor(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getCriticalCompressibilityFactor()
		{
			return base.getCriticalCompressibilityFactor();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getDiElectricConstantdTdT(double d)
		{
			return base.getDiElectricConstantdTdT(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setAssociationEnergy(double d)
		{
			base.setAssociationEnergy(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setmSAFTi(double d)
		{
			base.setmSAFTi(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setVolumeCorrectionT_CPA(double d)
		{
			base.setVolumeCorrectionT_CPA(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getSurfaceTenisionInfluenceParameter(double d)
		{
			return base.getSurfaceTenisionInfluenceParameter(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setEpsikSAFT(double d)
		{
			base.setEpsikSAFT(d);
		}

		/// <summary>
		/// The component number given to the constructor also goes to the base, so the constructor
		/// argument and this setter act on the same inherited state.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setComponentNumber(int i)
		{
			base.setComponentNumber(i);
		}

		/// <summary>
		/// fugcoef assigns the fugacityCoefficient field directly rather than through this setter,
		/// so an override of this setter in a subclass would not see values computed by fugcoef.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setFugacityCoefficient(double d)
		{
			base.setFugacityCoefficient(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getNormalBoilingPoint()
		{
			return base.getNormalBoilingPoint();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getNormalLiquidDensity()
		{
			return base.getNormalLiquidDensity();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override int getIndex()
		{
			return base.getIndex();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getSigmaSAFTi()
		{
			return base.getSigmaSAFTi();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getAntoineASolid()
		{
			return base.getAntoineASolid();
		}

		/// <summary>
		/// Activity-coefficient values and their derivatives come from the base model. fugcoef does
		/// not use them, since its own multipliers stay at 1.0.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getlnGammadt()
		{
			return base.getlnGammadt();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getlnGammadn(int i)
		{
			return base.getlnGammadn(i);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getRate(string str)
		{
			return base.getRate(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getDebyeDipoleMoment()
		{
			return base.getDebyeDipoleMoment();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getMolality(PhaseInterface pi)
		{
			return base.getMolality(pi);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool isHydrateFormer()
		{
			return base.isHydrateFormer();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setVolumeCorrectionConst(double d)
		{
			base.setVolumeCorrectionConst(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setSphericalCoreRadius(double d)
		{
			base.setSphericalCoreRadius(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool isInert()
		{
			return base.isInert();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getPureComponentCpLiquid(double d)
		{
			return base.getPureComponentCpLiquid(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setHenryCoefParameter(double[] darr)
		{
			base.setHenryCoefParameter(darr);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getAntoineBSolid()
		{
			return base.getAntoineBSolid();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override Element getElements()
		{
			return base.getElements();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setCpE(double d)
		{
			base.setCpE(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setCpD(double d)
		{
			base.setCpD(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setCpC(double d)
		{
			base.setCpC(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setCpB(double d)
		{
			base.setCpB(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setCpA(double d)
		{
			base.setCpA(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override bool isIsTBPfraction()
		{
			return base.isIsTBPfraction();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setSurfTensInfluenceParam(int i, double d)
		{
			base.setSurfTensInfluenceParam(i, d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setSigmaSAFTi(double d)
		{
			base.setSigmaSAFTi(d);
		}

		/// <summary>
		/// fugcoef involves no attractive term, so choosing one through setAttractiveTerm only
		/// changes what base members compute.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override AttractiveTermInterface getAttractiveTerm()
		{
			return base.getAttractiveTerm();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setCriticalVolume(double d)
		{
			base.setCriticalVolume(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] getMatiascopemanSolidParams()
		{
			return base.getMatiascopemanSolidParams();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getVolumeCorrectionT()
		{
			return base.getVolumeCorrectionT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override int getOrginalNumberOfAssociationSites()
		{
			return base.getOrginalNumberOfAssociationSites();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getPureComponentSolidDensity(double d)
		{
			return base.getPureComponentSolidDensity(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override bool isIsNormalComponent()
		{
			return base.isIsNormalComponent();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setNormalBoilingPoint(double d)
		{
			base.setNormalBoilingPoint(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setAssociationVolume(double d)
		{
			base.setAssociationVolume(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getGibbsEnergyOfFormation()
		{
			return base.getGibbsEnergyOfFormation();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getHsub()
		{
			return base.getHsub();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setReferenceEnthalpy(double d)
		{
			base.setReferenceEnthalpy(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getAntoineCSolid()
		{
			return base.getAntoineCSolid();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setIsPlusFraction(bool b)
		{
			base.setIsPlusFraction(b);
		}

		/// <summary>
		/// This two-argument overload and the one-argument overload below each go to their own base
		/// overload with the arguments unchanged.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void addMolesChemReac(double d1, double d2)
		{
			base.addMolesChemReac(d1, d2);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void addMolesChemReac(double d)
		{
			base.addMolesChemReac(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getPureComponentHeatOfVaporization(double d)
		{
			return base.getPureComponentHeatOfVaporization(d);
		}

		/// <summary>
		/// fugcoef writes gammaRefCor as 1.0 on every path before it returns; what this getter
		/// reports is decided by the base implementation.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getGammaRefCor()
		{
			return base.getGammaRefCor();
		}

		/// <summary>
		/// The string goes to the base unchanged; this class adds no checks before the base
		/// database call.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void insertComponentIntoDatabase(string str)
		{
			base.insertComponentIntoDatabase(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override string getAssociationScheme()
		{
			return base.getAssociationScheme();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setLennardJonesEnergyParameter(double d)
		{
			base.setLennardJonesEnergyParameter(d);
		}

		/// <summary>
		/// The log of the base activity coefficient is not combined with logFugacityCoefficient
		/// anywhere in this class.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getlnGamma()
		{
			return base.getlnGamma();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override bool calcActivity()
		{
			return base.calcActivity();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setNormalLiquidDensity(double d)
		{
			base.setNormalLiquidDensity(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getHeatOfVapourization(double d)
		{
			return base.getHeatOfVapourization(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCCsolidVaporPressure(double d)
		{
			return base.getCCsolidVaporPressure(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setComponentName(string str)
		{
			base.setComponentName(str);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getLennardJonesEnergyParameter()
		{
			return base.getLennardJonesEnergyParameter();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getLennardJonesMolecularDiameter()
		{
			return base.getLennardJonesMolecularDiameter();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getCriticalViscosity()
		{
			return base.getCriticalViscosity();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setAcentricFactor(double d)
		{
			base.setAcentricFactor(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setHeatOfFusion(double d)
		{
			base.setHeatOfFusion(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setIdealGasEnthalpyOfFormation(double d)
		{
			base.setIdealGasEnthalpyOfFormation(d);
		}

		/// <summary>
		/// Copying properties from another component is left to the base; this class has no fields
		/// of its own to copy.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setProperties(ComponentInterface ci)
		{
			base.setProperties(ci);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setAntoineASolid(double d)
		{
			base.setAntoineASolid(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setPaulingAnionicDiameter(double d)
		{
			base.setPaulingAnionicDiameter(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getTotalFlowRate(string str)
		{
			return base.getTotalFlowRate(str);
		}

		/// <summary>
		/// Changes only the base ion flag; the fugcoef branch follows ionicCharge instead, so both
		/// need setting for a consistent charged component.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setIsIon(bool b)
		{
			base.setIsIon(b);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setStandardDensity(double d)
		{
			base.setStandardDensity(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void addMoles(double d)
		{
			base.addMoles(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setlnGammadn(int i, double d)
		{
			base.setlnGammadn(i, d);
		}

		/// <summary>
		/// Not used by fugcoef, which needs the pressure at a given temperature, not the
		/// temperature at a given pressure.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getAntoineVaporTemperature(double d)
		{
			return base.getAntoineVaporTemperature(d);
		}

		/// <summary>
		/// The chemical potential is computed wholly by the base; nothing in this class feeds into
		/// it beyond the inherited fields fugcoef may have written.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getChemicalPotential(PhaseInterface pi)
		{
			return base.getChemicalPotential(pi);
		}

		/// <summary>
		/// fugcoef uses the Henry coefficient but not this temperature derivative of it.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getHenryCoefdT(double d)
		{
			return base.getHenryCoefdT(d);
		}

		/// <summary>
		/// fugcoef's result does not depend on this base activity coefficient, since its
		/// multipliers are fixed at 1.0.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getGamma()
		{
			return base.getGamma();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getStandardDensity()
		{
			return base.getStandardDensity();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setb(double d)
		{
			base.setb(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void seta(double d)
		{
			base.seta(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getEpsikSAFT()
		{
			return base.getEpsikSAFT();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setRacketZCPA(double d)
		{
			base.setRacketZCPA(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setAntoineBSolid(double d)
		{
			base.setAntoineBSolid(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getAssociationEnergySAFT()
		{
			return base.getAssociationEnergySAFT();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getDiElectricConstantdT(double d)
		{
			return base.getDiElectricConstantdT(d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setAttractiveTerm(int i)
		{
			base.setAttractiveTerm(i);
		}

		/// <summary>
		/// The two doubles go to the base in order; entropy is not adjusted for the vapor-pressure
		/// or Henry reference state chosen by fugcoef.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getEntropy(double d1, double d2)
		{
			return base.getEntropy(d1, d2);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void setMatiascopemanSolidParams(double[] darr)
		{
			base.setMatiascopemanSolidParams(darr);
		}

		/// <summary>
		/// The phase, four doubles and two integers go to the base in order; like init, nothing
		/// here resets values that fugcoef stored earlier.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override void Finit(PhaseInterface pi, double d1, double d2, double d3, double d4, int i1, int i2)
		{
			base.Finit(pi, d1, d2, d3, d4, i1, i2);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getAcentricFactor()
		{
			return base.getAcentricFactor();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getCCsolidVaporPressuredT(double d)
		{
			return base.getCCsolidVaporPressuredT(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override int getComponentNumber()
		{
			return base.getComponentNumber();
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double getDiElectricConstant(double d)
		{
			return base.getDiElectricConstant(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setNumberOfAssociationSites(int i)
		{
			base.setNumberOfAssociationSites(i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getIdEntropy(double d)
		{
			return base.getIdEntropy(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setMatiascopemanParamsPR(int i, double d)
		{
			base.setMatiascopemanParamsPR(i, d);
		}

		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool isIsHydrateFormer()
		{
			return base.isIsHydrateFormer();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setAssociationVolumeSAFT(double d)
		{
			base.setAssociationVolumeSAFT(d);
		}

		/// <summary>
		/// The log-fugacity temperature derivative is the base one, not derived from the ratio that
		/// fugcoef places in logFugacityCoefficient.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double logfugcoefdT(PhaseInterface pi)
		{
			return base.logfugcoefdT(pi);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getlnGammadtdt()
		{
			return base.getlnGammadtdt();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setIsTBPfraction(bool b)
		{
			base.setIsTBPfraction(b);
		}

		/// <summary>
		/// The pressure derivative of the log fugacity coefficient likewise comes from the base
		/// formula.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double logfugcoefdP(PhaseInterface pi)
		{
			return base.logfugcoefdP(pi);
		}

		/// <summary>
		/// The array of composition derivatives is returned exactly as the base produces it; this
		/// class does not copy or change it.
		/// </summary>
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override double[] logfugcoefdN(PhaseInterface pi)
		{
			return base.logfugcoefdN(pi);
		}

		/// <summary>
		/// The single-component derivative for index i also comes from the base, so it matches the
		/// entry the base would put in logfugcoefdN.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double logfugcoefdNi(PhaseInterface pi, int i)
		{
			return base.logfugcoefdNi(pi, i);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setMolarMass(double d)
		{
			base.setMolarMass(d);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override void setAntoineCSolid(double d)
		{
			base.setAntoineCSolid(d);
		}

		/// <summary>
		/// getVoli and setVoli both use the base, so a value set through one is read back through
		/// the other from the same inherited state.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[ModifiersAttribute(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
		public override double getVoli()
		{
			return base.getVoli();
		}

		/// <summary>
		/// Passes the serialization info and context unchanged to the base constructor; this class
		/// has no fields of its own to restore.
		/// </summary>
		[HideFromJava]
		protected ComponentKentEisenberg(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// NameSig presents this to Java as clone returning Component, while HideFromJava keeps the
		/// .NET name out of Java view. It calls the virtual clone above, so an override in a
		/// subclass is still honoured, and returns the copy typed as object.
		/// </summary>
		[HideFromJava]
		[NameSig("clone", "()Lneqsim.thermo.component.Component;")]
		public object cloneAsObject()
		{
			return clone();
		}
	}
}
