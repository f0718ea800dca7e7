// Stand-in for the host simulator: the Eto panel that shows a Markdown report (here as plain text).
using Eto.Forms;

namespace WELNOLIO.UI.Controls
{
    public class MarkdownViewerPanel : Panel
    {
        public string ViewerTitle { get; set; } = "";

        public void SetContent(string markdown)
        {
            Content = new TextArea { Text = markdown ?? "", ReadOnly = true };
        }
    }
}
