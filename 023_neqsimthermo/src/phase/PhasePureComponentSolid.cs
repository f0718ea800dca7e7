using System;

namespace neqsim.thermo.phase
{
	[Serializable]
	public class PhasePureComponentSolid : PhaseSolid
	{
		private const long serialVersionUID = 1000L;

		public PhasePureComponentSolid()
		{
		}

		public new virtual PhasePureComponentSolid clone()
		{
			PhasePureComponentSolid clonedPhase = null;
			try
			{
				clonedPhase = (PhasePureComponentSolid)base.clone();
			}
			catch (Exception ex)
			{
				logger.error("Cloning failed.", ex);
			}
			// Returns null if the base clone threw, since the exception is only logged, so callers
			// must handle a null result.
			return clonedPhase;
		}

		/// <summary>
		/// Initializes the phase and marks it as solid.
		/// </summary>
		/// <param name="totalNumberOfMoles">a double</param>
		/// <param name="numberOfComponents">a int</param>
		/// <param name="type">a int</param>
		/// <param name="phase">a int</param>
		/// <param name="beta">a double</param>
		public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
		{
			base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
			// Assigned after base.init so that "solid" replaces any name the base initialisation
			// set.
			phaseTypeName = "solid";
		}
	}
}
