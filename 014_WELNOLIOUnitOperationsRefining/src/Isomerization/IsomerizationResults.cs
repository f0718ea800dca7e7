using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.Isomerization
{
    /// <summary>Mass flow, mass yield and contaminant levels of one isomerization product.</summary>
    public class IsomerizationProductResult
    {
        public string Name { get; set; }

        /// <summary>Mass flow (kg/s).</summary>
        public double MassFlow { get; set; }

        /// <summary>Mass yield on feed (fraction).</summary>
        public double MassYield { get; set; }

        public double SulfurWtPct { get; set; }
        public double NitrogenWtPct { get; set; }
    }

    /// <summary>Results of an isomerization calculation.</summary>
    public class IsomerizationResults
    {
        /// <summary>Feed mass (kg/s) and molar (mol/s) flow, temperature (K), pressure (Pa).</summary>
        public double FeedMassFlow { get; set; }
        public double FeedMolarFlow { get; set; }
        public double FeedTemperature { get; set; }
        public double FeedPressure { get; set; }

        public CutContaminants Inlet { get; set; } = new CutContaminants();
        public CutPNA FeedPNA { get; set; } = new CutPNA();

        public IsomerizationProductResult Isomerate { get; set; } = new IsomerizationProductResult { Name = "Isomerate" };
        public IsomerizationProductResult LightEnds { get; set; } = new IsomerizationProductResult { Name = "Light Ends" };

        public double FeedRON { get; set; }
        public double IsomerateRON { get; set; }

        /// <summary>Heater duty (W).</summary>
        public double HeaterDuty { get; set; }
    }
}
