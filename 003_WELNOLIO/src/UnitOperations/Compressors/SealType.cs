namespace WELNOLIO.UnitOperations.Compressors;

/// <summary>
/// Enumeração dos tipos de vedação dinâmica aceitos para equipamentos rotativos da API 617.
/// </summary>
public enum SealType
{
    /// <summary>
    /// Members carry implicit ordinal values; inserting or reordering them changes any stored
    /// integer value.
    /// </summary>
    DryGasSeal_Tandem,
    DryGasSeal_Double,
    DryGasSeal,
    Labyrinth,
    CarbonRing,
    MechanicalSeal,
    LipSeal,
    PackingRings_PTFE,
    PackingRings_Carbon,
    DistancePiece_Single,
    DistancePiece_Double
}
