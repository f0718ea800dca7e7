// Stand-in for the host simulator: extension methods on Windows Forms forms.
using System.Drawing;
using System.Windows.Forms;

namespace WELNOLIO.ExtensionMethods
{
    public static class FormExtensions
    {
        /// <summary>Gives the form (and so its controls) the system's message-box font.</summary>
        public static void ChangeDefaultFont(this Form form)
        {
            form.Font = SystemFonts.MessageBoxFont;
        }
    }
}
