// Stand-in for the host simulator: converts values between the unit strings of Units and SI.
using System;
using System.Collections.Generic;

namespace WELNOLIO.SharedClasses.SystemsOfUnits
{
    public class Converter
    {
        // unit -> (factor, offset): SI = value * factor + offset
        private static readonly Dictionary<string, double[]> table = new Dictionary<string, double[]>
        {
            // temperature and temperature difference
            { "K", new[] { 1.0, 0 } }, { "C", new[] { 1.0, 273.15 } }, { "F", new[] { 5.0 / 9, 459.67 * 5.0 / 9 } },
            { "R", new[] { 5.0 / 9, 0 } }, { "C.", new[] { 1.0, 0 } }, { "F.", new[] { 5.0 / 9, 0 } },
            // pressure
            { "Pa", new[] { 1.0, 0 } }, { "kPa", new[] { 1e3, 0 } }, { "MPa", new[] { 1e6, 0 } }, { "bar", new[] { 1e5, 0 } },
            { "mbar", new[] { 100.0, 0 } }, { "atm", new[] { 101325.0, 0 } }, { "psi", new[] { 6894.757293168, 0 } },
            { "mmHg", new[] { 133.322387415, 0 } }, { "kgf/cm2", new[] { 98066.5, 0 } },
            // flows
            { "kg/s", new[] { 1.0, 0 } }, { "kg/h", new[] { 1 / 3600.0, 0 } }, { "t/h", new[] { 1 / 3.6, 0 } }, { "g/s", new[] { 1e-3, 0 } },
            { "lb/h", new[] { 0.45359237 / 3600, 0 } }, { "lb/s", new[] { 0.45359237, 0 } }, { "lbm/h", new[] { 0.45359237 / 3600, 0 } },
            { "mol/s", new[] { 1.0, 0 } }, { "kmol/h", new[] { 1000 / 3600.0, 0 } }, { "mol/h", new[] { 1 / 3600.0, 0 } },
            { "kmol/s", new[] { 1000.0, 0 } }, { "lbmol/h", new[] { 453.59237 / 3600, 0 } },
            { "m3/s", new[] { 1.0, 0 } }, { "m3/h", new[] { 1 / 3600.0, 0 } }, { "m3/d", new[] { 1 / 86400.0, 0 } },
            { "L/s", new[] { 1e-3, 0 } }, { "ft3/s", new[] { 0.028316846592, 0 } },
            // mass, density, molar mass, concentration
            { "kg", new[] { 1.0, 0 } }, { "g", new[] { 1e-3, 0 } }, { "t", new[] { 1000.0, 0 } }, { "lb", new[] { 0.45359237, 0 } },
            { "kg/m3", new[] { 1.0, 0 } }, { "g/cm3", new[] { 1000.0, 0 } }, { "lb/ft3", new[] { 16.018463374, 0 } },
            { "kg/kmol", new[] { 1.0, 0 } }, { "g/mol", new[] { 1.0, 0 } }, { "lb/lbmol", new[] { 1.0, 0 } },
            { "mol/m3", new[] { 1.0, 0 } }, { "kmol/m3", new[] { 1000.0, 0 } }, { "mol/L", new[] { 1000.0, 0 } },
            { "lbmol/ft3", new[] { 16018.463374, 0 } },
            // lengths, areas, volumes, velocity, time
            { "m", new[] { 1.0, 0 } }, { "cm", new[] { 0.01, 0 } }, { "mm", new[] { 1e-3, 0 } }, { "km", new[] { 1e3, 0 } },
            { "in", new[] { 0.0254, 0 } }, { "ft", new[] { 0.3048, 0 } },
            { "m2", new[] { 1.0, 0 } }, { "cm2", new[] { 1e-4, 0 } }, { "ft2", new[] { 0.09290304, 0 } },
            { "m3", new[] { 1.0, 0 } }, { "L", new[] { 1e-3, 0 } }, { "ft3", new[] { 0.028316846592, 0 } },
            { "m/s", new[] { 1.0, 0 } }, { "ft/s", new[] { 0.3048, 0 } },
            { "s", new[] { 1.0, 0 } }, { "min", new[] { 60.0, 0 } }, { "h", new[] { 3600.0, 0 } }, { "d", new[] { 86400.0, 0 } },
            // energy flows, enthalpies, entropies, heat capacities (SI: kW, kJ/kg, kJ/[kg.K])
            { "kW", new[] { 1.0, 0 } }, { "W", new[] { 1e-3, 0 } }, { "MW", new[] { 1e3, 0 } },
            { "BTU/h", new[] { 1.05505585262 / 3600, 0 } }, { "kcal/h", new[] { 4.1868 / 3600, 0 } },
            { "kJ/kg", new[] { 1.0, 0 } }, { "J/kg", new[] { 1e-3, 0 } }, { "BTU/lb", new[] { 2.326, 0 } }, { "kcal/kg", new[] { 4.1868, 0 } },
            { "kJ/[kg.K]", new[] { 1.0, 0 } }, { "J/[kg.K]", new[] { 1e-3, 0 } }, { "BTU/[lb.R]", new[] { 4.1868, 0 } },
            { "kJ/kmol", new[] { 1.0, 0 } }, { "BTU/lbmol", new[] { 2.326, 0 } },
            { "kJ/[kmol.K]", new[] { 1.0, 0 } }, { "BTU/[lbmol.R]", new[] { 4.1868, 0 } },
            // heat transfer
            { "W/[m2.K]", new[] { 1.0, 0 } }, { "kW/[m2.K]", new[] { 1e3, 0 } }, { "BTU/[ft2.h.R]", new[] { 5.678263337, 0 } },
            { "K.m2/W", new[] { 1.0, 0 } }, { "ft2.h.R/BTU", new[] { 1 / 5.678263337, 0 } },
            { "W/[m.K]", new[] { 1.0, 0 } }, { "BTU/[ft.h.R]", new[] { 1.730734666, 0 } },
            // viscosity
            { "Pa.s", new[] { 1.0, 0 } }, { "cP", new[] { 1e-3, 0 } }, { "mPa.s", new[] { 1e-3, 0 } },
            // dimensionless
            { "", new[] { 1.0, 0 } }, { "%", new[] { 1.0, 0 } },
        };

        private static double[] Lookup(string unit)
        {
            double[] f;
            if (unit == null || !table.TryGetValue(unit.Trim(), out f)) throw new ArgumentException("Unknown unit: " + unit);
            return f;
        }

        public static double ConvertToSI(string unit, double value)
        {
            var f = Lookup(unit);
            return value * f[0] + f[1];
        }

        public static double ConvertFromSI(string unit, double value)
        {
            var f = Lookup(unit);
            return (value - f[1]) / f[0];
        }
    }
}
