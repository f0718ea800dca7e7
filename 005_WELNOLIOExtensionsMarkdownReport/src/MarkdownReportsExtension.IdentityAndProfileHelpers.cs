/*
 * Gives the extension its identity properties and static helpers that print SI values with unit
 * labels and map length and elevation onto a fixed plot area. Each helper reads a ProfileContext,
 * which must be filled before use.
 */
using System;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics;
using WELNOLIO.UnitOperations;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.Extensions.MarkdownReports
{
    public partial class MarkdownReportsExtension : IUnitOperationExtension
    {
        public string Name { get; set; } = "Markdown Reports";
        public string Description { get; set; } = "Generates detailed reports in markdown format";
        public string Author { get; set; } = "Alex Sample";
        public string Website { get; set; } = "https://reports.example";

        public MarkdownReportsExtension()
        {
        }

        /// <summary>
        /// nx and ny are parallel arrays read at the same index.
        /// </summary>
        private sealed class ProfileContext
        {
            public IUnitsOfMeasure su;
            public double totalLength;
            public double minElev;
            public double elevRange;
            public double[] nx;
            public double[] ny;
        }

        static string Tv(ProfileContext r, double v)
        {
            // NaN and an exact zero both print as an em dash.
            if (double.IsNaN(v) || v == 0.0) return "—";
            return Converter.ConvertFromSI(r.su.temperature, v).ToString(_nf, _ci) + "\u00A0" + r.su.temperature;
        }
        static string Pv(ProfileContext r, double v)
        {
            if (double.IsNaN(v) || v == 0.0) return "—";
            return Converter.ConvertFromSI(r.su.pressure, v).ToString(_nf, _ci) + "\u00A0" + r.su.pressure;
        }
        /// <summary>
        /// Unlike Tv and Pv, zero and NaN are printed here, not replaced.
        /// </summary>
        static string Lv(ProfileContext r, double v) =>
            Converter.ConvertFromSI(r.su.distance, v).ToString(_cf, _ci) + "\u00A0" + r.su.distance;
        static string Dv(ProfileContext r, double v) =>
            Converter.ConvertFromSI(r.su.diameter, v).ToString(_nf, _ci) + "\u00A0" + r.su.diameter;

        /// <summary>
        /// Maps length onto x from 90 to 610, so half the total length gives 350. A zero total
        /// places every point at 350.
        /// </summary>
        static double Xv(ProfileContext r, double len) =>
            90.0 + (r.totalLength > 0.0 ? len / r.totalLength * 520.0 : 260.0);
        /// <summary>
        /// minElev maps to y 305 and minElev plus elevRange maps to 90, so higher points sit nearer
        /// the top.
        /// </summary>
        static double Yv(ProfileContext r, double elev) =>
            305.0 - (elev - r.minElev) / r.elevRange * 215.0;
        /// <summary>
        /// Unit normal of the segment from point i to point i+1, turned a quarter turn: dx 3 and dy
        /// 4 give h 5 and the normal (-0.8, 0.6). A segment shorter than 0.001 gives (0, 1).
        /// </summary>
        static (double, double) Normal(ProfileContext r, int i)
        {
            double dx = r.nx[i + 1] - r.nx[i];
            double dy = r.ny[i + 1] - r.ny[i];
            double h = Math.Sqrt(dx * dx + dy * dy);
            if (h < 0.001) return (0.0, 1.0);
            return (-dy / h, dx / h);
        }
        static string PointAt(ProfileContext r, int i) =>
            string.Format(_ci, "{0:F1},{1:F1}", r.nx[i], r.ny[i]);
    }
}
