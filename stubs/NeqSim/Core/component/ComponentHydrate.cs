// Stand-in for NeqSim's hydrate components (van der Waals-Platteeuw): cavities per water
// molecule, Langmuir cavity occupancy and the empty-lattice molar volume, done for real.
using System;
using neqsim.thermo.phase;
using neqsim.util.database;

namespace neqsim.thermo.component
{
    [Serializable]
    public class ComponentHydrate : Component
    {
        /// <summary>Small and large cavities per water molecule: structure I (2 + 6)/46, II (16 + 8)/136.</summary>
        private static readonly double[][] cavitiesPerWater = { new[] { 2.0 / 46.0, 6.0 / 46.0 }, new[] { 16.0 / 136.0, 8.0 / 136.0 } };

        /// <summary>Cubic unit cell edge, Angstrom (sI 12.03, sII 17.31), and water molecules per cell.</summary>
        private static readonly double[] latticeParameter = { 12.03, 17.31 };
        private static readonly double[] watersPerCell = { 46.0, 136.0 };

        protected internal int hydrateStructure;
        protected internal PhaseInterface refPhase;

        public ComponentHydrate(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        public virtual int getHydrateStructure() => hydrateStructure;

        public virtual double getCavprwat(int structure, int cavityType) => cavitiesPerWater[structure][cavityType];

        public virtual void setSolidRefFluidPhase(PhaseInterface phase) => refPhase = phase;

        /// <summary>Langmuir constant C = A/T exp(B/T), 1/atm (Munck, Skjold-Joergensen, Rasmussen 1988); 0 if the guest does not enter the cavity.</summary>
        public virtual double getLangmuirConstant(int structure, int cavityType, double temperature)
        {
            double[] ab = NeqSimDataBase.langmuir(componentName, structure, cavityType);
            return ab == null ? 0.0 : ab[0] / temperature * Math.Exp(ab[1] / temperature);
        }

        /// <summary>
        /// Fraction of the cavities of one type filled by this guest, Y = C f / (1 + sum_j C_j f_j),
        /// with each guest's fugacity f = x phi P in the given phase (atm).
        /// </summary>
        public virtual double calcYKI(int structure, int cavityType, PhaseInterface phase)
        {
            if (componentName == "water")
            {
                return 0.0;
            }
            double T = phase.getTemperature();
            double sum = 0.0;
            for (int j = 0; j < phase.getNumberOfComponents(); j++)
            {
                ComponentHydrate guest = (ComponentHydrate)phase.getComponent(j);
                sum += guest.getLangmuirConstant(structure, cavityType, T) * guest.fugacity(phase);
            }
            return getLangmuirConstant(structure, cavityType, T) * fugacity(phase) / (1.0 + sum);
        }

        private double fugacity(PhaseInterface phase) => x * fugacityCoefficient * phase.getPressure() / 1.01325;

        /// <summary>Molar volume of the empty lattice per water molecule, 1e-5 m3/mol (lattice taken as rigid).</summary>
        public virtual double getMolarVolumeHydrate(int structure, double temperature)
        {
            double cell = Math.Pow(latticeParameter[structure] * 1.0e-10, 3.0);
            return cell * 6.02214076e23 / watersPerCell[structure] * 1.0e5;
        }
    }

    [Serializable]
    public class ComponentHydrateGF : ComponentHydrate
    {
        public ComponentHydrateGF(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }
    }

    [Serializable]
    public class ComponentHydratePVTsim : ComponentHydrate
    {
        public ComponentHydratePVTsim(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }
    }
}
