/*
 * Machine category, subtype and driver kinds; the loader parses category and subtype strings
 * against these exact member names.
 */
namespace WELNOLIO.UnitOperations.Compressors
{


public enum CompressorCategory
{
    Centrifugal,
    Reciprocating,
    Rotary_Screw,
    Expander,
}

public enum CompressorSubtype
{
    SingleStage_Overhung,
    MultiStage_Inline,
    IntegrallyGeared,
    Axial,
    LowSpeed_Process,
    HighSpeed_Separable,

    Hyper,
    Labyrinth,

    OilInjected,
    OilFree,

    DryScrew,
    HotGasExpander,
    CryoExpander,
}

public enum DriverType
{
    Electric_Motor,
    Steam_Turbine,
    Gas_Turbine,
    Gas_Engine,
    Expander,
}

}
