namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger
{
    /// <summary>
    /// Calculated geometric parameters for the shell and tube bundle.
    /// </summary>
    public class DerivedGeometry
    {
        /// <summary>
        /// Outer tube limit diameter (OTL), m
        /// </summary>
        public double Dotl;

        /// <summary>
        /// Diameter of the circle through the centres of the outermost tubes, m
        /// </summary>
        public double Dctl;

        /// <summary>
        /// Shell-side crossflow area at the shell centerline, m²
        /// </summary>
        public double Sm;

        /// <summary>
        /// Shell-to-baffle leakage area, m²
        /// </summary>
        public double Asb;

        /// <summary>
        /// Calculated tube to baffle leakage area, m²
        /// </summary>
        public double Atb;

        /// <summary>
        /// Baffle window area, m²
        /// </summary>
        public double Aw;

        /// <summary>
        /// Number of baffle plates, -
        /// </summary>
        public int Nb;

        /// <summary>
        /// Fraction of tubes in the crossflow section, -
        /// </summary>
        public double Fc;

        /// <summary>
        /// Effective number of crossflow tube rows, -
        /// </summary>
        public int Ncl;

        /// <summary>
        /// Effective number of tube rows in the window section along the baffle cut dimension, -
        /// </summary>
        public int Ntw;

        /// <summary>
        /// Number of tubes in the window section, -
        /// </summary>
        public int NtubesWindow;

        /// <summary>
        /// Bypass area fraction of the crossflow area, -
        /// </summary>
        public double Fsbp;

        /// <summary>
        /// Total heat transfer area, m²
        /// </summary>
        public double AreaTotal;

        /// <summary>
        /// AreaTotal divided by the increment count given to ComputeDerivedGeometry. A count of
        /// zero makes this infinite, and a negative count makes it negative.
        /// </summary>
        public double AreaPerIncrement;
    }
}
