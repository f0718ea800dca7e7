/*
 * Defines an equation-of-state component whose parameter hooks are replaced by constants: calca,
 * calcb and the volume correction return zero, while alpha and both of its temperature derivatives
 * return one. init hands everything to the base class.
 */
using System;
using neqsim.thermo.phase;

namespace neqsim.thermo.component
{
	[Serializable]
	public class ComponentGERG2004 : ComponentEos
	{
		/// <summary>
		/// If the base clone throws, the error is logged and null is returned; otherwise the base
		/// copy is cast to this type.
		/// </summary>
		public virtual ComponentGERG2004 clone()
		{
			ComponentGERG2004 componentGERG = null;
			try
			{
				componentGERG = (ComponentGERG2004)base.clone();
			}
			catch (Exception ex)
			{
				logger.error("Cloning failed.", ex);
			}
			return componentGERG;
		}

		public ComponentGERG2004(string component_name, double moles, double molesInPhase, int compnumber) : base(component_name, moles, molesInPhase, compnumber)
		{
		}

		public ComponentGERG2004(int number, double TC, double PC, double M, double a, double moles) : base(number, TC, PC, M, a, moles)
		{
		}

		public override void init(double temperature, double pressure, double totalNumberOfMoles, double beta, int type)
		{
			base.init(temperature, pressure, totalNumberOfMoles, beta, type);
		}

		public override double getVolumeCorrection()
		{
			return 0f;
		}

		public override double calca()
		{
			return 0f;
		}

		public override double calcb()
		{
			return 0f;
		}

		/// <summary>
		/// The phase argument is never read, so the result is whatever the inherited
		/// fugacityCoefficient field holds when this is called.
		/// </summary>
		public override double fugcoef(PhaseInterface phase)
		{
			return fugacityCoefficient;
		}

		public override double alpha(double temperature)
		{
			return 1f;
		}

		public override double diffaT(double temperature)
		{
			return 1f;
		}

		public override double diffdiffaT(double temperature)
		{
			return 1f;
		}

		private const long serialVersionUID = 1000L;
	}
}
