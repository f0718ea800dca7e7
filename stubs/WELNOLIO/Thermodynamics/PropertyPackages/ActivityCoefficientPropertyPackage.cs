// Stand-in for the host simulator: base of the activity-coefficient packages. The liquid fugacity coefficient
// is γ Psat / P with γ from m_act (given GetArguments()), the vapour is ideal; a package that sets
// ShouldUseKvalueMethod3 takes its K-values from DW_CalcKvalue3.
using System;
using System.Linq;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    [Serializable]
    public abstract class ActivityCoefficientPropertyPackage : PropertyPackage
    {
        [NonSerialized] public IActivityCoefficientBase m_act;

        protected ActivityCoefficientPropertyPackage() { }

        /// <summary>comode: created for CAPE-OPEN use (nothing differs here).</summary>
        protected ActivityCoefficientPropertyPackage(bool comode) { }

        public virtual bool ShouldUseKvalueMethod3 => false;

        /// <summary>The extra argument handed to m_act with the composition.</summary>
        public virtual object GetArguments() => null;

        public virtual bool CheckMissingInteractionParameters(double[] Vx) => true;

        /// <summary>K-values from amounts (normalised here) for the packages that compute them directly.</summary>
        public virtual double[] DW_CalcKvalue3(double[] Vnx, double[] Vny, double T, double P)
        {
            double sx = Vnx.Sum(), sy = Vny.Sum();
            return base.DW_CalcKvalue(Vnx.Select(v => v / sx).ToArray(), Vny.Select(v => v / sy).ToArray(), T, P);
        }

        public override double[] DW_CalcKvalue(double[] Vx, double[] Vy, double T, double P, string type = "LV") =>
            ShouldUseKvalueMethod3 ? DW_CalcKvalue3(Vx, Vy, T, P) : base.DW_CalcKvalue(Vx, Vy, T, P, type);

        public override double[] DW_CalcFugCoeff(Array Vx, double T, double P, State st)
        {
            if (st == State.Vapor) return Enumerable.Repeat(1.0, Vx.Length).ToArray();
            var g = (double[])m_act.CalcActivityCoefficients(T, Vx, GetArguments());
            return g.Select((gi, i) => gi * AUX_PVAPi(i, T) / P).ToArray();
        }
    }
}
