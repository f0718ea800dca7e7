// Stand-in for NeqSim's PhaseEos: the generic cubic equation of state that 023's cubic phases
// parameterise (uEOS, wEOS, delta1, delta2 and their components' a, b, alpha), done for real:
// mixture parameters from the mixing rule, the volume root and the fugacity coefficients.
// PhaseEos.Unmodelled.cs holds the rest of the surface that 023 overrides.
using System;
using System.Runtime.Serialization;
using neqsim.thermo.component;
using neqsim.thermo.mixingRule;
using org.apache.logging.log4j;

namespace neqsim.thermo.phase
{
    [Serializable]
    public abstract partial class PhaseEos : Phase, PhaseEosInterface
    {
        public static new Logger logger = LogManager.getLogger(ikvm.@internal.ClassLiteral<PhaseEos>.Value);

        /// <summary>Cubic form P = RT/(V-b) - a/(V^2 + uEOS bV + wEOS b^2) = RT/(V-b) - a/((V+delta1 b)(V+delta2 b)).</summary>
        public double uEOS;
        public double wEOS;
        public double delta1;
        public double delta2;
        protected internal EosMixingRules mixSelect = new EosMixingRules();
        protected internal EosMixingRulesInterface mixRule;

        /// <summary>Mixture parameters of the phase's moles: A = n^2 a, B = n b.</summary>
        protected internal double A;
        protected internal double B;

        public static void cnj()
        {
        }

        public PhaseEos()
        {
        }

        protected PhaseEos(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override void setMixingRule(int type)
        {
            base.setMixingRule(type);
            mixRule = mixSelect.getMixingRule(type, this);
        }

        public virtual EosMixingRulesInterface getMixingRule() => mixRule;

        /// <summary>
        /// Type 0 only sets the composition; type 1 and up also solve the volume and give every
        /// component its fugacity coefficient.
        /// </summary>
        public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
        {
            base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
            if (type == 0)
            {
                return;
            }
            if (mixRule == null)
            {
                throw new InvalidOperationException("no mixing rule set on the phase (setMixingRule)");
            }
            A = mixRule.calcA(this, temperature, pressure, numberOfComponents);
            B = mixRule.calcB(this, temperature, pressure, numberOfComponents);
            double n = numberOfMolesInPhase;
            molVolume = molarVolume(pressure, temperature, A / n / n, B / n, phase);
            Z = pressure * molVolume / (R * temperature);
            for (int i = 0; i < numberOfComponents; i++)
            {
                componentArray[i].fugcoef(this);
            }
        }

        public override double getA() => A;
        public override double getB() => B;

        /// <summary>
        /// Molar volume from the cubic in Z for molar a and b: the largest root for a gas (phase
        /// 1), the smallest above b for a liquid (phase 0).
        /// </summary>
        public override double molarVolume(double pressure, double temperature, double A, double B, int phase)
        {
            double a = A * pressure / (R * R * temperature * temperature);
            double b = B * pressure / (R * temperature);
            double c2 = -(1.0 + b - uEOS * b);
            double c1 = a + wEOS * b * b - uEOS * b - uEOS * b * b;
            double c0 = -(a * b + wEOS * b * b + wEOS * b * b * b);
            double z = 0.0;
            bool found = false;
            foreach (double root in cubicRoots(c2, c1, c0))
            {
                if (root > b && (!found || (phase == 1 ? root > z : root < z)))
                {
                    z = root;
                    found = true;
                }
            }
            if (!found)
            {
                throw new neqsim.util.exception.TooManyIterationsException("no volume root above b");
            }
            return z * R * temperature / pressure;
        }

        /// <summary>Real roots of z^3 + c2 z^2 + c1 z + c0 = 0.</summary>
        private static double[] cubicRoots(double c2, double c1, double c0)
        {
            double q = (3.0 * c1 - c2 * c2) / 9.0;
            double r = (9.0 * c2 * c1 - 27.0 * c0 - 2.0 * c2 * c2 * c2) / 54.0;
            double disc = q * q * q + r * r;
            if (disc > 0)
            {
                double s = Math.Sign(r + Math.Sqrt(disc)) * Math.Pow(Math.Abs(r + Math.Sqrt(disc)), 1.0 / 3.0);
                double t = Math.Sign(r - Math.Sqrt(disc)) * Math.Pow(Math.Abs(r - Math.Sqrt(disc)), 1.0 / 3.0);
                return new[] { s + t - c2 / 3.0 };
            }
            double theta = Math.Acos(r / Math.Sqrt(-q * q * q));
            double m = 2.0 * Math.Sqrt(-q);
            return new[]
            {
                m * Math.Cos(theta / 3.0) - c2 / 3.0,
                m * Math.Cos((theta + 2.0 * Math.PI) / 3.0) - c2 / 3.0,
                m * Math.Cos((theta + 4.0 * Math.PI) / 3.0) - c2 / 3.0
            };
        }
    }
}
