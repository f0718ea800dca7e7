/*
 * Holds per-species data and the binary interaction parameters between species. Parameters are
 * keyed by an index pair that is stored once per unordered pair. Each value is evaluated as a
 * linear function of temperature around 298.15 K.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace ExtendedUNIQUAC
{
    /// <summary>
    /// Represents a chemical species used in the UNIQUAC model.
    /// </summary>
    public class Species
    {
        public string Name { get; }
        public SpeciesType Type { get; }
        public double Charge { get; }
        public double R { get; }
        public double Q { get; }

        public Species(string name, SpeciesType type, double charge, double r, double q)
        {
            Name = name;
            Type = type;
            Charge = charge;
            R = r;
            Q = q;
        }
    }

    /// <summary>
    /// Binary interaction parameters with linear temperature dependency.
    /// U_ij(T) = u0 + uT * (T - 298.15)
    /// Stored symmetrically: set(i,j) == set(j,i)
    /// </summary>
    public class InteractionParameters
    {
        private readonly Dictionary<(int, int), (double u0, double uT)> _data
            = new Dictionary<(int, int), (double, double)>();

        public void Set(int i, int j, double u0, double uT)
        {
            // Ordering the key as (min, max) makes Set(3,1) and Set(1,3) write the same entry. A
            // later call for the same pair overwrites the earlier one.
            _data[(Math.Min(i, j), Math.Max(i, j))] = (u0, uT);
        }

        public (double u0, double uT) Get(int i, int j)
        {
            var key = (Math.Min(i, j), Math.Max(i, j));
            // A pair that was never set yields (0, 0), so U returns 0 at any temperature.
            return _data.TryGetValue(key, out var val) ? val : (0.0, 0.0);
        }

        public double U(int i, int j, double T)
        {
            var (u0, uT) = Get(i, j);
            // Example: u0 = 100 and uT = 0.5 at T = 308.15 give 100 + 0.5 × 10 = 105.
            return u0 + uT * (T - 298.15);
        }
    }
}
