// Stand-in for NeqSim's component interfaces: the members that 023, 019 and the system
// stand-in call through them.
using neqsim.thermo.phase;

namespace neqsim.thermo.component
{
    /// <summary>
    /// Only the members called through it are declared in this stub; NeqSim's ComponentInterface
    /// declares many more.
    /// </summary>
    public interface ComponentInterface
    {
        string getName();
        int getComponentNumber();
        double getx();
        double getNumberOfmoles();
        double getNumberOfMolesInPhase();
        void addMolesChemReac(double dn, double totdn);
        void init(double temperature, double pressure, double totalNumberOfMoles, double beta, int type);
        double fugcoef(PhaseInterface phase);
        double getFugacityCoefficient();
        void setFugacityCoefficient(double val);
        double getLogFugacityCoefficient();
        double getdfugdt();
        double getMolarMass();
        double getTC();
        double getPC();
        double getAcentricFactor();
        bool isIsIon();
        double getVolumeCorrection();
    }

    public interface ComponentEosInterface : ComponentInterface
    {
        double getBi();
    }

    public interface ComponentGEInterface : ComponentInterface
    {
        double getGamma(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype, double[][] HValpha, double[][] HVgij, double[][] intparam, string[][] mixRule);
        double getGamma();
    }
}
