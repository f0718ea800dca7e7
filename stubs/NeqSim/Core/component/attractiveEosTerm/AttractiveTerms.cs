// Stand-ins for NeqSim's alpha functions of the cubic equations (reduced temperature Tr = T/Tc).
using System;

namespace neqsim.thermo.component.attractiveEosTerm
{
    public interface AttractiveTermInterface
    {
        double alpha(double temperature);
    }

    /// <summary>Soave form alpha = (1 + m (1 - sqrt(Tr)))^2; this m is Peng-Robinson's (1976).</summary>
    [Serializable]
    public class AttractiveTermPr : AttractiveTermInterface
    {
        protected readonly ComponentEosInterface component;

        public AttractiveTermPr(ComponentEosInterface component)
        {
            this.component = component;
        }

        protected virtual double m(double w) => 0.37464 + 1.54226 * w - 0.26992 * w * w;

        public virtual double alpha(double temperature)
        {
            double f = 1.0 + m(component.getAcentricFactor()) * (1.0 - Math.Sqrt(temperature / component.getTC()));
            return f * f;
        }
    }

    /// <summary>Peng-Robinson 1978: another m above omega = 0.49.</summary>
    [Serializable]
    public class AttractiveTermPr1978 : AttractiveTermPr
    {
        public AttractiveTermPr1978(ComponentEosInterface component) : base(component)
        {
        }

        protected override double m(double w) => w <= 0.49 ? base.m(w) : 0.379642 + 1.48503 * w - 0.164423 * w * w + 0.016666 * w * w * w;
    }

    /// <summary>Soave 1972.</summary>
    [Serializable]
    public class AttractiveTermSrk : AttractiveTermPr
    {
        public AttractiveTermSrk(ComponentEosInterface component) : base(component)
        {
        }

        protected override double m(double w) => 0.480 + 1.574 * w - 0.176 * w * w;
    }

    /// <summary>Redlich-Kwong 1949: alpha = Tr^-0.5.</summary>
    [Serializable]
    public class AttractiveTermRk : AttractiveTermPr
    {
        public AttractiveTermRk(ComponentEosInterface component) : base(component)
        {
        }

        public override double alpha(double temperature) => 1.0 / Math.Sqrt(temperature / component.getTC());
    }

    /// <summary>
    /// Twu's generalised alpha = a0 + omega (a1 - a0), a_i = Tr^(N(M-1)) exp(L (1 - Tr^(MN))),
    /// with the L, M, N sets of Twu, Coon, Bluck, Tilton (1995, Fluid Phase Equilib. 105, 49)
    /// below and above Tc.
    /// </summary>
    [Serializable]
    public class AttractiveTermTwu : AttractiveTermPr
    {
        private static readonly double[][] subcritical = { new[] { 0.125283, 0.911807, 1.948150 }, new[] { 0.511614, 0.784054, 2.812520 } };
        private static readonly double[][] supercritical = { new[] { 0.401219, 4.963070, -0.2 }, new[] { 0.024955, 1.248089, -8.0 } };

        public AttractiveTermTwu(ComponentEosInterface component) : base(component)
        {
        }

        public override double alpha(double temperature)
        {
            double tr = temperature / component.getTC();
            double[][] set = tr <= 1.0 ? subcritical : supercritical;
            double a0 = twu(tr, set[0]);
            double a1 = twu(tr, set[1]);
            return a0 + component.getAcentricFactor() * (a1 - a0);
        }

        private static double twu(double tr, double[] lmn)
        {
            return Math.Pow(tr, lmn[2] * (lmn[1] - 1.0)) * Math.Exp(lmn[0] * (1.0 - Math.Pow(tr, lmn[1] * lmn[2])));
        }
    }
}
