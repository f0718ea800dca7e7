// Stand-in for NeqSim's abstract Component: constants from the database, amounts and
// composition, fugacity coefficient storage, Antoine and Henry relations, done for real.
// Component.Unmodelled.cs holds the rest of the surface that 023 overrides.
using System;
using System.Runtime.Serialization;
using neqsim.thermo.phase;
using neqsim.util.database;

namespace neqsim.thermo.component
{
    [Serializable]
    public abstract partial class Component : ComponentInterface, java.lang.Cloneable.__Interface, java.io.Serializable.__Interface
    {
        protected internal string componentName;
        protected internal int componentNumber;
        protected internal double numberOfMoles;
        protected internal double numberOfMolesInPhase;
        protected internal double x;
        protected internal double criticalTemperature;
        protected internal double criticalPressure;
        protected internal double acentricFactor;
        protected internal double molarMass;
        protected internal double normalBoilingPoint;
        protected internal double normalLiquidDensity;
        protected internal double racketZ;
        protected internal double volumeCorrectionConst;
        protected internal int ionicCharge;
        protected internal string referenceStateType = "solvent";
        protected internal double fugacityCoefficient = 1.0;
        protected internal double logFugacityCoefficient;
        protected internal double dfugdt;
        protected internal double[] antoine;
        protected internal double[] henryCoefParameter;

        /// <summary>Takes the component's constants from the database (temperatures K, pressures bar, molar mass kg/mol).</summary>
        public Component(string component_name, double moles, double molesInPhase, int compnumber)
        {
            componentName = component_name;
            numberOfMoles = moles;
            numberOfMolesInPhase = molesInPhase;
            componentNumber = compnumber;
            // Only these database columns are read, whereas NeqSim's constructor also loads many
            // other constants, such as critical volume and parachor, which this stub has no fields
            // for.
            NeqSimDataBase.Row row = NeqSimDataBase.component(component_name);
            molarMass = row.number("molarmass") / 1000.0;
            criticalTemperature = row.number("tc");
            criticalPressure = row.number("pc");
            acentricFactor = row.number("acsfact");
            normalBoilingPoint = row.number("normboil");
            normalLiquidDensity = row.number("liqdens");
            ionicCharge = (int)row.number("ioniccharge");
            referenceStateType = row["referencestate"];
            if (row["antoinea"].Length > 0)
            {
                antoine = new[] { row.number("antoinea"), row.number("antoineb"), row.number("antoinec") };
            }
            if (row["henry298"].Length > 0)
            {
                henryCoefParameter = new[] { row.number("henry298"), row.number("henrydt") };
            }
        }

        /// <summary>
        /// The argument a is ignored here, so acentricFactor stays 0, whereas NeqSim's constructor
        /// stores it as the acentric factor.
        /// </summary>
        public Component(int number, double TC, double PC, double M, double a, double moles)
        {
            componentNumber = number;
            criticalTemperature = TC;
            criticalPressure = PC;
            molarMass = M;
            numberOfMoles = moles;
            numberOfMolesInPhase = moles;
        }

        protected Component(SerializationInfo info, StreamingContext context)
        {
        }

        public virtual Component clone() => (Component)MemberwiseClone();

        /// <summary>Mole fraction in the phase, which holds beta of the total moles.</summary>
        public virtual void init(double temperature, double pressure, double totalNumberOfMoles, double beta, int type)
        {
            x = numberOfMolesInPhase / (totalNumberOfMoles * beta);
        }

        public virtual double fugcoef(PhaseInterface phase) => throw Unmodelled();

        public virtual void addMolesChemReac(double dn, double totdn)
        {
            numberOfMolesInPhase += dn;
            numberOfMoles += totdn;
        }

        public virtual string getName() => componentName;
        public virtual int getComponentNumber() => componentNumber;
        public virtual double getx() => x;
        public virtual double getNumberOfmoles() => numberOfMoles;
        public virtual double getNumberOfMolesInPhase() => numberOfMolesInPhase;
        public virtual double getMolarMass() => molarMass;
        public virtual double getTC() => criticalTemperature;
        public virtual double getPC() => criticalPressure;
        public virtual double getAcentricFactor() => acentricFactor;
        public virtual double getNormalBoilingPoint() => normalBoilingPoint;
        public virtual double getNormalLiquidDensity() => normalLiquidDensity;
        public virtual bool isIsIon() => ionicCharge != 0;
        public virtual double getRacketZ() => racketZ;
        public virtual double getVolumeCorrectionConst() => volumeCorrectionConst;

        /// <summary>No volume shift unless the component model has one.</summary>
        public virtual double getVolumeCorrection() => 0.0;

        public virtual double getFugacityCoefficient() => fugacityCoefficient;

        public virtual void setFugacityCoefficient(double val)
        {
            fugacityCoefficient = val;
            logFugacityCoefficient = Math.Log(val);
        }

        public virtual double getLogFugacityCoefficient() => logFugacityCoefficient;
        public virtual double getdfugdt() => dfugdt;

        /// <summary>Antoine vapour pressure in bar: log10(P/bar) = A - B/(T/K + C).</summary>
        public virtual double getAntoineVaporPressure(double temperature)
        {
            if (antoine == null)
            {
                throw new InvalidOperationException("no Antoine constants for " + componentName + " in the database");
            }
            return Math.Pow(10.0, antoine[0] - antoine[1] / (temperature + antoine[2]));
        }

        /// <summary>Henry coefficient in water, bar (mole-fraction basis), van 't Hoff temperature dependence.</summary>
        public virtual double getHenryCoef(double temperature)
        {
            if (henryCoefParameter == null)
            {
                throw new InvalidOperationException("no Henry coefficient for " + componentName + " in the database");
            }
            return henryCoefParameter[0] * Math.Exp(-henryCoefParameter[1] * (1.0 / temperature - 1.0 / 298.15));
        }

        public virtual double[] getHenryCoefParameter() => henryCoefParameter;
    }
}
