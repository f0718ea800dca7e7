/*
 * Declares four small data types. Three pair a label string with one number, and CorrectionIndex
 * pairs a date with a value. Strings default to empty, numbers to zero and Date to
 * DateTime.MinValue, and none of the types has any behavior.
 */
using System;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Models
{
    public class CorrectionIndex
    {

        public DateTime Date { get; set; }

        public double Value { get; set; }

    }

    public class LocationFactor
    {

        public string Location { get; set; } = "";

        public string Sublocation { get; set; } = "";

        public double Factor { get; set; }

    }

    public class InstallationFactor
    {

        public string Equipment { get; set; } = "";

        public double Factor { get; set; }

    }

    public class MaterialCostFactor
    {

        public string Material { get; set; } = "";

        public double CorrectionFactor { get; set; }

    }

}
