/*
 * Connects the techno-economic analysis to the host in two ways: as a unit-operation extension
 * that costs a single unit operation, and as a flowsheet-window tool that opens the plant-wide
 * analysis window. Both Run entry points first require an active support status and an access
 * level of at least 3, and throw otherwise. TEAHandler exposes the tool extender to the host. The
 * extender receives its flowsheet through SetFlowsheet and keeps at most one window per instance,
 * picking the WinForms or Eto form from the OldUI setting.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UI.Desktop.Editors;
using WELNOLIO.UI.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.ExtensionMethods.Eto;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Analysis;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Forms;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.FormsEto;
using WELNOLIO.Support;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis
{
    #region Unit Operation Extension

    /// <summary>
    /// Holds one cost engine, created on the first Run and reused by later runs of the same
    /// instance.
    /// </summary>
    public class TEAExtension : IUnitOperationExtension
    {
        private EquipmentCostEngine _engine;

        /// <summary>
        /// A new instance starts with no engine, so instances never share one.
        /// </summary>
        public IUnitOperationExtension NewInstance()
        {
            return new TEAExtension();
        }

        public void ReleaseResources()
        {
            // After a release, the next Run builds a fresh engine instead of failing.
            _engine = null;
        }

        public void Run(IUnitOperation UnitOperation)
        {
            // The support status is checked before the access level. Either failure throws a plain
            // Exception before any engine or analysis work starts.
            if (!Initialization.GetSupportStatus())
            {
                throw new Exception("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");
            }
            if (Initialization.GetAccessLevel() < 3)
            {
                throw new Exception("You need a higher level WELNOLIO Patreon subscription to run this component. Go to https://membership.example/plans to upgrade your membership and try again.");
            }

            if (_engine == null)
            {
                _engine = new EquipmentCostEngine();
            }

            // This fixed factor is passed unchanged as the third argument to the analyzer; no
            // calculation happens here.
            double compositeCorrectionEquipment = 1.464960058097313;

            UnitOpCostAnalyzers.Analyze(UnitOperation, _engine, compositeCorrectionEquipment);
        }

        public string Name { get; set; } = "Techno-Economic Analysis";
        public string Description { get; set; } = "Equipment cost estimation and techno-economic analysis for all unit operations";
        public string Author { get; set; } = "Jordan Ellery Castell";
        public string Website { get; set; } = "https://membership.example/plans";
    }

    #endregion

    #region Extender Handler

    /// <summary>
    /// Lists the tools shown at the flowsheet-window level under the Tools category.
    /// </summary>
    public class TEAHandler : IExtenderCollection
    {
        private List<IExtender> _collection;

        public string ID => "B1C2D3E4-7EA1-4F56-A7B8-C9D0E1F2A3B4";
        public string Description => "Techno-Economic Analysis tools for WELNOLIO";
        public string DisplayText => "Techno-Economic Analysis";
        public ExtenderCategory Category => ExtenderCategory.Tools;
        public ExtenderLevel Level => ExtenderLevel.FlowsheetWindow;

        public List<IExtender> Collection
        {
            get
            {
                // The list is built once on first access, and the same list is returned each time
                // after that.
                if (_collection == null)
                {
                    _collection = new List<IExtender>
                    {
                        new TEAPlantAnalysisExtender()
                    };
                }
                return _collection;
            }
        }
    }

    #endregion

    #region Plant-Wide Analysis Extender

    /// <summary>
    /// Opens the plant-wide analysis window for the flowsheet supplied by the host.
    /// </summary>
    public class TEAPlantAnalysisExtender : IExtender, IExtender3, IExtender6
    {
        private IFlowsheet _flowsheet;
        private TEAMainForm _form;
        private TEAMainFormEto _etoForm;

        public void SetFlowsheetGUI(object _FlowsheetGUI)
        {
            // The cast throws if the host passes anything other than a Flowsheet.
            FlowsheetGUI = (Flowsheet)_FlowsheetGUI;
        }

        public void SetMainWindow(Form mainwindow)
        {
        }

        public void SetFlowsheet(IFlowsheet flowsheet)
        {
            _flowsheet = flowsheet;
        }

        public string ID => "B1C2D3E4-7EA2-4F56-A7B8-C9D0E1F2A3B5";
        public string DisplayText => "Plant-Wide Techno-Economic Analysis";
        public string Description => "Run plant-wide techno-economic analysis with CAPEX, OPEX, NPV, IRR";
        public Bitmap DisplayImage => global::WELNOLIO.Extensions.TechnoEconomicAnalysis.Properties.Resources.Profitability1;
        public int InsertAtPosition => 0;

        private Flowsheet FlowsheetGUI;

        public void Run()
        {
            if (!Initialization.GetSupportStatus())
            {
                throw new Exception("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");
            }
            if (Initialization.GetAccessLevel() < 3)
            {
                throw new Exception("You need a higher level WELNOLIO Patreon subscription to run this component. Go to https://membership.example/plans to upgrade your membership and try again.");
            }

            // Without a flowsheet from SetFlowsheet, Run returns silently once the checks have
            // passed.
            if (_flowsheet == null)
            {
                return;
            }

            if (Settings.OldUI)
            {
                // A closed WinForms form reports IsDisposed, so a new one is built; a live one is
                // only brought to the front with Activate.
                if (_form == null || _form.IsDisposed)
                {
                    _form = new TEAMainForm(_flowsheet);
                    _form.Show();
                }
                else
                {
                    _form.Activate();
                }
            }
            else
            {
                if (_etoForm == null)
                {
                    _etoForm = new TEAMainFormEto(_flowsheet);
                    // The Eto window is not checked for disposal here. Clearing the field on
                    // Closed lets the next Run create a new window instead of calling BringToFront
                    // on a closed one.
                    _etoForm.Closed += (s, e) => { _etoForm = null; };
                    _etoForm.Show();
                }
                else
                {
                    _etoForm.BringToFront();
                }
            }
        }

        public void ReleaseResources()
        {
            // Only a form that is still open is closed; the field is cleared either way.
            if (_form != null && !_form.IsDisposed) _form.Close();
            _form = null;
            if (_etoForm != null)
            {
                // Any exception from closing the Eto window is ignored, so the field is still
                // cleared and the release finishes.
                try { _etoForm.Close(); } catch { }
                _etoForm = null;
            }
        }
    }

    #endregion
}
