namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    /// <summary>
    /// The orders follow the Eto drop-downs, which cast the selected index to these enums; the
    /// names follow the Windows Forms combos, which parse them.
    /// </summary>
    public enum OperationMode { Equilibrium, PSACycle }

    public enum IsothermModel { Langmuir, DualSiteLangmuir, Freundlich }

    public enum RegenerationMode { PressureSwing, TemperatureSwing, Combined }

    /// <summary>
    /// Zeolite preset library - literature values for common zeolite types (as declared in
    /// ZeoliteAdsorberModels.cs, which stays out of the build for its repeat of IsothermModels).
    /// </summary>
    public enum ZeolitePreset { Custom, Zeolite3A, Zeolite4A, Zeolite5A, Zeolite13X }
}
