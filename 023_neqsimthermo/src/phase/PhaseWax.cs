/*
 * Models a wax phase as a solid phase holding wax components. The constructor and every init set
 * its type name to "wax". Clones come from the base class, and a failed clone is logged and yields
 * null.
 */
using System;
using System.Runtime.Serialization;

using neqsim.thermo.component;

namespace neqsim.thermo.phase
{
	[Serializable]
	public class PhaseWax : PhaseSolid
	{
		private const long serialVersionUID = 1000L;

		public virtual PhaseWax clone()
		{
			PhaseWax phaseWax = null;
			try
			{
				phaseWax = (PhaseWax)base.clone();
			}
			catch (System.Exception throwable)
			{
				// On failure the error is only logged, so callers get null.
				logger.error("Cloning failed.", throwable);
			}
			return phaseWax;
		}

		public PhaseWax()
		{
			this.phaseTypeName = "wax";
		}

		public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
		{
			base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
			// Set again after the base init so the name stays "wax" whatever the base init
			// assigns.
			this.phaseTypeName = "wax";
		}

		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			base.addcomponent(molesInPhase);
			// The slot at compNumber always gets a ComponentWax, replacing whatever was there.
			this.componentArray[compNumber] = new ComponentWax(componentName, moles, molesInPhase, compNumber);
		}

		protected PhaseWax(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
