// Stand-in for the CAPE-OPEN type library's exception of this name: thrown when a property
// package is asked for a property it does not provide.
using System;

namespace CapeOpen
{
    public class CapeThrmPropertyNotAvailableException : Exception
    {
        public CapeThrmPropertyNotAvailableException()
            : base("The requested thermodynamic property is not available.") { }
    }
}
