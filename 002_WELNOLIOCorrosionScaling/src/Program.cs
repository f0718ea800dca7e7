/*
 * Runs the whole test suite. Any exception is printed in red and ends the process with exit code
 * 1; a clean run exits normally.
 */
using System;
using WELNOLIO.CorrosionScaling;

namespace WELNOLIO.CorrosionScaling
{
    class Program
    {
        static void Main(string[] args)
        {
            try
            {
                CorrosionScalingTests.RunAll();
            }
            catch (Exception ex)
            {
                Console.ForegroundColor = ConsoleColor.Red;
                Console.WriteLine($"\n❌ ERROR: {ex.Message}");
                Console.ResetColor();
                Environment.Exit(1);
            }
        }
    }
}
