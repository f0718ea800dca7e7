namespace WELNOLIO.Extensions.LifeCycleAssessment.Models
{
    public class EmissionFactor
    {
        /// <summary>
        /// Values are per unit of flow: kg for materials, kWh for utilities.
        /// </summary>
        public string Name { get; set; }
        public string CAS { get; set; }
        public double GWP { get; set; }   // kg CO2-eq / kg
        public double AP { get; set; }    // kg SO2-eq / kg
        public double EP { get; set; }    // kg PO4-eq / kg
        public double ODP { get; set; }   // kg CFC-11-eq / kg
        public double POCP { get; set; }  // kg C2H4-eq / kg
        public double HTP { get; set; }   // kg DCB-eq / kg
        public double ADP { get; set; }   // MJ / kg
        public string Source { get; set; }
    }
}
