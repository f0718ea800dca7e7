/*
 * Sets out the catalog contract: loading from a file path or from JSON text, read-only access and
 * filtering over what was loaded, and calculations for centrifugal, reciprocating and screw
 * machines. It also covers the shared gas, head and flow helpers. Lookup, filter and reciprocating
 * frame matching depend on a prior load, while the helpers take every input as an argument. Flow
 * units differ by method: reciprocating sizing and the normal-flow conversions work in Nm3/h,
 * while centrifugal and screw evaluation and the surge and stonewall limits work in Am3/h.
 */
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.Compressors
{
public interface ICompressorCatalog
{
    void LoadFromJson(string filePath);
    void LoadFromJsonString(string json);

    IReadOnlyList<CompressorEntry> GetAllCompressors();
    IReadOnlyList<GasReference> GetGasReferences();
    CompressorEntry GetCompressorById(string id);
    IReadOnlyList<CompressorEntry> FindCompressors(CompressorFilterCriteria criteria);

    CentrifugalOperatingPoint EvaluateCentrifugal(CentrifugalFrame frame, double inletFlowAm3h,
        double speedRpm, double suctionPressureBara, double suctionTemperatureK,
        double molecularWeight, double k, double Z);
    double GetSurgeFlowAm3h(CentrifugalFrame frame, double speedRpm);
    double GetStonewallFlowAm3h(CentrifugalFrame frame, double speedRpm);
    (double Psi, double EtaP) InterpolateMap(PerformanceMap map, double phi, double speedFraction);

    /// <summary>
    /// Leaving criteria null restricts frame matching to entries whose category is reciprocating;
    /// with criteria given, the filter result is used instead.
    /// </summary>
    RecipSizingResult SizeReciprocating(double flowNm3h, double suctionPressureBara,
        double dischargePressureBara, double suctionTemperatureK, double molecularWeight,
        double k, double Z, CompressorFilterCriteria criteria = null);
    double CalculateVolumetricEfficiency(double pressureRatio, double k,
        double clearanceFraction, double valveLoss, double leakageLoss);

    ScrewOperatingPoint EvaluateScrew(ScrewFrame frame, double inletFlowAm3h, double speedRpm,
        double suctionPressureBara, double dischargePressureBara, double suctionTemperatureK, double k);

    double PolytropicHead(double suctionPressureBara, double dischargePressureBara,
        double suctionTemperatureK, double molecularWeight, double k, double Z,
        double polytropicEfficiency);
    double DischargeTemperature(double suctionTemperatureK, double pressureRatio,
        double k, double polytropicEfficiency);
    /// <summary>
    /// Default parameter values come from the static type at the call site, so callers through this
    /// interface receive this 0.98, not the implementing class's default.
    /// </summary>
    double ShaftPowerFromHead(double massFlowKgPerS, double polytropicHeadKJkg,
        double polytropicEfficiency, double mechanicalEfficiency = 0.98);
    double NormalToActualFlow(double flowNm3h, double suctionPressureBara,
        double suctionTemperatureK, double Z);
    double ActualToNormalFlow(double flowAm3h, double suctionPressureBara,
        double suctionTemperatureK, double Z);
    double GasDensity(double pressureBara, double temperatureK, double molecularWeight, double Z);
    int OptimalStageCount(double overallPressureRatio, double maxRatioPerStage);
}

}
