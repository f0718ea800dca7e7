/*
 * Configures an equation-of-state phase with u=1, w=0, delta1=1 and delta2=0, and fills its
 * component slots with ComponentRK objects.
 */
using System;
using neqsim.thermo.component;

namespace neqsim.thermo.phase
{
	[Serializable]
	public class PhaseRK : PhaseEos
	{
		private const long serialVersionUID = 1000L;

		public virtual PhaseRK clone()
		{
			PhaseRK phaseRK = null;
			try
			{
				phaseRK = (PhaseRK)base.clone();
			}
			catch (Exception ex)
			{
				PhaseEos.logger.error("Cloning failed.", ex);
			}
			// Returns null when the base clone throws, so callers get null rather than an
			// exception.
			return phaseRK;
		}

		public PhaseRK()
		{
			this.uEOS = 1f;
			this.wEOS = 0f;
			base.delta1 = 1f;
			base.delta2 = 0f;
		}

		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			base.addcomponent(molesInPhase);
			// Overwrites any component already at compNumber.
			this.componentArray[compNumber] = new ComponentRK(componentName, moles, molesInPhase, compNumber);
		}
	}
}
