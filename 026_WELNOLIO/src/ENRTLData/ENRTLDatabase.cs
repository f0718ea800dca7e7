/*
 * Reads an eNRTL parameter JSON file into a root object, then builds every lookup dictionary once
 * in the private constructor, so later queries by salt, Id, pair, molecule or equilibrium kind are
 * hash lookups rather than list scans. The only way to get an instance is LoadFromFile, which
 * calls LoadFromJson, which calls the constructor. Each τ query first resolves the salt through
 * GetPair, then takes correlated, tabulated or 298.15 K reference values, in that order.
 * BuildTauDictionary combines those values with electrolyte–electrolyte entries into a map keyed
 * by species pair. Failed lookups throw KeyNotFoundException, except GetLnKAt, which returns NaN,
 * and GetReference, which returns placeholder text.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace ENRTLData
{
    // ---------------------------------------------------------------------
    // ENRTLDatabase — load and query enrtl_parameters.json
    // ---------------------------------------------------------------------

    /// <summary>
    /// Loads and queries the eNRTL parameters database.
    ///
    /// Usage
    /// ─────
    ///   var db = ENRTLDatabase.LoadFromFile("enrtl_parameters.json");
    ///   var nacl = db.GetPair("NaCl");          // static parameters at 298.15 K
    ///   var tau = db.GetTauAtT("NaCl", 400.0);  // T-corrected values
    ///   var ee = db.GetElectrolytePair("SI", "FC");
    /// </summary>
    public class ENRTLDatabase
    {
        /// <summary>
        /// The raw deserialized data is kept for list queries, which return every entry in file
        /// order, duplicates included, and for metadata access.
        /// </summary>
        private readonly ENRTLDatabaseRoot _root;
        /// <summary>
        /// ToDictionary throws ArgumentException at load time if two water–electrolyte pairs share
        /// an Id, compared case-insensitively.
        /// </summary>
        private readonly Dictionary<string, WaterElectrolytePair> _byId;
        /// <summary>
        /// Holds only the first pair for each salt name, so a later entry with the same salt can be
        /// reached only through its Id.
        /// </summary>
        private readonly Dictionary<string, WaterElectrolytePair> _bySalt;
        /// <summary>
        /// This dictionary is built without GroupBy, so a repeated salt name in the temperature
        /// section makes loading throw.
        /// </summary>
        private readonly Dictionary<string, TemperaturePair> _tempBySalt;
        /// <summary>
        /// Keys are upper-cased with ToUpperInvariant and compared with default tuple equality, so
        /// every lookup must upper-case its arguments the same way.
        /// </summary>
        private readonly Dictionary<(string, string), ElectrolyteElectrolytePair> _eeByPair;

        private readonly Dictionary<string, TabulatedTemperaturePair> _tabBySalt;

        /// <summary>
        /// Keys are (molecule, salt), upper-cased. The first entry for a key wins.
        /// </summary>
        private readonly Dictionary<(string, string), MoleculeElectrolytePair> _moleculeByPair;
        /// <summary>
        /// Keys are (species, kind), upper-cased. A null kind is stored as the empty string.
        /// </summary>
        private readonly Dictionary<(string, string), EquilibriumConstantEntry> _equilibriumBySpecies;
        private readonly Dictionary<string, SolubilityProductEntry> _kspBySalt;

        // ----------------------------------------------------------
        // Construction
        // ----------------------------------------------------------

        private ENRTLDatabase(ENRTLDatabaseRoot root)
        {
            _root = root;
            _byId = root.WaterElectrolytePairs.ToDictionary(
                        p => p.Id, StringComparer.OrdinalIgnoreCase);
            // GroupBy keeps file order within each group, so First() picks the earliest entry for
            // a salt.
            _bySalt = root.WaterElectrolytePairs
                        .GroupBy(p => p.Salt, StringComparer.OrdinalIgnoreCase)
                        .ToDictionary(g => g.Key, g => g.First(),
                                      StringComparer.OrdinalIgnoreCase);
            // This section is dereferenced without the ?? fallback that the later sections use, so
            // the JSON must contain it.
            _tempBySalt = root.TemperatureDependence.Pairs
                        .ToDictionary(p => p.Salt, StringComparer.OrdinalIgnoreCase);

            _eeByPair = new Dictionary<(string, string), ElectrolyteElectrolytePair>();
            // Entries with a blank Salt1 or Salt2 are skipped. Each remaining entry is stored
            // under both orders, so ("NaCl","KCl") becomes ("NACL","KCL") and ("KCL","NACL"). An
            // earlier entry for either key is never overwritten.
            foreach (var ep in root.ElectrolyteElectrolytePairs)
                if (!string.IsNullOrWhiteSpace(ep.Salt1) && !string.IsNullOrWhiteSpace(ep.Salt2))
                {
                    var k1 = (ep.Salt1.ToUpperInvariant(), ep.Salt2.ToUpperInvariant());
                    var k2 = (ep.Salt2.ToUpperInvariant(), ep.Salt1.ToUpperInvariant());
                    if (!_eeByPair.ContainsKey(k1)) _eeByPair[k1] = ep;
                    if (!_eeByPair.ContainsKey(k2)) _eeByPair[k2] = ep;
                }

            // If the optional tabulated section is absent, an empty list is used, which gives an
            // empty dictionary instead of an exception.
            _tabBySalt = (root.TabulatedTemperatureDependence?.Pairs
                          ?? new List<TabulatedTemperaturePair>())
                        .GroupBy(p => p.Salt, StringComparer.OrdinalIgnoreCase)
                        .ToDictionary(g => g.Key, g => g.First(),
                                      StringComparer.OrdinalIgnoreCase);

            _moleculeByPair = new Dictionary<(string, string), MoleculeElectrolytePair>();
            foreach (var mp in root.MoleculeElectrolytePairs?.Pairs
                              ?? new List<MoleculeElectrolytePair>())
            {
                var key = (mp.Molecule.ToUpperInvariant(), mp.Salt.ToUpperInvariant());
                if (!_moleculeByPair.ContainsKey(key))
                    _moleculeByPair[key] = mp;
            }

            _equilibriumBySpecies = new Dictionary<(string, string), EquilibriumConstantEntry>();
            foreach (var e in root.EquilibriumConstants?.Constants
                              ?? new List<EquilibriumConstantEntry>())
            {
                // With kind "" and kind null mapped to the same key, an entry without a kind is
                // found whether callers pass null or "".
                var key = (e.Species.ToUpperInvariant(), (e.Kind ?? "").ToUpperInvariant());
                if (!_equilibriumBySpecies.ContainsKey(key))
                    _equilibriumBySpecies[key] = e;
            }

            _kspBySalt = (root.SolubilityProducts?.Salts
                          ?? new List<SolubilityProductEntry>())
                        .GroupBy(s => s.Salt, StringComparer.OrdinalIgnoreCase)
                        .ToDictionary(g => g.Key, g => g.First(),
                                      StringComparer.OrdinalIgnoreCase);
        }

        // ----------------------------------------------------------
        // Loading
        // ----------------------------------------------------------

        public static ENRTLDatabase LoadFromFile(string path)
        {
            // A missing file is reported as FileNotFoundException before any read, which is the
            // one load error that Program catches.
            if (!File.Exists(path))
                throw new FileNotFoundException($"Database file not found: {path}");
            return LoadFromJson(File.ReadAllText(path));
        }

        public static ENRTLDatabase LoadFromJson(string json)
        {
            // With metadata handling set to Ignore, $-prefixed JSON properties are not read as
            // Json.NET metadata.
            var settings = new JsonSerializerSettings
            {
                MetadataPropertyHandling = MetadataPropertyHandling.Ignore
            };
            // DeserializeObject yields null for input such as "null", which is turned into
            // InvalidDataException here. Malformed JSON throws from Json.NET itself.
            var root = JsonConvert.DeserializeObject<ENRTLDatabaseRoot>(json, settings)
                       ?? throw new InvalidDataException("Failed to deserialize the eNRTL database.");
            return new ENRTLDatabase(root);
        }

        // ----------------------------------------------------------
        // Metadata
        // ----------------------------------------------------------

        public DatabaseMetadata Metadata => _root.Metadata;

        /// <summary>
        /// An unknown key gives readable placeholder text rather than an exception, so report
        /// printing does not stop.
        /// </summary>
        public string GetReference(string key) =>
            _root.Metadata.References.TryGetValue(key, out var r) ? r
                : $"[reference '{key}' not found]";

        // ----------------------------------------------------------
        // H₂O–electrolyte pair queries
        // ----------------------------------------------------------

        /// <summary>Returns the parameter block for a salt by short name or Id.</summary>
        public WaterElectrolytePair GetPair(string saltOrId)
        {
            // The Id is tried before the salt name, so a string that matches one pair's Id and
            // another pair's salt resolves to the Id match. The error message lists Ids only.
            if (_byId.TryGetValue(saltOrId, out var p)) return p;
            if (_bySalt.TryGetValue(saltOrId, out p)) return p;
            throw new KeyNotFoundException(
                $"Salt '{saltOrId}' not found. Available: {string.Join(", ", _byId.Keys)}");
        }

        /// <summary>
        /// The result is evaluated lazily over the raw list each time it is enumerated.
        /// </summary>
        public IEnumerable<WaterElectrolytePair> GetPairsByChargeType(string chargeType) =>
            _root.WaterElectrolytePairs.Where(p =>
                p.ChargeType.Equals(chargeType, StringComparison.OrdinalIgnoreCase));

        /// <summary>
        /// An ion matches only if it equals a stored Cation or Anion string, ignoring case.
        /// </summary>
        public IEnumerable<WaterElectrolytePair> GetPairsContainingIon(string ion) =>
            _root.WaterElectrolytePairs.Where(p =>
                p.Cation.Equals(ion, StringComparison.OrdinalIgnoreCase) ||
                p.Anion.Equals(ion, StringComparison.OrdinalIgnoreCase));

        public bool Contains(string saltOrId) =>
            _byId.ContainsKey(saltOrId) || _bySalt.ContainsKey(saltOrId);

        /// <summary>
        /// This can repeat a salt name when the file has several entries for it.
        /// </summary>
        public IEnumerable<string> AllSalts =>
            _root.WaterElectrolytePairs.Select(p => p.Salt);

        // ----------------------------------------------------------
        // Temperature-dependence
        // ----------------------------------------------------------

        /// <summary>
        /// Gets the temperature-corrected τ for one salt.
        /// Falls back to the reference 298.15 K values if no T-dependence exists.
        /// </summary>
        public TauResult GetTauAtT(string salt, double T)
        {
            // This throws KeyNotFoundException for an unknown salt or Id before any temperature
            // table is checked.
            var pair = GetPair(salt);
            // Matched by the resolved pair's salt name, so an Id that GetPair accepts reaches the
            // same correction tables.
            if (_tempBySalt.TryGetValue(pair.Salt, out var tp))
            {
                // A correlation entry takes priority over a tabulated one. G is recomputed as
                // exp(−α·τ), so with α = 0.2 and τ = −4, G = exp(0.8) ≈ 2.2255. Salt echoes the
                // caller's argument, not the resolved name.
                double tWC = tp.TauWaterCaAtT(T);
                double tCW = tp.TauCaWaterAtT(T);
                return new TauResult
                {
                    Salt = salt,
                    T = T,
                    TauWaterCa = tWC,
                    TauCaWater = tCW,
                    GWaterCa = Math.Exp(-pair.Alpha * tWC),
                    GCaWater = Math.Exp(-pair.Alpha * tCW),
                    Alpha = pair.Alpha,
                    IsTemperatureCorrected = true,
                    Source = string.Join(", ", tp.References)
                };
            }
            // Tabulated data is used only when no correlation entry exists for the resolved salt
            // name.
            if (_tabBySalt.TryGetValue(pair.Salt, out var tabPair))
            {
                var (tWC, tCW) = tabPair.InterpolateAt(T);
                return new TauResult
                {
                    Salt = salt,
                    T = T,
                    TauWaterCa = tWC,
                    TauCaWater = tCW,
                    GWaterCa = Math.Exp(-pair.Alpha * tWC),
                    GCaWater = Math.Exp(-pair.Alpha * tCW),
                    Alpha = pair.Alpha,
                    IsTemperatureCorrected = true,
                    Source = "tabulated; " + string.Join(", ", tabPair.References)
                };
            }
            // No T-dependence: fall back to reference values
            Console.WriteLine($"  [INFO] No temperature-dependent parameters for '{salt}'. " +
                              $"Using reference values at 298.15 K.");
            // The reported T is 298.15 whatever T was requested, and IsTemperatureCorrected is
            // false, so callers can detect the fallback. G is taken from the stored values, not
            // recomputed.
            return new TauResult
            {
                Salt = salt,
                T = 298.15,
                TauWaterCa = pair.TauWaterCa,
                TauCaWater = pair.TauCaWater,
                GWaterCa = pair.G_WaterCa,
                GCaWater = pair.G_CaWater,
                Alpha = pair.Alpha,
                IsTemperatureCorrected = false,
                Source = string.Join(", ", pair.References)
            };
        }

        /// <summary>
        /// Only a salt name is looked up here. An Id that GetTauAtT would resolve returns false.
        /// </summary>
        public bool HasTemperatureDependence(string salt) =>
            _tempBySalt.ContainsKey(salt);

        public IEnumerable<string> SaltsWithTemperatureDependence => _tempBySalt.Keys;

        // ----------------------------------------------------------
        // Electrolyte–electrolyte pair queries
        // ----------------------------------------------------------

        /// <summary>
        /// Returns the electrolyte–electrolyte interaction parameters for a pair
        /// of salt species.  Order-insensitive: (saltA, saltB) == (saltB, saltA).
        /// </summary>
        public ElectrolyteElectrolytePair GetElectrolytePair(string salt1, string salt2)
        {
            // A single key is enough, because the constructor stored both orders. The arguments
            // must be salt names, since Ids are not indexed here.
            var key1 = (salt1.ToUpperInvariant(), salt2.ToUpperInvariant());
            if (_eeByPair.TryGetValue(key1, out var p)) return p;
            throw new KeyNotFoundException(
                $"Electrolyte–electrolyte pair ('{salt1}', '{salt2}') not found.");
        }

        public bool HasElectrolytePair(string salt1, string salt2) =>
            _eeByPair.ContainsKey((salt1.ToUpperInvariant(), salt2.ToUpperInvariant()));

        /// <summary>
        /// Each original entry appears once, in file order, with the same blank-name filter the
        /// constructor applies.
        /// </summary>
        public IEnumerable<(string salt1, string salt2)> AllElectrolytePairs =>
            _root.ElectrolyteElectrolytePairs
                 .Where(e => !string.IsNullOrWhiteSpace(e.Salt1) &&
                             !string.IsNullOrWhiteSpace(e.Salt2))
                 .Select(e => (e.Salt1, e.Salt2));

        // ----------------------------------------------------------
        // Tabulated T-dependence queries
        // ----------------------------------------------------------

        public bool HasTabulatedTemperatureDependence(string salt) =>
            _tabBySalt.ContainsKey(salt);

        /// <summary>
        /// The key is the salt name, case-insensitive. An Id is not resolved.
        /// </summary>
        public TabulatedTemperaturePair GetTabulatedTemperaturePair(string salt)
        {
            if (_tabBySalt.TryGetValue(salt, out var tp)) return tp;
            throw new KeyNotFoundException(
                $"No tabulated T-dependent τ for '{salt}'. Available: {string.Join(", ", _tabBySalt.Keys)}");
        }

        public IEnumerable<string> SaltsWithTabulatedTemperatureDependence => _tabBySalt.Keys;

        // ----------------------------------------------------------
        // Molecule–electrolyte pair queries
        // ----------------------------------------------------------

        public bool HasMoleculeElectrolytePair(string molecule, string salt)
            => _moleculeByPair.ContainsKey((molecule.ToUpperInvariant(), salt.ToUpperInvariant()));

        public MoleculeElectrolytePair GetMoleculeElectrolytePair(string molecule, string salt)
        {
            // This uses the same upper-casing as the constructor, and a mismatch would miss every
            // entry.
            var key = (molecule.ToUpperInvariant(), salt.ToUpperInvariant());
            if (_moleculeByPair.TryGetValue(key, out var p)) return p;
            throw new KeyNotFoundException(
                $"No molecule-electrolyte pair for ({molecule}, {salt}).");
        }

        /// <summary>
        /// This scans the raw list, so it also returns duplicate (molecule, salt) entries that the
        /// keyed lookup drops.
        /// </summary>
        public IEnumerable<MoleculeElectrolytePair> GetMoleculeElectrolytePairsFor(string molecule)
            => _root.MoleculeElectrolytePairs.Pairs
                  .Where(p => p.Molecule.Equals(molecule,
                                                StringComparison.OrdinalIgnoreCase));

        /// <summary>
        /// A missing section gives an empty list rather than null.
        /// </summary>
        public IEnumerable<MoleculeElectrolytePair> AllMoleculeElectrolytePairs
            => _root.MoleculeElectrolytePairs?.Pairs
               ?? new List<MoleculeElectrolytePair>();

        // ----------------------------------------------------------
        // Equilibrium constants
        // ----------------------------------------------------------

        public bool HasEquilibriumConstant(string species, string kind)
            => _equilibriumBySpecies.ContainsKey(
                (species.ToUpperInvariant(), (kind ?? "").ToUpperInvariant()));

        public EquilibriumConstantEntry GetEquilibriumConstant(string species, string kind)
        {
            // Species and kind are normalised exactly as in the constructor, with a null kind
            // treated as "".
            var key = (species.ToUpperInvariant(), (kind ?? "").ToUpperInvariant());
            if (_equilibriumBySpecies.TryGetValue(key, out var e)) return e;
            throw new KeyNotFoundException(
                $"No equilibrium constant for species='{species}', kind='{kind}'.");
        }

        /// <summary>Returns ln K at T, or NaN when no entry exists.</summary>
        public double GetLnKAt(string species, string kind, double T)
        {
            // A missing entry yields NaN instead of throwing. NaN spreads silently through any
            // arithmetic, so callers should test double.IsNaN.
            var key = (species.ToUpperInvariant(), (kind ?? "").ToUpperInvariant());
            if (!_equilibriumBySpecies.TryGetValue(key, out var e))
                return double.NaN;
            return e.ValueAt(T);
        }

        public IEnumerable<EquilibriumConstantEntry> AllEquilibriumConstants
            => _root.EquilibriumConstants?.Constants
               ?? new List<EquilibriumConstantEntry>();

        // ----------------------------------------------------------
        // Solubility products
        // ----------------------------------------------------------

        public bool HasSolubilityProduct(string salt) => _kspBySalt.ContainsKey(salt);

        public SolubilityProductEntry GetSolubilityProduct(string salt)
        {
            // The key is the salt name, case-insensitive. The error lists every salt that has a
            // solubility product.
            if (_kspBySalt.TryGetValue(salt, out var s)) return s;
            throw new KeyNotFoundException(
                $"No solubility product for '{salt}'. Available: " +
                string.Join(", ", _kspBySalt.Keys));
        }

        public IEnumerable<SolubilityProductEntry> AllSolubilityProducts
            => _root.SolubilityProducts?.Salts
               ?? new List<SolubilityProductEntry>();

        // ----------------------------------------------------------
        // Batch export for the engine
        // ----------------------------------------------------------

        public Dictionary<string, TauResult> GetAllTauAtT(double T) =>
            _root.WaterElectrolytePairs.Select(p => p.Salt).Distinct()
                 .ToDictionary(s => s, s => GetTauAtT(s, T));

        /// <summary>
        /// Builds the tau dictionary for the given salts at temperature T.
        ///
        /// Keys are (sourceSpecies, targetSpecies); the two directions of a
        /// pair may hold different values.
        ///
        /// Example usage:
        /// <code>
        ///   var db   = ENRTLDatabase.LoadFromFile("enrtl_parameters.json");
        ///   var tau  = db.BuildTauDictionary(new[] { "NaCl", "CaCl2" }, T: 350.0);
        /// </code>
        /// </summary>
        public Dictionary<(string, string), double> BuildTauDictionary(
            IEnumerable<string> salts, double T = 298.15)
        {
            // The input is materialised so it can be enumerated in the first loop and searched
            // repeatedly in the second.
            var saltsList = salts.ToList();
            var tau = new Dictionary<(string, string), double>();

            foreach (var saltName in saltsList)
            {
                // Unknown salts are skipped silently rather than throwing.
                if (!Contains(saltName)) continue;
                var res = GetTauAtT(saltName, T);
                // This second lookup supplies the ion names, which TauResult does not carry.
                var p = GetPair(saltName);

                // H₂O–ion
                tau[("H2O", p.Cation)] = res.TauWaterCa;
                // Both ions of a salt get the salt's water–salt τ values. With NaCl and KCl, the
                // shared anion's H2O entries are overwritten by whichever salt comes later in the
                // list.
                tau[(p.Cation, "H2O")] = res.TauCaWater;
                tau[("H2O", p.Anion)] = res.TauWaterCa;
                tau[(p.Anion, "H2O")] = res.TauCaWater;

                // cation–anion
                tau[(p.Cation, p.Anion)] = 0;
                // Cation–anion τ is fixed at 0 in both directions.
                tau[(p.Anion, p.Cation)] = 0;
            }

            // Every stored electrolyte–electrolyte entry is tested. It is used only if both salt
            // names were requested (case-insensitive) and both are known, so GetElectrolytePair
            // below cannot miss.
            foreach (var (salt1Key, salt2Key) in AllElectrolytePairs)
            {
                if (!saltsList.Contains(salt1Key, StringComparer.OrdinalIgnoreCase) ||
                    !saltsList.Contains(salt2Key, StringComparer.OrdinalIgnoreCase) ||
                    !Contains(salt1Key) || !Contains(salt2Key)) continue;

                // Keys link the cation of salt1 to the cation of salt2, and the reverse direction
                // is 0 when the entry is Asymmetric. If both salts share a cation, the two writes
                // hit the same key and the second write wins.
                var ep = GetElectrolytePair(salt1Key, salt2Key);
                var p1 = GetPair(salt1Key);
                var p2 = GetPair(salt2Key);

                // tau(M1, M2): τ12 for the cation of salt1 w.r.t. cation of salt2
                tau[(p1.Cation, p2.Cation)] = ep.Tau12;

                // tau(M2, M1): τ21, or 0 if asymmetric
                tau[(p2.Cation, p1.Cation)] = ep.Asymmetric ? 0.0 : ep.Tau21;
            }

            return tau;
        }

        // ----------------------------------------------------------
        // Console helpers
        // ----------------------------------------------------------

        public void PrintSummary()
        {
            Console.WriteLine("══════════════════════════════════════════════════════════");
            Console.WriteLine($"  eNRTL Parameter Database  v{Metadata.Version}");
            Console.WriteLine($"  Model    : {Metadata.Model}");
            Console.WriteLine($"  Compiled : {Metadata.Compiled}");
            // This count comes from the raw list, duplicates included, while the counts below come
            // from the de-duplicated dictionaries.
            Console.WriteLine($"  H₂O–electrolyte pairs   : {_root.WaterElectrolytePairs.Count}");
            Console.WriteLine($"  T-dependent pairs        : {_tempBySalt.Count}");
            Console.WriteLine($"  Tabulated T pairs        : {_tabBySalt.Count}");
            // The count is halved because each electrolyte–electrolyte entry is stored under two
            // keys.
            Console.WriteLine($"  Electrolyte–electr. pairs: {_eeByPair.Count / 2}");
            Console.WriteLine($"  Molecule–electr. pairs   : {_moleculeByPair.Count}");
            Console.WriteLine($"  Equilibrium constants    : {_equilibriumBySpecies.Count}");
            Console.WriteLine($"  Solubility products      : {_kspBySalt.Count}");
            Console.WriteLine($"  Primary references       : {Metadata.References.Count}");
            Console.WriteLine("══════════════════════════════════════════════════════════");
        }

        public void PrintAllPairs()
        {
            // The header widths match the row format below, with left-aligned text and
            // right-aligned numbers.
            Console.WriteLine($"\n  {"Salt",-10} {"Type",-5} {"tau(w,ca)",10} {"tau(ca,w)",10} {"m_max",8}");
            Console.WriteLine("  " + new string('─', 50));
            // Rows are printed in file order, duplicates included, using stored 298.15 K values.
            foreach (var p in _root.WaterElectrolytePairs)
                Console.WriteLine($"  {p.Salt,-10} {p.ChargeType,-5} {p.TauWaterCa,10:F4}" +
                                  $" {p.TauCaWater,10:F4} {p.MolalityMax,8:F1}");
        }

        public void PrintTemperaturePairs()
        {
            Console.WriteLine("\n  Pairs with temperature dependence:");
            foreach (var tp in _root.TemperatureDependence.Pairs)
                Console.WriteLine($"  {tp}");
        }

        public void PrintElectrolytePairs()
        {
            Console.WriteLine("\n  Electrolyte–electrolyte pairs:");
            // This prints the raw list, including entries with blank salt names that the lookups
            // skip.
            foreach (var ep in _root.ElectrolyteElectrolytePairs)
                Console.WriteLine($"  {ep}");
        }
    }
}
