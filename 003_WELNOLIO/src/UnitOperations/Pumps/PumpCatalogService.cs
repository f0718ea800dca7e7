/*
 * Loads a pump catalog from JSON into in-memory lists, then answers selection queries and runs
 * sizing and performance calculations against it. LoadFromJsonString must run before any query,
 * because every other method reads the lists and index it fills. Centrifugal sizes carry
 * polynomial curves keyed by impeller diameter text, and EvaluatePerformance evaluates them.
 * FindSystemIntersection and SizeCentrifugal both call EvaluatePerformance. The two Size methods
 * take their candidates from FindPumps when criteria are given, and otherwise from the pumps of
 * their own category. SaveToJson writes back the JSON tree kept from the last load, not the
 * objects built from it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;
using System.IO;

namespace WELNOLIO.UnitOperations.Pumps
{
    /// <summary>
    /// Holds catalog state between a load and later queries; each load replaces all three
    /// collections.
    /// </summary>
    public class PumpCatalogService : IPumpCatalog
    {
        /// <summary>
        /// Keeps pumps in file order; _pumpIndex maps id to the same objects, and a repeated id
        /// leaves both entries in this list while the index keeps the later one.
        /// </summary>
        private List<PumpEntry> _pumps = new List<PumpEntry>();
        private Dictionary<string, PumpEntry> _pumpIndex = new Dictionary<string, PumpEntry>();
        private List<PumpMaterialGroup> _materials = new List<PumpMaterialGroup>();
        private List<SealArrangementSpec> _seals = new List<SealArrangementSpec>();
        /// <summary>
        /// Assigned only after all three sections have parsed, so it always matches a load that
        /// completed.
        /// </summary>
        private JObject _root;
        /// <summary>
        /// Standard gravity in m/s², used by every power formula below.
        /// </summary>
        private const double G = 9.80665;

        public void LoadFromJson(string filePath)
        {
            LoadFromJsonString(File.ReadAllText(filePath));
        }

        /// <summary>
        /// Each section is cleared just before it is refilled, so an exception in a later section
        /// leaves earlier sections holding new data and later ones holding the previous load.
        /// </summary>
        public void LoadFromJsonString(string json)
        {
            var root = JObject.Parse(json);
            _materials.Clear();
            // The key must be present as an array; its entries need every field read below.
            foreach (var m in (JArray)root["material_groups_api610"])
            {
                var mat = new PumpMaterialGroup
                {
                    Group = (string)m["group"], Body = (string)m["body"],
                    Impeller = (string)m["impeller"], Shaft = (string)m["shaft"],
                    TempMinC = (double)m["temp_min_C"], TempMaxC = (double)m["temp_max_C"],
                    NACE = (bool)m["NACE"]
                };
                foreach (var s in (JArray)m["services"]) mat.Services.Add((string)s);
                _materials.Add(mat);
            }
            _seals.Clear();
            foreach (var sa in (JArray)root["seal_arrangements_api682"])
            {
                var seal = new SealArrangementSpec
                {
                    Arrangement = (string)sa["arrangement"],
                    Description = (string)sa["description"]
                };
                foreach (var a in (JArray)sa["applications"]) seal.Applications.Add((string)a);
                _seals.Add(seal);
            }
            _pumps.Clear();
            _pumpIndex.Clear();
            foreach (var pt in (JArray)root["pumps"])
            {
                var pump = ParsePumpEntry(pt);
                _pumps.Add(pump);
                // Indexer assignment rather than Add, so a duplicate id overwrites the index entry
                // instead of throwing.
                _pumpIndex[pump.Id] = pump;
            }
            _root = root;
        }

        public void SaveToJson(string filePath) => File.WriteAllText(filePath, _root.ToString());

        /// <summary>
        /// Required fields are cast directly and throw if missing; optional fields are checked for
        /// absence or JSON null and otherwise keep their defaults.
        /// </summary>
        private PumpEntry ParsePumpEntry(JToken p)
        {
            // Enum.Parse is case-sensitive here, so the text must match a PumpCategory name
            // exactly or an ArgumentException is thrown.
            string catStr = (string)p["category"];
            var pump = new PumpEntry
            {
                Id = (string)p["id"],
                Category = (PumpCategory)Enum.Parse(typeof(PumpCategory), catStr),
                Description = (string)p["description"],
                MaxTemperatureC = (double)p["max_temperature_C"],
                MinTemperatureC = (double)p["min_temperature_C"],
                MaxPressureBarg = (double)p["max_pressure_barg"]
            };
            // API610 type
            var api610 = p["api610_type"];
            if (api610 != null && api610.Type != JTokenType.Null)
                pump.Api610Type = (API610Type)Enum.Parse(typeof(API610Type), (string)api610);
            // Centrifugal fields
            var speed = p["speed_rpm"];
            if (speed != null && speed.Type != JTokenType.Null) pump.SpeedRpm = (int)speed;
            var stages = p["stages"];
            if (stages != null && stages.Type != JTokenType.Null) pump.Stages = (int)stages;
            var split = p["casing_split"];
            if (split != null && split.Type != JTokenType.Null)
                pump.CasingSplit = (CasingSplit)Enum.Parse(typeof(CasingSplit), (string)split);
            var ss = p["specific_speed_range_Ns"];
            if (ss != null && ss.Type != JTokenType.Null)
            {
                // Read as a two-element array, in the order minimum then maximum.
                var arr = ((JArray)ss).ToList();
                pump.SpecificSpeedMin = (double)arr[0];
                pump.SpecificSpeedMax = (double)arr[1];
            }
            // Both arrays are required, though they may be empty.
            foreach (var mg in (JArray)p["available_material_groups"])
                pump.AvailableMaterialGroups.Add((string)mg);
            foreach (var sa in (JArray)p["available_seal_arrangements"])
                pump.AvailableSealArrangements.Add((string)sa);

            // Parse sizes
            foreach (var sz in (JArray)p["sizes"])
            {
                // Category decides which list receives the sizes; any category other than
                // Centrifugal or reciprocating is parsed as rotary.
                if (pump.Category == PumpCategory.Centrifugal)
                    pump.CentrifugalSizes.Add(ParseCentrifugalSize(sz));
                else if (pump.Category == PumpCategory.PositiveDisplacement_Reciprocating)
                    pump.ReciprocatingSizes.Add(ParseRecipSize(sz));
                else
                    pump.RotarySizes.Add(ParseRotarySize(sz));
            }
            return pump;
        }

        private CentrifugalPumpSize ParseCentrifugalSize(JToken sz)
        {
            var size = new CentrifugalPumpSize
            {
                Frame = (string)sz["frame"],
                SuctionNPS = (double)sz["suction_nps"],
                DischargeNPS = (double)sz["discharge_nps"],
                MaxImpellerMm = (double)sz["max_impeller_mm"],
                Q_BEP = (double)sz["Q_bep_m3h"],
                H_BEP = (double)sz["H_bep_m"],
                Eta_BEP = (double)sz["eta_bep"],
                NPSHr_BEP = (double)sz["NPSHr_bep_m"],
                Q_Min = (double)sz["Q_min_m3h"],
                Q_Max = (double)sz["Q_max_m3h"]
            };
            // Diameters are stored as integers, while curves are keyed by the JSON property name.
            // SizeCentrifugal looks up curves with d.ToString(), so a curve key must be written as
            // integer text, for example "250".
            foreach (var d in (JArray)sz["impeller_diameters_mm"])
                size.ImpellerDiameters.Add((int)d);
            var curves = (JObject)sz["curves"];
            foreach (var prop in curves.Properties())
            {
                var c = prop.Value as JObject;
                // Coefficients are stored constant term first, because EvalPoly multiplies element
                // i by Q to the power i.
                var coeff = new PumpCurveCoefficients
                {
                    HeadCoeffs = ((JArray)c["head_coeffs"]).Select(x => (double)x).ToArray(),
                    EtaCoeffs  = ((JArray)c["eta_coeffs"]).Select(x => (double)x).ToArray(),
                    NpshrCoeffs = ((JArray)c["npshr_coeffs"]).Select(x => (double)x).ToArray()
                };
                size.Curves[prop.Name] = coeff;
            }
            return size;
        }

        private ReciprocatingPumpSize ParseRecipSize(JToken sz)
        {
            var size = new ReciprocatingPumpSize
            {
                Frame = (string)sz["frame"],
                Description = (string)sz["description"],
                MaxSpeedRpm = (int)sz["max_speed_rpm"],
                VolumetricEfficiency = (double)sz["volumetric_efficiency"],
                PulsationFactor = (double)sz["pulsation_factor"],
                P_MaxBarg = (double)sz["P_max_barg"]
            };
            foreach (var d in (JArray)sz["plunger_diameter_mm"]) size.PlungerDiameters.Add((int)d);
            foreach (var s in (JArray)sz["stroke_mm"]) size.Strokes.Add((int)s);
            // Flow range is read as two elements in the order minimum then maximum, in m³/h.
            var qRange = ((JArray)sz["Q_range_m3h"]).ToList();
            size.Q_Min = (double)qRange[0]; size.Q_Max = (double)qRange[1];
            return size;
        }

        private RotaryPumpSize ParseRotarySize(JToken sz)
        {
            var size = new RotaryPumpSize
            {
                Frame = (string)sz["frame"],
                Description = (string)sz["description"],
                DisplacementCcPerRev = (double)sz["displacement_cc_per_rev"],
                MaxSpeedRpm = (int)sz["max_speed_rpm"],
                MaxDpBar = (double)sz["max_dp_bar"],
                VolumetricEfficiency = (double)sz["volumetric_efficiency"]
            };
            // These optional keys are checked only for presence; when absent, the properties keep
            // their defaults.
            var ns = sz["suction_nps"];
            if (ns != null) size.SuctionNPS = (double)ns;
            var nd = sz["discharge_nps"];
            if (nd != null) size.DischargeNPS = (double)nd;
            var qr = ((JArray)sz["Q_range_m3h"]).ToList();
            size.Q_Min = (double)qr[0]; size.Q_Max = (double)qr[1];
            // Viscosity range is read as two elements in the order minimum then maximum, in cP.
            var vc = ((JArray)sz["viscosity_range_cP"]).ToList();
            size.ViscosityMinCp = (double)vc[0]; size.ViscosityMaxCp = (double)vc[1];
            var gvf = sz["gas_volume_fraction_max"];
            if (gvf != null) size.GasVolumeFractionMax = (double)gvf;
            return size;
        }

        // === IPumpCatalog Implementation ===
        public IReadOnlyList<PumpEntry> GetAllPumps() => _pumps.AsReadOnly();
        /// <summary>
        /// AsReadOnly returns a view over the live list, so a later load changes what an earlier
        /// caller sees.
        /// </summary>
        public IReadOnlyList<PumpMaterialGroup> GetAllMaterialGroups() => _materials.AsReadOnly();
        public IReadOnlyList<SealArrangementSpec> GetAllSealArrangements() => _seals.AsReadOnly();

        /// <summary>
        /// An unknown id throws KeyNotFoundException instead of returning null.
        /// </summary>
        public PumpEntry GetPumpById(string id)
        {
            if (!_pumpIndex.TryGetValue(id, out var pump))
                throw new KeyNotFoundException($"Pump '{id}' not found.");
            return pump;
        }

        /// <summary>
        /// Each criterion that is set adds one more Where, so all conditions must hold together.
        /// The query is deferred until ToList, which returns a snapshot.
        /// </summary>
        public IReadOnlyList<PumpEntry> FindPumps(PumpFilterCriteria criteria)
        {
            var q = _pumps.AsEnumerable();
            if (criteria.Category.HasValue)
                q = q.Where(p => p.Category == criteria.Category.Value);
            if (criteria.Api610Type.HasValue)
                q = q.Where(p => p.Api610Type == criteria.Api610Type.Value);
            if (criteria.MaxPressureBarg.HasValue)
                q = q.Where(p => p.MaxPressureBarg >= criteria.MaxPressureBarg.Value);
            if (!string.IsNullOrEmpty(criteria.MaterialGroup))
                q = q.Where(p => p.AvailableMaterialGroups.Contains(criteria.MaterialGroup));
            // Both temperature bounds are inclusive.
            if (criteria.ProcessTemperatureC.HasValue)
                q = q.Where(p => criteria.ProcessTemperatureC.Value >= p.MinTemperatureC &&
                                 criteria.ProcessTemperatureC.Value <= p.MaxTemperatureC);
            // RequireNACE is nullable, and only an explicit true applies the filter.
            if (criteria.RequireNACE == true)
            {
                // A pump qualifies if at least one of its material groups is marked NACE in the
                // loaded material list.
                var naceMats = _materials.Where(m => m.NACE).Select(m => m.Group).ToHashSet();
                q = q.Where(p => p.AvailableMaterialGroups.Any(g => naceMats.Contains(g)));
            }
            // Which size list is non-empty decides how a pump is tested. Centrifugal pumps need
            // one size whose flow range overlaps the request and whose BEP head is at least half
            // of MinHeadM; for example, MinHeadM 100 accepts H_BEP 50.
            if (criteria.MinFlowM3h.HasValue || criteria.MaxFlowM3h.HasValue || criteria.MinHeadM.HasValue)
            {
                q = q.Where(p =>
                {
                    if (p.CentrifugalSizes.Any())
                    {
                        return p.CentrifugalSizes.Any(s =>
                            (!criteria.MinFlowM3h.HasValue || s.Q_Max >= criteria.MinFlowM3h.Value) &&
                            (!criteria.MaxFlowM3h.HasValue || s.Q_Min <= criteria.MaxFlowM3h.Value) &&
                            (!criteria.MinHeadM.HasValue || s.H_BEP >= criteria.MinHeadM.Value * 0.5));
                    }
                    // Reciprocating and rotary sizes are checked only against MinFlowM3h.
                    if (p.ReciprocatingSizes.Any())
                        return p.ReciprocatingSizes.Any(s => !criteria.MinFlowM3h.HasValue || s.Q_Max >= criteria.MinFlowM3h.Value);
                    // A pump with no sizes of any kind is excluded by this branch.
                    return p.RotarySizes.Any() && p.RotarySizes.Any(s => !criteria.MinFlowM3h.HasValue || s.Q_Max >= criteria.MinFlowM3h.Value);
                });
            }
            return q.ToList().AsReadOnly();
        }

        /// <summary>
        /// A group matches when the temperature lies within its inclusive range; with requireNACE
        /// set, the group must also be NACE.
        /// </summary>
        public IReadOnlyList<PumpMaterialGroup> GetSuitableMaterials(double temperatureC, bool requireNACE = false)
        {
            return _materials.Where(m =>
                temperatureC >= m.TempMinC && temperatureC <= m.TempMaxC &&
                (!requireNACE || m.NACE)).ToList().AsReadOnly();
        }

        /// <summary>
        /// Units are m³/h for flow, m for head and kW for power. The impeller key must match a
        /// curve key exactly as text.
        /// </summary>
        public PumpOperatingPoint EvaluatePerformance(CentrifugalPumpSize size, string impellerDiameterMm, double flowM3h, double liquidSG = 1.0)
        {
            if (!size.Curves.TryGetValue(impellerDiameterMm, out var c))
                throw new ArgumentException($"No curve for impeller {impellerDiameterMm} mm.");

            double Q = flowM3h;
            double H = EvalPoly(c.HeadCoeffs, Q);
            // The efficiency floor of 0.01 keeps the power division below from dividing by zero or
            // a negative number.
            double eta = Math.Max(0.01, EvalPoly(c.EtaCoeffs, Q));
            double npsh = EvalPoly(c.NpshrCoeffs, Q);
            // The 3.6e6 combines 3600 for m³/h to m³/s with 1000 for W to kW. For example, SG 1, Q
            // 100, H 50 and eta 0.75 give 49,033,250 / 2,700,000 ≈ 18.2 kW.
            double Pshaft = (liquidSG * 1000 * G * Q * H) / (3.6e6 * eta);

            // Power is computed from the unclamped head, while the returned head, efficiency and
            // NPSHr are clamped. PercentBEP for Q 80 and Q_BEP 100 is 80.
            return new PumpOperatingPoint
            {
                FlowM3h = Q, HeadM = Math.Max(0, H), Efficiency = Math.Min(Math.Max(eta, 0), 1),
                NPSHrM = Math.Max(0, npsh), ShaftPowerKw = Pshaft,
                PercentBEP = (Q / size.Q_BEP) * 100.0,
                IsWithinAllowableRange = Q >= size.Q_Min && Q <= size.Q_Max
            };
        }

        /// <summary>
        /// The ratio r scales flow by r, head and NPSHr by r², and power by r³. For example, 2950
        /// to 1475 rpm gives r 0.5: flow halves, head drops to 0.25 and power to 0.125. Efficiency,
        /// PercentBEP and the range flag are copied unchanged.
        /// </summary>
        public PumpOperatingPoint ApplyAffinityLaws(PumpOperatingPoint basePoint, double baseValue, double newValue, AffinityVariable variable, double liquidSG = 1.0)
        {
            double r = newValue / baseValue;
            double newQ = basePoint.FlowM3h * r;
            double newH = basePoint.HeadM * r * r;
            double newP = basePoint.ShaftPowerKw * r * r * r;
            return new PumpOperatingPoint
            {
                FlowM3h = newQ, HeadM = newH,
                Efficiency = basePoint.Efficiency,
                NPSHrM = basePoint.NPSHrM * r * r,
                ShaftPowerKw = newP,
                PercentBEP = basePoint.PercentBEP,
                IsWithinAllowableRange = basePoint.IsWithinAllowableRange
            };
        }

        /// <summary>
        /// Bisects for the flow at which pump head equals static head plus K·Q², assuming a single
        /// crossing.
        /// </summary>
        public PumpOperatingPoint FindSystemIntersection(CentrifugalPumpSize size, string impellerDiameterMm,
            double hStaticM, double systemK, double liquidSG = 1.0)
        {
            // The search spans zero to 20% beyond the size's maximum flow.
            double lo = 0.0, hi = size.Q_Max * 1.2;
            for (int i = 0; i < 50; i++)
            {
                double mid = (lo + hi) / 2;
                var pump = EvaluatePerformance(size, impellerDiameterMm, mid, liquidSG);
                double sys = hStaticM + systemK * mid * mid;
                // Pump head above system head means the crossing lies at higher flow. If pump head
                // stays above the system curve, the result converges to the upper bound; if it
                // stays below, it converges toward zero. Fifty halvings shrink the interval by
                // 2⁵⁰.
                if (pump.HeadM > sys) lo = mid; else hi = mid;
            }
            return EvaluatePerformance(size, impellerDiameterMm, (lo + hi) / 2, liquidSG);
        }

        public PumpSizingResult SizeCentrifugal(double flowM3h, double headM, double npshaM,
            double liquidSG = 1.0, PumpFilterCriteria criteria = null)
        {
            var result = new PumpSizingResult { RequiredFlowM3h = flowM3h, RequiredHeadM = headM, RequiredNPSHaM = npshaM };
            // With criteria, FindPumps may return any category; pumps without centrifugal sizes
            // are then dropped by the next line.
            var pumps = criteria != null ? FindPumps(criteria)
                : _pumps.Where(p => p.Category == PumpCategory.Centrifugal).ToList();
            foreach (var pump in pumps.Where(p => p.CentrifugalSizes.Any()))
            {
                foreach (var size in pump.CentrifugalSizes)
                {
                    // The window widens the size range; Q_Min 20 and Q_Max 200 accept flows from
                    // 16 to 220 m³/h.
                    if (flowM3h < size.Q_Min * 0.8 || flowM3h > size.Q_Max * 1.1) continue;
                    // Diameters are converted to text to match curve keys, and a diameter without
                    // a curve is skipped.
                    foreach (var diaMm in size.ImpellerDiameters.Select(d => d.ToString()))
                    {
                        if (!size.Curves.ContainsKey(diaMm)) continue;
                        var perf = EvaluatePerformance(size, diaMm, flowM3h, liquidSG);
                        // Head must fall from 5% under to 30% over the duty; for a 100 m duty, 95
                        // to 130 m is accepted.
                        if (perf.HeadM < headM * 0.95 || perf.HeadM > headM * 1.3) continue;
                        double margin = npshaM - perf.NPSHrM;
                        // At least 0.5 m of NPSH margin is required.
                        if (margin < 0.5) continue;
                        result.Matches.Add(new PumpSizingMatch
                        {
                            Pump = pump, Size = size, RecommendedImpellerMm = diaMm,
                            OperatingPoint = perf, NPSHMarginM = margin
                        });
                    }
                }
            }
            // Matches are ranked by distance from BEP, so 90% (distance 10) comes before 115%
            // (distance 15).
            result.Matches = result.Matches.OrderBy(m => Math.Abs(m.OperatingPoint.PercentBEP - 100.0)).ToList();
            return result;
        }

        public RecipPumpSizingResult SizeReciprocating(double flowM3h, double differentialPressureBar,
            double liquidSG = 1.0, PumpFilterCriteria criteria = null)
        {
            // RequiredPressureBarg is filled with the differential pressure argument.
            var result = new RecipPumpSizingResult { RequiredFlowM3h = flowM3h, RequiredPressureBarg = differentialPressureBar };
            var pumps = criteria != null ? FindPumps(criteria)
                : _pumps.Where(p => p.Category == PumpCategory.PositiveDisplacement_Reciprocating).ToList();
            // Pumps of other categories have empty ReciprocatingSizes and add nothing.
            foreach (var pump in pumps)
            {
                foreach (var size in pump.ReciprocatingSizes)
                {
                    if (differentialPressureBar > size.P_MaxBarg) continue;
                    if (flowM3h < size.Q_Min || flowM3h > size.Q_Max) continue;
                    foreach (var plunger in size.PlungerDiameters)
                    {
                        foreach (var stroke in size.Strokes)
                        {
                            // Plunger area in m², from the diameter in mm.
                            double area = Math.PI * Math.Pow(plunger / 1000.0, 2) / 4;
                            double dispPerStroke = area * (stroke / 1000.0);
                            // Cylinder count comes from the frame name; any unlisted name counts
                            // as three.
                            double cylinders = size.Frame == "Simplex" ? 1 : size.Frame == "Duplex" ? 2 :
                                size.Frame == "Triplex" ? 3 : size.Frame == "Quintuplex" ? 5 : 3;
                            double effDisp = dispPerStroke * cylinders * size.VolumetricEfficiency;
                            // For example, a 50 mm plunger with a 100 mm stroke on a triplex at
                            // 0.95 volumetric efficiency gives 0.0005596 m³ per rev. A flow of 10
                            // m³/h then needs about 297.8 rpm.
                            double reqSpeed = (flowM3h / 3600) / effDisp * 60; // RPM
                            // Speeds of 10 rpm or less, or above the frame limit, reject this
                            // combination.
                            if (reqSpeed <= 10 || reqSpeed > size.MaxSpeedRpm) continue;
                            // Rounding up keeps actual flow at or above the request; 297.8 becomes
                            // 298, giving about 10.006 m³/h.
                            int recSpeed = (int)Math.Ceiling(reqSpeed);
                            double actualFlow = effDisp * recSpeed / 60 * 3600;
                            // Flow in m³/s times pressure in Pa gives watts. For example, 10.006
                            // m³/h at 10 bar gives 2779 W, which becomes 3088 W after dividing by
                            // 0.9, or about 3.09 kW after the next line.
                            double shaftKW = (actualFlow / 3600) * differentialPressureBar * 1e5 / 0.9; // eta~0.9
                            shaftKW /= 1000;
                            result.Matches.Add(new RecipPumpMatch
                            {
                                Pump = pump, Size = size, RecommendedPlungerMm = plunger,
                                RecommendedStrokeMm = stroke, RecommendedSpeedRpm = recSpeed,
                                ActualFlowM3h = actualFlow, ShaftPowerKw = shaftKW
                            });
                        }
                    }
                }
            }
            // Keeps the ten combinations whose delivered flow is closest to the request.
            result.Matches = result.Matches.OrderBy(m => Math.Abs(m.ActualFlowM3h - flowM3h)).Take(10).ToList();
            return result;
        }

        /// <summary>
        /// Slip grows with differential pressure as a fraction of the size's maximum and shrinks
        /// with viscosity. The viscosity factor, 10 divided by the viscosity (at least 1), is
        /// floored at 0.1.
        /// </summary>
        public double CalculateRotaryFlow(RotaryPumpSize size, int speedRpm, double differentialPressureBar, double viscosityCp)
        {
            double effAdjust = 1.0 - (1.0 - size.VolumetricEfficiency) * (differentialPressureBar / size.MaxDpBar)
                * Math.Max(0.1, 10.0 / Math.Max(1.0, viscosityCp));
            // The clamp keeps the factor between 0.5 and 1. For example, efficiency 0.9 at half of
            // max dp and 1 cP gives 1 − 0.1·0.5·10 = 0.5, while the same pump at 100 cP gives
            // 0.995.
            effAdjust = Math.Min(Math.Max(effAdjust, 0.5), 1.0);
            // cc per rev times rpm gives cc/min; dividing by 1e6 and multiplying by 60 gives m³/h.
            // For example, 100 cc/rev at 1000 rpm and a factor of 1 gives 6 m³/h.
            return size.DisplacementCcPerRev * speedRpm * effAdjust / 1e6 * 60; // m3/h
        }

        public double HydraulicPowerKw(double flowM3h, double headM, double liquidSG)
            => (liquidSG * 1000 * G * flowM3h * headM) / 3.6e6;

        /// <summary>
        /// Efficiency is floored at 0.01 to avoid division by zero.
        /// </summary>
        public double ShaftPowerKw(double flowM3h, double headM, double liquidSG, double eff)
            => HydraulicPowerKw(flowM3h, headM, liquidSG) / Math.Max(0.01, eff);

        /// <summary>
        /// Uses rpm, m³/s and m. For example, 2950 rpm, 360 m³/h and 81 m give 2950·0.316/27 ≈
        /// 34.6.
        /// </summary>
        public double SpecificSpeed(double speedRpm, double flowM3h, double headM)
            => speedRpm * Math.Sqrt(flowM3h / 3600.0) / Math.Pow(headM, 0.75);

        public double EstimateMinFlowFractionBEP(double specificSpeedNs)
        {
            // Lower specific speed returns a higher minimum-flow fraction; Ns 30 falls in the
            // second band and returns 0.40.
            if (specificSpeedNs < 20) return 0.50;
            if (specificSpeedNs < 40) return 0.40;
            if (specificSpeedNs < 80) return 0.30;
            return 0.25;
        }

        public PumpOperatingPoint ApplyViscosityCorrection(PumpOperatingPoint waterPoint, double viscosityCst, double liquidSG)
        {
            // Hydraulic Institute viscous correction
            double B = 26.6 * Math.Pow(viscosityCst, 0.5) * Math.Pow(waterPoint.HeadM, -0.0625) *
                Math.Pow(waterPoint.FlowM3h * 4.4029, -0.375); // Convert to US units
            // Below B = 1 no correction applies. Above it, each factor falls linearly with its own
            // floor; B = 11 gives CQ 0.90, CH 0.85 and CEta 0.60.
            double CQ = B < 1.0 ? 1.0 : Math.Max(0.6, 1.0 - 0.01 * (B - 1));
            double CH = B < 1.0 ? 1.0 : Math.Max(0.6, 1.0 - 0.015 * (B - 1));
            double CEta = B < 1.0 ? 1.0 : Math.Max(0.4, 1.0 - 0.04 * (B - 1));
            double Qv = waterPoint.FlowM3h * CQ;
            double Hv = waterPoint.HeadM * CH;
            double etaV = waterPoint.Efficiency * CEta;
            double Pv = (liquidSG * 1000 * G * Qv * Hv) / (3.6e6 * Math.Max(0.01, etaV));
            // NPSHr, PercentBEP and the range flag are carried over from the water point
            // unchanged.
            return new PumpOperatingPoint
            {
                FlowM3h = Qv, HeadM = Hv, Efficiency = etaV,
                NPSHrM = waterPoint.NPSHrM, ShaftPowerKw = Pv,
                PercentBEP = waterPoint.PercentBEP, IsWithinAllowableRange = waterPoint.IsWithinAllowableRange
            };
        }

        /// <summary>
        /// Sums c[i]·x^i with the constant term first; an empty array returns 0.
        /// </summary>
        private static double EvalPoly(double[] c, double x)
        {
            double r = 0;
            for (int i = 0; i < c.Length; i++) r += c[i] * Math.Pow(x, i);
            return r;
        }
    }
}
