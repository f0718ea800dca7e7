// Stand-in for the host simulator: the solver's events.
using System;
using WELNOLIO.Interfaces;

namespace WELNOLIO.FlowsheetSolver
{
    public static class FlowsheetSolver
    {
        public static event CustomEvent FlowsheetCalculationFinished;

        internal static void RaiseFinished(object sender, object extrainfo) => FlowsheetCalculationFinished?.Invoke(sender, EventArgs.Empty, extrainfo);
    }
}
