// Stand-in for NeqSim's SystemInterface (a fluid: components and its phases), with the members
// 019 calls. The systems themselves are built on 023's phases in stubs/NeqSim/System.
using neqsim.thermo.phase;

namespace neqsim.thermo.system
{
    public interface SystemInterface
    {
        void addComponent(string componentName, double value, string unit);
        double getTemperature();
        void setTemperature(double temperature);
        double getPressure();
        void setPressure(double pressure);
        PhaseInterface getGasPhase();
        PhaseInterface getLiquidPhase();
    }
}
