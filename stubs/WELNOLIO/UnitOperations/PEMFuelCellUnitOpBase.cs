// Stand-in for the host simulator: the PEM fuel cell, with the members plug-ins read after the host
// calculated it: its model's input parameters (e.g. "N" cells, "A" active area cm2) and output curves
// against current ("P" power W, "Ph" heat W, "V" voltage V, "EFF" efficiency); hydrogen in at inlet 0.
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class PEMFuelCellUnitOpBase : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.PEMFC_Amphlett;

        public Dictionary<string, PEMFuelCellModelParameter> InputParameters { get; set; } = new Dictionary<string, PEMFuelCellModelParameter>();
        public Dictionary<string, PEMFuelCellModelParameter> OutputParameters { get; set; } = new Dictionary<string, PEMFuelCellModelParameter>();
    }
}
