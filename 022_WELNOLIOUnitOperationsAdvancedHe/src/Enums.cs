namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger
{
    /// <summary>
    /// The orders follow the editor drop-downs, which cast the selected index to these enums.
    /// </summary>
    public enum AdvHXCalcMode { Rating, Design, Simulation, FoulingFactor }

    public enum FlowDirection { CounterCurrent, CoCurrent }

    public enum TubeLayoutEnum { Triangular30, Square90, RotatedTriangular60, RotatedSquare45 }

    public enum FlowRegime { SinglePhaseLiquid, SinglePhaseVapor, Condensing, Vaporising, TwoPhase }
}
