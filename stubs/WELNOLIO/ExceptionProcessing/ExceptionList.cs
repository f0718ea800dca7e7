// Stand-in for the host simulator: the exceptions that flowsheet messages refer to, by id.
using System;
using System.Collections.Generic;

namespace WELNOLIO.ExceptionProcessing
{
    public static class ExceptionList
    {
        public static Dictionary<string, Exception> Exceptions { get; } = new Dictionary<string, Exception>();
    }
}
