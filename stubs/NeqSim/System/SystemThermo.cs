// Stand-in for NeqSim's fluid systems: a gas phase (0) and a liquid phase (1) of 023's phase
// classes holding the same components. Pressures in bar, temperatures in K, amounts in mol
// (mole/sec as the caller gives them).
using System;
using neqsim.thermo.component;
using neqsim.thermo.component.attractiveEosTerm;
using neqsim.thermo.phase;

namespace neqsim.thermo.system
{
    [Serializable]
    public abstract class SystemThermo : SystemInterface
    {
        private readonly PhaseInterface[] phaseArray;
        private readonly bool[] present = { true, false };
        private double temperature = 298.15;
        private double pressure = 1.01325;
        private int numberOfComponents;

        protected SystemThermo(PhaseInterface gas, PhaseInterface liquid)
        {
            phaseArray = new[] { gas, liquid };
        }

        /// <summary>Adds the component to both phases; only "mole/sec" amounts are taken.</summary>
        public virtual void addComponent(string componentName, double value, string unit)
        {
            if (unit != "mole/sec")
            {
                throw new ArgumentException("unit " + unit + " is not supported");
            }
            foreach (PhaseInterface phase in phaseArray)
            {
                phase.addcomponent(componentName, value, value, numberOfComponents);
            }
            numberOfComponents++;
            foreach (PhaseInterface phase in phaseArray)
            {
                phase.setMixingRule(2);
            }
        }

        public double getTemperature() => temperature;
        public void setTemperature(double temperature) => this.temperature = temperature;
        public double getPressure() => pressure;
        public void setPressure(double pressure) => this.pressure = pressure;
        public int getNumberOfComponents() => numberOfComponents;
        public PhaseInterface getPhase(int i) => phaseArray[i];
        public PhaseInterface getGasPhase() => present[0] ? phaseArray[0] : null;
        public PhaseInterface getLiquidPhase() => present[1] ? phaseArray[1] : null;

        public double getTotalNumberOfMoles()
        {
            double n = 0.0;
            for (int i = 0; i < numberOfComponents; i++)
            {
                n += phaseArray[0].getComponent(i).getNumberOfmoles();
            }
            return n;
        }

        /// <summary>Feed mole fractions.</summary>
        public double[] getFeed()
        {
            double n = getTotalNumberOfMoles();
            double[] z = new double[numberOfComponents];
            for (int i = 0; i < numberOfComponents; i++)
            {
                z[i] = phaseArray[0].getComponent(i).getNumberOfmoles() / n;
            }
            return z;
        }

        /// <summary>
        /// Puts gas fraction beta with compositions y (gas) and x (liquid) into the phases, at the
        /// system's temperature and pressure, and initialises them (volumes, fugacities). A phase
        /// keeps at least 1e-12 of the moles so that its composition stays defined; present says
        /// which phases the fluid has.
        /// </summary>
        public void setPhases(double beta, double[] y, double[] x, bool gasPresent, bool liquidPresent)
        {
            present[0] = gasPresent;
            present[1] = liquidPresent;
            double b = Math.Min(Math.Max(beta, 1.0e-12), 1.0 - 1.0e-12);
            setPhase(0, b, y);
            setPhase(1, 1.0 - b, x);
        }

        private void setPhase(int p, double phaseBeta, double[] composition)
        {
            PhaseInterface phase = phaseArray[p];
            double n = getTotalNumberOfMoles();
            for (int i = 0; i < numberOfComponents; i++)
            {
                phase.addMolesChemReac(i, composition[i] * phaseBeta * n - phase.getComponent(i).getNumberOfMolesInPhase(), 0.0);
            }
            phase.setTemperature(temperature);
            phase.setPressure(pressure);
            phase.init(n, numberOfComponents, 1, p == 0 ? 1 : 0, phaseBeta);
        }
    }

    /// <summary>Peng-Robinson with the 1978 alpha function.</summary>
    [Serializable]
    public class SystemPrEos1978 : SystemThermo
    {
        public SystemPrEos1978() : base(new PhasePrEos(), new PhasePrEos())
        {
        }

        public override void addComponent(string componentName, double value, string unit)
        {
            base.addComponent(componentName, value, unit);
            for (int p = 0; p < 2; p++)
            {
                ComponentEos component = (ComponentEos)getPhase(p).getComponent(getNumberOfComponents() - 1);
                component.setAttractiveParameter(new AttractiveTermPr1978(component));
            }
        }
    }

    [Serializable]
    public class SystemSrkEos : SystemThermo
    {
        public SystemSrkEos() : base(new PhaseSrkEos(), new PhaseSrkEos())
        {
        }
    }

    /// <summary>SRK gas over an NRTL liquid (023's PhaseGENRTLmodifiedHV, parameters from the database).</summary>
    [Serializable]
    public class SystemNRTL : SystemThermo
    {
        public SystemNRTL() : base(new PhaseSrkEos(), new PhaseGENRTLmodifiedHV())
        {
        }
    }
}
