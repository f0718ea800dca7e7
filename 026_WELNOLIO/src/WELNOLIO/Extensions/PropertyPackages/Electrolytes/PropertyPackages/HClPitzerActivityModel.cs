/*
 * Supplies liquid activity coefficients and excess enthalpy and heat capacity for a
 * water–hydrochloric acid mixture by handing a derived molality to PitzerHCl. Each method finds
 * water and HCl by exact, case-sensitive compound name in the string array passed as otherargs,
 * then computes the same molality b from their mole fractions and caps it at 16. If either
 * compound is missing, its fraction is below the thresholds, or otherargs is not a string array, b
 * stays 0. In that case the coefficients fall back to ideal values and the excess properties
 * return zero.
 */
using System;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.HCl;
using WELNOLIO.Interfaces;
using WELNOLIO.Thermodynamics.BaseClasses;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;


namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages
{
    internal class HClPitzerActivityModel : IActivityCoefficientBase
    {
        public Array CalcActivityCoefficients(double T, Array Vx, object otherargs)
        {
            // When otherargs is not a string array, s is null, no index is found and every result
            // takes the b = 0 path.
            var s = otherargs as string[];

            int n = Vx.Length;
            double[] acf = new double[n];
            double[] x = new double[n];

            for (int i = 0; i < n; i++)
                x[i] = (double)Vx.GetValue(i);

            int iW = -1, iHCl = -1;
            if (s != null)
            {
                for (int i = 0; i < s.Length; i++)
                {
                    // Names must match exactly; if a name appears twice, the later index wins.
                    if (s[i] == "Water")
                        iW = i;
                    else if (s[i] == "Hydrochloric acid" || s[i] == "Hydrogen chloride")
                        iHCl = i;
                }
            }

            double b = 0;
            if (iW >= 0 && iHCl >= 0 && x[iW] > 1e-10 && x[iHCl] > 1e-15)
            {
                // Example: x_W = 0.9 and x_HCl = 0.1 give b = 0.1 / 0.0162135 ≈ 6.17; x_W = 0.7
                // and x_HCl = 0.3 give about 23.8, which the next line caps at 16.
                b = x[iHCl] / (x[iW] * 0.018015);
                b = Math.Min(b, 16.0);
            }

            for (int i = 0; i < n; i++)
            {
                if (i == iW)
                {
                    double aw = (b > 1e-15) ? PitzerHCl.WaterActivity(b, T) : 1.0;
                    // Dividing by x makes x·γ equal the water activity; with b = 0 the activity is
                    // 1, so γ = 1/x_W.
                    acf[i] = (x[i] > 1e-15) ? aw / x[i] : 1.0;
                }
                else if (i == iHCl)
                {
                    // HCl receives the mean activity coefficient directly, with no division by its
                    // mole fraction.
                    acf[i] = (b > 1e-15) ? PitzerHCl.MeanActivityCoefficient(b, T) : 1.0;
                }
                else
                {
                    // Compounds other than water and HCl are treated as ideal.
                    acf[i] = 1.0;
                }
            }

            return acf;
        }

        public double CalcExcessEnthalpy(double T, Array Vx, object otherargs)
        {
            var s = otherargs as string[];

            int n = Vx.Length;
            double[] x = new double[n];

            for (int i = 0; i < n; i++)
                x[i] = (double)Vx.GetValue(i);

            int iW = -1, iHCl = -1;
            if (s != null)
            {
                for (int i = 0; i < s.Length; i++)
                {
                    if (s[i] == "Water")
                        iW = i;
                    else if (s[i] == "Hydrochloric acid" || s[i] == "Hydrogen chloride")
                        iHCl = i;
                }
            }

            double b = 0;
            if (iW >= 0 && iHCl >= 0 && x[iW] > 1e-10 && x[iHCl] > 1e-15)
            {
                b = x[iHCl] / (x[iW] * 0.018015);
                b = Math.Min(b, 16.0);
            }

            if (b < 1e-15)
                return 0.0;

            // The PitzerHCl result is scaled by 1000 before it is returned.
            return PitzerHCl.ExcessEnthalpy(b, T) * 1000.0;
        }

        public double CalcExcessHeatCapacity(double T, Array Vx, object otherargs)
        {
            var s = otherargs as string[];

            int n = Vx.Length;
            double[] x = new double[n];

            for (int i = 0; i < n; i++)
                x[i] = (double)Vx.GetValue(i);

            int iW = -1, iHCl = -1;
            if (s != null)
            {
                for (int i = 0; i < s.Length; i++)
                {
                    if (s[i] == "Water")
                        iW = i;
                    else if (s[i] == "Hydrochloric acid" || s[i] == "Hydrogen chloride")
                        iHCl = i;
                }
            }

            double b = 0;
            if (iW >= 0 && iHCl >= 0 && x[iW] > 1e-10 && x[iHCl] > 1e-15)
            {
                b = x[iHCl] / (x[iW] * 0.018015);
                b = Math.Min(b, 16.0);
            }

            if (b < 1e-15)
                return 0.0;

            // Scaled by 1000, like the enthalpy.
            return PitzerHCl.ExcessHeatCapacity(b, T) * 1000.0;
        }
    }
}
