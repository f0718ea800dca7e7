/*
 * Holds one read-only text string, set once through the constructor.
 */
namespace WELNOLIO.AI.ConvergenceAssistant
{
    public class ActivityUpdateEventArgs
    {
        public ActivityUpdateEventArgs(string text)
        {
            Text = text;
        }

        public string Text { get; }
    }
}
