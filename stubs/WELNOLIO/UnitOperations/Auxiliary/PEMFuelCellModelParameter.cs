// Stand-in for the host simulator: one named parameter of the PEM fuel cell model, a value or a curve.
using System;
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.UnitOperations.Auxiliary
{
    [Serializable]
    public class PEMFuelCellModelParameter
    {
        public double Value { get; set; }
        public List<double> ValuesX { get; set; } = new List<double>();
        public List<double> ValuesY { get; set; } = new List<double>();
    }
}
