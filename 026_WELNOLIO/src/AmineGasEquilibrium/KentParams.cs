using System;

namespace AmineGasEquilibrium
{
    /// <summary>Kent–Eisenberg equilibrium-constant parameters for a single reaction step.</summary>
    internal record KentParams(double A, double B, double C = 0.0)
    {
        /// <summary>Evaluate the Kent–Eisenberg correlation at temperature T [K].</summary>
        public double Calc(double T) => Math.Exp(A / T + B + C * Math.Log(T));
    }
}
