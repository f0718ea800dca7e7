using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.Reformer
{
    /// <summary>
    /// Full set of results from a catalytic reformer calculation.
    /// </summary>
    public class ReformerResults
    {
        /// <summary>Total feed mass flow rate (kg/s).</summary>
        public double FeedMassFlow { get; set; }

        /// <summary>Total feed molar flow rate (mol/s).</summary>
        public double FeedMolarFlow { get; set; }

        /// <summary>Feed temperature (K).</summary>
        public double FeedTemperature { get; set; }

        /// <summary>Feed pressure (Pa).</summary>
        public double FeedPressure { get; set; }

        /// <summary>Estimated severity of the reformate, RON.</summary>
        public double SeverityRON { get; set; }

        /// <summary>Target reformate RON.</summary>
        public double ReformateRON { get; set; }

        /// <summary>Total net heater duty (W).</summary>
        public double HeaterDuty { get; set; }

        /// <summary>Feed contaminant summary (S and N).</summary>
        public CutContaminants Inlet { get; set; } = new CutContaminants();

        /// <summary>Feed PNA characterisation.</summary>
        public CutPNA FeedPNA { get; set; } = new CutPNA();

        /// <summary>Hydrogen product results.</summary>
        public ReformerProductResult H2 { get; set; } = new ReformerProductResult { Name = "H2" };

        /// <summary>Light ends product results.</summary>
        public ReformerProductResult LightEnds { get; set; } = new ReformerProductResult { Name = "Light Ends" };

        /// <summary>High-octane reformate product results.</summary>
        public ReformerProductResult Reformate { get; set; } = new ReformerProductResult { Name = "Reformate" };
    }
}
