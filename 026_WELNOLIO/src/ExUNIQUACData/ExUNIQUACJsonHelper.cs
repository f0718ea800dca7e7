// ============================================================================
// ExUNIQUACJson.cs - JSON Database Parsing and Serialization
// ============================================================================

using System;
using System.IO;
using Newtonsoft.Json.Linq;

namespace ExUNIQUACData
{
    /// <summary>
    /// JSON parsing utilities for the Extended UNIQUAC parameter database. 
    /// </summary>
    public static class ExUNIQUACJsonHelper
    {
        /// <summary>
        /// A missing path throws FileNotFoundException before any read; otherwise the whole text
        /// goes to LoadFromJson.
        /// </summary>
        public static ExUNIQUACDatabase LoadFromFile(string path)
        {
            if (!File.Exists(path))
                throw new FileNotFoundException("Database file not found: " + path);
            return LoadFromJson(File.ReadAllText(path));
        }

        public static ExUNIQUACDatabase LoadFromJson(string json)
        {
            var db = new ExUNIQUACDatabase();
            // Parse throws on malformed text or a non-object root. Every section below is
            // optional, and a missing one leaves that part of the new database as constructed.
            var root = JObject.Parse(json);

            // _metadata
            var meta = root["_metadata"] as JObject;
            if (meta != null)
            {
                // The ?? fallbacks apply only when a key is absent; a key present with JSON null
                // is cast to double, which throws.
                db.CoordinationNumber = (double)(meta["coordination_number_z"] ?? 10.0);
                var dh = meta["debye_huckel"] as JObject;
                // Read through dh?., so a missing debye_huckel block skips both b and the A
                // polynomial.
                var poly = dh?["A_polynomial"] as JObject;
                if (dh != null)
                {
                    db.DebyeHuckel.B = (double)(dh["b"] ?? 1.50);
                }
                if (poly != null)
                {
                    db.DebyeHuckel.A0 = (double)(poly["A0"] ?? 1.131);
                    db.DebyeHuckel.A1 = (double)(poly["A1"] ?? 1.335e-3);
                    db.DebyeHuckel.A2 = (double)(poly["A2"] ?? 1.164e-5);
                    db.DebyeHuckel.TRefK = (double)(poly["T_ref_K"] ?? 273.15);
                }
            }

            // species
            if (root["species"] is JObject speciesSection)
            {
                foreach (var kv in speciesSection.Properties())
                {
                    if (kv.Value is JObject spec)
                    {
                        // The property name becomes Formula, and the "formula" field that ToJson
                        // writes is never read back. r and q stay null whether the key is absent
                        // or holds JSON null.
                        db.Species.Add(new ExUNIQUACSpeciesEntry
                        {
                            Formula = kv.Name,
                            Name = (string)spec["name"] ?? "",
                            Type = (string)spec["type"] ?? "",
                            Charge = (int)(spec["charge"] ?? 0),
                            R = spec["r"]?.Type == JTokenType.Null ? (double? )null : (double?)spec["r"],
                            Q = spec["q"]?.Type == JTokenType.Null ? (double? )null : (double?)spec["q"],
                            Source = (string)spec["source"] ?? "",
                            Notes = (string)spec["notes"] ?? ""
                        });
                    }
                }
            }

            // interaction_parameters
            if (root["interaction_parameters"] is JObject paramSection)
            {
                foreach (var kv in paramSection.Properties())
                {
                    // Skip metadata keys
                    if (kv.Name.StartsWith("_")) continue;

                    // Key format: "species1|species2"
                    var parts = kv.Name.Split('|');
                    // A key must contain exactly one '|': "A | B" gives Species1 "A" and Species2
                    // "B" after trimming, while Key keeps the untrimmed name.
                    if (parts.Length != 2) continue;

                    if (kv.Value is JObject ip)
                    {
                        db.Interactions.Add(new ExUNIQUACInteractionEntry
                        {
                            Key = kv.Name,
                            Species1 = parts[0]. Trim(),
                            Species2 = parts[1].Trim(),
                            U0 = ip["u0"]?.Type == JTokenType.Null ? (double?)null : (double?)ip["u0"],
                            UT = ip["uT"]?.Type == JTokenType.Null ? (double? )null : (double?)ip["uT"],
                            Source = (string)ip["source"] ?? "",
                            Notes = (string)ip["notes"] ?? ""
                        });
                    }
                }
            }

            return db;
        }

        /// <summary>
        /// Writes the layout LoadFromJson reads, plus descriptive fields that loading ignores.
        /// Blank notes are written as JSON null, which loading turns into an empty string.
        /// </summary>
        public static string ToJson(ExUNIQUACDatabase db)
        {
            var root = new JObject();

            // _metadata
            root["_metadata"] = new JObject
            {
                ["model"] = "Extended UNIQUAC for Electrolyte Solutions",
                ["coordination_number_z"] = db.CoordinationNumber,
                ["debye_huckel"] = new JObject
                {
                    ["b"] = db.DebyeHuckel.B,
                    ["b_units"] = "(kg/mol)^0.5",
                    ["A_polynomial"] = new JObject
                    {
                        ["description"] = "A(T) = A0 + A1*(T-T_ref_K) + A2*(T-T_ref_K)^2, valid 240-540 K",
                        ["A0"] = db.DebyeHuckel.A0,
                        ["A1"] = db.DebyeHuckel.A1,
                        ["A2"] = db.DebyeHuckel.A2,
                        ["T_ref_K"] = db.DebyeHuckel.TRefK
                    }
                }
            };

            // species
            var speciesSec = new JObject();
            foreach (var s in db.Species)
            {
                // Assigned by Formula as the key, so of two species with the same formula only the
                // last is kept.
                speciesSec[s.Formula] = new JObject
                {
                    ["name"] = s.Name,
                    ["formula"] = s.Formula,
                    ["type"] = s.Type,
                    ["charge"] = s.Charge,
                    ["r"] = s.R.HasValue ? new JValue(s.R.Value) : JValue.CreateNull(),
                    ["q"] = s.Q.HasValue ? new JValue(s.Q.Value) : JValue.CreateNull(),
                    ["source"] = s.Source,
                    ["notes"] = string.IsNullOrWhiteSpace(s.Notes) ? (JToken)JValue.CreateNull() : s.Notes
                };
            }
            root["species"] = speciesSec;

            // interaction_parameters
            var paramSec = new JObject();
            paramSec["_description"] = "u_ij(T) = u0_ij + uT_ij * (T - 298.15), T in Kelvin. Parameters are symmetric. Keys are 'species1|species2'.";
            paramSec["_units"] = new JObject { ["u0"] = "K (energy/R)", ["uT"] = "dimensionless (K/K)" };
            foreach (var ip in db.Interactions)
            {
                // Keys are written as stored; one without exactly one '|', or one beginning with
                // an underscore, is dropped when the file is loaded again.
                paramSec[ip.Key] = new JObject
                {
                    ["u0"] = ip.U0.HasValue ? new JValue(ip.U0.Value) : JValue.CreateNull(),
                    ["uT"] = ip.UT.HasValue ? new JValue(ip.UT.Value) : JValue.CreateNull(),
                    ["source"] = ip.Source,
                    ["notes"] = string.IsNullOrWhiteSpace(ip.Notes) ? (JToken)JValue.CreateNull() : ip.Notes
                };
            }
            root["interaction_parameters"] = paramSec;

            return root.ToString(Newtonsoft.Json.Formatting.Indented);
        }
    }
}
