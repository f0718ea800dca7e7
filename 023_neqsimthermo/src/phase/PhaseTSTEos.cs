using System;

namespace neqsim.thermo.phase
{
    /// <summary>
    /// <p>
    /// PhaseTSTEos class.
    /// </p>
    /// </summary>
    [Serializable]
    public class PhaseTSTEos : neqsim.thermo.phase.PhaseEos
    {
        private const long serialVersionUID = 1000L;

        /// <summary>
        /// <p>
        /// clone.
        /// </p>
        /// </summary>
        /// <returns>a <see cref="neqsim.thermo.phase.PhaseTSTEos"/> object.</returns>
        public virtual neqsim.thermo.phase.PhaseTSTEos clone()
        {
            neqsim.thermo.phase.PhaseTSTEos clonedPhase = null;
            try
            {
                clonedPhase = (neqsim.thermo.phase.PhaseTSTEos)base.clone();
            }
            catch (System.Exception e)
            {
                neqsim.thermo.phase.PhaseEos.logger.error("Cloning failed.", e);
            }
            // A failed copy is only logged, so this returns null and callers must check for it.
            return clonedPhase;
        }

        /// <summary>
        /// <p>
        /// Constructor for PhaseTSTEos.
        /// </p>
        /// </summary>
        public PhaseTSTEos()
        {
            {
                // These fixed parameters set which cubic form this phase uses; the ComponentTST
                // objects added below belong to the same equation.
                uEOS = 2.5;
                wEOS = -1.5;
                delta1 = 3.0;
                delta2 = -0.5;
            }
        }

        /// <summary>
        /// <p>
        /// addcomponent.
        /// </p>
        /// </summary>
        /// <param name="componentName">a string</param>
        /// <param name="moles">a double</param>
        /// <param name="molesInPhase">a double</param>
        /// <param name="compNumber">a int</param>
        public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber
            )
        {
            // The base call runs first, then slot compNumber is overwritten with a ComponentTST,
            // so any earlier entry at that index is replaced.
            base.addcomponent(molesInPhase);
            componentArray[compNumber] = new neqsim.thermo.component.ComponentTST(componentName, moles,
                molesInPhase, compNumber);
        }
    }
}
