/*
 * Gathers one run's outputs: contaminants before and after, feed state, conversions, amounts
 * removed, hydrogen use, products and rate constants. The three object properties start as new
 * empty instances, so they are not null unless reassigned, and every number starts at zero.
 */
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.HDS
{
    public class HDSResults
    {
        public CutContaminants Inlet { get; set; } = new CutContaminants();
        public CutContaminants Outlet { get; set; } = new CutContaminants();
        public CutPNA FeedPNA { get; set; } = new CutPNA();
        public double FeedMassFlow { get; set; }
        public double FeedMolarFlow { get; set; }
        public double FeedTemperature { get; set; }
        public double FeedPressure { get; set; }
        public double SulfurConversion { get; set; }
        public double NitrogenConversion { get; set; }
        public double MercaptanConversion { get; set; }
        public double SulfurRemovedKgPerS { get; set; }
        public double NitrogenRemovedKgPerS { get; set; }
        /// <summary>
        /// Hydrogen use is kept in both moles and kilograms; nothing here keeps the two in step.
        /// </summary>
        public double H2ConsumptionMolPerS { get; set; }
        public double H2ConsumptionKgPerS { get; set; }
        public double H2SProducedMolPerS { get; set; }
        public double NH3ProducedMolPerS { get; set; }
        public double RateConstantS { get; set; }
        public double RateConstantN { get; set; }
        public double ResidenceTimeHours { get; set; }
    }
}
