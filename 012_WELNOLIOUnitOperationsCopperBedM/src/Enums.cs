namespace WELNOLIO.UnitOperations.CopperBedMercuryAdsorber
{
    /// <summary>
    /// The orders follow the Eto drop-downs, which cast the selected index to these enums; the
    /// names follow the Windows Forms combos, which parse them.
    /// </summary>
    public enum CopperBedOperationMode { CapacityBased, WheelerJonas }

    public enum HgIsothermModel { Langmuir, Freundlich }

    public enum SorbentPreset { Custom, CuSOnAlumina, CopperOnActivatedCarbon, SulphurImpregnatedCarbon }
}
