/*
 * Loads a valve catalogue from JSON into in-memory lists and id dictionaries, then answers
 * lookups, multi-criteria searches and engineering calculations against it. LoadFromJson or
 * LoadFromJsonString must run first: the lookup, search, sizing and rating methods all read the
 * lists, indexes and rating tables it fills, and a later load replaces them. Control-valve sizing
 * computes a required Cv, then scans control and self-actuated valves (optionally prefiltered by
 * FindValves) for sizes used at 10 to 95 percent of their rated Cv. PRV sizing computes an orifice
 * area and picks the smallest catalogued orifice that covers it. Pressure-class checks interpolate
 * the loaded pressure-temperature tables, while the noise, travel and Cv helpers are standalone
 * formulas.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace WELNOLIO.UnitOperations.Valves
{
    public class ValveCatalogService : IValveCatalog
    {
        /// <summary>
        /// The three lists keep entries in file order for enumeration and scans. The three
        /// dictionaries below index the same objects by Id, so a duplicate Id leaves both entries
        /// in a list but only the later one reachable through the Get...ById methods.
        /// </summary>
        private List<ValveEntry> _valves = new List<ValveEntry>();
        private List<MaterialSpec> _materials = new List<MaterialSpec>();
        private List<TrimSpec> _trims = new List<TrimSpec>();
        private Dictionary<string, ValveEntry> _valveIndex = new Dictionary<string, ValveEntry>();
        private Dictionary<string, MaterialSpec> _materialIndex = new Dictionary<string, MaterialSpec>();
        private Dictionary<string, TrimSpec> _trimIndex = new Dictionary<string, TrimSpec>();
        /// <summary>
        /// Maps a pressure class number, parsed from a JSON property name such as "300", to its
        /// rating points in file order. GetMaxPressureBar interpolates between consecutive points,
        /// so they must be listed by rising temperature.
        /// </summary>
        private Dictionary<int, List<PTRatingPoint>> _ptRatings = new Dictionary<int, List<PTRatingPoint>>();

        /// <summary>
        /// Fixed factors used by CvToKv, KvToCv and the sizing results. Multiplying 100 Cv by
        /// CV_TO_KV gives 86.5 Kv, and multiplying 86.5 Kv by KV_TO_CV gives about 99.99 Cv.
        /// </summary>
        private const double CV_TO_KV = 0.865;
        private const double KV_TO_CV = 1.156;

        /// <summary>
        /// Reads the whole file as text and hands it to LoadFromJsonString. File errors from
        /// File.ReadAllText propagate before any catalogue state is touched.
        /// </summary>
        public void LoadFromJson(string filePath)
        {
            var json = File.ReadAllText(filePath);
            LoadFromJsonString(json);
        }

        /// <summary>
        /// Rebuilds the catalogue in four passes: materials, trims, pressure-temperature ratings,
        /// then valves. Each pass clears its own list and index just before refilling them. A parse
        /// error partway through therefore leaves earlier sections holding the new data, the
        /// failing section partly filled, and later sections still holding the previous load. The
        /// top-level keys and the per-item fields read with direct casts are expected to be
        /// present.
        /// </summary>
        public void LoadFromJsonString(string json)
        {
            var root = JObject.Parse(json);

            // Material specifications
            _materials.Clear();
            _materialIndex.Clear();
            foreach (JObject ms in (JArray)root["material_specifications"])
            {
                var m = new MaterialSpec
                {
                    Id = (string)ms["id"],
                    Designation = (string)ms["designation"],
                    Standard = (string)ms["standard"],
                    Type = (string)ms["type"],
                    Description = (string)ms["description"],
                    MaxTemperatureC = (double)ms["max_temperature_C"],
                    MinTemperatureC = (double)ms["min_temperature_C"],
                    NACE_MR0175 = (bool)ms["NACE_MR0175"]
                };
                // Service strings are kept verbatim; FindValves later matches them by
                // case-insensitive substring.
                foreach (string s in (JArray)ms["services"])
                    m.Services.Add(s);
                _materials.Add(m);
                // Assigns through the indexer rather than calling Add, so a repeated Id overwrites
                // the index entry instead of throwing.
                _materialIndex[m.Id] = m;
            }

            // Trim types
            _trims.Clear();
            _trimIndex.Clear();
            foreach (JObject tt in (JArray)root["trim_types"])
            {
                // The flow characteristic text must match a FlowCharacteristic member name
                // exactly, since Enum.Parse is called without ignoreCase.
                var t = new TrimSpec
                {
                    Id = (string)tt["id"],
                    Name = (string)tt["name"],
                    FlowCharacteristic = (FlowCharacteristic)Enum.Parse(typeof(FlowCharacteristic), (string)tt["flow_characteristic"]),
                    Rangeability = (double)tt["rangeability"],
                    Fd = (double)tt["Fd"],
                    Description = (string)tt["description"]
                };
                _trims.Add(t);
                _trimIndex[t.Id] = t;
            }

            // Pressure-temperature ratings
            _ptRatings.Clear();
            // Ratings sit one level down under "classes", whose property names are the class
            // numbers. int.Parse throws if a name is not an integer.
            var ptRatingsRoot = root["pressure_temperature_ratings"]["classes"];
            foreach (JProperty prop in ((JObject)ptRatingsRoot).Properties())
            {
                int classVal = int.Parse(prop.Name);
                var points = new List<PTRatingPoint>();
                foreach (JObject pt in (JArray)prop.Value["ratings_bar"])
                {
                    points.Add(new PTRatingPoint
                    {
                        TemperatureC = (double)pt["temperature_C"],
                        PressureBar = (double)pt["pressure_bar"]
                    });
                }
                // A repeated class name replaces the earlier point list.
                _ptRatings[classVal] = points;
            }

            // Valves
            _valves.Clear();
            _valveIndex.Clear();
            foreach (JObject v in (JArray)root["valves"])
            {
                // Valves are parsed last. Their trim and material ids are stored as plain strings
                // and are not checked against the indexes built above.
                var entry = ParseValveEntry(v);
                _valves.Add(entry);
                _valveIndex[entry.Id] = entry;
            }
        }

        /// <summary>
        /// Builds one ValveEntry. Id, category, type and every list-valued key are read
        /// unconditionally. Enum-valued strings go through Enum.Parse and must match member names
        /// exactly, except packing types, which go through ParsePackingType. Each nominal-size
        /// field and each PRV block is read only when its key is present, so absent ones keep
        /// whatever ValveSizeEntry or ValveEntry initialise them to.
        /// </summary>
        private ValveEntry ParseValveEntry(JObject v)
        {
            var e = new ValveEntry
            {
                Id = (string)v["id"],
                Category = (ValveCategory)Enum.Parse(typeof(ValveCategory), (string)v["category"]),
                Type = (ValveType)Enum.Parse(typeof(ValveType), (string)v["type"]),
                Subtype = (string)v["subtype"],
                Description = (string)v["description"]
            };

            // Nominal sizes
            foreach (JObject ns in (JArray)v["nominal_sizes"])
            {
                // Every size field is optional, which lets one schema hold control-valve sizes
                // (Cv, FL, xT) and PRV sizes (orifice letter and area) side by side.
                var sz = new ValveSizeEntry();
                if (ns["nps"] != null) sz.NPS = (double)ns["nps"];
                if (ns["dn"] != null) sz.DN = (int)ns["dn"];
                if (ns["Cv_rated"] != null) sz.CvRated = (double)ns["Cv_rated"];
                if (ns["Kv_rated"] != null) sz.KvRated = (double)ns["Kv_rated"];
                if (ns["FL"] != null) sz.FL = (double)ns["FL"];
                if (ns["xT"] != null) sz.xT = (double)ns["xT"];
                if (ns["Fd"] != null) sz.Fd = (double)ns["Fd"];
                if (ns["nps_inlet"] != null) sz.NpsInlet = (double)ns["nps_inlet"];
                if (ns["nps_outlet"] != null) sz.NpsOutlet = (double)ns["nps_outlet"];
                if (ns["orifice_letter"] != null) sz.OrificeLetter = (string)ns["orifice_letter"];
                if (ns["orifice_area_mm2"] != null) sz.OrificeAreaMm2 = (double)ns["orifice_area_mm2"];
                if (ns["face_to_face_mm"] != null)
                {
                    // Face-to-face lengths are keyed by pressure class as a string, the same form
                    // GetFaceToFaceMm builds with pressureClass.ToString().
                    foreach (var prop in ((JObject)ns["face_to_face_mm"]).Properties())
                        sz.FaceToFaceMm[prop.Name] = (double)prop.Value;
                }
                e.NominalSizes.Add(sz);
            }

            // Trims
            foreach (string t in (JArray)v["available_trims"]) e.AvailableTrimIds.Add(t);

            // Materials
            foreach (string m in (JArray)v["available_body_materials"]) e.AvailableBodyMaterialIds.Add(m);

            // Pressure classes
            foreach (int pc in (JArray)v["available_pressure_classes"]) e.AvailablePressureClasses.Add(pc);

            // Leakage classes
            foreach (string lc in (JArray)v["leakage_class"])
                e.LeakageClasses.Add((LeakageClass)Enum.Parse(typeof(LeakageClass), lc));

            // End connections
            foreach (string ec in (JArray)v["end_connections"])
                e.EndConnections.Add((EndConnection)Enum.Parse(typeof(EndConnection), ec));

            // Bonnet types
            foreach (string bt in (JArray)v["bonnet_types"])
                e.BonnetTypes.Add((BonnetType)Enum.Parse(typeof(BonnetType), bt));

            // Packing types
            foreach (string pt in (JArray)v["packing_types"])
                e.PackingTypes.Add(ParsePackingType(pt));

            // Actuator types
            foreach (string at in (JArray)v["actuator_types"])
                e.ActuatorTypes.Add((ActuatorType)Enum.Parse(typeof(ActuatorType), at));

            // Fail actions
            foreach (string fa in (JArray)v["fail_action"])
                e.FailActions.Add((FailAction)Enum.Parse(typeof(FailAction), fa));

            // API 526 coefficients (PRV only)
            if (v["api526_discharge_coefficients"] != null)
            {
                var c = v["api526_discharge_coefficients"];
                e.Api526Coefficients = new PRVDischargeCoefficients
                {
                    GasVaporKd = (double)c["gas_vapor_Kd"],
                    LiquidKd = (double)c["liquid_Kd"],
                    TwoPhaseKd = (double)c["two_phase_Kd"]
                };
            }

            // PRV-specific
            if (v["blowdown_percent"] != null)
            {
                // Once the blowdown block exists, both min and max must be present. The same holds
                // for all three overpressure keys below.
                e.BlowdownPercentMin = (double)v["blowdown_percent"]["min"];
                e.BlowdownPercentMax = (double)v["blowdown_percent"]["max"];
            }
            if (v["overpressure_percent"] != null)
            {
                e.OverpressureSinglePercent = (double)v["overpressure_percent"]["single_device"];
                e.OverpressureMultiplePercent = (double)v["overpressure_percent"]["multiple_devices"];
                e.OverpressureFirePercent = (double)v["overpressure_percent"]["fire_case"];
            }
            if (v["max_back_pressure_percent"] != null)
                e.MaxBackPressurePercent = (double)v["max_back_pressure_percent"];
            if (v["max_operating_pressure_percent_of_set"] != null)
                e.MaxOperatingPressurePercentOfSet = (double)v["max_operating_pressure_percent_of_set"];
            if (v["setpoint_range_bar"] != null)
            {
                // Only the first two array elements are read, as minimum then maximum; a shorter
                // array throws.
                var arr = ((JArray)v["setpoint_range_bar"]).ToList();
                e.SetpointRangeMinBar = (double)arr[0];
                e.SetpointRangeMaxBar = (double)arr[1];
            }
            if (v["accuracy_percent"] != null)
                e.AccuracyPercent = (double)v["accuracy_percent"];

            return e;
        }

        /// <summary>
        /// Maps the three JSON spellings that differ from the enum member names, for example
        /// "PTFE_V-Ring" to PTFE_VRing. Any other string must equal a PackingType name exactly.
        /// </summary>
        private static PackingType ParsePackingType(string s)
        {
            switch (s)
            {
                case "PTFE_V-Ring": return PackingType.PTFE_VRing;
                case "LiveLoaded_PTFE": return PackingType.LiveLoaded_PTFE;
                case "LiveLoaded_Graphite": return PackingType.LiveLoaded_Graphite;
                default: return (PackingType)Enum.Parse(typeof(PackingType), s);
            }
        }

        // ---------- Accessors ----------
        public IReadOnlyList<ValveEntry> GetAllValves() => _valves.AsReadOnly();
        /// <summary>
        /// Like GetAllValves above, returns a read-only wrapper over the live list rather than a
        /// snapshot, so a later load shows through it.
        /// </summary>
        public IReadOnlyList<MaterialSpec> GetAllMaterials() => _materials.AsReadOnly();
        public IReadOnlyList<TrimSpec> GetAllTrims() => _trims.AsReadOnly();

        /// <summary>
        /// Exact, case-sensitive Id lookup through the index built at load. An unknown id throws
        /// KeyNotFoundException instead of returning null, and the two lookups below behave the
        /// same way.
        /// </summary>
        public ValveEntry GetValveById(string id)
        {
            if (!_valveIndex.TryGetValue(id, out ValveEntry e))
                throw new KeyNotFoundException($"Valve '{id}' not found in catalog.");
            return e;
        }

        public MaterialSpec GetMaterialById(string id)
        {
            if (!_materialIndex.TryGetValue(id, out MaterialSpec m))
                throw new KeyNotFoundException($"Material '{id}' not found in catalog.");
            return m;
        }

        public TrimSpec GetTrimById(string id)
        {
            if (!_trimIndex.TryGetValue(id, out TrimSpec t))
                throw new KeyNotFoundException($"Trim '{id}' not found in catalog.");
            return t;
        }

        // ---------- Filtering ----------
        public IReadOnlyList<ValveEntry> FindValves(ValveFilterCriteria c)
        {
            // Each supplied criterion adds another Where, so criteria combine with AND and an
            // empty criteria object returns every valve. The query stays lazy until ToList at the
            // end.
            var result = _valves as IEnumerable<ValveEntry>;

            if (c.Category.HasValue)
                result = result.Where(v => v.Category == c.Category.Value);
            if (c.Type.HasValue)
                result = result.Where(v => v.Type == c.Type.Value);
            if (c.PressureClass.HasValue)
                result = result.Where(v => v.AvailablePressureClasses.Contains(c.PressureClass.Value));
            if (!string.IsNullOrEmpty(c.BodyMaterialId))
                result = result.Where(v => v.AvailableBodyMaterialIds.Contains(c.BodyMaterialId));
            if (c.EndConnection.HasValue)
                result = result.Where(v => v.EndConnections.Contains(c.EndConnection.Value));
            // Compares underlying enum integers. A valve passes if any of its leakage classes has
            // a value at least that of the requested class.
            if (c.MinLeakageClass.HasValue)
                result = result.Where(v => v.LeakageClasses.Any(lc => (int)lc >= (int)c.MinLeakageClass.Value));
            // NPS matches within 0.01, so a request for 1.5 matches a stored 1.505 but not 1.52.
            if (c.NPS.HasValue)
                result = result.Where(v => v.NominalSizes.Any(ns => Math.Abs(ns.NPS - c.NPS.Value) < 0.01));
            // MinCv and MaxCv are tested independently. A valve with sizes rated 20 and 500 passes
            // MinCv 400 and MaxCv 50 together, because a different size satisfies each test.
            if (c.MinCv.HasValue)
                result = result.Where(v => v.NominalSizes.Any(ns => ns.CvRated >= c.MinCv.Value));
            // Sizes with a CvRated of zero or less are ignored here, so a size without a Cv rating
            // cannot satisfy MaxCv.
            if (c.MaxCv.HasValue)
                result = result.Where(v => v.NominalSizes.Any(ns => ns.CvRated > 0 && ns.CvRated <= c.MaxCv.Value));

            // Service-based material filtering
            if (c.ProcessTemperatureC.HasValue || c.RequireNACE == true)
            {
                var suitableMats = GetSuitableMaterialIds(c.ProcessTemperatureC, c.RequireNACE == true);
                result = result.Where(v => v.AvailableBodyMaterialIds.Any(m => suitableMats.Contains(m)));
            }

            // Service keyword matching
            if (!string.IsNullOrEmpty(c.ServiceKeyword))
            {
                // Collects material ids whose service list contains the keyword as a
                // case-insensitive substring; a valve passes if any of its body materials is among
                // them. With the keyword "sour", a material listing "Sour gas" qualifies.
                var kw = c.ServiceKeyword;
                var matIds = _materials
                    .Where(m => m.Services.Any(s => s.IndexOf(kw, StringComparison.OrdinalIgnoreCase) >= 0))
                    .Select(m => m.Id)
                    .ToHashSet();
                result = result.Where(v => v.AvailableBodyMaterialIds.Any(id => matIds.Contains(id)));
            }

            return result.ToList().AsReadOnly();
        }

        /// <summary>
        /// Shortcut for a criteria object that carries only the keyword, so a null or empty keyword
        /// returns every valve.
        /// </summary>
        public IReadOnlyList<ValveEntry> FindValvesForService(string serviceKeyword)
        {
            return FindValves(new ValveFilterCriteria { ServiceKeyword = serviceKeyword });
        }

        // ---------- Material suitability ----------
        public IReadOnlyList<MaterialSpec> GetSuitableMaterials(double temperatureC, bool requireNACE = false)
        {
            // Both temperature bounds are inclusive, so a material rated from -29 to 425 °C passes
            // at exactly 425.
            return _materials
                .Where(m => temperatureC >= m.MinTemperatureC && temperatureC <= m.MaxTemperatureC)
                .Where(m => !requireNACE || m.NACE_MR0175)
                .ToList().AsReadOnly();
        }

        /// <summary>
        /// Same test as GetSuitableMaterials, but it returns ids and treats a null temperature as
        /// no temperature limit. This lets FindValves apply the NACE test on its own.
        /// </summary>
        private HashSet<string> GetSuitableMaterialIds(double? tempC, bool requireNACE)
        {
            return _materials
                .Where(m => (!tempC.HasValue || (tempC.Value >= m.MinTemperatureC && tempC.Value <= m.MaxTemperatureC)))
                .Where(m => !requireNACE || m.NACE_MR0175)
                .Select(m => m.Id)
                .ToHashSet();
        }

        // ---------- Control‑valve sizing (IEC 60534) ----------
        public ValveSizingResult SizeLiquid(double flowRateM3PerH, double specificGravity,
                                            double p1Bar, double p2Bar, double pVaporBar, double pCriticalBar,
                                            ValveFilterCriteria criteria = null)
        {
            // Sizes a liquid duty by first capping the pressure drop at the choked limit, then
            // computing Cv from flow, specific gravity and that effective drop. When p1 equals p2
            // the drop is zero, CvReq becomes positive infinity, and no catalogue size passes the
            // 10 to 95 percent window.
            double dp = p1Bar - p2Bar;
            // Example: a vapour pressure of 0.5 bar and a critical pressure of 220 bar give
            // sqrt(0.00227) ≈ 0.0477, so fF ≈ 0.96 - 0.0134 = 0.9466.
            double fF = 0.96 - 0.28 * Math.Sqrt(pVaporBar / pCriticalBar);
            // Continuing with p1 at 10 bar: 0.81 × (10 - 0.9466 × 0.5) ≈ 0.81 × 9.527 ≈ 7.72 bar.
            // The 0.9 × 0.9 factor is the same for every catalogue size.
            double allowableDelta = 0.9 * 0.9 * (p1Bar - fF * pVaporBar);
            bool isChoked = dp > allowableDelta;
            // With p2 at 2 bar, the actual drop of 8 bar exceeds 7.72, so the flow is flagged as
            // choked and Cv is computed from 7.72 bar.
            double effectiveDp = isChoked ? allowableDelta : dp;

            double CvReq = flowRateM3PerH * 4.4029 * Math.Sqrt(specificGravity / (effectiveDp * 14.5038));
            double KvReq = CvReq * CV_TO_KV;
            // Uses the real drop, not the capped one. For p1 10 bar, vapour pressure 0.5 bar and a
            // drop of 8 bar, the index is 9.5 / 8 ≈ 1.19.
            double cavitationIndex = (p1Bar - pVaporBar) / dp;

            var result = new ValveSizingResult
            {
                CvRequired = CvReq,
                KvRequired = KvReq,
                IsChoked = isChoked,
                CavitationIndex = cavitationIndex,
                DeltaPAllowableBar = allowableDelta
            };

            // Candidates come from FindValves when criteria are given and from the full catalogue
            // otherwise. Either way, only control and self-actuated valves with a positive rated
            // Cv are considered.
            var valvesToSearch = criteria != null ? FindValves(criteria) : _valves;
            foreach (var v in valvesToSearch.Where(v => v.Category == ValveCategory.ControlValve || v.Category == ValveCategory.SelfActuated))
            {
                foreach (var ns in v.NominalSizes.Where(s => s.CvRated > 0))
                {
                    double fraction = CvReq / ns.CvRated;
                    // A size is kept only when the required Cv uses 10 to 95 percent of its
                    // rating. Travel is estimated as equal-percentage with rangeability 50, so a
                    // fraction of 0.6 maps to about 0.87 travel and 0.1 to about 0.41.
                    if (fraction >= 0.10 && fraction <= 0.95)
                    {
                        result.Matches.Add(new ValveSizingMatch
                        {
                            Valve = v,
                            Size = ns,
                            PercentCvUtilisation = fraction,
                            EstimatedTravel = EstimateTravel(fraction, FlowCharacteristic.EqualPercentage, 50)
                        });
                    }
                }
            }
            // Puts the best candidates first by sorting on distance of utilisation from 0.6, so
            // 0.55 and 0.65 tie ahead of 0.80. OrderBy is stable, so tied matches keep catalogue
            // order.
            result.Matches = result.Matches.OrderBy(m => Math.Abs(m.PercentCvUtilisation - 0.6)).ToList();
            return result;
        }

        public ValveSizingResult SizeGas(double massFlowKgPerH, double molecularWeight,
                                         double p1Bar, double p2Bar, double t1Kelvin, double z, double gamma,
                                         ValveFilterCriteria criteria = null)
        {
            // Caps the pressure-drop ratio at xEff = (gamma / 1.4) × 0.7. Example: gamma 1.3 gives
            // 0.9286 × 0.7 = 0.65. With p1 at 10 bar and p2 at 3 bar the ratio is 0.7, which is
            // flagged as choked and capped at 0.65.
            double dpRatio = (p1Bar - p2Bar) / p1Bar;
            double xChoke = gamma / 1.4;
            double xStar = 0.7;
            double xEff = xChoke * xStar;
            bool isChoked = dpRatio > xEff;
            double effX = isChoked ? xEff : dpRatio;
            // The expansion term falls from 1 at zero drop to 2/3 at the cap; in the choked
            // example it is 1 - 0.65 / 1.95 ≈ 0.667.
            double term1 = 1.0 - effX / (3.0 * xEff);
            double xTerm = 94.8;
            // A zero drop makes effX zero and so the divisor zero, giving an infinite CvReq and no
            // matches.
            double CvReq = massFlowKgPerH / (xTerm * term1 * p1Bar * Math.Sqrt(effX * molecularWeight / (t1Kelvin * z)));
            double KvReq = CvReq * CV_TO_KV;

            // There is no cavitation index for gas, so it is reported as NaN. The allowable drop
            // reported is the capped ratio times p1, which is 6.5 bar in the example.
            var result = new ValveSizingResult
            {
                CvRequired = CvReq,
                KvRequired = KvReq,
                IsChoked = isChoked,
                CavitationIndex = double.NaN,
                DeltaPAllowableBar = xEff * p1Bar
            };

            // Candidate search, the 10 to 95 percent window and the ordering are identical to
            // SizeLiquid.
            var valvesToSearch = criteria != null ? FindValves(criteria) : _valves;
            foreach (var v in valvesToSearch.Where(v => v.Category == ValveCategory.ControlValve || v.Category == ValveCategory.SelfActuated))
            {
                foreach (var ns in v.NominalSizes.Where(s => s.CvRated > 0))
                {
                    double fraction = CvReq / ns.CvRated;
                    if (fraction >= 0.10 && fraction <= 0.95)
                    {
                        result.Matches.Add(new ValveSizingMatch
                        {
                            Valve = v,
                            Size = ns,
                            PercentCvUtilisation = fraction,
                            EstimatedTravel = EstimateTravel(fraction, FlowCharacteristic.EqualPercentage, 50)
                        });
                    }
                }
            }
            result.Matches = result.Matches.OrderBy(m => Math.Abs(m.PercentCvUtilisation - 0.6)).ToList();
            return result;
        }

        public ValveSizingResult SizeSteam(double massFlowKgPerH, double p1Bar, double p2Bar,
                                           double t1Kelvin, double superheatDegK = 0,
                                           ValveFilterCriteria criteria = null)
        {
            // Steam is sized as a gas with molecular weight 18.015 and z fixed at 1. Any positive
            // superheat selects gamma 1.3; otherwise 1.135 is used.
            double gamma = (superheatDegK > 0) ? 1.3 : 1.135;
            double z = 1.0;
            return SizeGas(massFlowKgPerH, 18.015, p1Bar, p2Bar, t1Kelvin, z, gamma, criteria);
        }

        // ---------- PRV sizing ----------
        public PRVSizingResult SizePRVGas(double requiredMassFlowKgPerH,
                                          double setPressureBar, double backPressureBar,
                                          double molecularWeight, double tKelvin, double z,
                                          double gamma, bool isFireCase = false)
        {
            // Overpressure is 21 percent for the fire case and 10 percent otherwise, and the set
            // pressure plus 1.01325 bar is raised by it. Example: a set pressure of 10 bar, not a
            // fire case, gives 11.01325 × 1.10 ≈ 12.11 bar.
            double overpressurePercent = isFireCase ? 0.21 : 0.10;
            double relievingPressureBarA = (setPressureBar + 1.01325) * (1 + overpressurePercent);
            double Kd = 0.975;
            double Kb = 1.0;
            double Kc = 1.0;
            // This coefficient depends on gamma alone. For gamma 1.4: (2/2.4)^6 ≈ 0.335, times 1.4
            // ≈ 0.469, square root ≈ 0.685, times 0.03948 ≈ 0.0270.
            double cf = 0.03948 * Math.Sqrt(gamma * Math.Pow(2.0 / (gamma + 1.0), (gamma + 1.0) / (gamma - 1.0)));

            double pFactor = relievingPressureBarA * 100;
            double areaMm2 = (requiredMassFlowKgPerH * Math.Sqrt(tKelvin * z)) / (cf * Kd * Kb * Kc *
                       pFactor * Math.Sqrt(molecularWeight));

            // The mass flow is passed through unchanged so the result can report it.
            return MatchPRVOrifice(areaMm2, setPressureBar, relievingPressureBarA,
                                   requiredMassFlowKgPerH, isFireCase);
        }

        public PRVSizingResult SizePRVLiquid(double requiredFlowM3PerH,
                                             double setPressureBar, double backPressureBar,
                                             double specificGravity, double viscosityCp = 1.0,
                                             bool isFireCase = false)
        {
            // Overpressure and relieving pressure follow the same rule as SizePRVGas. The drop
            // across the valve subtracts back pressure plus the same 1.01325 offset, so with set
            // 10 bar and back pressure 0 it is about 12.11 - 1.01 = 11.10 bar.
            double overpressurePercent = isFireCase ? 0.21 : 0.10;
            double relievingPressureBarA = (setPressureBar + 1.01325) * (1 + overpressurePercent);
            double Kd = 0.65;
            double Kw = 1.0;
            double Kv = 1.0;
            double Kp = 1.0;
            double deltaP = relievingPressureBarA - (backPressureBar + 1.01325);

            // A = Q sqrt(rho / 2) / (Kd sqrt(dP)): flow in m3/s (over 3600), rho = 1000 SG, the drop in Pa,
            // times 1e6 for m2 to mm2.
            double areaMm2 = (requiredFlowM3PerH * 1e6) * Math.Sqrt(specificGravity * 1000 / 2) /
                             (Kd * Kw * Kv * Kp * Math.Sqrt(deltaP * 1e5) * 3600);

            // The reported mass flow is volume flow times a density of SG × 1000, so 10 m3/h at SG
            // 0.8 reports 8000.
            return MatchPRVOrifice(areaMm2, setPressureBar, relievingPressureBarA,
                                   requiredFlowM3PerH * specificGravity * 1000, isFireCase);
        }

        /// <summary>
        /// Scans PRVs in catalogue order for the smallest orifice at least as large as the required
        /// area. A size is taken only when it is strictly smaller than the best so far, so on equal
        /// areas the earlier PRV wins. A PRV is appended to Matches only when it supplies a new
        /// best. Example: for 300 mm2, PRV A offering 327 and 506 and PRV B offering 198 and 325
        /// give Matches [A, B] and select 325. When no orifice is large enough, Matches stays empty
        /// and the selected fields keep their initial values.
        /// </summary>
        private PRVSizingResult MatchPRVOrifice(double requiredAreaMm2,
                                                double setPressureBar, double relievingPressureBar,
                                                double massFlowKgPerH, bool isFireCase)
        {
            var result = new PRVSizingResult
            {
                RequiredAreaMm2 = requiredAreaMm2,
                SetPressureBar = setPressureBar,
                RelievingPressureBar = relievingPressureBar,
                MassFlowKgPerH = massFlowKgPerH
            };

            var prvs = _valves.Where(v => v.Category == ValveCategory.PressureReliefValve).ToList();
            ValveSizeEntry bestSize = null;
            foreach (var prv in prvs)
            {
                // Sizes without an orifice area are skipped. Sorting ascending means the first
                // candidate of each PRV is its smallest adequate one.
                foreach (var ns in prv.NominalSizes.Where(s => s.OrificeAreaMm2.HasValue && s.OrificeAreaMm2.Value >= requiredAreaMm2)
                                                    .OrderBy(s => s.OrificeAreaMm2.Value))
                {
                    if (bestSize == null || ns.OrificeAreaMm2.Value < bestSize.OrificeAreaMm2.Value)
                    {
                        bestSize = ns;
                        if (!result.Matches.Contains(prv))
                            result.Matches.Add(prv);
                    }
                }
            }
            if (bestSize != null)
            {
                result.SelectedOrificeLetter = bestSize.OrificeLetter;
                result.SelectedAreaMm2 = bestSize.OrificeAreaMm2.Value;
            }
            return result;
        }

        // ---------- Pressure/temperature rating ----------
        public double GetMaxPressureBar(int pressureClass, double temperatureC)
        {
            // Interpolates linearly between the loaded points, taking them to be in rising
            // temperature order. Temperatures below the first point or above the last are clamped
            // to the end pressures rather than rejected. An empty point list throws when points[0]
            // is read.
            if (!_ptRatings.TryGetValue(pressureClass, out List<PTRatingPoint> points))
                throw new ArgumentException($"Pressure class {pressureClass} not found.");

            if (temperatureC <= points[0].TemperatureC)
                return points[0].PressureBar;
            if (temperatureC >= points[points.Count - 1].TemperatureC)
                return points[points.Count - 1].PressureBar;

            for (int i = 0; i < points.Count - 1; i++)
            {
                if (temperatureC >= points[i].TemperatureC && temperatureC <= points[i + 1].TemperatureC)
                {
                    // Example: points (38 °C, 19.6 bar) and (93 °C, 17.7 bar) at 65 °C give frac =
                    // 27 / 55 ≈ 0.491, and a pressure of 19.6 - 0.491 × 1.9 ≈ 18.67 bar.
                    double frac = (temperatureC - points[i].TemperatureC) / (points[i + 1].TemperatureC - points[i].TemperatureC);
                    return points[i].PressureBar + frac * (points[i + 1].PressureBar - points[i].PressureBar);
                }
            }
            // Reached only when no pair brackets the temperature, for example when temperatureC is
            // NaN and every comparison above is false.
            return points[points.Count - 1].PressureBar;
        }

        public bool IsPressureClassAdequate(int pressureClass, double operatingPressureBar, double temperatureC)
        {
            // A class is adequate when the interpolated rating is at least the operating pressure,
            // so equality passes. An unknown class throws from GetMaxPressureBar.
            double maxP = GetMaxPressureBar(pressureClass, temperatureC);
            return maxP >= operatingPressureBar;
        }

        public int GetMinimumPressureClass(double operatingPressureBar, double temperatureC)
        {
            // Classes are tried from lowest to highest, and the first adequate one is returned.
            // Each class tried must exist in the loaded ratings, or the lookup throws
            // ArgumentException before higher classes are reached.
            var classes = new[] { 150, 300, 600, 900, 1500, 2500 };
            foreach (int pc in classes)
            {
                if (IsPressureClassAdequate(pc, operatingPressureBar, temperatureC))
                    return pc;
            }
            // Reached only when even class 2500 falls short at this temperature.
            throw new InvalidOperationException($"No standard ANSI class supports {operatingPressureBar} barg at {temperatureC} °C.");
        }

        // ---------- Unit conversion ----------
        public double CvToKv(double cv) => cv * CV_TO_KV;
        public double KvToCv(double kv) => kv * KV_TO_CV;

        // ---------- Effective Cv from travel and trim ----------
        public double CalculateEffectiveCv(double cvRated, double travel,
                                            FlowCharacteristic characteristic,
                                            double rangeability = 50)
        {
            // Travel is clamped to the range 0 to 1 first. Linear and quick-opening return zero at
            // zero travel, but the equal-percentage forms return cvRated / rangeability there. For
            // example, 100 Cv with rangeability 50 gives 2 when closed, about 14.1 at half travel
            // and 100 fully open.
            travel = Math.Min(Math.Max(travel, 0.0), 1.0);
            switch (characteristic)
            {
                case FlowCharacteristic.Linear:
                    return cvRated * travel;
                case FlowCharacteristic.EqualPercentage:
                    return cvRated * Math.Pow(rangeability, travel - 1.0);
                case FlowCharacteristic.QuickOpening:
                    return cvRated * Math.Sqrt(travel);
                case FlowCharacteristic.ModifiedEqualPercentage:
                    return cvRated * Math.Pow(rangeability, travel - 1.0);
                default:
                    return cvRated * travel;
            }
        }

        // ---------- Face-to-face helper ----------
        public double GetFaceToFaceMm(ValveEntry valve, double nps, int pressureClass)
        {
            // The size is found by NPS within 0.01, and the first match wins. A missing size or a
            // missing class entry each throws ArgumentException.
            var size = valve.NominalSizes.FirstOrDefault(s => Math.Abs(s.NPS - nps) < 0.01);
            if (size == null)
                throw new ArgumentException($"NPS {nps} not available for valve {valve.Id}.");
            string key = pressureClass.ToString();
            if (size.FaceToFaceMm.TryGetValue(key, out double f2f))
                return f2f;
            throw new ArgumentException($"Class {pressureClass} face-to-face not available for {valve.Id} NPS {nps}.");
        }

        // ---------- Noise estimation (very simplified IEC 60534-8-4) ----------
        public double EstimateNoiseLiquid(double cvRated, double FL, double Fd,
                                           double flowRateM3PerH, double specificGravity,
                                           double p1Bar, double p2Bar, double pVaporBar,
                                           double pipeDiameterMm, double pipeSchedule)
        {
            // Gives a heuristic level in dB: a log term from flow, drop, specific gravity and pipe
            // diameter, plus 10. When the drop exceeds half of FL² × (p1 - pVapor), 10 × dp / xFL
            // is added, so a drop equal to xFL adds 10 dB.
            double dp = p1Bar - p2Bar;
            double xFL = FL * FL * (p1Bar - pVaporBar);
            double lwi = 10.0 * Math.Log10(Math.Pow(flowRateM3PerH / 3.6, 2) * dp * specificGravity * 1e5 / (pipeDiameterMm * 1e-3)) + 10;
            if (dp > 0.5 * xFL)
                lwi += 10.0 * (dp / xFL);
            // Subtracting 10 log10(Fd) raises the level when Fd is below 1; Fd 0.5 adds about 3
            // dB. The result never exceeds 120.
            lwi -= 10.0 * Math.Log10(Fd);
            return Math.Min(lwi, 120.0);
        }

        public double EstimateNoiseGas(double cvRated, double FL, double Fd, double xT,
                                        double massFlowKgPerH, double molecularWeight,
                                        double p1Bar, double p2Bar, double tKelvin, double gamma,
                                        double pipeDiameterMm, double pipeSchedule)
        {
            // Gas noise is a log term from mass flow, absolute pressure drop, Fd and pipe
            // diameter, plus 120. A flat 15 dB is added once the drop ratio exceeds (gamma / 1.4)
            // × xT, and the result is capped at 130.
            double dpRatio = (p1Bar - p2Bar) / p1Bar;
            double xChoke = gamma / 1.4;
            double wm = 0.0001 * massFlowKgPerH / 3600.0;
            double pDelta = p1Bar * 1e5 * dpRatio;
            double lwi = 10.0 * Math.Log10(wm * pDelta * Fd / (Math.PI * pipeDiameterMm * 1e-3 * 1.0)) + 120;
            if (dpRatio > xChoke * xT)
                lwi += 15.0;
            return Math.Min(lwi, 130.0);
        }

        /// <summary>
        /// Inverts the characteristic used by CalculateEffectiveCv. For equal percentage it solves
        /// cvFraction = rangeability^(travel - 1), so with rangeability 50 a fraction of 0.6 gives
        /// 1 + ln 0.6 / ln 50 ≈ 0.87. Quick opening squares the fraction, the inverse of the square
        /// root used there. No clamping is applied; the sizing callers only pass fractions from
        /// 0.10 to 0.95.
        /// </summary>
        private static double EstimateTravel(double cvFraction, FlowCharacteristic characteristic, double rangeability)
        {
            switch (characteristic)
            {
                case FlowCharacteristic.Linear:
                    return cvFraction;
                case FlowCharacteristic.EqualPercentage:
                    return 1.0 + Math.Log(cvFraction) / Math.Log(rangeability);
                case FlowCharacteristic.QuickOpening:
                    return cvFraction * cvFraction;
                case FlowCharacteristic.ModifiedEqualPercentage:
                    return 1.0 + Math.Log(cvFraction) / Math.Log(rangeability);
                default:
                    return cvFraction;
            }
        }
    }
}
