using System.Drawing;
using System.Windows.Forms;
using ReactionFinder.Forms;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.ReactionFinder
{
    /// <summary>
    /// Menu entry that opens the Reaction Finder panel in a window, on the current flowsheet.
    /// </summary>
    public class ReactionFinderExtender : IExtender, IExtender3
    {
        private IFlowsheet _flowsheet;
        private Form _form;

        public string ID => "5b0e7c21-9d4a-4f3e-8a61-2c9f0d7e4a19";

        public string DisplayText => "Reaction Finder";

        public Bitmap DisplayImage => null;

        public int InsertAtPosition => -1;

        public void SetMainWindow(Form mainwindow) { }

        public void SetFlowsheet(IFlowsheet flowsheet)
        {
            _flowsheet = flowsheet;
        }

        public void Run()
        {
            if (_flowsheet == null) return;
            // One window per extender: a closed one is recreated, an open one brought to front.
            if (_form == null || _form.IsDisposed)
            {
                var panel = new ReactionFinderControl { Dock = DockStyle.Fill };
                _form = new Form { Text = "Reaction Finder", ClientSize = panel.Size };
                _form.Controls.Add(panel);
                panel.SetFlowsheet(_flowsheet);
                _form.Show();
            }
            else
            {
                _form.Activate();
            }
        }

        public void ReleaseResources()
        {
            if (_form != null && !_form.IsDisposed) _form.Close();
            _form = null;
            _flowsheet = null;
        }
    }
}
