// Stand-in for NeqSim's activity-coefficient phase bases (PhaseGE, PhaseGENRTL, PhaseGEUnifac):
// init sums the excess Gibbs energy through the subclass and gives every component its
// fugacity coefficient; NRTL and the UNIFAC group tables are done for real.
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using neqsim.thermo.atomElement;
using neqsim.thermo.component;
using neqsim.thermo.mixingRule;
using neqsim.util.database;

namespace neqsim.thermo.phase
{
    [Serializable]
    public abstract partial class PhaseGE : Phase
    {
        protected internal EosMixingRules mixSelect = new EosMixingRules();

        public static void cnk()
        {
        }

        public PhaseGE()
        {
            phaseType = 0;
            phaseTypeName = "oil";
        }

        protected PhaseGE(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override void setMixingRule(int type)
        {
            base.setMixingRule(type);
            mixSelect.getMixingRule(type, this);
        }

        /// <summary>Type 1 and up: the activity coefficients (through the model's excess Gibbs energy) and fugacity coefficients.</summary>
        public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
        {
            base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
            if (type == 0)
            {
                return;
            }
            getExessGibbsEnergy(this, numberOfComponents, temperature, pressure, phase);
            for (int i = 0; i < numberOfComponents; i++)
            {
                componentArray[i].fugcoef(this);
            }
        }

        public virtual double getExessGibbsEnergy(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype) => throw Unmodelled();

        public override double getActivityCoefficient(int k) => ((ComponentGEInterface)componentArray[k]).getGamma();
        public override double getActivityCoefficient(int k, int p) => getActivityCoefficient(k);

        /// <summary>
        /// Both only throw in this stub, unlike NeqSim's NRTL phase, which stores the given alpha
        /// or Dij matrix for later activity-coefficient calls.
        /// </summary>
        public virtual void setAlpha(double[][] alpha) => throw Unmodelled();
        public virtual void setDij(double[][] Dij) => throw Unmodelled();
    }

    [Serializable]
    public abstract partial class PhaseGENRTL : PhaseGE
    {
        protected internal double GE;
        protected internal double[][] alpha;
        protected internal double[][] Dij;
        protected internal double[][] intparam;
        protected internal string[][] mixRule;
        protected internal EosMixingRulesInterface mixRuleEos;

        public static void cnq()
        {
        }

        public PhaseGENRTL()
        {
        }

        public PhaseGENRTL(PhaseInterface phase, double[][] alpha, double[][] Dij, string[][] mixRule, double[][] intparam)
        {
            componentArray = new ComponentGeNRTL[alpha[0].Length];
            this.alpha = alpha;
            this.Dij = Dij;
            this.mixRule = mixRule;
            this.intparam = intparam;
            for (int i = 0; i < alpha[0].Length; i++)
            {
                ComponentInterface c = phase.getComponents()[i];
                numberOfComponents++;
                componentArray[i] = new ComponentGeNRTL(c.getName(), c.getNumberOfmoles(), c.getNumberOfMolesInPhase(), c.getComponentNumber());
            }
        }

        protected PhaseGENRTL(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override void setMixingRule(int type)
        {
            base.setMixingRule(type);
            alpha = mixSelect.getNRTLalpha();
            Dij = mixSelect.getNRTLDij();
            intparam = mixSelect.getSRKbinaryInteractionParameters();
            mixRule = mixSelect.getClassicOrHV();
        }

        public override double getExessGibbsEnergy(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype)
        {
            GE = 0.0;
            for (int i = 0; i < numberOfComponents; i++)
            {
                GE += phase.getComponents()[i].getx() * Math.Log(((ComponentGEInterface)componentArray[i]).getGamma(phase, numberOfComponents, temperature, pressure, phasetype, alpha, Dij, intparam, mixRule));
            }
            return R * temperature * numberOfMolesInPhase * GE;
        }

        public override double getExessGibbsEnergy() => GE;

        /// <summary>
        /// Only throws here, whereas NeqSim's NRTL phase stores the given matrix for the
        /// temperature dependence of Dij.
        /// </summary>
        public virtual void setDijT(double[][] DijT) => throw Unmodelled();
    }

    /// <summary>UNIFAC: every component carries the same group list (checkGroups); aij from the database.</summary>
    [Serializable]
    public abstract partial class PhaseGEUnifac : PhaseGE
    {
        protected internal double[][] aij;
        protected internal double[][] bij;
        protected internal double[][] cij;
        protected internal bool checkedGroups;

        public PhaseGEUnifac()
        {
        }

        public PhaseGEUnifac(PhaseInterface phase, double[][] alpha, double[][] Dij, string[][] mixRule, double[][] intparam)
        {
            componentArray = new ComponentGEUnifac[alpha[0].Length];
            for (int i = 0; i < alpha[0].Length; i++)
            {
                ComponentInterface c = phase.getComponents()[i];
                numberOfComponents++;
                componentArray[i] = new ComponentGEUnifac(c.getName(), c.getNumberOfmoles(), c.getNumberOfMolesInPhase(), c.getComponentNumber());
            }
        }

        protected PhaseGEUnifac(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override void setMixingRule(int type)
        {
            base.setMixingRule(type);
            if (!checkedGroups)
            {
                checkGroups();
            }
            aij = NeqSimDataBase.unifacMatrix("unifacinterparam", (ComponentGEUnifac)componentArray[0]);
        }

        /// <summary>Gives every component the union of the phase's subgroups, in one order.</summary>
        public virtual void checkGroups()
        {
            var subgroups = new SortedSet<int>();
            for (int i = 0; i < numberOfComponents; i++)
            {
                foreach (UnifacGroup group in ((ComponentGEUnifac)componentArray[i]).getUnifacGroups())
                {
                    subgroups.Add(group.getSubGroup());
                }
            }
            for (int i = 0; i < numberOfComponents; i++)
            {
                ((ComponentGEUnifac)componentArray[i]).setGroupList(subgroups);
            }
            checkedGroups = true;
        }

        public virtual double getAij(int i, int j) => aij[i][j];
        /// <summary>
        /// Nothing in this stub fills bij or cij, so these give 0; NeqSim's UMR-PRU UNIFAC phase
        /// loads both from its database as temperature terms of the group interaction.
        /// </summary>
        public virtual double getBij(int i, int j) => bij == null ? 0.0 : bij[i][j];
        public virtual double getCij(int i, int j) => cij == null ? 0.0 : cij[i][j];
    }
}
