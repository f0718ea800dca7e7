/*
 * Launches the plant-wide LCA window from the host's flowsheet toolbar and keeps at most one
 * window of each kind per extender. The host supplies the flowsheet through SetFlowsheet before
 * Run. Run then checks supporter status and access level, and opens either the Windows Forms or
 * the Eto window depending on the global OldUI setting, reusing an open one instead of creating
 * another. ReleaseResources closes whichever window is still held.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using WELNOLIO.Extensions.LifeCycleAssessment.Forms;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Support;
using WELNOLIO.UI.Forms;
using WELNOLIO.Extensions.LifeCycleAssessment.FormsEto;
using WELNOLIO.UI.Shared;
using Eto.Forms;

namespace WELNOLIO.Extensions.LifeCycleAssessment
{
    /// <summary>
    /// Extension that adds a toolbar button to launch the plant-wide LCA analysis panel.
    /// </summary>
    public class LCAPlantAnalysisExtender : IExtender, IExtender3, IExtender6
    {
        private IFlowsheet _flowsheet;
        private LCAMainForm _form;
        private LCAMainFormEto _etoForm;
        private Flowsheet FlowsheetGUI;

        public string ID => "C1D2E3F4-1CA2-4B67-AD89-E0F1A2B3C4D6";

        public string DisplayText => "Plant-Wide Life Cycle Assessment";

        public string Description => "Run plant-wide Life Cycle Assessment with CML 2001 impact categories";

        public Bitmap DisplayImage
        {
            get
            {
                return Properties.Resources.ResourcesImage;
            }
        }

        public int InsertAtPosition => 0;

        public void SetFlowsheetGUI(object _FlowsheetGUI)
        {
            // The cast throws if the host passes anything other than a Flowsheet.
            FlowsheetGUI = (Flowsheet)_FlowsheetGUI;
        }

        public void SetMainWindow(System.Windows.Forms.Form mainwindow)
        {
            //we do nothing here.
        }

        public void SetFlowsheet(IFlowsheet flowsheet)
        {
            _flowsheet = flowsheet;
        }

        public void Run()
        {
            if (!Initialization.GetSupportStatus())
                throw new Exception("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");

            if (Initialization.GetAccessLevel() < 3)
                throw new Exception("You need a higher level WELNOLIO Patreon subscription to run this component. Go to https://supporters.example to upgrade your membership and try again.");

            // Without a flowsheet set, Run returns quietly after the subscription checks, opening
            // no window.
            if (_flowsheet == null)
                return;

            if (WELNOLIO.GlobalSettings.Settings.OldUI)
            {
                // A disposed form cannot be shown again, so a closed Windows Forms window is
                // replaced by a new one; an open one is only activated.
                if (_form == null || _form.IsDisposed)
                {
                    _form = new LCAMainForm(_flowsheet);
                    _form.Show();
                    return;
                }
                _form.Activate();
                return;
            }

            if (_etoForm == null)
            {
                _etoForm = new LCAMainFormEto(_flowsheet);
                // Clearing the field on close is what lets the next Run create a new Eto window
                // instead of bringing a closed one to the front.
                _etoForm.Closed += (s, e) => { _etoForm = null; };
                _etoForm.Show();
                return;
            }
            _etoForm.BringToFront();
        }

        public void ReleaseResources()
        {
            if (_form != null && !_form.IsDisposed)
            {
                _form.Close();
            }
            _form = null;
            if (_etoForm != null)
            {
                try
                {
                    // Errors from closing the Eto window are ignored so that the field is still
                    // cleared.
                    _etoForm.Close();
                }
                catch { }
                _etoForm = null;
            }
        }
    }
}
