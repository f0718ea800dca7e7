/*
 * Loads a compressor catalog and a gas reference list from JSON into memory, then answers lookup,
 * filtering, sizing and performance queries against them. LoadFromJsonString parses the root
 * object, refills the gas list, and rebuilds both the compressor list and an id-keyed index. Each
 * entry's frames go to a centrifugal, reciprocating or screw parser chosen by the entry's
 * category. GetCompressorById reads the index, while FindCompressors and SizeReciprocating scan
 * the list, so every query sees only the most recent load. The thermodynamic helpers at the end
 * depend only on their arguments and the three class constants.
 */
using System.Linq;using System.Collections.Generic;
using System;
using System.IO;
using Newtonsoft.Json.Linq;
using static System.Math;

namespace WELNOLIO.UnitOperations.Compressors
{
public class CompressorCatalogService : ICompressorCatalog
{
    /// <summary>
    /// Entries in JSON order, cleared and refilled on each load; the source scanned by
    /// FindCompressors and by reciprocating frame matching.
    /// </summary>
    private List<CompressorEntry> _compressors = new List<CompressorEntry>();
    /// <summary>
    /// Kept in step with _compressors. Entries are assigned by key, so a repeated id in the JSON
    /// leaves both entries in the list but only the later one in this index.
    /// </summary>
    private Dictionary<string, CompressorEntry> _compressorIndex = new Dictionary<string, CompressorEntry>();
    /// <summary>
    /// Replaced on each load and exposed only through GetGasReferences; nothing else in the class
    /// reads it.
    /// </summary>
    private List<GasReference> _gases = new List<GasReference>();

    /// <summary>
    /// Divided by molecular weight to give a specific gas constant in kJ/(kg·K), e.g. 8.314 / 16.04
    /// ≈ 0.518.
    /// </summary>
    private const double R_UNIVERSAL = 8.314; // kJ/(kmol·K)
    /// <summary>
    /// Reference temperature in K and, on the next line, reference pressure in bara for converting
    /// between normal and actual flow; both also appear in the reciprocating stage power formula.
    /// </summary>
    private const double T_NORMAL = 273.15;
    private const double P_NORMAL = 1.01325;

    // -------- LOADING --------

    public void LoadFromJson(string filePath) =>
        LoadFromJsonString(File.ReadAllText(filePath));

    /// <summary>
    /// The whole document is parsed before any state changes, so text that is not valid JSON throws
    /// and leaves the previous catalog intact. A missing key or bad value found later throws after
    /// the lists have been cleared, leaving them partly filled.
    /// </summary>
    public void LoadFromJsonString(string json)
    {
        var root = JObject.Parse(json);

        _gases.Clear();
        foreach (var g in (JArray)root["gas_properties_reference"]["gases"])
        {
            _gases.Add(new GasReference
            {
                Name = (string)g["name"],
                MW = (double)g["MW"],
                k = (double)g["k"],
                Zref = (double)g["Zref"]
            });
        }

        // Both collections are cleared together so the index never points at entries from an
        // earlier load.
        _compressors.Clear();
        _compressorIndex.Clear();

        foreach (var c in (JArray)root["compressors"])
        {
            var entry = ParseCompressorEntry(c);
            _compressors.Add(entry);
            // Indexer assignment rather than Add, so a duplicate id overwrites instead of
            // throwing.
            _compressorIndex[entry.Id] = entry;
        }
    }

    /// <summary>
    /// Enum.Parse here is case-sensitive, so category and subtype strings must match enum member
    /// names exactly; otherwise it throws ArgumentException.
    /// </summary>
    private CompressorEntry ParseCompressorEntry(JToken c)
    {
        var entry = new CompressorEntry
        {
            Id = (string)c["id"],
            Category = (CompressorCategory)Enum.Parse(typeof(CompressorCategory), (string)c["category"]),
            Subtype = (CompressorSubtype)Enum.Parse(typeof(CompressorSubtype), (string)c["subtype"]),
            Description = (string)c["description"],
            ApiStandard = (string)c["api_standard"],
            MaxStages = (int)c["max_stages"],
            MaxDischargePressureBara = (double)c["max_discharge_pressure_bara"],
            MaxPressureRatioPerStage = (double)c["max_pressure_ratio_per_stage"],
            MaxInletTemperatureK = (double)c["max_inlet_temperature_K"],
            MaxDischargeTemperatureK = (double)c["max_discharge_temperature_K"],
            MaxPowerKW = (double)c["max_power_kW"],
        };

        // Expected as a two-element [min, max] array; fewer elements make the index access throw.
        var speedRange = ((JArray)c["speed_range_rpm"]).ToList();
        entry.SpeedMin = (int)speedRange[0];
        entry.SpeedMax = (int)speedRange[1];

        // Each property name becomes a material key mapped to its list of strings.
        foreach (var mat in ((JObject)c["available_materials"]).Properties())
            entry.AvailableMaterials[mat.Name] = ((JArray)mat.Value).Select(x => (string)x).ToList();

        foreach (var s in (JArray)c["seal_types"])
            entry.SealTypes.Add((string)s);

        foreach (var d in (JArray)c["driver_types"])
            entry.DriverTypes.Add((string)d);

        // Each frame goes to the list for the entry's category. Expander entries match no branch,
        // so their frames are not stored.
        foreach (var fr in (JArray)c["frames"])
        {
            if (entry.Category == CompressorCategory.Centrifugal)
                entry.CentrifugalFrames.Add(ParseCentrifugalFrame(fr));
            else if (entry.Category == CompressorCategory.Reciprocating)
                entry.ReciprocatingFrames.Add(ParseRecipFrame(fr));
            else if (entry.Category == CompressorCategory.Rotary_Screw)
                entry.ScrewFrames.Add(ParseScrewFrame(fr));
        }

        // The three blocks below are optional; when a key is absent, the corresponding properties
        // keep their defaults.
        var volEff = c["volumetric_efficiency_model"];
        if (volEff != null)
        {
            var clRange = ((JArray)volEff["typical_clearance_C"]).ToList();
            entry.VolumetricEfficiencyModel = new VolEffModel
            {
                ClearanceMin = (double)clRange[0],
                ClearanceMax = (double)clRange[1],
                ValveLoss = (double)volEff["valve_loss_fraction"],
                LeakageLoss = (double)volEff["leakage_fraction"],
            };
        }

        // Two-element [min, max] range, read the same way as the speed range.
        var oilInj = c["oil_injection_rate_l_per_m3"];
        if (oilInj != null)
        {
            var oir = ((JArray)oilInj).ToList();
            entry.OilInjectionRateMinL = (double)oir[0];
            entry.OilInjectionRateMaxL = (double)oir[1];
        }

        var oilCarry = c["oil_carryover_ppm"];
        if (oilCarry != null)
        {
            var ocp = ((JArray)oilCarry).ToList();
            entry.OilCarryoverMinPpm = (double)ocp[0];
            entry.OilCarryoverMaxPpm = (double)ocp[1];
        }

        return entry;
    }

    /// <summary>
    /// Reads one centrifugal frame. Stage count is optional, while the flow range and performance
    /// map are required.
    /// </summary>
    private CentrifugalFrame ParseCentrifugalFrame(JToken fr)
    {
        var frame = new CentrifugalFrame
        {
            Frame = (string)fr["frame"],
            ImpellerDiameterMm = (double)fr["impeller_diameter_mm"],
            DesignSpeedRpm = (int)fr["design_speed_rpm"],
            MaxPolytropicHeadKJkg = (double)fr["max_polytropic_head_kJkg"],
        };

        var stages = fr["stages"];
        if (stages != null) frame.Stages = (int)stages;

        var ifRange = ((JArray)fr["inlet_flow_range_Am3h"]).ToList();
        frame.InletFlowMinAm3h = (double)ifRange[0];
        frame.InletFlowMaxAm3h = (double)ifRange[1];

        // Speed lines and points keep JSON order. Interpolation sorts its own copies, but
        // EvaluateCentrifugal's stonewall check and the surge/stonewall lookups read points in
        // this stored order.
        frame.Map = new PerformanceMap();
        foreach (var sl in (JArray)fr["performance_map"]["speed_lines"])
        {
            var line = new SpeedLine { SpeedFraction = (double)sl["speed_fraction"] };
            foreach (var pt in (JArray)sl["points"])
            {
                var mapPoint = new MapPoint
                {
                    Phi = (double)pt["phi"],
                    Psi = (double)pt["psi"],
                    EtaP = (double)pt["eta_p"],
                };
                // Surge and stonewall flags are assigned only when the key is present on the
                // point.
                var surge = pt["surge"];
                if (surge != null) mapPoint.IsSurge = (bool)surge;
                var stonewall = pt["stonewall"];
                if (stonewall != null) mapPoint.IsStonewall = (bool)stonewall;
                line.Points.Add(mapPoint);
            }
            frame.Map.SpeedLines.Add(line);
        }

        return frame;
    }

    /// <summary>
    /// Reciprocating frames give their capacity range in normal m3/h (Q_range_Nm3h), unlike the
    /// actual-flow ranges of the other frame types.
    /// </summary>
    private ReciprocatingFrame ParseRecipFrame(JToken fr)
    {
        var boreRange = ((JArray)fr["cylinder_bore_range_mm"]).ToList();
        var qRange = ((JArray)fr["Q_range_Nm3h"]).ToList();
        return new ReciprocatingFrame
        {
            Frame = (string)fr["frame"],
            Description = (string)fr["description"],
            Throws = (int)fr["throws"],
            MaxRodLoadKN = (double)fr["max_rod_load_kN"],
            StrokeMm = (int)fr["stroke_mm"],
            SpeedRpm = (int)fr["speed_rpm"],
            CylinderBoreMinMm = (double)boreRange[0],
            CylinderBoreMaxMm = (double)boreRange[1],
            MaxPowerKW = (double)fr["max_power_kW"],
            QMinNm3h = (double)qRange[0],
            QMaxNm3h = (double)qRange[1],
        };
    }

    /// <summary>
    /// Screw frame; the built-in volume ratio and design isentropic efficiency read here drive
    /// EvaluateScrew.
    /// </summary>
    private ScrewFrame ParseScrewFrame(JToken fr)
    {
        var qRange = ((JArray)fr["Q_range_Am3h"]).ToList();
        return new ScrewFrame
        {
            Frame = (string)fr["frame"],
            Description = (string)fr["description"],
            RotorDiameterMm = (double)fr["rotor_diameter_mm"],
            LOverD = (double)fr["l_over_d"],
            BuiltInVolumeRatio = (double)fr["built_in_volume_ratio"],
            DesignSpeedRpm = (int)fr["design_speed_rpm"],
            QMinAm3h = (double)qRange[0],
            QMaxAm3h = (double)qRange[1],
            MaxPowerKW = (double)fr["max_power_kW"],
            IsentropicEfficiencyDesign = (double)fr["isentropic_efficiency_design"],
        };
    }

    // -------- SELECTION / FILTERING --------

    public IReadOnlyList<CompressorEntry> GetAllCompressors() => _compressors.AsReadOnly();
    /// <summary>
    /// AsReadOnly wraps the live list rather than copying it, so a later load changes what an
    /// earlier caller holds.
    /// </summary>
    public IReadOnlyList<GasReference> GetGasReferences() => _gases.AsReadOnly();

    /// <summary>
    /// Throws KeyNotFoundException for an unknown id; a null id throws from the dictionary itself.
    /// </summary>
    public CompressorEntry GetCompressorById(string id)
    {
        if (!_compressorIndex.TryGetValue(id, out var c))
            throw new KeyNotFoundException($"Compressor '{id}' not found.");
        return c;
    }

    /// <summary>
    /// Only criteria that have values are applied, each as an extra AND condition; with none set,
    /// every entry is returned. Pressure and power criteria keep entries rated at or above the
    /// requested value. ToList materialises the result, so a later load does not change it.
    /// </summary>
    public IReadOnlyList<CompressorEntry> FindCompressors(CompressorFilterCriteria c)
    {
        IEnumerable<CompressorEntry> q = _compressors;

        if (c.Category.HasValue) q = q.Where(x => x.Category == c.Category.Value);
        if (c.Subtype.HasValue) q = q.Where(x => x.Subtype == c.Subtype.Value);
        if (c.MaxDischargePressureBara.HasValue) q = q.Where(x => x.MaxDischargePressureBara >= c.MaxDischargePressureBara.Value);
        if (c.MaxPowerKW.HasValue) q = q.Where(x => x.MaxPowerKW >= c.MaxPowerKW.Value);

        // An entry passes when at least one of its frames, of any type, has an upper flow limit at
        // or above the requested value.
        if (c.MinFlowAm3h.HasValue)
            q = q.Where(x =>
                x.CentrifugalFrames.Any(f => f.InletFlowMaxAm3h >= c.MinFlowAm3h.Value) ||
                x.ReciprocatingFrames.Any(f => f.QMaxNm3h >= c.MinFlowAm3h.Value) ||
                x.ScrewFrames.Any(f => f.QMaxAm3h >= c.MinFlowAm3h.Value));

        return q.ToList().AsReadOnly();
    }

    /// <summary>
    /// Splits the overall ratio into equal stage ratios of at most 3.5 and builds one result per
    /// stage. It then lists the entries whose reciprocating frames cover the flow and total power.
    /// Example: 1 to 30 bara gives ratio 30, ln30/ln3.5 ≈ 2.71, so 3 stages of 30^(1/3) ≈ 3.107
    /// each.
    /// </summary>
    public RecipSizingResult SizeReciprocating(double flowNm3h, double suctionPressureBara,
        double dischargePressureBara, double suctionTemperatureK, double molecularWeight,
        double k, double Z, CompressorFilterCriteria criteria = null)
    {
        double overallRatio = dischargePressureBara / suctionPressureBara;
        // A discharge pressure at or below suction gives ratio ≤ 1, hence one stage with that same
        // ratio.
        int stages = OptimalStageCount(overallRatio, 3.5);
        double ratioPerStage = Pow(overallRatio, 1.0 / stages);

        var result = new RecipSizingResult
        {
            RequiredFlowNm3h = flowNm3h,
            SuctionPressureBara = suctionPressureBara,
            DischargePressureBara = dischargePressureBara,
            NumberOfStages = stages,
        };

        double p1 = suctionPressureBara, t1 = suctionTemperatureK;
        double totalPower = 0;

        for (int i = 1; i <= stages; i++)
        {
            double p2 = p1 * ratioPerStage;
            // Uses fixed clearance 0.12, valve loss 0.03 and leakage 0.02. Example: ratio 3.107
            // and k 1.3 give 1 − 0.12·(3.107^0.769 − 1) − 0.05 ≈ 1 − 0.167 − 0.05 ≈ 0.783.
            double eta_v = CalculateVolumetricEfficiency(ratioPerStage, k, 0.12, 0.03, 0.02);
            // Stage suction conditions turn normal flow into actual flow; dividing by volumetric
            // efficiency gives the swept volume the cylinder must provide.
            double actualFlowM3h = NormalToActualFlow(flowNm3h, p1, t1, Z) / eta_v;

            // Approximate bore from required displacement
            double boreMm = Sqrt(actualFlowM3h / 3600.0 / (1.5 * PI)) * 1000.0;
            // Passing efficiency 1.0 makes this the isentropic temperature T1·r^((k−1)/k).
            // Example: 300 K, r 3.107, k 1.3 gives ≈ 390 K.
            double t2 = DischargeTemperature(t1, ratioPerStage, k, 1.0);

            // The p1·1e5 terms cancel. What remains is normal volume flow in m3/s times
            // P_NORMAL·1e5/T_NORMAL times suction temperature times the k/(k−1) work factor,
            // divided by 0.85 and by 1000 to get kW.
            double stagePower = flowNm3h / 3600.0 * (P_NORMAL * 1e5) / T_NORMAL *
                                t1 / (p1 * 1e5) * p1 * 1e5 * (k / (k - 1)) *
                                (Pow(ratioPerStage, (k - 1) / k) - 1) / 0.85 / 1000.0;

            result.Stages.Add(new RecipStageResult
            {
                StageNumber = i,
                SuctionPressureBara = p1,
                DischargePressureBara = p2,
                PressureRatio = ratioPerStage,
                SuctionTemperatureK = t1,
                DischargeTemperatureK = t2,
                VolumetricEfficiency = eta_v,
                RequiredDisplacementM3h = actualFlowM3h,
                RecommendedBoreMm = Round(boreMm / 5) * 5, // rounded to multiples of 5 mm
                StagePowerKW = stagePower,
            });

            totalPower += stagePower;
            p1 = p2;
            // Only stage 1 uses the caller's suction temperature; every later stage starts at 308
            // K.
            t1 = 308; // aftercooled inter-stage temperature
        }

        result.TotalShaftPowerKW = totalPower;

        // Match candidate frames
        var candidates = criteria == null
            ? _compressors.Where(c => c.Category == CompressorCategory.Reciprocating).ToList()
            : FindCompressors(criteria).ToList();

        // The break means each entry is added at most once. A frame matches only when the flow
        // lies inside its inclusive normal-flow range and the total power, not a single stage's
        // power, fits its rating. Entries of other categories have no reciprocating frames and
        // never match.
        foreach (var c in candidates)
        {
            foreach (var f in c.ReciprocatingFrames)
            {
                if (flowNm3h >= f.QMinNm3h && flowNm3h <= f.QMaxNm3h && totalPower <= f.MaxPowerKW)
                {
                    result.MatchingFrames.Add(c);
                    break;
                }
            }
        }

        return result;
    }

    /// <summary>
    /// The result is not clamped, so large ratios or clearance fractions can drive it to zero or
    /// below.
    /// </summary>
    public double CalculateVolumetricEfficiency(double pressureRatio, double k,
        double clearanceFraction, double valveLoss, double leakageLoss)
    {
        // clearance re-expansion loss, plus fixed valve/leakage losses
        return 1 - clearanceFraction * (Pow(pressureRatio, 1.0 / k) - 1) - valveLoss - leakageLoss;
    }

    /// <summary>
    /// Compares the actual pressure ratio with the ratio implied by the built-in volume ratio and
    /// scales the design efficiency down by half the relative mismatch. Example: Vi 3.0 and k 1.3
    /// give 3^1.3 ≈ 4.17; an actual ratio of 4 gives penalty ≈ 0.0205, so a design efficiency of
    /// 0.75 becomes ≈ 0.735.
    /// </summary>
    public ScrewOperatingPoint EvaluateScrew(ScrewFrame frame, double inletFlowAm3h,
        double speedRpm, double suctionPressureBara, double dischargePressureBara,
        double suctionTemperatureK, double k)
    {
        double actualRatio = dischargePressureBara / suctionPressureBara;
        double designRatio = Pow(frame.BuiltInVolumeRatio, k);

        // Penalty for over/under-compression relative to built-in volume ratio
        double overUnderPenalty = Abs(designRatio - actualRatio) / Max(designRatio, actualRatio) * 0.5;

        double adjustedEta = frame.IsentropicEfficiencyDesign * (1 - overUnderPenalty);
        // Floors efficiency at 0.3 so a large mismatch cannot drive the temperature and power
        // terms toward division by zero.
        adjustedEta = Max(0.3, adjustedEta);

        // The isentropic temperature rise divided by the adjusted efficiency.
        double t2 = suctionTemperatureK * (1 + (Pow(actualRatio, (k - 1) / k) - 1) / adjustedEta);
        // Volume flow in m3/s times suction pressure in Pa times the k/(k−1) work factor, divided
        // by efficiency and 1000, gives kW. This value is what ShaftPowerKW receives.
        double massFlowKgPerS = inletFlowAm3h / 3600.0 * suctionPressureBara * 1e5 *
            k / (k - 1) * (Pow(actualRatio, (k - 1) / k) - 1) / adjustedEta / 1000.0;

        return new ScrewOperatingPoint
        {
            InletFlowAm3h = inletFlowAm3h,
            PressureRatio = actualRatio,
            IsentropicEfficiency = adjustedEta,
            ShaftPowerKW = massFlowKgPerS,
            DischargeTemperatureK = t2,
            OverUnderCompressionLossPercent = overUnderPenalty * 100,
        };
    }

    // === Centrifugal performance map helpers ===

    public CentrifugalOperatingPoint EvaluateCentrifugal(CentrifugalFrame frame,
        double inletFlowAm3h, double speedRpm, double suctionPressureBara,
        double suctionTemperatureK, double molecularWeight, double k, double Z)
    {
        // Flow coefficient is q/(n·d³), with n in revolutions per second. Example: d 0.5 m, 9000
        // rpm (150 rev/s), 3600 Am3/h (1 m3/s) gives phi = 1/(150·0.125) ≈ 0.0533.
        double d = frame.ImpellerDiameterMm / 1000.0;
        double u = speedRpm / 60.0;
        double q = inletFlowAm3h / 3600.0;
        double phi = q / (u * d * d * d);
        double speedFraction = speedRpm / frame.DesignSpeedRpm;

        var (psi, etaP) = InterpolateMap(frame.Map, phi, speedFraction);
        // Head in kJ/kg is psi·n²·d²/1000, using the same n and d as the flow coefficient.
        double polyHeadKJkg = psi * u * u * d * d / 1000.0;

        double R_specific = R_UNIVERSAL / molecularWeight;
        double x = (k / (k - 1)) * etaP;
        double ratio = Pow(1 + polyHeadKJkg / (Z * R_specific * suctionTemperatureK * x), x);
        // Keeps the ratio at or above 1 whatever head the map returns.
        ratio = Max(1.0, ratio);

        double t_d = DischargeTemperature(suctionTemperatureK, ratio, k, etaP);
        // Actual volume flow in m3/s times density in kg/m3 gives mass flow in kg/s, which
        // ShaftPowerFromHead expects.
        double q_actual = q * GasDensity(suctionPressureBara, suctionTemperatureK,
            molecularWeight, Z);
        double powerKW = ShaftPowerFromHead(q_actual, polyHeadKJkg, etaP, 0.98);

        var surgeFlow = GetSurgeFlowAm3h(frame, speedRpm);
        // When the nearest speed line has no surge point, GetSurgeFlowAm3h returns 0. The margin
        // then comes out as positive infinity for a positive flow, and IsInSurge stays false.
        var surgeMargin = (inletFlowAm3h - surgeFlow) / surgeFlow * 100;

        var op = new CentrifugalOperatingPoint
        {
            InletFlowAm3h = inletFlowAm3h,
            PolytropicHeadKJkg = polyHeadKJkg,
            PolytropicEfficiency = etaP,
            ShaftPowerKW = powerKW,
            PressureRatio = ratio,
            DischargeTemperatureK = t_d,
            SurgeMarginPercent = surgeMargin,
            IsInSurge = surgeMargin < 0,
        };

        // Stonewall: beyond 105% of the last map point on the first speed line
        var stonewallLine = frame.Map.SpeedLines.FirstOrDefault();
        // Uses the first speed line and its last point in JSON order, not sorted order. With no
        // speed lines or points, maxPhi is null and the point is never flagged.
        double? maxPhi = stonewallLine?.Points.LastOrDefault()?.Phi;
        op.IsInStonewall = maxPhi.HasValue && phi > maxPhi.Value * 1.05;

        return op;
    }

    /// <summary>
    /// Takes the first point flagged as surge, in stored order, on the speed line nearest the
    /// requested speed. It converts that point's phi back to Am3/h with the same n·d³ scaling
    /// EvaluateCentrifugal uses. A map with no speed lines throws inside FindClosestSpeedLine.
    /// </summary>
    public double GetSurgeFlowAm3h(CentrifugalFrame frame, double speedRpm)
    {
        double speedFraction = speedRpm / frame.DesignSpeedRpm;
        var surgeLine = FindClosestSpeedLine(frame.Map, speedFraction);
        var surgePoint = surgeLine?.Points.FirstOrDefault(p => p.IsSurge);
        if (surgePoint == null) return 0;

        double d = frame.ImpellerDiameterMm / 1000.0;
        double u = speedRpm / 60.0;
        return surgePoint.Phi * u * d * d * d * 3600.0;
    }

    /// <summary>
    /// Mirrors GetSurgeFlowAm3h but takes the last flagged stonewall point. Without one, it returns
    /// the frame's catalog maximum inlet flow.
    /// </summary>
    public double GetStonewallFlowAm3h(CentrifugalFrame frame, double speedRpm)
    {
        double speedFraction = speedRpm / frame.DesignSpeedRpm;
        var swLine = FindClosestSpeedLine(frame.Map, speedFraction);
        var swPoint = swLine?.Points.LastOrDefault(p => p.IsStonewall);
        if (swPoint == null) return frame.InletFlowMaxAm3h;

        double d = frame.ImpellerDiameterMm / 1000.0;
        double u = speedRpm / 60.0;
        return swPoint.Phi * u * d * d * d * 3600.0;
    }

    /// <summary>Bilinear interpolation of (psi, etaP) from the performance map.</summary>
    public (double Psi, double EtaP) InterpolateMap(PerformanceMap map, double phi, double speedFraction)
    {
        // Sorts a copy so the search below can assume ascending speed fractions regardless of JSON
        // order.
        var lines = map.SpeedLines.OrderBy(l => l.SpeedFraction).ToList();

        SpeedLine lower = null, upper = null;
        // Both ends are inclusive, so a speed fraction equal to a line's value gives t of 0 or 1
        // and reproduces that line exactly.
        for (int i = 0; i < lines.Count - 1; i++)
        {
            if (speedFraction >= lines[i].SpeedFraction && speedFraction <= lines[i + 1].SpeedFraction)
            {
                lower = lines[i]; upper = lines[i + 1]; break;
            }
        }
        // Runs when the speed fraction lies outside the mapped range or the map has fewer than two
        // lines. Values come from the nearest line unchanged, so they stay constant beyond the
        // map's speed range.
        if (lower == null)
        {
            // Extrapolate from nearest line
            var nearest = FindClosestSpeedLine(map, speedFraction);
            return InterpolateOnLine(nearest, phi);
        }

        // Example: lines at 0.9 and 1.0 with a speed fraction of 0.95 give t = 0.5, so psi and
        // efficiency are the midpoints of the two lines' values at this phi.
        double t = (speedFraction - lower.SpeedFraction) / (upper.SpeedFraction - lower.SpeedFraction);
        var vLower = InterpolateOnLine(lower, phi);
        var vUpper = InterpolateOnLine(upper, phi);

        double psi = vLower.Psi + t * (vUpper.Psi - vLower.Psi);
        double etaP = vLower.EtaP + t * (vUpper.EtaP - vLower.EtaP);
        return (psi, etaP);
    }

    /// <summary>
    /// Linear in phi between the two bracketing points and clamped to the end points outside the
    /// line's range. An empty point list throws at pts[0].
    /// </summary>
    private (double Psi, double EtaP) InterpolateOnLine(SpeedLine line, double phi)
    {
        var pts = line.Points.OrderBy(p => p.Phi).ToList();

        if (phi <= pts[0].Phi) return (pts[0].Psi, pts[0].EtaP);
        if (phi >= pts[pts.Count - 1].Phi) return (pts[pts.Count - 1].Psi, pts[pts.Count - 1].EtaP);

        for (int i = 0; i < pts.Count - 1; i++)
        {
            if (phi >= pts[i].Phi && phi <= pts[i + 1].Phi)
            {
                double t = (phi - pts[i].Phi) / (pts[i + 1].Phi - pts[i].Phi);
                double psi = pts[i].Psi + t * (pts[i + 1].Psi - pts[i].Psi);
                double etaP = pts[i].EtaP + t * (pts[i + 1].EtaP - pts[i].EtaP);
                return (psi, etaP);
            }
        }
        // Reached only when no comparison above holds, such as a NaN phi; it then returns the
        // highest-phi point.
        return (pts[pts.Count - 1].Psi, pts[pts.Count - 1].EtaP);
    }

    /// <summary>
    /// Chooses the line with the smallest absolute speed difference. On a tie the earlier line in
    /// map order wins because OrderBy is stable. An empty map throws InvalidOperationException from
    /// First.
    /// </summary>
    private SpeedLine FindClosestSpeedLine(PerformanceMap map, double speedFraction) =>
        map.SpeedLines.OrderBy(l => Abs(l.SpeedFraction - speedFraction)).First();

    // === UTILITY FUNCTIONS ===

    public double PolytropicHead(double suctionPressureBara, double dischargePressureBara,
        double suctionTemperatureK, double molecularWeight, double k, double Z,
        double polytropicEfficiency)
    {
        // Example: MW 16.04 (R ≈ 0.518), 300 K, Z 1, k 1.3, efficiency 0.8, ratio 3 gives x ≈
        // 3.467 and exponent ≈ 0.2885. That yields 0.518·300·3.467·(3^0.2885 − 1) ≈ 201 kJ/kg.
        double R_specific = R_UNIVERSAL / molecularWeight;
        double x = k * polytropicEfficiency / (k - 1);
        double pressureRatio = dischargePressureBara / suctionPressureBara;
        double exponent = (k - 1) / (k * polytropicEfficiency);

        double hPoly = Z * R_specific * suctionTemperatureK * x * (Pow(pressureRatio, exponent) - 1);
        return hPoly;
    }

    public double DischargeTemperature(double suctionTemperatureK, double pressureRatio,
        double k, double polytropicEfficiency)
    {
        // Efficiency is floored at 0.1 so zero or negative inputs cannot make the exponent
        // infinite or change sign.
        double exponent = (k - 1) / (k * Max(0.1, polytropicEfficiency));
        return suctionTemperatureK * Pow(pressureRatio, exponent);
    }

    /// <summary>Shaft power in kW from polytropic head (kJ/kg) and mass flow (kg/s).</summary>
    public double ShaftPowerFromHead(double massFlowKgPerS, double polytropicHeadKJkg,
        double polytropicEfficiency, double mechanicalEfficiency = 0.98) =>
        massFlowKgPerS * polytropicHeadKJkg / (polytropicEfficiency * mechanicalEfficiency);

    /// <summary>
    /// Example: 1000 Nm3/h at 5 bara, 300 K and Z 1 gives 1000·(1.01325/5)·(300/273.15) ≈ 222.6
    /// Am3/h.
    /// </summary>
    public double NormalToActualFlow(double flowNm3h, double suctionPressureBara,
        double suctionTemperatureK, double Z) =>
        flowNm3h * (P_NORMAL / suctionPressureBara) * (suctionTemperatureK / T_NORMAL) * Z;

    /// <summary>
    /// Exact inverse of NormalToActualFlow for the same pressure, temperature and Z, so a round
    /// trip returns the starting flow.
    /// </summary>
    public double ActualToNormalFlow(double flowAm3h, double suctionPressureBara,
        double suctionTemperatureK, double Z) =>
        flowAm3h * (suctionPressureBara / P_NORMAL) * (T_NORMAL / suctionTemperatureK) / Z;

    /// <summary>Gas density in kg/m3 (ideal gas, including compressibility).</summary>
    public double GasDensity(double pressureBara, double temperatureK, double molecularWeight, double Z) =>
        pressureBara * 1e5 * molecularWeight / (Z * R_UNIVERSAL * 1000.0 * temperatureK);

    /// <summary>
    /// Smallest whole stage count whose equal per-stage ratio does not exceed the limit. Example:
    /// ratio 30 with limit 3.5 gives ceil(2.71) = 3. The limit must exceed 1; at 1 the divisor is
    /// zero.
    /// </summary>
    public int OptimalStageCount(double overallPressureRatio, double maxRatioPerStage)
    {
        // No compression, or a ratio below 1, still counts as one stage.
        if (overallPressureRatio <= 1) return 1;
        int stages = (int)Ceiling(Log(overallPressureRatio) / Log(maxRatioPerStage));
        return stages;
    }
}

}
