// Stand-in for NeqSim's phase interfaces: the members that 023, 019 and the system stand-in call
// through them.
using neqsim.thermo.component;

namespace neqsim.thermo
{
    /// <summary>
    /// Empty here, whereas NeqSim's interface of this name carries shared physical constants such
    /// as the gas constant R.
    /// </summary>
    public interface ThermodynamicConstantsInterface
    {
    }
}

namespace neqsim.thermo.phase
{
    public interface PhaseInterface : ThermodynamicConstantsInterface
    {
        void addcomponent(string componentName, double moles, double molesInPhase, int compNumber);
        void addMolesChemReac(int component, double dn, double totdn);
        void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta);
        void setMixingRule(int type);
        ComponentInterface[] getComponents();
        ComponentInterface getComponent(int i);
        ComponentInterface getComponent(string name);
        bool hasComponent(string name);
        int getNumberOfComponents();
        double getNumberOfMolesInPhase();
        double getTemperature();
        void setTemperature(double temperature);
        double getPressure();
        void setPressure(double pressure);
        double getA();
        double getB();
        double getZ();
        double getTotalVolume();
        double[] getMolarComposition();
        double getFlowRate(string flowunit);
        string getPhaseTypeName();
    }

    public interface PhaseEosInterface : PhaseInterface
    {
    }

    /// <summary>No member of it is called in 023; PhaseSrkCPA and PhaseUMRCPA name it.</summary>
    public interface PhaseCPAInterface : PhaseEosInterface
    {
    }
}
