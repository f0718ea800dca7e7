// Stand-in for the host simulator: Windows Forms extension methods the plug-ins call.
using System.Drawing;
using System.Windows.Forms;

namespace WELNOLIO.ExtensionMethods
{
    public static class FormExtensions
    {
        /// <summary>Gives the form (and so its controls) the system's UI font at the form's size.</summary>
        public static void ChangeDefaultFont(this Form form)
        {
            form.Font = new Font(SystemFonts.MessageBoxFont.FontFamily, form.Font.Size);
        }
    }
}
