/*
 * Holds the outcome of an ion-exchange calculation, a unit-level summary plus one row per ion, and
 * renders it as a fixed-width text report. Summary values start as NaN, and GenerateReport prints
 * a line only for those that have been set. It then adds a table of IonResults when the list is
 * non-null and non-empty.
 */
using System.Collections.Generic;
using System.Text;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    public class IonExchangeResult
    {
        public string IonName { get; set; }

        public int Charge { get; set; }

        public double FeedConcentration { get; set; }

        public double EffluentConcentration { get; set; }

        public double ResinEquivFraction { get; set; }

        public double SolutionEquivFraction { get; set; }

        public double RemovalEfficiency { get; set; }
    }

    public class IonExchangeResults
    {
        /// <summary>
        /// NaN means not computed, and GenerateReport leaves out any summary line that still holds
        /// it.
        /// </summary>
        public double EffluentMolarFlow { get; set; } = double.NaN;

        public double EffluentTotalHardness { get; set; } = double.NaN;

        public double FeedTotalHardness { get; set; } = double.NaN;

        public double ResinSaturationFraction { get; set; } = double.NaN;

        public double BedVolumesToBreakthrough { get; set; } = double.NaN;

        public List<IonExchangeResult> IonResults { get; set; } = new List<IonExchangeResult>();

        public string GenerateReport()
        {
            var sb = new StringBuilder();

            sb.AppendLine("=== Ion Exchange Unit Results ===");
            sb.AppendLine();

            if (!double.IsNaN(EffluentMolarFlow))
                sb.AppendLine($"  Effluent molar flow        : {EffluentMolarFlow:G4} mol/s");

            if (!double.IsNaN(FeedTotalHardness))
                sb.AppendLine($"  Feed total hardness        : {FeedTotalHardness:F1} mg/L as CaCO₃");

            if (!double.IsNaN(EffluentTotalHardness))
                sb.AppendLine($"  Effluent total hardness    : {EffluentTotalHardness:F1} mg/L as CaCO₃");

            // The value is multiplied by 100 here, so it is kept as a fraction. RemovalEfficiency
            // in the table is printed unscaled under Removal%.
            if (!double.IsNaN(ResinSaturationFraction))
                sb.AppendLine($"  Resin saturation           : {ResinSaturationFraction * 100:F1} %");

            if (!double.IsNaN(BedVolumesToBreakthrough))
                sb.AppendLine($"  Bed volumes to breakthrough: {BedVolumesToBreakthrough:F0} BV");

            if (IonResults != null && IonResults.Count > 0)
            {
                sb.AppendLine();
                // The header widths 12, 6, 12, 12, 10, 10, 10 match the alignment specifiers in
                // each row below, so the columns line up.
                sb.AppendLine($"  {"Ion",-12} {"Charge",6} {"Feed[meq/L]",12} {"Eff[meq/L]",12} {"x_resin",10} {"y_soln",10} {"Removal%",10}");
                sb.AppendLine("  " + new string('-', 74));

                // Rows appear in list order, and a null IonName prints as padding blanks.
                foreach (var r in IonResults)
                {
                    sb.AppendLine(
                        $"  {r.IonName,-12} {r.Charge,6} " +
                        $"{r.FeedConcentration,12:F4} " +
                        $"{r.EffluentConcentration,12:F4} " +
                        $"{r.ResinEquivFraction,10:F4} " +
                        $"{r.SolutionEquivFraction,10:F4} " +
                        $"{r.RemovalEfficiency,10:F1}");
                }
            }

            return sb.ToString();
        }
    }
}
