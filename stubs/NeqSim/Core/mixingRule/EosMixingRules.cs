// Stand-in for NeqSim's mixing-rule selector. The cubic rule is the classic van der Waals one,
// a = sum_i sum_j x_i x_j sqrt(aT_i aT_j) (1 - kij), b = sum_i x_i b_i, done for real; the
// stand-in database holds no kij, so kij = 0. The NRTL matrices (alpha, Dij in K) come from the
// database's binary table for the phase's components.
using System;
using neqsim.thermo.component;
using neqsim.thermo.phase;
using neqsim.util.database;

namespace neqsim.thermo.mixingRule
{
    public interface EosMixingRulesInterface
    {
        double calcA(PhaseInterface phase, double temperature, double pressure, int numbcomp);
        double calcB(PhaseInterface phase, double temperature, double pressure, int numbcomp);
    }

    [Serializable]
    public class EosMixingRules
    {
        private double[][] intparam;
        private double[][] nrtlAlpha;
        private double[][] nrtlDij;
        private double[][] nrtlDijT;
        private string[][] classicOrHV;

        public virtual EosMixingRulesInterface getMixingRule(int type) => new ClassicVdW(this);

        /// <summary>Loads the binary parameters of the phase's components and gives the cubic rule.</summary>
        public virtual EosMixingRulesInterface getMixingRule(int type, PhaseInterface phase)
        {
            int n = phase.getNumberOfComponents();
            intparam = matrix(n);
            nrtlAlpha = matrix(n);
            nrtlDij = matrix(n);
            nrtlDijT = matrix(n);
            classicOrHV = new string[n][];
            for (int i = 0; i < n; i++)
            {
                classicOrHV[i] = new string[n];
                for (int j = 0; j < n; j++)
                {
                    string ci = phase.getComponent(i).getName();
                    string cj = phase.getComponent(j).getName();
                    nrtlAlpha[i][j] = NeqSimDataBase.binary(ci, cj, "nrtlalpha");
                    nrtlDij[i][j] = NeqSimDataBase.binary(ci, cj, "nrtl");
                    classicOrHV[i][j] = "Classic";
                }
            }
            return new ClassicVdW(this);
        }

        private static double[][] matrix(int n)
        {
            double[][] m = new double[n][];
            for (int i = 0; i < n; i++)
            {
                m[i] = new double[n];
            }
            return m;
        }

        public virtual double[][] getNRTLalpha() => nrtlAlpha;
        public virtual double[][] getNRTLDij() => nrtlDij;
        public virtual double[][] getHValpha() => nrtlAlpha;
        public virtual double[][] getHVDij() => nrtlDij;
        public virtual double[][] getHVDijT() => nrtlDijT;
        public virtual string[][] getClassicOrHV() => classicOrHV;
        public virtual double[][] getSRKbinaryInteractionParameters() => intparam;

        /// <summary>Classic rule on the phase's moles: A = n^2 a, B = n b; sets each component's Ai = dA/dn_i and Bi = dB/dn_i.</summary>
        [Serializable]
        private sealed class ClassicVdW : EosMixingRulesInterface
        {
            private readonly EosMixingRules rules;

            public ClassicVdW(EosMixingRules rules)
            {
                this.rules = rules;
            }

            private double kij(int i, int j) => rules.intparam == null ? 0.0 : rules.intparam[i][j];

            public double calcA(PhaseInterface phase, double temperature, double pressure, int numbcomp)
            {
                double n = phase.getNumberOfMolesInPhase();
                double A = 0.0;
                for (int i = 0; i < numbcomp; i++)
                {
                    ComponentEos ci = (ComponentEos)phase.getComponent(i);
                    double Ai = 0.0;
                    for (int j = 0; j < numbcomp; j++)
                    {
                        ComponentEos cj = (ComponentEos)phase.getComponent(j);
                        Ai += 2.0 * cj.getx() * n * Math.Sqrt(ci.getaT() * cj.getaT()) * (1.0 - kij(i, j));
                    }
                    ci.setAi(Ai);
                    A += 0.5 * ci.getx() * n * Ai;
                }
                return A;
            }

            public double calcB(PhaseInterface phase, double temperature, double pressure, int numbcomp)
            {
                double n = phase.getNumberOfMolesInPhase();
                double B = 0.0;
                for (int i = 0; i < numbcomp; i++)
                {
                    ComponentEos ci = (ComponentEos)phase.getComponent(i);
                    ci.setBi(ci.getb());
                    B += ci.getx() * n * ci.getb();
                }
                return B;
            }
        }
    }
}
