/*
 * Models a phase whose radial distribution function is g = 1/(1 − eta), with eta = 0.475·b/V,
 * where b comes from getB and V is the total volume. It also supplies the first three volume
 * derivatives of ln g. Components added to it are replaced by the matching component type.
 */
using global::java.lang;
using neqsim.thermo.component;

namespace neqsim.thermo.phase
{
	[global::System.Serializable]
	public class PhaseElectrolyteCPAmiberix : PhaseElectrolyteCPA
	{
		
		private const long serialVersionUID = 1000L;

		public PhaseElectrolyteCPAmiberix()
		{
		}

		public virtual PhaseElectrolyteCPAmiberix clone()
		{
			PhaseElectrolyteCPAmiberix clonedPhase = null;
			try
			{
				clonedPhase = (PhaseElectrolyteCPAmiberix)base.clone();
			}
			catch (Exception ex)
			{
				PhaseElectrolyteCPA.logger.error("Cloning failed.", ex);
			}
			// Null when the base clone threw; the error has only been logged.
			return clonedPhase;
		}

		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			base.addcomponent(componentName, moles, molesInPhase, compNumber);
			// Overwrites the component the base call just created at compNumber.
			this.componentArray[compNumber] = new ComponentElectrolyteCPAmiberix(componentName, moles, molesInPhase, compNumber);
		}

		public override double calc_g()
		{
			// Example: b/V = 0.5 gives eta = 0.2375 and g = 1/0.7625 ≈ 1.311; eta reaching 1
			// divides by zero.
			double eta = 0.475 * this.getB() / this.getTotalVolume();
			return 1.0 / (1.0 - eta);
		}

		public override double calc_lngV()
		{
			double eta = 0.475 * this.getB() / this.getTotalVolume();
			// Since d eta/dV = −eta/V, d ln g/dV = (d eta/dV)/(1 − eta).
			return -(eta / this.getTotalVolume() / (1.0 - eta));
		}

		public override double calc_lngVV()
		{
			double eta = 0.475 * this.getB() / this.getTotalVolume();
			double etaDerivative = -0.475 * this.getB() / Math.pow(this.getTotalVolume(), 2.0);
			double oneMinusEta = 1.0 - eta;
			double result = -eta / (Math.pow(this.getTotalVolume(), 2.0) * oneMinusEta) + etaDerivative / (this.getTotalVolume() * oneMinusEta) - eta / (this.getTotalVolume() * oneMinusEta * oneMinusEta) * -1.0 * etaDerivative;
			return -result;
		}

		public override double calc_lngVVV()
		{
			double oneMinusEta = 1.0 - 0.475 * this.getB() / this.getTotalVolume();
			// The coefficients are 2·0.475³, 6·0.475² and 6·0.475, from differentiating −ln(1 −
			// eta) three times.
			double cubicTerm = 0.21434375 / Math.pow(oneMinusEta, 3.0) * Math.pow(this.getB(), 3.0) / Math.pow(this.getTotalVolume(), 6.0);
			double squareTerm = 1.35375 / Math.pow(oneMinusEta, 2.0) * Math.pow(this.getB(), 2.0) / Math.pow(this.getTotalVolume(), 5.0);
			double pow = Math.pow(this.getTotalVolume(), 4.0);
			return -cubicTerm - squareTerm - 2.85 / oneMinusEta * this.getB() / pow;
		}
	}
}
