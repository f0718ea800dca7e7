// Stand-ins for NeqSim's PhaseSolid and PhaseElectrolyteCPA bases: SRK-type phases (as in
// NeqSim) whose cubic part runs in PhaseEos. The CPA association terms are not modelled; the
// g-function members exist for 023's PhaseElectrolyteCPAmiberix to override.
using System;
using System.Runtime.Serialization;
using neqsim.thermo.component;
using org.apache.logging.log4j;

namespace neqsim.thermo.phase
{
    [Serializable]
    public class PhaseSolid : PhaseEos
    {
        public PhaseSolid()
        {
            thermoPropertyModelName = "SRK-EoS";
            phaseTypeName = "solid";
            uEOS = 1.0;
            wEOS = 0.0;
            delta1 = 1.0;
            delta2 = 0.0;
        }

        protected PhaseSolid(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
        {
            base.addcomponent(molesInPhase);
            componentArray[compNumber] = new ComponentSolid(componentName, moles, molesInPhase, compNumber);
        }

        public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
        {
            base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
            phaseTypeName = "solid";
        }
    }

    /// <summary>
    /// NeqSim's PhaseElectrolyteCPA also carries electrolyte (ion) terms; this stub has none.
    /// </summary>
    [Serializable]
    public class PhaseElectrolyteCPA : PhaseEos
    {
        public static new Logger logger = LogManager.getLogger(ikvm.@internal.ClassLiteral<PhaseElectrolyteCPA>.Value);

        public PhaseElectrolyteCPA()
        {
            thermoPropertyModelName = "Electrolyte-CPA-EOS";
            uEOS = 1.0;
            wEOS = 0.0;
            delta1 = 1.0;
            delta2 = 0.0;
        }

        protected PhaseElectrolyteCPA(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
        {
            base.addcomponent(molesInPhase);
            componentArray[compNumber] = new ComponentSrkCPA(componentName, moles, molesInPhase, compNumber);
        }

        /// <summary>
        /// These throw in this stub, whereas NeqSim's class computes the CPA radial distribution
        /// function g and the volume derivatives of ln g.
        /// </summary>
        public virtual double calc_g() => throw Unmodelled();
        public virtual double calc_lngV() => throw Unmodelled();
        public virtual double calc_lngVV() => throw Unmodelled();
        public virtual double calc_lngVVV() => throw Unmodelled();
    }
}
