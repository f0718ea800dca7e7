// Stand-in for the host simulator: how a reactor's energy balance is closed.
namespace WELNOLIO.UnitOperations.Reactors
{
    public enum OperationMode { Isothermic = 0, Adiabatic = 1, OutletTemperature = 2, HeatExchange = 4 }
}
