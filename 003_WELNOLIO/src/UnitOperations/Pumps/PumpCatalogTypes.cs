using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.Pumps;

/// <summary>
/// Enumeração dos tipos de planos de selagem API 610.
/// </summary>
public enum SealArrangement
{
    /// <summary>
    /// Members carry implicit ordinal values starting at zero, so reordering changes stored values.
    /// </summary>
    Arrangement1,
    Arrangement2,
    Arrangement3
}

/// <summary>
/// Enumeração das estruturas internas de fluxo e rotor.
/// </summary>
public enum ImpellerType
{
    Closed,
    SemiOpen,
    Open,
    Closed_DoubleSuction
}

/// <summary>
/// Enumeração da classificação técnica principal de bombas.
/// </summary>
public enum PumpCategory
{
    Centrifugal,
    PositiveDisplacement_Reciprocating,
    PositiveDisplacement_Rotary
}

/// <summary>
/// Enumeração das variáveis envolvidas nas Leis de Semelhança de Afinidade (API 610).
/// </summary>
public enum AffinityVariable
{
    Speed,
    ImpellerDiameter
}

/// <summary>
/// Enumeração dos tipos de partição da carcaça.
/// </summary>
public enum CasingSplit
{
    Radial,
    Axial
}

/// <summary>
/// Enumeração da classificação de bombas horizontais e verticais API 610.
/// </summary>
public enum API610Type
{
    OH1,
    OH2,
    OH3,
    OH4,
    OH5,
    OH6,
    BB1,
    BB2,
    BB3,
    BB5,
    VS1,
    VS6
}

/// <summary>
/// Interface contratual para o catálogo base de bombas industriais.
/// </summary>
public interface IPumpCatalog
{
    void LoadFromJson(string filePath);
    void LoadFromJsonString(string json);
    IReadOnlyList<PumpEntry> GetAllPumps();
    IReadOnlyList<PumpMaterialGroup> GetAllMaterialGroups();
    IReadOnlyList<SealArrangementSpec> GetAllSealArrangements();
    PumpEntry GetPumpById(string id);
    IReadOnlyList<PumpEntry> FindPumps(PumpFilterCriteria criteria);
    IReadOnlyList<PumpMaterialGroup> GetSuitableMaterials(double temperatureC, bool requireNACE = false);
    /// <summary>
    /// The impeller diameter is passed as a string key in millimetres rather than as a number;
    /// liquidSG defaults to 1.0, as for water.
    /// </summary>
    PumpOperatingPoint EvaluatePerformance(CentrifugalPumpSize size, string impellerDiameterMm, double flowM3h, double liquidSG = 1.0);
    /// <summary>
    /// The variable argument tells whether baseValue and newValue are speeds or impeller diameters.
    /// </summary>
    PumpOperatingPoint ApplyAffinityLaws(PumpOperatingPoint basePoint, double baseValue, double newValue, AffinityVariable variable, double liquidSG = 1.0);
    /// <summary>
    /// The system curve is set by a static head hStaticM plus a flow-dependent term scaled by
    /// systemK.
    /// </summary>
    PumpOperatingPoint FindSystemIntersection(CentrifugalPumpSize size, string impellerDiameterMm, double hStaticM, double systemK, double liquidSG = 1.0);
    /// <summary>
    /// A null criteria argument is allowed by default; sizing uses flow in m3/h, head in metres and
    /// available NPSH in metres.
    /// </summary>
    PumpSizingResult SizeCentrifugal(double flowM3h, double headM, double npshaM, double liquidSG = 1.0, PumpFilterCriteria criteria = null);
    RecipPumpSizingResult SizeReciprocating(double flowM3h, double differentialPressureBar, double liquidSG = 1.0, PumpFilterCriteria criteria = null);
    double CalculateRotaryFlow(RotaryPumpSize size, int speedRpm, double differentialPressureBar, double viscosityCp);
    double HydraulicPowerKw(double flowM3h, double headM, double liquidSG);
    double ShaftPowerKw(double flowM3h, double headM, double liquidSG, double efficiency);
    double SpecificSpeed(double speedRpm, double flowM3h, double headM);
    double EstimateMinFlowFractionBEP(double specificSpeedNs);
    /// <summary>
    /// The input point is a water-performance point; the result is corrected for viscosity in cSt
    /// and the given specific gravity.
    /// </summary>
    PumpOperatingPoint ApplyViscosityCorrection(PumpOperatingPoint waterPoint, double viscosityCst, double liquidSG);
}
