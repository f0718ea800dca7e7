// Stand-ins for NeqSim's activity-coefficient components, done for real: the activity
// coefficient of each model, and the fugacity coefficient phi = gamma Psat/P (solvent, Antoine)
// or gamma H/P (solute, Henry). Temperatures in K, pressures in bar, energies as E/R in K.
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using neqsim.thermo.atomElement;
using neqsim.thermo.phase;
using neqsim.util.database;

namespace neqsim.thermo.component
{
    [Serializable]
    public abstract partial class ComponentGE : Component, ComponentGEInterface
    {
        protected internal double gamma = 1.0;
        protected internal double lngamma;
        protected internal double gammaRefCor = 1.0;

        public ComponentGE(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        protected ComponentGE(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public virtual double getGamma(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype, double[][] HValpha, double[][] HVgij, double[][] intparam, string[][] mixRule) => throw Unmodelled();

        public override double getGamma() => gamma;
        public override double getlnGamma() => lngamma;

        /// <summary>Stores and returns gamma.</summary>
        protected double setGamma(double lnGamma)
        {
            lngamma = lnGamma;
            gamma = Math.Exp(lnGamma);
            return gamma;
        }

        /// <summary>Ions stay in the liquid: phi = 1e8.</summary>
        public override double fugcoef(PhaseInterface phase)
        {
            if (ionicCharge != 0)
            {
                fugacityCoefficient = 1.0e8;
            }
            else if (referenceStateType == "solvent")
            {
                fugacityCoefficient = gamma * getAntoineVaporPressure(phase.getTemperature()) / phase.getPressure();
            }
            else
            {
                fugacityCoefficient = gamma * getHenryCoef(phase.getTemperature()) / phase.getPressure();
            }
            logFugacityCoefficient = Math.Log(fugacityCoefficient);
            return fugacityCoefficient;
        }

        /// <summary>Molality in the phase, mol per kg of water.</summary>
        protected static double molality(PhaseInterface phase, int i)
        {
            ComponentInterface water = phase.getComponent("water");
            return phase.getComponent(i).getNumberOfMolesInPhase() / (water.getNumberOfMolesInPhase() * water.getMolarMass());
        }

        /// <summary>
        /// 1 - ln sum_j w_j L(i, j) - sum_j w_j L(j, i) / sum_m w_m L(j, m): Wilson's ln gamma_i, and the
        /// bracket of UNIQUAC's and UNIFAC's residual part with L(a, b) = tau(b, a).
        /// </summary>
        protected static double wilsonTerm(double[] w, Func<int, int, double> L, int i)
        {
            double s1 = 0.0;
            double s2 = 0.0;
            for (int j = 0; j < w.Length; j++)
            {
                s1 += w[j] * L(i, j);
                double s3 = 0.0;
                for (int m = 0; m < w.Length; m++)
                {
                    s3 += w[m] * L(j, m);
                }
                s2 += w[j] * L(j, i) / s3;
            }
            return 1.0 - Math.Log(s1) - s2;
        }
    }

    /// <summary>NRTL (Renon, Prausnitz 1968): tau_ij = Dij[i][j]/T, G_ij = exp(-alpha_ij tau_ij); missing matrices count as zero.</summary>
    [Serializable]
    public class ComponentGeNRTL : ComponentGE
    {
        public static void cgg()
        {
        }

        public ComponentGeNRTL(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        protected ComponentGeNRTL(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override double getGamma(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype, double[][] HValpha, double[][] HVgij, double[][] intparam, string[][] mixRule)
        {
            return nrtl(phase, numberOfComponents, (i, j) => at(HVgij, i, j) / temperature, (i, j) => at(HValpha, i, j));
        }

        /// <summary>
        /// In this stub a null matrix gives 0 for every pair, unlike NeqSim, which indexes these
        /// matrices directly and so throws on a null one.
        /// </summary>
        protected static double at(double[][] matrix, int i, int j) => matrix == null ? 0.0 : matrix[i][j];

        protected double nrtl(PhaseInterface phase, int n, Func<int, int, double> tau, Func<int, int, double> alpha)
        {
            ComponentInterface[] c = phase.getComponents();
            int i = componentNumber;
            double[] sumG = new double[n];
            double[] sumTauG = new double[n];
            for (int j = 0; j < n; j++)
            {
                for (int k = 0; k < n; k++)
                {
                    double G = Math.Exp(-alpha(k, j) * tau(k, j));
                    sumG[j] += c[k].getx() * G;
                    sumTauG[j] += c[k].getx() * tau(k, j) * G;
                }
            }
            double lnGamma = sumTauG[i] / sumG[i];
            for (int j = 0; j < n; j++)
            {
                double Gij = Math.Exp(-alpha(i, j) * tau(i, j));
                lnGamma += c[j].getx() * Gij / sumG[j] * (tau(i, j) - sumTauG[j] / sumG[j]);
            }
            return setGamma(lnGamma);
        }
    }

    /// <summary>NRTL with temperature dependent energies: tau_ij = Dij[i][j]/T + DijT[i][j].</summary>
    [Serializable]
    public class ComponentGENRTLmodifiedHV : ComponentGeNRTL
    {
        public ComponentGENRTLmodifiedHV(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        public virtual double getGamma(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype, double[][] HValpha, double[][] HVgij, double[][] HVgijT, double[][] intparam, string[][] mixRule)
        {
            return nrtl(phase, numberOfComponents, (i, j) => at(HVgij, i, j) / temperature + at(HVgijT, i, j), (i, j) => at(HValpha, i, j));
        }
    }

    /// <summary>
    /// UNIQUAC (Abrams, Prausnitz 1975), z = 10, with r and q summed from the component's UNIFAC
    /// groups; tau_ji = exp(-Dij[j][i]/T), Dij = (u_ji - u_ii)/R in K (missing: tau = 1).
    /// </summary>
    [Serializable]
    public class ComponentGEUniquac : ComponentGE
    {
        protected internal List<UnifacGroup> unifacGroups;
        protected internal double r;
        protected internal double q;

        public ComponentGEUniquac(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
            unifacGroups = NeqSimDataBase.unifacGroups(component_name);
            foreach (UnifacGroup group in unifacGroups)
            {
                r += group.getN() * group.getR();
                q += group.getN() * group.getQ();
            }
        }

        public virtual double getGamma(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype) => throw Unmodelled();

        public override double getGamma(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype, double[][] HValpha, double[][] HVgij, double[][] intparam, string[][] mixRule)
        {
            ComponentGEUniquac[] c = new ComponentGEUniquac[numberOfComponents];
            double[] theta = new double[numberOfComponents];
            double sumQ = 0.0;
            for (int j = 0; j < numberOfComponents; j++)
            {
                c[j] = (ComponentGEUniquac)phase.getComponents()[j];
                sumQ += c[j].getx() * c[j].q;
            }
            for (int j = 0; j < numberOfComponents; j++)
            {
                theta[j] = c[j].getx() * c[j].q / sumQ;
            }
            Func<int, int, double> tau = (j, k) => Math.Exp(-(HVgij == null ? 0.0 : HVgij[j][k]) / temperature);
            return setGamma(combinatorial(c) + q * wilsonTerm(theta, (a, b) => tau(b, a), componentNumber));
        }

        /// <summary>ln gamma_C = ln(Phi/x) + z/2 q ln(theta/Phi) + l - Phi/x sum x_j l_j, written without dividing by x.</summary>
        protected double combinatorial(ComponentGEUniquac[] c)
        {
            double sumR = 0.0;
            double sumQ = 0.0;
            double sumL = 0.0;
            foreach (ComponentGEUniquac cj in c)
            {
                sumR += cj.getx() * cj.r;
                sumQ += cj.getx() * cj.q;
                sumL += cj.getx() * (5.0 * (cj.r - cj.q) - (cj.r - 1.0));
            }
            double phiOverX = r / sumR;
            double thetaOverPhi = q / sumQ / phiOverX;
            double l = 5.0 * (r - q) - (r - 1.0);
            return Math.Log(phiOverX) + 5.0 * q * Math.Log(thetaOverPhi) + l - phiOverX * sumL;
        }
    }

    /// <summary>
    /// UNIFAC (Fredenslund et al. 1975): UNIQUAC combinatorial part plus the group residual part,
    /// Psi_mn = exp(-(a_mn + b_mn T + c_mn T^2)/T) with a, b, c from the UNIFAC phase.
    /// </summary>
    [Serializable]
    public class ComponentGEUnifac : ComponentGEUniquac
    {
        public ComponentGEUnifac(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        public virtual int getNumberOfUNIFACgroups() => unifacGroups.Count;
        public virtual UnifacGroup getUnifacGroup(int i) => unifacGroups[i];
        public virtual List<UnifacGroup> getUnifacGroups() => unifacGroups;

        /// <summary>Puts the phase's subgroups in this component's list, in their order (count 0 where absent).</summary>
        public virtual void setGroupList(IEnumerable<int> subgroups)
        {
            var groups = new List<UnifacGroup>();
            foreach (int subgroup in subgroups)
            {
                UnifacGroup own = unifacGroups.Find(g => g.getSubGroup() == subgroup);
                groups.Add(own ?? NeqSimDataBase.unifacGroup(subgroup, 0));
            }
            unifacGroups = groups;
        }

        public override double getGamma(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype)
        {
            PhaseGEUnifac unifac = (PhaseGEUnifac)phase;
            int groups = unifacGroups.Count;
            double[,] psi = new double[groups, groups];
            for (int m = 0; m < groups; m++)
            {
                for (int k = 0; k < groups; k++)
                {
                    psi[m, k] = Math.Exp(-(unifac.getAij(m, k) + unifac.getBij(m, k) * temperature + unifac.getCij(m, k) * temperature * temperature) / temperature);
                }
            }
            ComponentGEUniquac[] c = new ComponentGEUniquac[numberOfComponents];
            double[] mixture = new double[groups];
            for (int j = 0; j < numberOfComponents; j++)
            {
                c[j] = (ComponentGEUniquac)phase.getComponents()[j];
                for (int m = 0; m < groups; m++)
                {
                    mixture[m] += c[j].getx() * ((ComponentGEUnifac)c[j]).unifacGroups[m].getN();
                }
            }
            double[] pure = new double[groups];
            for (int m = 0; m < groups; m++)
            {
                pure[m] = unifacGroups[m].getN();
            }
            double[] lnGammaMixture = groupLnGamma(mixture, psi);
            double[] lnGammaPure = groupLnGamma(pure, psi);
            double residual = 0.0;
            for (int k = 0; k < groups; k++)
            {
                residual += unifacGroups[k].getN() * (lnGammaMixture[k] - lnGammaPure[k]);
            }
            return setGamma(combinatorial(c) + residual);
        }

        /// <summary>ln Gamma_k = Q_k (1 - ln sum_m Theta_m Psi_mk - sum_m Theta_m Psi_km / sum_n Theta_n Psi_nm) for group amounts nu.</summary>
        private double[] groupLnGamma(double[] nu, double[,] psi)
        {
            int groups = nu.Length;
            double[] theta = new double[groups];
            double sum = 0.0;
            for (int m = 0; m < groups; m++)
            {
                theta[m] = nu[m] * unifacGroups[m].getQ();
                sum += theta[m];
            }
            double[] lnGamma = new double[groups];
            for (int m = 0; m < groups; m++)
            {
                theta[m] /= sum;
            }
            for (int k = 0; k < groups; k++)
            {
                lnGamma[k] = unifacGroups[k].getQ() * wilsonTerm(theta, (a, b) => psi[b, a], k);
            }
            return lnGamma;
        }
    }

    /// <summary>PSRK's UNIFAC: the b and c interaction terms come from PhaseGEUnifacPSRK's tables.</summary>
    [Serializable]
    public class ComponentGEUnifacPSRK : ComponentGEUnifac
    {
        public ComponentGEUnifacPSRK(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }
    }

    /// <summary>
    /// Wilson (1964): Lambda_ij = V_j/V_i exp(-lambda_ij/T), V from the liquid density,
    /// lambda_ij = (l_ij - l_ii)/R in K from the database's binary table (missing: 0).
    /// </summary>
    [Serializable]
    public class ComponentGEWilson : ComponentGE
    {
        public static void chm()
        {
        }

        public ComponentGEWilson(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        public virtual double getWilsonActivityCoefficient(PhaseInterface phase)
        {
            ComponentInterface[] c = phase.getComponents();
            int n = phase.getNumberOfComponents();
            Func<int, int, double> lambda = (i, j) =>
            {
                double vi = c[i].getMolarMass() / ((Component)c[i]).getNormalLiquidDensity();
                double vj = c[j].getMolarMass() / ((Component)c[j]).getNormalLiquidDensity();
                return vj / vi * Math.Exp(-NeqSimDataBase.binary(c[i].getName(), c[j].getName(), "wilson") / phase.getTemperature());
            };
            double[] x = new double[n];
            for (int j = 0; j < n; j++)
            {
                x[j] = c[j].getx();
            }
            return setGamma(wilsonTerm(x, lambda, componentNumber));
        }
    }

    /// <summary>
    /// Duan and Sun (2003, Chem. Geol. 193, 257) activity coefficient of CO2 in NaCl brine:
    /// ln gamma = 2 lambda m_Na + zeta m_Na m_Cl, the parameters of T (K) and P (bar) from their
    /// Table 2. Other components: gamma = 1.
    /// </summary>
    [Serializable]
    public class ComponentGeDuanSun : ComponentGE
    {
        private static readonly double[] lambdaCO2Na = { -0.411370585, 6.07632013e-4, 97.5347708, 0, 0, 0, 0, -0.0237622469, 0.0170656236, 0, 1.41335834e-5 };
        private static readonly double[] zetaCO2NaCl = { 3.36389723e-4, -1.98298980e-5, 0, 0, 0, 0, 0, 2.12220830e-3, -5.24873303e-3, 0, 0 };

        public ComponentGeDuanSun(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        public virtual double getGammaPitzer(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype, double salinity)
        {
            if (componentName != "CO2")
            {
                return setGamma(0.0);
            }
            double mNa = phase.hasComponent("Na+") ? molality(phase, phase.getComponent("Na+").getComponentNumber()) : 0.0;
            double mCl = phase.hasComponent("Cl-") ? molality(phase, phase.getComponent("Cl-").getComponentNumber()) : 0.0;
            return setGamma(2.0 * par(lambdaCO2Na, temperature, pressure) * mNa + par(zetaCO2NaCl, temperature, pressure) * mNa * mCl);
        }

        private static double par(double[] c, double T, double P)
        {
            return c[0] + c[1] * T + c[2] / T + c[3] * T * T + c[4] / (630.0 - T) + c[5] * P + c[6] * P * Math.Log(T)
                + c[7] * P / T + c[8] * P / (630.0 - T) + c[9] * P * P / ((630.0 - T) * (630.0 - T)) + c[10] * T * Math.Log(P);
        }
    }
}
