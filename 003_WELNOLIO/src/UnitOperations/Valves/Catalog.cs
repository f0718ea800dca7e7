using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.Valves;

/// <summary>
/// Enumeração das classes de pressão da ASME B16.34.
/// </summary>
public enum PressureClass
{
    /// <summary>
    /// Each member's numeric value equals its class rating, so casting to int yields the
    /// pressureClass argument taken by the rating methods.
    /// </summary>
    CL150 = 150,
    CL300 = 300,
    CL600 = 600,
    CL900 = 900,
    CL1500 = 1500,
    CL2500 = 2500
}

/// <summary>
/// Enumeração dos tipos de construção de corpo de válvulas de controle.
/// </summary>
public enum ValveType
{
    Globe,
    RotaryBall,
    RotaryButterfly,
    AngleBody,
    ThreeWay,
    Gate,
    BallFull,
    BallReduced,
    Butterfly,
    Plug,
    Swing,
    Tilting,
    DualPlate,
    Piston,
    Nozzle,
    Spring,
    Pilot,
    Balanced,
    PressureRegulator,
    TemperatureRegulator,
    BackPressure
}

/// <summary>
/// Enumeração dos acionadores pneumáticos, hidráulicos ou elétricos.
/// </summary>
public enum ActuatorType
{
    Pneumatic_Diaphragm,
    Pneumatic_Piston,
    Electric,
    Electrohydraulic,
    Hydraulic,
    Manual_Handwheel,
    Manual_Gearbox,
    Manual_Lever,
    Manual_Wrench,
    SelfActuated_Diaphragm,
    SelfActuated_Piston
}

/// <summary>
/// Enumeração das conexões de extremidade industriais.
/// </summary>
public enum EndConnection
{
    RF_Flanged,
    RTJ_Flanged,
    BW_ButtWeld,
    SW_SocketWeld,
    Screwed,
    Wafer,
    Lugged
}

/// <summary>
/// Enumeração das estruturas de castelo da válvula.
/// </summary>
public enum BonnetType
{
    Standard,
    Extension,
    Bellows,
    Bolted,
    PressureSeal,
    BoltedCap,
    Open,
    Closed
}

/// <summary>
/// Enumeração das ações de segurança em falha de ar ou sinal elétrico.
/// </summary>
public enum FailAction
{
    FailClosed,
    FailOpen,
    FailLast
}

/// <summary>
/// Enumeração das classificações de vazamento de sede da ANSI/FCI 70-2.
/// </summary>
public enum LeakageClass
{
    I, II, III, IV, V, VI
}

/// <summary>
/// Enumeração dos tipos de gaxetas de selagem da haste.
/// </summary>
public enum PackingType
{
    PTFE_VRing,
    Graphite,
    LiveLoaded_PTFE,
    LiveLoaded_Graphite,
    Bellows
}

/// <summary>
/// Enumeração das categorias técnicas de válvulas.
/// </summary>
public enum ValveCategory
{
    ControlValve,
    IsolationValve,
    CheckValve,
    PressureReliefValve,
    SelfActuated
}

/// <summary>
/// Enumeração das características intrínsecas de vazão.
/// </summary>
public enum FlowCharacteristic
{
    Linear,
    EqualPercentage,
    QuickOpening,
    ModifiedEqualPercentage
}

/// <summary>
/// Interface contratual para o Catálogo de Válvulas Industriais.
/// </summary>
public interface IValveCatalog
{
    void LoadFromJson(string filePath);
    void LoadFromJsonString(string json);
    IReadOnlyList<ValveEntry> GetAllValves();
    IReadOnlyList<MaterialSpec> GetAllMaterials();
    IReadOnlyList<TrimSpec> GetAllTrims();
    ValveEntry GetValveById(string id);
    MaterialSpec GetMaterialById(string id);
    TrimSpec GetTrimById(string id);
    IReadOnlyList<ValveEntry> FindValves(ValveFilterCriteria criteria);
    IReadOnlyList<ValveEntry> FindValvesForService(string serviceKeyword);
    IReadOnlyList<MaterialSpec> GetSuitableMaterials(double temperatureC, bool requireNACE = false);
    ValveSizingResult SizeLiquid(double flowRateM3PerH, double specificGravity, double p1Bar, double p2Bar, double pVaporBar, double pCriticalBar, ValveFilterCriteria criteria = null);
    ValveSizingResult SizeGas(double massFlowKgPerH, double molecularWeight, double p1Bar, double p2Bar, double t1Kelvin, double z, double gamma, ValveFilterCriteria criteria = null);
    /// <summary>
    /// superheatDegK defaults to 0, meaning steam at saturation.
    /// </summary>
    ValveSizingResult SizeSteam(double massFlowKgPerH, double p1Bar, double p2Bar, double t1Kelvin, double superheatDegK = 0.0, ValveFilterCriteria criteria = null);
    /// <summary>
    /// Pressures are in bar and temperature in kelvin; isFireCase defaults to false.
    /// </summary>
    PRVSizingResult SizePRVGas(double requiredMassFlowKgPerH, double setPressureBar, double backPressureBar, double molecularWeight, double tKelvin, double z, double gamma, bool isFireCase = false);
    PRVSizingResult SizePRVLiquid(double requiredFlowM3PerH, double setPressureBar, double backPressureBar, double specificGravity, double viscosityCp = 1.0, bool isFireCase = false);
    /// <summary>
    /// pressureClass is a plain int, so values outside the PressureClass members can be passed.
    /// </summary>
    double GetMaxPressureBar(int pressureClass, double temperatureC);
    bool IsPressureClassAdequate(int pressureClass, double operatingPressureBar, double temperatureC);
    /// <summary>
    /// Returns an int class rating rather than a PressureClass member.
    /// </summary>
    int GetMinimumPressureClass(double operatingPressureBar, double temperatureC);
    double CvToKv(double cv);
    double KvToCv(double kv);
    /// <summary>
    /// travel and rangeability together shape the characteristic curve; rangeability defaults to
    /// 50.
    /// </summary>
    double CalculateEffectiveCv(double cvRated, double travel, FlowCharacteristic characteristic, double rangeability = 50.0);
    double GetFaceToFaceMm(ValveEntry valve, double nps, int pressureClass);
    /// <summary>
    /// Units follow the other methods: flow in m3/h, pressures in bar, pipe diameter in
    /// millimetres.
    /// </summary>
    double EstimateNoiseLiquid(double cvRated, double FL, double Fd, double flowRateM3PerH, double specificGravity, double p1Bar, double p2Bar, double pVaporBar, double pipeDiameterMm, double pipeSchedule);
    /// <summary>
    /// Gas noise additionally takes xT, mass flow in kg/h, molecular weight, temperature in kelvin
    /// and gamma.
    /// </summary>
    double EstimateNoiseGas(double cvRated, double FL, double Fd, double xT, double massFlowKgPerH, double molecularWeight, double p1Bar, double p2Bar, double tKelvin, double gamma, double pipeDiameterMm, double pipeSchedule);
}
