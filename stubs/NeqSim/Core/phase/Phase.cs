// Stand-in for NeqSim's abstract Phase: state, composition and the members the jobs use, done
// for real. Phase.Unmodelled.cs holds the rest of the surface that 023 overrides.
using System;
using System.Runtime.Serialization;
using neqsim.physicalProperties;
using neqsim.thermo.component;
using org.apache.logging.log4j;

namespace neqsim.thermo.phase
{
    [Serializable]
    public abstract partial class Phase : PhaseInterface, java.lang.Cloneable.__Interface, java.io.Serializable.__Interface
    {
        /// <summary>
        /// Gas constant, J/(mol K). With pressures in bar, molar volumes come out in 1e-5 m3/mol,
        /// the units NeqSim works in.
        /// </summary>
        public const double R = 8.3144621;

        public static Logger logger = LogManager.getLogger(ikvm.@internal.ClassLiteral<Phase>.Value);

        public ComponentInterface[] componentArray = new ComponentInterface[100];
        public int numberOfComponents;
        public double numberOfMolesInPhase;
        protected internal double temperature = 298.15;
        protected internal double pressure = 1.01325;
        protected internal string phaseTypeName = "gas";
        public string thermoPropertyModelName;
        public PhysicalPropertyHandler physicalPropertyHandler;
        public bool mixingRuleDefined;
        public int physicalPropertyType;
        protected internal double phaseVolume;
        public bool chemSyst;
        protected internal double diElectricConstant;
        protected internal PhaseInterface[] refPhase;
        protected internal bool clq;
        protected internal double clr;
        protected internal double molVolume = 1.0;
        protected internal double Z = 1.0;
        protected internal double beta = 1.0;
        protected internal int phaseType = 1;

        public static void clu()
        {
        }

        public Phase()
        {
        }

        protected Phase(SerializationInfo info, StreamingContext context)
        {
        }

        /// <summary>A copy whose components are copies too.</summary>
        public virtual Phase clone()
        {
            Phase clonedPhase = (Phase)MemberwiseClone();
            clonedPhase.componentArray = (ComponentInterface[])componentArray.Clone();
            for (int i = 0; i < numberOfComponents; i++)
            {
                clonedPhase.componentArray[i] = ((Component)componentArray[i]).clone();
            }
            return clonedPhase;
        }

        /// <summary>Counts a new component and its moles in this phase; subclasses place it.</summary>
        public virtual void addcomponent(double moles)
        {
            numberOfMolesInPhase += moles;
            numberOfComponents++;
        }

        public abstract void addcomponent(string componentName, double moles, double molesInPhase, int compNumber);

        public virtual void addMolesChemReac(int component, double dn, double totdn)
        {
            numberOfMolesInPhase += dn;
            componentArray[component].addMolesChemReac(dn, totdn);
        }

        /// <summary>
        /// Sets the phase amount (beta of the total) and initialises every component at the
        /// phase's temperature and pressure. Phase 1 is gas, 0 liquid ("oil").
        /// </summary>
        public virtual void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
        {
            this.numberOfComponents = numberOfComponents;
            phaseType = phase;
            phaseTypeName = phase == 1 ? "gas" : "oil";
            this.beta = beta;
            numberOfMolesInPhase = beta * totalNumberOfMoles;
            for (int i = 0; i < numberOfComponents; i++)
            {
                componentArray[i].init(temperature, pressure, totalNumberOfMoles, beta, type);
            }
        }

        public virtual void setMixingRule(int type)
        {
            mixingRuleDefined = true;
        }

        public virtual bool isMixingRuleDefined() => mixingRuleDefined;
        public virtual void setMixingRuleDefined(bool mixingRuleDefined) => this.mixingRuleDefined = mixingRuleDefined;

        public virtual ComponentInterface[] getComponents() => componentArray;
        public virtual ComponentInterface[] getcomponentArray() => componentArray;
        public virtual ComponentInterface getComponent(int i) => componentArray[i];

        public virtual ComponentInterface getComponent(string name)
        {
            for (int i = 0; i < numberOfComponents; i++)
            {
                if (componentArray[i].getName().Equals(name))
                {
                    return componentArray[i];
                }
            }
            throw new ArgumentException("no component named " + name + " in the phase");
        }

        public virtual bool hasComponent(string name)
        {
            for (int i = 0; i < numberOfComponents; i++)
            {
                if (componentArray[i].getName().Equals(name))
                {
                    return true;
                }
            }
            return false;
        }

        public virtual int getNumberOfComponents() => numberOfComponents;
        public virtual void setNumberOfComponents(int numberOfComponents) => this.numberOfComponents = numberOfComponents;
        public virtual double getNumberOfMolesInPhase() => numberOfMolesInPhase;
        public virtual double getTemperature() => temperature;
        public virtual void setTemperature(double temperature) => this.temperature = temperature;
        public virtual double getPressure() => pressure;
        public virtual void setPressure(double pressure) => this.pressure = pressure;
        public virtual double getBeta() => beta;
        public virtual void setBeta(double beta) => this.beta = beta;
        public virtual int getPhaseType() => phaseType;
        public virtual void setPhaseType(int phaseType) => this.phaseType = phaseType;
        public virtual string getPhaseTypeName() => phaseTypeName;
        public virtual void setPhaseTypeName(string phaseTypeName) => this.phaseTypeName = phaseTypeName;
        public virtual string getThermoPropertyModelName() => thermoPropertyModelName;
        public virtual double getZ() => Z;
        public virtual double getMolarVolume() => molVolume;
        public virtual void setMolarVolume(double molarVolume) => molVolume = molarVolume;

        /// <summary>Volume of the phase's moles, in 1e-5 m3.</summary>
        public virtual double getTotalVolume() => molVolume * numberOfMolesInPhase;

        /// <summary>Mean molar mass, kg/mol.</summary>
        public virtual double getMolarMass()
        {
            double molarMass = 0.0;
            for (int i = 0; i < numberOfComponents; i++)
            {
                molarMass += componentArray[i].getx() * componentArray[i].getMolarMass();
            }
            return molarMass;
        }

        public virtual double[] getMolarComposition()
        {
            double[] x = new double[numberOfComponents];
            for (int i = 0; i < numberOfComponents; i++)
            {
                x[i] = componentArray[i].getx();
            }
            return x;
        }

        /// <summary>Flow of the phase in "mole/sec" or "kg/sec" (the component moles are mol/s).</summary>
        public virtual double getFlowRate(string flowunit)
        {
            // Only "mole/sec" and "kg/sec" are accepted in this stub, and any other unit throws,
            // unlike NeqSim's Phase, which also takes per-minute and per-hour mass and mole flows
            // and volume flows such as m3/hr.
            switch (flowunit)
            {
                case "mole/sec":
                    return numberOfMolesInPhase;
                case "kg/sec":
                    return numberOfMolesInPhase * getMolarMass();
                default:
                    throw new ArgumentException("flow unit " + flowunit + " is not supported");
            }
        }

        /// <summary>Molar volume less the components' volume corrections (Peneloux type shifts).</summary>
        public virtual double getCorrectedVolume()
        {
            double correction = 0.0;
            for (int i = 0; i < numberOfComponents; i++)
            {
                correction += componentArray[i].getx() * componentArray[i].getVolumeCorrection();
            }
            return molVolume - correction;
        }

        public virtual double getFugacity(int compNumb)
        {
            ComponentInterface component = componentArray[compNumb];
            return component.getx() * component.getFugacityCoefficient() * pressure;
        }
    }
}
