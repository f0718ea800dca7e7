/*
 * Computes phase properties with a GERG mixture model through static calls on GERG2004EOS, in
 * place of the base class formulas. The mole fractions of the components are copied into the
 * 18-slot xFracGERG array in the order of the model's name list. Every model call passes those
 * slots, the temperature, the pressure divided by ten and the root selector IPHASE. init chooses
 * IPHASE from the phase number and swaps it when okVolume is false. It then fetches the fugacity
 * coefficients and the caloric properties, which the getters return from cached fields.
 */
using System;
using neqsim.thermo.component;
using neqsim.thermo.util.JNI;

namespace neqsim.thermo.phase
{
	[Serializable]
	public class PhaseGERG2004Eos : PhaseEos
	{
		private const long serialVersionUID = 1000L;

		private GERG2004EOS gergEOS;

		/// <summary>
		/// Slot i holds the fraction of the component at position i of gergEOS's name list.
		/// </summary>
		internal double[] xFracGERG;

		/// <summary>
		/// Root selector for each model call: init starts with -1 for phase 0 and -2 otherwise, and
		/// swaps the two on a retry.
		/// </summary>
		internal int IPHASE;

		/// <summary>
		/// Cleared by molarVolume when the compressibility it gets back is within 0.1 of -1111 or
		/// -2222.
		/// </summary>
		internal bool okVolume;

		internal double enthalpy;

		internal double entropy;

		internal double gibbsEnergy;

		internal double CpGERG;

		internal double CvGERG;

		internal double internalEnery;

		/// <summary>
		/// Returned by getJouleThomsonCoefficient; in this class only the constructor assigns it.
		/// </summary>
		internal double JTcoef;

		/// <summary>
		/// Every slot is rewritten on each call, so a component missing from the phase gets zero
		/// instead of a stale fraction.
		/// </summary>
		public virtual void setxFracGERG()
		{
			for (int i = 0; i < this.gergEOS.getNameList().Length; i++)
			{
				if (hasComponent(this.gergEOS.getNameList()[i]))
				{
					this.xFracGERG[i] = getComponent(this.gergEOS.getNameList()[i]).getx();
				}
				else
				{
					this.xFracGERG[i] = 0.0;
				}
			}
		}

		/// <summary>
		/// If the base clone throws, the error is logged and null is returned.
		/// </summary>
		public virtual PhaseGERG2004Eos clone()
		{
			PhaseGERG2004Eos phaseGERG2004Eos = null;
			try
			{
				phaseGERG2004Eos = (PhaseGERG2004Eos)base.clone();
			}
			catch (java.lang.Exception ex)
			{
				PhaseEos.logger.error("Cloning failed.", ex);
			}
			return phaseGERG2004Eos;
		}

		public PhaseGERG2004Eos()
		{
			this.gergEOS = new GERG2004EOS();
			this.xFracGERG = new double[18];
			this.IPHASE = 0;
			this.okVolume = true;
			this.enthalpy = 0.0;
			this.entropy = 0.0;
			this.gibbsEnergy = 0.0;
			this.CpGERG = 0.0;
			this.CvGERG = 0.0;
			this.internalEnery = 0.0;
			this.JTcoef = 0.0;
			thermoPropertyModelName = "GERG-EoS 2008";
		}

		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			// The base registers the moles first, then the slot at compNumber is overwritten with
			// a ComponentGERG2004.
			base.addcomponent(molesInPhase);
			this.componentArray[compNumber] = new ComponentGERG2004(componentName, moles, molesInPhase, compNumber);
		}

		public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
		{
			this.IPHASE = ((phase != 0) ? (-2) : (-1));
			base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
			setxFracGERG();
			// When molarVolume has flagged a marker value, init runs again with the other
			// selector, so phase 0 goes from -1 to -2.
			if (!this.okVolume)
			{
				this.IPHASE = ((phase != 0) ? (-1) : (-2));
				base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
			}
			if (type >= 1)
			{
				// This first call only probes the selector: if a present component's coefficient
				// is -1111, IPHASE becomes -2, and if it is -2222, IPHASE becomes -1. The second
				// call then uses the corrected selector.
				double[] fugacityCoefficients = GERG2004EOS.SPHIOTPX(this.temperature, pressure / 10.0, this.xFracGERG[0], this.xFracGERG[1], this.xFracGERG[2], this.xFracGERG[3], this.xFracGERG[4], this.xFracGERG[5], this.xFracGERG[6], this.xFracGERG[7], this.xFracGERG[8], this.xFracGERG[9], this.xFracGERG[10], this.xFracGERG[11], this.xFracGERG[12], this.xFracGERG[13], this.xFracGERG[14], this.xFracGERG[15], this.xFracGERG[16], this.xFracGERG[17], this.IPHASE);
				for (int i = 0; i < this.gergEOS.getNameList().Length; i++)
				{
					if (hasComponent(this.gergEOS.getNameList()[i]))
					{
						if (fugacityCoefficients[i] == -1111.0)
						{
							this.IPHASE = -2;
						}
						if (fugacityCoefficients[i] == -2222.0)
						{
							this.IPHASE = -1;
						}
					}
				}
				fugacityCoefficients = GERG2004EOS.SPHIOTPX(this.temperature, pressure / 10.0, this.xFracGERG[0], this.xFracGERG[1], this.xFracGERG[2], this.xFracGERG[3], this.xFracGERG[4], this.xFracGERG[5], this.xFracGERG[6], this.xFracGERG[7], this.xFracGERG[8], this.xFracGERG[9], this.xFracGERG[10], this.xFracGERG[11], this.xFracGERG[12], this.xFracGERG[13], this.xFracGERG[14], this.xFracGERG[15], this.xFracGERG[16], this.xFracGERG[17], this.IPHASE);
				for (int i = 0; i < this.gergEOS.getNameList().Length; i++)
				{
					if (hasComponent(this.gergEOS.getNameList()[i]))
					{
						getComponent(this.gergEOS.getNameList()[i]).setFugacityCoefficient(fugacityCoefficients[i]);
					}
				}
				// The assignments below take enthalpy, entropy, Cp, Cv, internal energy and Gibbs
				// energy from indices 2, 3, 4, 5, 9 and 10.
				double[] properties = GERG2004EOS.SALLOTPX(this.temperature, pressure / 10.0, this.xFracGERG[0], this.xFracGERG[1], this.xFracGERG[2], this.xFracGERG[3], this.xFracGERG[4], this.xFracGERG[5], this.xFracGERG[6], this.xFracGERG[7], this.xFracGERG[8], this.xFracGERG[9], this.xFracGERG[10], this.xFracGERG[11], this.xFracGERG[12], this.xFracGERG[13], this.xFracGERG[14], this.xFracGERG[15], this.xFracGERG[16], this.xFracGERG[17], this.IPHASE);
				this.gibbsEnergy = properties[10];
				this.internalEnery = properties[9];
				this.enthalpy = properties[2];
				this.entropy = properties[3];
				this.CpGERG = properties[4];
				this.CvGERG = properties[5];
				// The base init runs once more, after the cached properties have been refreshed.
				base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
			}
		}


		public override double getGibbsEnergy()
		{
			return this.gibbsEnergy;
		}


		public override double getJouleThomsonCoefficient()
		{
			return this.JTcoef;
		}


		public override double getEnthalpy()
		{
			return this.enthalpy;
		}


		public override double getEntropy()
		{
			return this.entropy;
		}


		public override double getInternalEnergy()
		{
			return this.internalEnery;
		}


		public override double getCp()
		{
			return this.CpGERG;
		}


		public override double getCv()
		{
			return this.CvGERG;
		}

		public override double molarVolume(double pressure, double temperature, double A, double B, int phase)
		{
			double z = GERG2004EOS.ZOTPX(temperature, pressure / 10.0, this.xFracGERG[0], this.xFracGERG[1], this.xFracGERG[2], this.xFracGERG[3], this.xFracGERG[4], this.xFracGERG[5], this.xFracGERG[6], this.xFracGERG[7], this.xFracGERG[8], this.xFracGERG[9], this.xFracGERG[10], this.xFracGERG[11], this.xFracGERG[12], this.xFracGERG[13], this.xFracGERG[14], this.xFracGERG[15], this.xFracGERG[16], this.xFracGERG[17], this.IPHASE);
			// The compressibility is compared against the marker values before it is used.
			this.okVolume = !(System.Math.Abs(2222.0 + z) < 0.1 || System.Math.Abs(1111.0 + z) < 0.1);
			// This is z times 8.314 times T over P; for example, z = 1, T = 300 and P = 10 give
			// 249.42.
			return z * 8.314 * temperature / pressure;
		}
	}
}
