// Stand-in for the host simulator: an activity-coefficient model of an activity-coefficient package.
using System;

namespace WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
{
    public interface IActivityCoefficientBase
    {
        /// <summary>γ of each compound, in the order of Vx.</summary>
        Array CalcActivityCoefficients(double T, Array Vx, object otherargs);
        /// <summary>Excess enthalpy, J/mol.</summary>
        double CalcExcessEnthalpy(double T, Array Vx, object otherargs);
        /// <summary>Excess heat capacity, J/(mol K).</summary>
        double CalcExcessHeatCapacity(double T, Array Vx, object otherargs);
    }
}
