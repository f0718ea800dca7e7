namespace WELNOLIO.Extensions.LifeCycleAssessment.Models
{
    public enum InventoryFlowType
    {
        /// <summary>
        /// Only RawMaterial, Waste, DirectEmission and the three utility types contribute impacts;
        /// Product always contributes zero.
        /// </summary>
        RawMaterial,       // material input from stream
        Product,           // target product
        Waste,             // stack / purge sink emissions
        Electricity,       // power from unit
        Heating,           // steam / heat duty
        Cooling,           // cooling water / refrigeration
        DirectEmission,    // stack point sources
    }

    public class InventoryItem
    {
        public string Name { get; set; }
        public string CAS { get; set; }
        public InventoryFlowType FlowType { get; set; }
        public double FlowRate { get; set; }
        /// <summary>
        /// The quantity that is multiplied by the factors, in kg for materials or kWh for
        /// utilities.
        /// </summary>
        public double AnnualAmount { get; set; }
        public string SourceUnitOp { get; set; }
        public EmissionFactor MatchedFactor { get; set; }
    }
}
