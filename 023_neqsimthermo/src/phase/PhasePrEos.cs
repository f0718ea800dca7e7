/*
 * Turns the generic cubic equation-of-state phase into a Peng-Robinson phase by fixing its
 * constants and creating ComponentPR components.
 */
using System;
namespace neqsim.thermo.phase
{
	[Serializable]
	public class PhasePrEos : PhaseEos
	{
		private const long serialVersionUID = 1000L;

		public virtual PhasePrEos clone()
		{
			PhasePrEos result = null;
			try
			{
				result = (PhasePrEos)base.clone();
			}
			catch (global::System.Exception exception)
			{
				// Exceptions that map to a Java exception are logged and clone returns null;
				// anything else is rethrown.
				java.lang.Exception ex = global::IKVM.Runtime.ByteCodeHelper.MapException<java.lang.Exception>(exception, global::IKVM.Runtime.ByteCodeHelper.MapFlags.None);
				if (ex == null)
				{
					throw;
				}
				logger.error("Cloning failed.", ex);
			}
			return result;
		}

		public PhasePrEos()
		{
			thermoPropertyModelName = "PR-EoS";
			// With u = 2 and w = -1, the attraction denominator v² + 2bv - b² factors into (v +
			// delta1·b)(v + delta2·b), since delta1 + delta2 = 2 and delta1·delta2 = -1.
			uEOS = 2.0;
			wEOS = -1.0;
			delta1 = 1f + global::System.Math.Sqrt(2.0);
			delta2 = 1f - global::System.Math.Sqrt(2.0);
		}

		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			base.addcomponent(molesInPhase);
			// compNumber must index into componentArray.
			componentArray[compNumber] = new neqsim.thermo.component.ComponentPR(componentName, moles, molesInPhase, compNumber);
		}

		protected PhasePrEos(global::System.Runtime.Serialization.SerializationInfo info, global::System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}
	}
}
