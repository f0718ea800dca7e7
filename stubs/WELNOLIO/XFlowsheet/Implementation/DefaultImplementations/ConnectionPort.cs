// Stand-in for the host simulator's XFlowsheet library: a connection port of a unit operation. Only the type
// is used (as the item type of RestrictionOrifice's ConnectionPorts).
using System;

namespace XFlowsheet.Implementation.DefaultImplementations
{
    [Serializable]
    public class ConnectionPort
    {
    }
}
