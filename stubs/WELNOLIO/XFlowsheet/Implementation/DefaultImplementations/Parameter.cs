// Stand-in for the host simulator's XFlowsheet library: a named parameter of a unit operation. Only the type
// is used (as the value type of RestrictionOrifice's InputParameters/OutputParameters).
using System;

namespace XFlowsheet.Implementation.DefaultImplementations
{
    [Serializable]
    public class Parameter
    {
    }
}
