// Stand-in for NeqSim's ComponentEos: the attractive parameter a(T) = a alpha(T), the covolume
// and the cubic-EOS fugacity coefficient, done for real. The phase (PhaseEos) gives the mixture
// A, B, Z and delta1/delta2; the mixing rule gives each component its Ai and Bi.
using System;
using System.Runtime.Serialization;
using neqsim.thermo.component.attractiveEosTerm;
using neqsim.thermo.phase;
using org.apache.logging.log4j;

namespace neqsim.thermo.component
{
    [Serializable]
    public abstract partial class ComponentEos : Component, ComponentEosInterface
    {
        public static Logger logger = LogManager.getLogger(ikvm.@internal.ClassLiteral<ComponentEos>.Value);

        protected internal double a;
        protected internal double b;
        protected internal double aT;
        protected internal double Ai;
        protected internal double Bi;
        protected internal double delta1;
        protected internal double delta2;
        protected internal double dqPuredT;
        protected internal double dqPuredTdT;
        protected internal double[] surfTensInfluenceParam;
        protected internal AttractiveTermInterface attractiveParameter;

        public ComponentEos(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        public ComponentEos(int number, double TC, double PC, double M, double a, double moles)
            : base(number, TC, PC, M, a, moles)
        {
        }

        protected ComponentEos(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public virtual double calca() => throw Unmodelled();
        public virtual double calcb() => throw Unmodelled();
        public virtual void setAttractiveParameter(AttractiveTermInterface attractiveParameter) => this.attractiveParameter = attractiveParameter;
        public override AttractiveTermInterface getAttractiveTerm() => attractiveParameter;
        public virtual double alpha(double temperature) => attractiveParameter.alpha(temperature);
        /// <summary>
        /// This stub throws here, as it does for diffdiffaT below, unlike NeqSim, which passes both
        /// calls on to the attractive term's diffaT and diffdiffaT.
        /// </summary>
        public virtual double diffaT(double temperature) => throw Unmodelled();
        public virtual double diffdiffaT(double temperature) => throw Unmodelled();

        public override void init(double temperature, double pressure, double totalNumberOfMoles, double beta, int type)
        {
            base.init(temperature, pressure, totalNumberOfMoles, beta, type);
            // Only aT is set here, unlike NeqSim's init, which for init types of 2 and up also
            // fills in the first and second temperature derivatives of aT.
            aT = a * alpha(temperature);
        }

        public virtual double getb() => b;
        public virtual double getaT() => aT;
        public virtual double getBi() => Bi;
        public virtual void setAi(double Ai) => this.Ai = Ai;
        public virtual void setBi(double Bi) => this.Bi = Bi;

        /// <summary>
        /// ln phi = Bi/b (Z-1) - ln(Z-B') - A'/(B'(d1-d2)) (Ai/(n a) - Bi/b) ln((Z+d1 B')/(Z+d2 B')),
        /// with A' = aP/(RT)^2 and B' = bP/(RT) for the phase's molar a and b.
        /// </summary>
        public override double fugcoef(PhaseInterface phase)
        {
            PhaseEos eos = (PhaseEos)phase;
            double n = phase.getNumberOfMolesInPhase();
            double RT = Phase.R * phase.getTemperature();
            double am = phase.getA() / n / n;
            double bm = phase.getB() / n;
            double A = am * phase.getPressure() / (RT * RT);
            double B = bm * phase.getPressure() / RT;
            double Z = phase.getZ();
            double d1 = eos.delta1;
            double d2 = eos.delta2;
            logFugacityCoefficient = Bi / bm * (Z - 1.0) - Math.Log(Z - B)
                - A / (B * (d1 - d2)) * (Ai / (n * am) - Bi / bm) * Math.Log((Z + d1 * B) / (Z + d2 * B));
            fugacityCoefficient = Math.Exp(logFugacityCoefficient);
            return fugacityCoefficient;
        }
    }
}
