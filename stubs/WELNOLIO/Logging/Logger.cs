// Stand-in for the host simulator: its log. Errors go to standard error.
using System;

namespace WELNOLIO.Logging
{
    public static class Logger
    {
        public static void LogError(string message, Exception ex)
        {
            Console.Error.WriteLine(message + ": " + ex);
        }
    }
}
