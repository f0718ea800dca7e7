// Stand-in for the host simulator: the absorption column (the column's members only).
using System;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class AbsorptionColumn : Column
    {
    }
}
