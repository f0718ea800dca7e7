// Stand-in for the host simulator: enums of WELNOLIO.Interfaces.Enums, written from the plug-ins' call sites.
namespace WELNOLIO.Interfaces.Enums
{
    public enum SimulationObjectClass
    {
        Streams, MixersSplitters, PressureChangers, Exchangers, HeatExchangers, FurnacesAndExchangers,
        Separators, SeparationEquipment, Columns, Reactors, Switches, Logical, UserModels, CAPEOPEN, Other
    }

    public enum PropertyType { RO = 0, RW = 1, WR = 2, ALL = 3 }

    /// <summary>What a material stream's flash holds fixed (MaterialStream.SpecType).</summary>
    public enum StreamSpec
    {
        Temperature_and_Pressure, Pressure_and_Enthalpy, Pressure_and_Entropy, Pressure_and_VaporFraction, Temperature_and_VaporFraction
    }

    /// <summary>A phase of a material stream; the value is its index in MaterialStream.Phases.</summary>
    public enum PhaseLabel { Mixture, OverallLiquid, Vapor, Liquid1, Liquid2, Liquid3, Aqueous, Solid }

    /// <summary>The menu an extender collection goes into.</summary>
    public enum ExtenderCategory { Analyser, Edit, Optimization, Tools, Utilities, Other }

    /// <summary>The window an extender collection belongs to.</summary>
    public enum ExtenderLevel { MainWindow, FlowsheetWindow, Environment, ElectrolytePackage }

    public enum FlashCalculationType
    {
        PressureTemperature, PressureEnthalpy, PressureEntropy, PressureVaporFraction, TemperatureVaporFraction
    }

    public enum PhaseName { Liquid, Vapor, Mixture, Solid }
    /// <summary>What a flowsheet snapshot holds.</summary>
    public enum SnapshotType { ThermodynamicProperties }
}

namespace WELNOLIO.Interfaces.Enums.GraphicObjects
{
    public enum ConType { ConIn, ConOut, ConEn }

    public enum ConDir { Up, Down, Left, Right }

    public enum ObjectType
    {
        MaterialStream, EnergyStream, External, CustomUO, FlowsheetUO, Heater, Cooler, HeatExchanger, AirCooler2,
        Pipe, Pump, Compressor, Expander, Valve, OrificePlate, Tank, Vessel, Filter, ComponentSeparator, SolidSeparator,
        ShortcutColumn, DistillationColumn, AbsorptionColumn, ReboiledAbsorber, RefluxedAbsorber,
        RCT_Conversion, RCT_Equilibrium, RCT_Gibbs, RCT_GibbsReaktoro, RCT_CSTR, RCT_PFR,
        PEMFC_Amphlett, WaterElectrolyzer, SolarPanel, WindTurbine, HydroelectricTurbine, Mixer, Splitter
    }
}

namespace WELNOLIO.Interfaces.Enums
{
    public enum ReactionType { Equilibrium, Kinetic, Heterogeneous_Catalytic, Conversion }

    public enum ReactionPhase { Vapor, Liquid, Mixture }

    /// <summary>How a reaction's equilibrium constant is given.</summary>
    public enum KOpt { Constant, Expression, Gibbs }
}
