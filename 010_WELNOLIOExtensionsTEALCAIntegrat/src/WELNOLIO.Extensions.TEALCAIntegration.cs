/*
 * Saves TEA/LCA defaults as a JSON string under a fixed key in the flowsheet's ExtraProperties. It
 * runs LCA and then TEA each time the static FlowsheetSolver calculation-finished event fires,
 * while either analysis is enabled. SetFlowsheet loads the flowsheet's settings and subscribes
 * when needed. Run shows the old WinForms or the Eto dialog, and on OK it saves and re-decides the
 * subscription. The _hooked flag keeps the handler subscribed at most once. ReleaseResources
 * unsubscribes and drops the flowsheet and settings.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.FlowsheetSolver;
using Newtonsoft.Json;

namespace WELNOLIO.Extensions.TEALCAIntegration
{
    /// <summary>
    /// Configuration & auto-run hook for the TEA + LCA extensions.
    /// Registered both as a standard WELNOLIO extension (so it appears in the Extensions
    /// menu for each open flowsheet) and as a FlowsheetSolver event handler (so it
    /// runs automatically after every flowsheet solve while enabled).
    /// </summary>
    public class TEALCAIntegrationExtender : IExtender, IExtender3, IExtender6
    {
        /// <summary>
        /// The key under which the serialized settings live in the flowsheet's ExtraProperties;
        /// changing it hides settings saved earlier.
        /// </summary>
        private const string SettingsKey = "TEALCA_IntegrationSettings";

        private IFlowsheet _flowsheet;
        private IntegrationSettings _settings;
        /// <summary>
        /// Tracks whether OnFlowsheetSolved is attached to the static event, so repeated hook calls
        /// cannot add it twice and unhooking without a hook does nothing.
        /// </summary>
        private bool _hooked;
        private System.Threading.SynchronizationContext _syncContext;

        public string ID => "E1F2A3B4-C5D6-4E7F-8A9B-0C1D2E3F4A5D";
        public string DisplayText => "TEA/LCA Integration Settings";
        public string Description => "Configure default TEA/LCA parameters and enable auto-run after flowsheet solve";
        public Bitmap DisplayImage => Properties.Resources.Profitability1;
        public int InsertAtPosition => 0;

        WELNOLIO.UI.Forms.Flowsheet FlowsheetGUI;

        public void SetFlowsheetGUI(object _FlowsheetGUI) { FlowsheetGUI = (WELNOLIO.UI.Forms.Flowsheet)_FlowsheetGUI; }
        public void SetMainWindow(Form mainwindow) { }

        /// <summary>
        /// Unhooks first so the subscription is decided again from the new flowsheet's settings. A
        /// null flowsheet leaves the extension unhooked.
        /// </summary>
        public void SetFlowsheet(IFlowsheet flowsheet)
        {
            UnhookSolveEvent();
            _flowsheet = flowsheet;
            if (_flowsheet == null) return;
            _settings = LoadSettings();
            if (_settings.EnableTEA || _settings.EnableLCA)
            {
                HookSolveEvent();
            }
        }

        // ---- IExtender: Run() is what the standard WELNOLIO "Extensions" menu calls
        // when the user picks this menu item. The auto-run part of this extension
        // hooks FlowsheetSolver directly instead. ----
        public void Run()
        {
            if (_flowsheet == null) return;
            _syncContext = System.Threading.SynchronizationContext.Current;

            // Loads on demand in case Run is called before settings were loaded.
            if (_settings == null) _settings = LoadSettings();

            bool changed;
            IntegrationSettings updated;

            // The global OldUI flag picks the WinForms dialog; any other value, including null,
            // picks the Eto dialog.
            if (WELNOLIO.GlobalSettings.Settings.OldUI == true)
            {
                var form = new IntegrationSettingsForm(_settings, _flowsheet);
                changed = (form.ShowDialog() == DialogResult.OK);
                updated = form.Settings;
            }
            else
            {
                var eform = new FormsEto.IntegrationSettingsFormEto(_settings, _flowsheet);
                changed = eform.ShowModal();
                updated = eform.Settings;
            }

            // On OK the settings are saved, then unhooked and hooked again, so turning off both
            // analyses stops auto-run at once.
            if (changed)
            {
                _settings = updated;
                SaveSettings();
                UnhookSolveEvent();
                if (_settings.EnableTEA || _settings.EnableLCA)
                {
                    HookSolveEvent();
                }
            }
        }

        public void ReleaseResources()
        {
            UnhookSolveEvent();
            _flowsheet = null;
            _settings = null;
        }

        private void HookSolveEvent()
        {
            if (_hooked) return;
            // Removing a new delegate in UnhookSolveEvent still works because delegates compare
            // equal when they share the target and method.
            FlowsheetSolver.FlowsheetSolver.FlowsheetCalculationFinished +=
                new CustomEvent(OnFlowsheetSolved);
            _hooked = true;
        }

        private void UnhookSolveEvent()
        {
            if (!_hooked) return;
            FlowsheetSolver.FlowsheetSolver.FlowsheetCalculationFinished -=
                new CustomEvent(OnFlowsheetSolved);
            _hooked = false;
        }

        /// <summary>
        /// Runs on every finished flowsheet calculation while hooked, and returns early if the
        /// extension was released or both analyses are now disabled.
        /// </summary>
        private void OnFlowsheetSolved(object sender, EventArgs e, object extrainfo)
        {
            if (_flowsheet == null || _settings == null) return;
            if (!_settings.EnableTEA && !_settings.EnableLCA) return;

            // An exception from RunIntegration is swallowed here so it never reaches the solver's
            // event.
            try
            {
                RunIntegration();
            }
            catch
            {
                // swallow - integration failures should not break the solver
            }
        }

        /// <summary>
        /// Runs LCA, then TEA, with this extension's saved defaults; TEA's carbon cost reads the
        /// per-unit GWP values that LCA writes.
        /// </summary>
        private void RunIntegration()
        {
            if (_settings.EnableLCA)
            {
                try
                {
                    var s = new LifeCycleAssessment.Models.LCASettings()
                    {
                        ProductStreamName = _settings.ProductStreamName,
                        FunctionalUnitKg = _settings.FunctionalUnitKg,
                        Boundary = (LifeCycleAssessment.Models.SystemBoundary)_settings.Boundary,
                        Allocation = (LifeCycleAssessment.Models.AllocationMethod)_settings.Allocation,
                        GridMixRegion = _settings.GridMixRegion,
                        OperatingHoursPerYear = _settings.OperatingHoursPerYear,
                        CarbonTaxPerTonneCO2 = _settings.CarbonTaxPerTonneCO2,
                        IncludeUpstreamImpacts = _settings.IncludeUpstreamImpacts,
                        IncludeDirectEmissions = _settings.IncludeDirectEmissions,
                        IncludeUtilityEmissions = _settings.IncludeUtilityEmissions
                    };
                    LifeCycleAssessment.LCAApi.Analyze(_flowsheet, s);
                }
                catch { }
            }

            if (_settings.EnableTEA)
            {
                // Each analysis has its own try, so an LCA failure does not stop TEA from running.
                try
                {
                    var s = new TechnoEconomicAnalysis.Models.TEASettings()
                    {
                        DiscountRate = _settings.DiscountRate,
                        PlantLifeYears = _settings.PlantLifeYears,
                        TaxRate = _settings.TaxRate,
                        ConstructionPeriodYears = _settings.ConstructionPeriodYears,
                        WorkingCapitalFraction = _settings.WorkingCapitalFraction,
                        OperatingHoursPerYear = _settings.OperatingHoursPerYear,
                        ProductSellingPricePerKg = _settings.ProductSellingPricePerKg,
                        AnnualProductionKgPerYear = _settings.AnnualProductionKgPerYear,
                        ProductStreamName = _settings.ProductStreamName,
                        DepreciationYears = _settings.DepreciationYears,
                        SalvageValueFraction = _settings.SalvageValueFraction,
                        CarbonTaxPerTonneCO2 = _settings.CarbonTaxPerTonneCO2
                    };
                    TechnoEconomicAnalysis.TEAApi.Analyze(_flowsheet, s);
                }
                catch { }
            }
        }

        // ---- Settings persistence (stored as a JSON blob inside the flowsheet file) ----

        private IntegrationSettings LoadSettings()
        {
            // Missing key, a non-string value, an empty string, bad JSON or a null deserialization
            // all end with a default IntegrationSettings.
            try
            {
                object raw;
                if (((IDictionary<string, object>)_flowsheet.ExtraProperties).TryGetValue(SettingsKey, out raw))
                {
                    string json = raw as string;
                    if (!string.IsNullOrEmpty(json))
                    {
                        return JsonConvert.DeserializeObject<IntegrationSettings>(json) ?? new IntegrationSettings();
                    }
                }
            }
            catch { }
            return new IntegrationSettings();
        }

        private void SaveSettings()
        {
            // Overwrites the whole JSON string under the key, and any error is swallowed, so a
            // failed save leaves the previous value.
            try
            {
                ((IDictionary<string, object>)_flowsheet.ExtraProperties)[SettingsKey] = JsonConvert.SerializeObject(_settings);
            }
            catch { }
        }
    }
}
