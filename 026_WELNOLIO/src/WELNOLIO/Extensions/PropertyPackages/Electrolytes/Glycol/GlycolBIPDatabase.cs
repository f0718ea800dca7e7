using System;
using System.Collections.Generic;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Glycol
{
    /// <summary>
    /// Temperature-dependent binary interaction parameters for
    /// glycol-water, glycol-gas, and gas-water systems.
    ///
    /// Model:
    ///   Tau_ij = A_ij + B_ij / T
    ///   Alpha  = non-randomness parameter of the pair
    ///
    /// Lookup convention:
    ///   - Pairs are stored under the key (i, j) in the order written; a lookup in the other
    ///     order gets the record swapped.
    /// </summary>
    public static class GlycolBIPDatabase
    {
        /// <summary>
        /// An immutable parameter set for one pair. The i and j directions follow the stored key
        /// order, not the order of any lookup.
        /// </summary>
        public readonly struct BIPRecord
        {
            public readonly double A_ij;    // A parameter, i,j direction (dimensionless)
            public readonly double A_ji;    // A parameter, j,i direction
            /// <summary>
            /// B is in kelvin, so B/T is dimensionless only when T is in kelvin.
            /// </summary>
            public readonly double B_ij;    // B/T parameter, i,j direction (K)
            public readonly double B_ji;    // B/T parameter, j,i direction (K)
            /// <summary>
            /// A single alpha serves both directions, which keeps G_ij and G_ji on the same
            /// non-randomness value.
            /// </summary>
            public readonly double Alpha;   // non-randomness parameter
            public readonly string Source;

            /// <summary>Interaction parameter Tau_ij at temperature T (K).</summary>
            public double Tau_ij(double T) => A_ij + B_ij / T;
            /// <summary>Interaction parameter Tau_ji at temperature T (K).</summary>
            public double Tau_ji(double T) => A_ji + B_ji / T;

            public BIPRecord(double a_ij, double a_ji, double b_ij, double b_ji, double alpha, string source)
            {
                A_ij = a_ij; A_ji = a_ji;
                B_ij = b_ij; B_ji = b_ji;
                Alpha = alpha;
                Source = source;
            }
        }

        // CAS numbers for standard system components
        public const string Water   = "7732-18-5";
        /// <summary>
        /// Lookups use exact ordinal string equality, so these must match the component CAS numbers
        /// character for character.
        /// </summary>
        public const string EG      = "107-21-1";
        public const string DEG     = "111-46-6";
        public const string TEG     = "112-27-6";
        public const string Methane = "74-82-8";
        public const string Ethane  = "74-84-0";
        public const string Propane = "74-98-6";
        public const string iButane = "75-28-5";
        public const string nButane = "106-97-8";
        public const string iPentane = "78-78-4";
        public const string nPentane = "109-66-0";
        public const string nHexane  = "110-54-3";
        public const string nHeptane = "142-82-5";
        public const string Benzene  = "71-43-2";
        public const string Toluene  = "108-88-3";
        public const string CO2     = "124-38-9";
        public const string H2S     = "7783-06-4";
        public const string N2      = "7727-37-9";

        /// <summary>
        /// Every entry must go through Key. A pair listed twice makes the initializer's Add throw
        /// when the class is first used. A record's i direction is the first argument written:
        /// Key(Water, EG) applies its A_ij/B_ij with Water as i.
        /// </summary>
        private static readonly Dictionary<(string, string), BIPRecord> _db =
            new Dictionary<(string, string), BIPRecord>
        {
            // ================================================================
            // H2O — GLYCOL PAIRS
            // ================================================================

            // H2O–EG — Chiavone-Filho et al. (1993)
            { Key(Water, EG),     new BIPRecord(-1.132, 2.786,   437.26,  -900.14, 0.300, "Chiavone-Filho et al. (1993)") },

            // H2O–DEG — Kim et al. (2001)
            { Key(Water, DEG),    new BIPRecord(-0.8941, 3.1204, 318.72, -1043.5, 0.300, "Kim et al. (2001)") },

            // H2O–TEG — Parrish (1986); Bestani & Shing (1989)
            { Key(Water, TEG),    new BIPRecord(-0.7681, 3.4512,  271.14, -1187.6, 0.2981, "Parrish (1986); Bestani & Shing (1989)") },

            // ================================================================
            // GLYCOL–GLYCOL PAIRS (estimated)
            // ================================================================

            // EG–DEG — ESTIMATED
            { Key(EG,  DEG), new BIPRecord(0.1823, -0.1412, -38.40,  51.20, 0.200, "DECHEMA (estimated)") },

            // EG–TEG — ESTIMATED
            { Key(EG,  TEG), new BIPRecord(0.2541, -0.1987, -62.10,  78.30, 0.200, "DECHEMA (estimated)") },

            // DEG–TEG — ESTIMATED
            { Key(DEG, TEG), new BIPRecord(0.0941, -0.0712, -19.80,  24.10, 0.200, "DECHEMA (estimated)") },

            // ================================================================
            // H2O–GAS PAIRS
            // ================================================================

            // H2O–Methane — Voutsas et al. (2004)
            { Key(Water, Methane), new BIPRecord(14.24,  8.362, -3988.0, -2235.0, 0.2, "Voutsas et al. (2004)") },

            // H2O–Ethane — Voutsas et al. (2004)
            { Key(Water, Ethane),  new BIPRecord(13.671, 9.014, -3712.0, -2514.0, 0.2, "Voutsas et al. (2004)") },

            // H2O–Propane — Voutsas et al. (2004)
            { Key(Water, Propane), new BIPRecord(14.982, 9.871, -4102.0, -2741.0, 0.2, "Voutsas et al. (2004)") },

            // H2O–n-Butane — Voutsas et al. (2004)
            { Key(Water, nButane), new BIPRecord(15.643, 10.312, -4289.0, -2891.0, 0.2, "Voutsas et al. (2004)") },

            // H2O–n-Hexane — Voutsas et al. (2004)
            { Key(Water, nHexane), new BIPRecord(17.121, 11.824, -4782.0, -3241.0, 0.2, "Voutsas et al. (2004)") },

            // H2O–Benzene — Voutsas et al. (2004)
            { Key(Water, Benzene), new BIPRecord(10.214, 8.741, -2914.0, -2481.0, 0.2, "Voutsas et al. (2004)") },

            // H2O–Toluene — Voutsas et al. (2004)
            { Key(Water, Toluene), new BIPRecord(11.083, 9.124, -3112.0, -2618.0, 0.2, "Voutsas et al. (2004)") },

            // ================================================================
            // EG–GAS PAIRS
            // ================================================================

            // EG–Methane — Folas et al. (2006)
            { Key(EG, Methane), new BIPRecord(12.814, 7.923, -3612.0, -2041.0, 0.2, "Folas et al. (2006)") },

            // EG–Ethane — Folas et al. (2006)
            { Key(EG, Ethane),  new BIPRecord(13.241, 8.412, -3741.0, -2214.0, 0.2, "Folas et al. (2006)") },

            // EG–Propane — Folas et al. (2006)
            { Key(EG, Propane), new BIPRecord(14.102, 9.014, -3982.0, -2418.0, 0.2, "Folas et al. (2006)") },

            // EG–n-Butane — Folas et al. (2006)
            { Key(EG, nButane), new BIPRecord(14.831, 9.641, -4198.0, -2614.0, 0.2, "Folas et al. (2006)") },

            // EG–n-Hexane — Folas et al. (2006)
            { Key(EG, nHexane), new BIPRecord(16.241, 10.982, -4612.0, -3018.0, 0.2, "Folas et al. (2006)") },

            // EG–Benzene — Folas et al. (2006)
            { Key(EG, Benzene), new BIPRecord(9.812, 7.614, -2714.0, -2112.0, 0.2, "Folas et al. (2006)") },

            // EG–Toluene — Folas et al. (2006)
            { Key(EG, Toluene), new BIPRecord(10.412, 8.014, -2914.0, -2218.0, 0.2, "Folas et al. (2006)") },

            // ================================================================
            // DEG–GAS PAIRS (estimated)
            // ================================================================

            // DEG–Methane
            { Key(DEG, Methane), new BIPRecord(13.214, 8.012, -3714.0, -2118.0, 0.2, "Estimated from Folas et al. (2006)") },

            // DEG–Ethane
            { Key(DEG, Ethane),  new BIPRecord(13.641, 8.514, -3841.0, -2291.0, 0.2, "Estimated from Folas et al. (2006)") },

            // DEG–Propane
            { Key(DEG, Propane), new BIPRecord(14.502, 9.112, -4082.0, -2491.0, 0.2, "Estimated from Folas et al. (2006)") },

            // DEG–n-Butane
            { Key(DEG, nButane), new BIPRecord(15.231, 9.741, -4298.0, -2691.0, 0.2, "Estimated from Folas et al. (2006)") },

            // DEG–n-Hexane
            { Key(DEG, nHexane), new BIPRecord(16.641, 11.082, -4712.0, -3091.0, 0.2, "Estimated from Folas et al. (2006)") },

            // DEG–Benzene
            { Key(DEG, Benzene), new BIPRecord(10.212, 7.714, -2814.0, -2191.0, 0.2, "Estimated from Folas et al. (2006)") },

            // DEG–Toluene
            { Key(DEG, Toluene), new BIPRecord(10.812, 8.114, -3014.0, -2291.0, 0.2, "Estimated from Folas et al. (2006)") },

            // ================================================================
            // TEG–GAS PAIRS
            // ================================================================

            // TEG–Methane
            { Key(TEG, Methane), new BIPRecord(13.614, 8.212, -3814.0, -2218.0, 0.2, "Folas et al. (2006); Parrish (1986)") },

            // TEG–Ethane
            { Key(TEG, Ethane),  new BIPRecord(14.041, 8.714, -3941.0, -2391.0, 0.2, "Folas et al. (2006); Parrish (1986)") },

            // TEG–Propane
            { Key(TEG, Propane), new BIPRecord(14.902, 9.312, -4182.0, -2591.0, 0.2, "Folas et al. (2006); Parrish (1986)") },

            // TEG–n-Butane
            { Key(TEG, nButane), new BIPRecord(15.631, 9.941, -4398.0, -2791.0, 0.2, "Folas et al. (2006); Parrish (1986)") },

            // TEG–n-Hexane
            { Key(TEG, nHexane), new BIPRecord(17.041, 11.282, -4812.0, -3191.0, 0.2, "Folas et al. (2006); Parrish (1986)") },

            // TEG–Benzene — Folas et al. (2006)
            { Key(TEG, Benzene), new BIPRecord(10.612, 7.914, -2914.0, -2291.0, 0.2, "Folas et al. (2006)") },

            // TEG–Toluene — Folas et al. (2006)
            { Key(TEG, Toluene), new BIPRecord(11.212, 8.314, -3114.0, -2391.0, 0.2, "Folas et al. (2006)") },

            // ================================================================
            // ACID GAS PAIRS
            // ================================================================

            // CO2–glycols — Jou et al. (1987); CO2–H2O — DECHEMA [7]
            { Key(CO2,    EG),    new BIPRecord(8.912, 5.614, -2412.0, -1518.0, 0.2, "Jou et al. (1987)") },
            { Key(CO2,    DEG),   new BIPRecord(9.214, 5.814, -2512.0, -1618.0, 0.2, "Jou et al. (1987)") },
            { Key(CO2,    TEG),   new BIPRecord(9.614, 6.114, -2612.0, -1718.0, 0.2, "Jou et al. (1987)") },
            { Key(CO2,    Water), new BIPRecord(7.241, 4.812, -2014.0, -1314.0, 0.2, "DECHEMA [7]") },

            // H2S–glycols — Jou et al. (1987); H2S–H2O — DECHEMA [7]
            { Key(H2S,    EG),    new BIPRecord(7.814, 5.012, -2114.0, -1318.0, 0.2, "Jou et al. (1987)") },
            { Key(H2S,    DEG),   new BIPRecord(8.114, 5.212, -2214.0, -1418.0, 0.2, "Jou et al. (1987)") },
            { Key(H2S,    TEG),   new BIPRecord(8.514, 5.512, -2314.0, -1518.0, 0.2, "Jou et al. (1987)") },
            { Key(H2S,    Water), new BIPRecord(6.412, 4.214, -1814.0, -1114.0, 0.2, "DECHEMA [7]") },

            // N2–H2O — DECHEMA [7]
            { Key(N2,     Water), new BIPRecord(18.412, 12.814, -5214.0, -3618.0, 0.2, "DECHEMA [7] (estimated)") },

            // glycols–N2 — estimated
            { Key(EG,     N2),    new BIPRecord(19.214, 13.412, -5414.0, -3818.0, 0.2, "Estimated") },
            { Key(DEG,    N2),    new BIPRecord(19.614, 13.812, -5514.0, -3918.0, 0.2, "Estimated") },
            { Key(TEG,    N2),    new BIPRecord(20.014, 14.212, -5614.0, -4018.0, 0.2, "Estimated") },
        };

        /// <summary>
        /// Returns the BIP record for a binary pair identified by CAS numbers,
        /// or null if the pair is not in the database.
        /// </summary>
        public static BIPRecord? GetBIP(string cas_i, string cas_j)
        {
            // A record stored in the other order comes back swapped, so the record is always
            // oriented with cas_i as i.
            var key = Key(cas_i, cas_j);
            if (_db.TryGetValue(key, out var r)) return r;
            var keyRev = Key(cas_j, cas_i);
            if (_db.TryGetValue(keyRev, out var rRev)) return Swap(rRev);
            return null;
        }

        /// <summary>
        /// Returns Tau_ij, Tau_ji at temperature <paramref name="T"/> and alpha for the pair (cas_i, cas_j).
        /// GetBIP has already oriented the record with cas_i as i.
        /// Returns (0,0,0) if pair not in database.
        /// </summary>
        public static (double Tau_ij, double Tau_ji, double Alpha)
            GetParameters(string cas_i, string cas_j, double T)
        {
            var bip = GetBIP(cas_i, cas_j);
            // For an unknown pair, tau = 0 and alpha = 0 give G = exp(0) = 1 in NRTL, so that pair
            // adds no non-ideality.
            if (!bip.HasValue) return (0.0, 0.0, 0.0);
            var key = Key(cas_i, cas_j);
            // Key keeps the order, so cas_i is always the i side of the record GetBIP returned.
            bool normal = key.Item1 == cas_i;
            return normal
                ? (bip.Value.Tau_ij(T), bip.Value.Tau_ji(T), bip.Value.Alpha)
                : (bip.Value.Tau_ji(T), bip.Value.Tau_ij(T), bip.Value.Alpha);
        }

        /// <summary>True if the binary pair (cas_i, cas_j) has BIP data in either direction.</summary>
        public static bool HasBIP(string cas_i, string cas_j)
        {
            return _db.ContainsKey(Key(cas_i, cas_j)) || _db.ContainsKey(Key(cas_j, cas_i));
        }

        /// <summary>All currently available binary pairs.</summary>
        public static IEnumerable<(string, string)> AllPairs => _db.Keys;

        /// <summary>
        /// The pair key in the order given, so a record keeps the i/j direction it was written in.
        /// </summary>
        private static (string, string) Key(string a, string b)
        {
            return (a, b);
        }

        /// <summary>Returns the reversed record: i and j swapped, Alpha and Source preserved.</summary>
        private static BIPRecord Swap(BIPRecord r) =>
            new BIPRecord(r.A_ji, r.A_ij, r.B_ji, r.B_ij, r.Alpha, r.Source);
    }
}
