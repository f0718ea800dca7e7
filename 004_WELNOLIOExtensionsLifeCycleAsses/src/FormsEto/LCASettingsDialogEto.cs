/*
 * Lets the user edit a copy of the life-cycle assessment settings in a modal dialog that returns
 * true on OK and false on Cancel. The constructor copies each setting into a new Settings object,
 * then Build adds one row per setting. Each row's change handler writes straight into that copy,
 * so the dialog only reads the object it was given. The product stream and grid region lists come
 * from the passed stream names and the emissions inventory, and each has a fallback so neither
 * list is ever empty.
 */
using System;
using System.Collections.Generic;
using Eto.Drawing;
using Eto.Forms;
using WELNOLIO.Extensions.LifeCycleAssessment.Models;
using WELNOLIO.UI.Shared;

namespace WELNOLIO.Extensions.LifeCycleAssessment.FormsEto
{
    /// <summary>
    /// Dialog for configuring LCA settings
    /// </summary>
    public class LCASettingsDialogEto : Eto.Forms.Dialog<bool>
    {
        /// <summary>
        /// The edited copy; its values change as the user edits rows, even if the dialog is later
        /// cancelled.
        /// </summary>
        public WELNOLIO.Extensions.LifeCycleAssessment.Models.LCASettings Settings { get; private set; }

        public LCASettingsDialogEto(
            WELNOLIO.Extensions.LifeCycleAssessment.Models.LCASettings settings,
            string[] productStreams,
            WELNOLIO.Extensions.LifeCycleAssessment.Inventory.UtilityEmissions utilEmissions)
        {
            // Copies each field so that edits never reach the passed object, which must not be
            // null; a setting added to the model needs a line here too, or the copy holds that
            // type's default for it.
            Settings = new WELNOLIO.Extensions.LifeCycleAssessment.Models.LCASettings
            {
                ProductStreamName = settings.ProductStreamName,
                FunctionalUnitKg = settings.FunctionalUnitKg,
                Boundary = settings.Boundary,
                Allocation = settings.Allocation,
                GridMixRegion = settings.GridMixRegion,
                OperatingHoursPerYear = settings.OperatingHoursPerYear,
                CarbonTaxPerTonneCO2 = settings.CarbonTaxPerTonneCO2,
                IncludeUpstreamImpacts = settings.IncludeUpstreamImpacts,
                IncludeDirectEmissions = settings.IncludeDirectEmissions,
                IncludeUtilityEmissions = settings.IncludeUtilityEmissions
            };

            Title = "LCA Settings";
            Resizable = true;
            ClientSize = new Eto.Drawing.Size(520, 560);

            // A null stream array is replaced by an empty one so Build can copy it into a list.
            Build(productStreams ?? new string[0], utilEmissions);
        }

        private void Build(string[] productStreams, WELNOLIO.Extensions.LifeCycleAssessment.Inventory.UtilityEmissions utilEmissions)
        {
            var layout = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            layout.Padding = new Padding(10);

            var streamList = new List<string>(productStreams);
            // A single empty entry keeps the drop-down usable when there are no streams; choosing
            // it stores an empty stream name.
            if (streamList.Count == 0) streamList.Add("");

            // A null or unmatched saved name falls back to the first entry, e.g. a saved "S5" with
            // streams ["S1","S2"] selects "S1".
            int selIdx = streamList.IndexOf(Settings.ProductStreamName ?? "");
            if (selIdx < 0) selIdx = 0;

            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(layout, "Product Stream",
                streamList, selIdx,
                (dd, e) => Settings.ProductStreamName = dd.SelectedValue?.ToString() ?? "");

            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Functional Unit (kg)",
                Settings.FunctionalUnitKg, 0.001, 1000000, 3,
                (ns, e) => Settings.FunctionalUnitKg = ns.Value);

            // Index 0 maps to CradleToGate and index 1 to GateToGate in both directions, and any
            // other stored Boundary is shown as Gate-to-Gate.
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(layout, "System Boundary",
                new List<string> { "Cradle-to-Gate", "Gate-to-Gate" },
                Settings.Boundary == WELNOLIO.Extensions.LifeCycleAssessment.Models.SystemBoundary.CradleToGate ? 0 : 1,
                (dd, e) => Settings.Boundary = dd.SelectedIndex == 0 ?
                    WELNOLIO.Extensions.LifeCycleAssessment.Models.SystemBoundary.CradleToGate :
                    WELNOLIO.Extensions.LifeCycleAssessment.Models.SystemBoundary.GateToGate);

            // The enum is cast to and from the list index, so the label order must match
            // AllocationMethod's integer values: Mass as 0, Economic as 1 and Energy as 2.
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(layout, "Allocation Method",
                new List<string> { "Mass", "Economic", "Energy" },
                (int)Settings.Allocation,
                (dd, e) => Settings.Allocation = (WELNOLIO.Extensions.LifeCycleAssessment.Models.AllocationMethod)dd.SelectedIndex);

            var regions = new List<string>();
            // Any exception from the region lookup is swallowed and leaves the list empty, so the
            // next line supplies the single default region.
            try { regions.AddRange(utilEmissions.GetAvailableRegions()); } catch { }
            if (regions.Count == 0) regions.Add("World Average");
            // Matching ignores case, so a saved "europe" selects "Europe"; with no match the first
            // region is selected.
            int regionIdx = regions.FindIndex(r => string.Equals(r, Settings.GridMixRegion, StringComparison.OrdinalIgnoreCase));
            if (regionIdx < 0) regionIdx = 0;
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(layout, "Electricity Grid Mix",
                regions, regionIdx,
                (dd, e) => Settings.GridMixRegion = dd.SelectedValue?.ToString() ?? "World Average");

            // 8760 is the number of hours in a 365-day year.
            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Operating Hours / Year",
                Settings.OperatingHoursPerYear, 100, 8760, 0,
                (ns, e) => Settings.OperatingHoursPerYear = ns.Value);

            WELNOLIO.UI.Shared.Common.CreateAndAddNumericEditorRow(layout, "Carbon Tax ($/tonne CO2)",
                Settings.CarbonTaxPerTonneCO2, 0, 1000, 2,
                (ns, e) => Settings.CarbonTaxPerTonneCO2 = ns.Value);

            // Eto's Checked is nullable, and an indeterminate state is stored as false.
            WELNOLIO.UI.Shared.Common.CreateAndAddCheckBoxRow(layout, "Include upstream (raw material) impacts",
                Settings.IncludeUpstreamImpacts,
                (chk, e) => Settings.IncludeUpstreamImpacts = chk.Checked.GetValueOrDefault());
            WELNOLIO.UI.Shared.Common.CreateAndAddCheckBoxRow(layout, "Include direct process emissions",
                Settings.IncludeDirectEmissions,
                (chk, e) => Settings.IncludeDirectEmissions = chk.Checked.GetValueOrDefault());
            WELNOLIO.UI.Shared.Common.CreateAndAddCheckBoxRow(layout, "Include utility emissions",
                Settings.IncludeUtilityEmissions,
                (chk, e) => Settings.IncludeUtilityEmissions = chk.Checked.GetValueOrDefault());

            // Buttons
            var okButton = new Eto.Forms.Button { Text = "OK" };
            // Result is set before Close so that showing the dialog returns it.
            okButton.Click += (s, e) => {  Result = true; Close(); };

            var cancelButton = new Eto.Forms.Button { Text = "Cancel" };
            cancelButton.Click += (s, e) => {  Result = false; Close(); };

            // Enter triggers DefaultButton and Escape triggers AbortButton, so both keys run the
            // same handlers as the clicks.
            DefaultButton = okButton;
            AbortButton = cancelButton;
            // These collections place the buttons in the dialog's own button area, outside the
            // scrolled rows.
            PositiveButtons.Add(okButton);
            NegativeButtons.Add(cancelButton);

            // Wrapping the rows in a Scrollable keeps every row reachable when the window is made
            // smaller than its 520x560 starting size.
            var scrollable = new Eto.Forms.Scrollable
            {
                Content = layout,
                Border = BorderType.None,
                ExpandContentWidth = true,
                ExpandContentHeight = true
            };
            Content = scrollable;
        }
    }
}
