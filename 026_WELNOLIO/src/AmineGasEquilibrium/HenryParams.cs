using System;

namespace AmineGasEquilibrium
{
    /// <summary>
    /// Henry's law constant parameters.
    /// H(T) = H0 · exp(−ΔH_R · (1/T − 1/T_ref)), T_ref = 298.15 K.
    /// </summary>
    internal record HenryParams(double H0_bar_Lmol, double dH_R)
    {
        /// <summary>
        /// At T = 298.15 K the exponent is zero, so H equals H0.
        /// </summary>
        public double Calc(double T) =>
            H0_bar_Lmol * Math.Exp(-dH_R * (1.0 / T - 1.0 / 298.15));
    }
}
