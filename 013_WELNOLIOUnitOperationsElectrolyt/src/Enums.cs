namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    // The orders follow the Eto drop-down lists, which cast the selected index to the enum.

    public enum IXResinType { StrongAcidCation, WeakAcidCation, StrongBaseAnion, WeakBaseAnion }

    public enum IXOperationMode { Equilibrium, StagedCountercurrent }

    public enum IXRegenerantIon { H, Na, OH, Cl }

    public enum NeutralizationThermalMode { UseInletTemperature, Isothermal, Adiabatic }

    public enum ActivityCoefficientModel { Ideal, DebyeHuckel, Davies }

    public enum ROMembraneType { RO, NF, UF }

    public enum ROPressureSpec { FixedTransmembrane, FixedFeedPressure }
}
