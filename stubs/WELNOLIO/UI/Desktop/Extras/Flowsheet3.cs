// Stand-in for the host simulator: a flowsheet without a window, for solving copies of a flowsheet in the
// background.
using System;
using System.Threading;
using System.Threading.Tasks;

namespace WELNOLIO.UI.Desktop.Extras
{
    public class Flowsheet3 : FlowsheetBase.Flowsheet
    {
        /// <summary>Prepares an empty flowsheet; its messages are kept, not printed.</summary>
        public void Init()
        {
            Log = null;
        }

        /// <summary>Calculates the flowsheet; throws when cancelled or when it takes longer than the timeout.</summary>
        public void SolveFlowsheet3(CancellationToken token, int timeoutSeconds)
        {
            token.ThrowIfCancellationRequested();
            if (!Task.Run(() => RequestCalculation(), token).Wait(TimeSpan.FromSeconds(timeoutSeconds)))
                throw new TimeoutException("Flowsheet not solved in " + timeoutSeconds + " s.");
        }
    }
}
