namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger
{
    /// <summary>
    /// Delaware method correction factors per Serth & Ganapathy.
    /// </summary>
    public struct JFactors
    {
        public double Jc;   // window flow correction
        public double Jl;   // leakage correction
        public double Jb;   // bypass correction
        public double Js;   // unequal end baffle spacing
        public double Jr;   // laminar flow adverse temperature gradient

        /// <summary>
        /// A default struct has all zeros, so Product is 0. Jc alone can exceed 1, up to 1.27 at Fc
        /// = 1.
        /// </summary>
        public double Product => Jc * Jl * Jb * Js * Jr;
    }
}
