/*
 * Overrides the calc_lngi family of a CPA component with one quotient, 0.475·Bi/(V − 0.475·B),
 * where V is the phase total volume and B the phase B. The volume and component-j derivatives
 * follow from it.
 */
using IKVM.Runtime;
using neqsim.thermo.phase;
using System;

namespace neqsim.thermo.component
{
	[Serializable]
	public class ComponentSrkCPAs : ComponentSrkCPA
	{
		private const long serialVersionUID = 1000L;

		public virtual ComponentSrkCPAs clone()
		{
			// Stays null if the base clone throws an exception that maps to a Java exception. That
			// exception is logged and null is returned, while an unmappable one is rethrown.
			ComponentSrkCPAs result = null;
			try
			{
				result = (ComponentSrkCPAs)base.clone();
			}
			catch (global::System.Exception exception)
			{
				java.lang.Exception mapped = ByteCodeHelper.MapException<java.lang.Exception>(exception, ByteCodeHelper.MapFlags.None);
				if (mapped == null)
				{
					throw;
				}
				ComponentEos.logger.error("Cloning failed.", mapped);
			}
			return result;
		}

		public ComponentSrkCPAs(string component_name, double moles, double molesInPhase, int compnumber)
			: base(component_name, moles, molesInPhase, compnumber)
		{
		}

		public ComponentSrkCPAs(int number, double TC, double PC, double M, double a, double moles)
			: base(number, TC, PC, M, a, moles)
		{
		}

		public override double calc_lngi(PhaseInterface phase)
		{
			// Example: V = 10, B = 4, Bi = 2 gives a free volume of 8.1 and 0.95/8.1 ≈ 0.117.
			return 0.475 * getBi() / (phase.getTotalVolume() - 0.475 * phase.getB());
		}

		public override double calc_lngidV(PhaseInterface phase)
		{
			double freeVolume = phase.getTotalVolume() - 0.475 * phase.getB();
			// Derivative of calc_lngi in V. With the same numbers it is −0.95/65.61 ≈ −0.0145.
			return -0.475 * getBi() / (freeVolume * freeVolume);
		}

		public override double calc_lngij(int j, PhaseInterface phase)
		{
			double freeVolume = phase.getTotalVolume() - 0.475 * phase.getB();
			// Quotient rule: the free volume falls by 0.475·Bj per mole of j, so 0.475·Bij/F +
			// 0.475·Bj·0.475·Bi/F².
			return (0.475 * getBij(j) * freeVolume + 0.475 * ((ComponentEosInterface)phase.getComponent(j)).getBi() * 0.475 * getBi()) / (freeVolume * freeVolume);
		}
	}
}
