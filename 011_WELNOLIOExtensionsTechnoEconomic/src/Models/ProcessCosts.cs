/*
 * Declares two plain data records with no behavior. ProcessCost pairs a process and licensor with
 * a lower and upper size bound and a units label. EstimationFactors gives each item three separate
 * factors, each zero until set.
 */
namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Models
{
    public class ProcessCost
    {

        public string Process { get; set; } = "";

        public string Licensor { get; set; } = "";

        public double SizeLower { get; set; }

        public double SizeUpper { get; set; }

        public string Units { get; set; } = "";

        public double A { get; set; }

        public double N { get; set; }

    }

    public class EstimationFactors
    {

        public string Item { get; set; } = "";

        public string Description { get; set; } = "";

        public double FactorFluids { get; set; }

        public double FactorMixed { get; set; }

        public double FactorSolids { get; set; }

    }

}
