/*
 * A modal dialog for editing an IntegrationSettings object that controls the TEA and LCA runs. The
 * two-argument constructor builds the whole UI in code. It is a scrolling stack of group boxes,
 * and each holds a three-column table of label or checkbox, info icon with tooltip, and editor.
 * Every editor is seeded from Settings, and the product list comes from the flowsheet's material
 * stream tags. Nothing is written back until OK is clicked. ApplySettings then copies each control
 * into the same Settings object in place, turning percentage fields back into fractions. Cancel
 * leaves Settings unchanged.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.Extensions.TEALCAIntegration
{
    public class IntegrationSettingsForm : Form
    {
        /// <summary>
        /// All editor fields are created in InitializeUI and read in ApplySettings, so they stay
        /// null on a form built only with the parameterless constructor.
        /// </summary>
        private CheckBox _chkEnableTEA;
        private CheckBox _chkEnableLCA;
        private ToolTip _toolTip;
        /// <summary>
        /// A single bitmap is shared by every info PictureBox and sized to 16 pixels scaled by the
        /// DPI factor.
        /// </summary>
        private Bitmap _infoIcon;

        // Common
        private ComboBox _cboProductStream;
        private NumericUpDown _nudOpHours, _nudCarbonTax;

        // TEA
        private NumericUpDown _nudDiscount, _nudPlantLife, _nudTaxRate, _nudConstructionYears,
                              _nudWorkingCapital, _nudDeprecYears, _nudSalvage,
                              _nudProductPrice, _nudAnnualProd;

        // LCA
        private NumericUpDown _nudFunctionalUnit;
        private ComboBox _cboBoundary, _cboAllocation, _cboGridMix;
        private CheckBox _chkUpstream, _chkDirect, _chkUtility;

        /// <summary>
        /// Assigned once by the two-argument constructor and then edited in place. The caller's
        /// object is the one that changes, not a copy.
        /// </summary>
        public IntegrationSettings Settings { get; private set; }

        /// <summary>
        /// Runs only the basic form setup. It creates none of the editors and leaves Settings null.
        /// </summary>
        public IntegrationSettingsForm()
        {
            InitializeComponent();
        }

        private void IntegrationSettingsForm_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Sets DPI autoscaling, size, icon and a centre-screen position. InitializeUI later
        /// replaces the position with CenterParent.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // IntegrationSettingsForm
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(568, 710);
            this.Icon = global::WELNOLIO.Extensions.TEALCAIntegration.Properties.Resources.Profitability;
            this.Name = "IntegrationSettingsForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Load += new System.EventHandler(this.IntegrationSettingsForm_Load);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Chaining to this() runs InitializeComponent first. Settings must be assigned before
        /// InitializeUI, because InitializeUI reads it to seed every control.
        /// </summary>
        public IntegrationSettingsForm(IntegrationSettings settings, IFlowsheet flowsheet) : this()
        {
            // A null argument gets a default settings object, so the dialog opens with default
            // values.
            Settings = settings ?? new IntegrationSettings();
            InitializeUI(flowsheet);
            // The font change runs last and any exception is swallowed, so a font failure cannot
            // stop the dialog from opening.
            try
            {
                ExtensionMethods.FormExtensions.ChangeDefaultFont(this);
            }
            catch { }
        }

        /// <summary>
        /// Builds every control in order. The tooltip and icon come first because each info icon
        /// needs them. Then come the four group boxes inside a scroll panel, and last the button
        /// strip docked at the bottom.
        /// </summary>
        private void InitializeUI(IFlowsheet flowsheet)
        {
            SuspendLayout();
            Text = "TEA/LCA Integration Settings";
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            // This is only a starting font; the constructor tries to replace it afterwards.
            Font = SystemFonts.MessageBoxFont;

            // tooltip and icon
            _toolTip = new ToolTip
            {
                AutoPopDelay = 15000,
                InitialDelay = 300,
                ReshowDelay = 200,
                ShowAlways = true
            };
            // For example, a DpiScale of 1.5 gives a 24-pixel icon.
            int iconSize = (int)(16 * GlobalSettings.Settings.DpiScale);
            _infoIcon = new Bitmap(SystemIcons.Information.ToBitmap(), iconSize, iconSize);

            // The panel fills the form and scrolls, while the layout inside docks to the top and
            // grows with its content, so tall content scrolls instead of being cut off.
            var scrollPanel = new Panel
            {
                Dock = DockStyle.Fill,
                AutoScroll = true,
                Padding = new Padding(10)
            };

            // A single column stacks the group boxes top to bottom in the order they are added.
            var mainLayout = new TableLayoutPanel {
                Dock = DockStyle.Top,
                ColumnCount = 1,
                AutoSize = true,
                AutoSizeMode = AutoSizeMode.GrowAndShrink,
                Width = 480
            };

            // Auto-run toggles
            var gbAutoRun = new GroupBox { Text = "Auto-Run After Flowsheet Solve", Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(8) };
            // Column 0 holds the checkbox and column 1 its info icon; the third column stays empty
            // in this table.
            var tblAuto = MakeTable(3);
            int r = 0;

            // Each row style is added before that row's controls, fixing the row at 24 pixels
            // scaled by DPI.
            tblAuto.RowStyles.Add(new RowStyle(SizeType.Absolute, (int)(24 * GlobalSettings.Settings.DpiScale)));
            _chkEnableTEA = new CheckBox {
                Padding = new Padding(0, 4, 0, 0) ,
                Height = (int)(24 * GlobalSettings.Settings.DpiScale),
                Text = "Enable TEA (Techno-Economic Analysis)",
                Checked = Settings.EnableTEA,
                AutoSize = true,
                Margin = new Padding(3)
            };
            tblAuto.Controls.Add(_chkEnableTEA, 0, r);
            tblAuto.Controls.Add(MakeInfoIcon("Automatically run Techno-Economic Analysis after each flowsheet solve,\nupdating all TEA_* ExtraProperties (NPV, IRR, CAPEX, OPEX, etc.)."), 1, r);
            r++;

            tblAuto.RowStyles.Add(new RowStyle(SizeType.Absolute, (int)(24 * GlobalSettings.Settings.DpiScale)));
            _chkEnableLCA = new CheckBox {
                Padding = new Padding(0, 4, 0, 0) ,
                Height = (int)(24 * GlobalSettings.Settings.DpiScale),
                Text = "Enable LCA (Life Cycle Assessment)",
                Checked = Settings.EnableLCA,
                AutoSize = true,
                Margin = new Padding(3)
            };
            tblAuto.Controls.Add(_chkEnableLCA, 0, r);
            tblAuto.Controls.Add(MakeInfoIcon("Automatically run Life Cycle Assessment after each flowsheet solve,\nupdating all LCA_* ExtraProperties (GWP, AP, EP, hotspots, etc.)."), 1, r);
            gbAutoRun.Controls.Add(tblAuto);
            mainLayout.Controls.Add(gbAutoRun);

            // Common
            var gbCommon = new GroupBox { Text = "Common Parameters", Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(8) };
            var tblC = MakeTable(3);
            // Starts empty so that any failure below leaves an empty product list instead of
            // aborting the dialog.
            string[] matNames = { };
            // A null flowsheet or an object without a graphic object throws here, and the catch
            // keeps the empty list.
            try
            {
                // Collects the tags of material streams only and sorts them alphabetically.
                matNames = flowsheet.SimulationObjects.Values
                    .Where(o => o.GraphicObject.ObjectType == ObjectType.MaterialStream)
                    .Select(o => o.GraphicObject.Tag)
                    .OrderBy(t => t)
                    .ToArray();
            }
            catch { }
            // One row counter is shared by reference with the row helpers, which advance it. It is
            // reset to 0 for each new table.
            int rc = 0;
            // If the saved name is not among the tags, the first stream is selected instead. With
            // no streams nothing is selected, and ApplySettings stores an empty string.
            _cboProductStream = AddComboRow(tblC, ref rc, "Product Stream:", matNames, Settings.ProductStreamName, "Main product output stream used as the basis for the\nfunctional unit (LCA) and revenue calculation (TEA).");
            // Out-of-range saved values are clamped by AddNumericRow, so a stored 9000 hours shows
            // as 8760.
            _nudOpHours = AddNumericRow(tblC, ref rc, "Operating Hours / Year:", 100, 8760, 0, (decimal)Settings.OperatingHoursPerYear, "Annual plant operating hours used for converting\ninstantaneous flow rates to annual quantities.");
            _nudCarbonTax = AddNumericRow(tblC, ref rc, "Carbon Tax ($/tonne CO2):", 0, 10000, 2, (decimal)Settings.CarbonTaxPerTonneCO2, "Carbon tax rate applied to CO2-equivalent emissions.\nAdded as a line item in the TEA OPEX breakdown.");
            gbCommon.Controls.Add(tblC);
            mainLayout.Controls.Add(gbCommon);

            // TEA Parameters
            var gbTEA = new GroupBox { Text = "TEA Parameters", Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(8) };
            var tblT = MakeTable(3);
            rc = 0;
            // Fractions are shown as percentages. A DiscountRate of 0.08 appears as 8.00, and
            // ApplySettings divides by 100 again.
            _nudDiscount = AddNumericRow(tblT, ref rc, "Discount Rate (%):", 0, 100, 2, (decimal)(Settings.DiscountRate * 100), "Rate used to discount future cash flows to present value\nin the Net Present Value (NPV) calculation.");
            _nudPlantLife = AddNumericRow(tblT, ref rc, "Plant Life (years):", 1, 50, 0, (decimal)Settings.PlantLifeYears, "Total operational lifetime of the plant.\nDefines the number of years in the cash flow analysis.");
            _nudTaxRate = AddNumericRow(tblT, ref rc, "Tax Rate (%):", 0, 100, 2, (decimal)(Settings.TaxRate * 100), "Corporate income tax rate applied to annual\ntaxable profit (revenue minus costs minus depreciation).");
            _nudConstructionYears = AddNumericRow(tblT, ref rc, "Construction Period (years):", 0, 10, 0, (decimal)Settings.ConstructionPeriodYears, "Number of years for plant construction before operation begins.\nCapital is spent during this period with no revenue.");
            _nudWorkingCapital = AddNumericRow(tblT, ref rc, "Working Capital (% of CAPEX):", 0, 100, 1, (decimal)(Settings.WorkingCapitalFraction * 100), "Fraction of total capital investment allocated as working capital\n(inventories, accounts receivable, cash reserves).\nRecovered at end of plant life.");
            _nudDeprecYears = AddNumericRow(tblT, ref rc, "Depreciation (years):", 1, 50, 0, (decimal)Settings.DepreciationYears, "Number of years over which equipment is depreciated\nusing the straight-line method. Affects taxable income.");
            _nudSalvage = AddNumericRow(tblT, ref rc, "Salvage Value (% of TCI):", 0, 100, 1, (decimal)(Settings.SalvageValueFraction * 100), "Residual value of equipment at end of plant life,\nas a percentage of total capital investment.");
            _nudProductPrice = AddNumericRow(tblT, ref rc, "Product Price ($/kg):", 0, 1000000, 4, (decimal)Settings.ProductSellingPricePerKg, "Default selling price per kilogram of the main product.\nUsed for revenue calculation if per-material prices\nare not set in the Material Stream Mapping.");
            _nudAnnualProd = AddNumericRow(tblT, ref rc, "Annual Production (kg/yr):", 0, 1000000000000, 0, (decimal)Settings.AnnualProductionKgPerYear, "Annual production mass in kg/year. Used for production\ncost per kg calculation and breakeven analysis.\nIf zero, production cost is not computed.");
            gbTEA.Controls.Add(tblT);
            mainLayout.Controls.Add(gbTEA);

            // LCA Parameters
            var gbLCA = new GroupBox { Text = "LCA Parameters", Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(8) };
            var tblL = MakeTable(3);
            rc = 0;
            // The minimum of 0.001 keeps the functional unit above zero.
            _nudFunctionalUnit = AddNumericRow(tblL, ref rc, "Functional Unit (kg):", 0.001m, 1000000, 3, (decimal)Settings.FunctionalUnitKg, "Reference quantity for normalizing LCA impacts.\nExample: 1 kg means all impacts are reported\nper kilogram of product.");
            // Stored value 0 shows Cradle-to-Gate and any other value shows Gate-to-Gate. Because
            // ApplySettings saves SelectedIndex, the item order must stay 0 = Cradle-to-Gate, 1 =
            // Gate-to-Gate.
            _cboBoundary = AddComboRow(tblL, ref rc, "System Boundary:", new[] { "Cradle-to-Gate", "Gate-to-Gate" }, Settings.Boundary == 0 ? "Cradle-to-Gate" : "Gate-to-Gate", "Cradle-to-Gate: includes upstream raw material production impacts.\nGate-to-Gate: only on-site process impacts (utilities + direct emissions).");
            // Math.Min caps the index, so a stored 5 displays as Energy and is saved back as 2
            // after OK.
            _cboAllocation = AddComboRow(tblL, ref rc, "Allocation Method:", new[] { "Mass", "Economic", "Energy" }, new[] { "Mass", "Economic", "Energy" }[Math.Min(Settings.Allocation, 2)], "Method for distributing environmental impacts among co-products.\nMass: by mass fraction. Economic: by revenue share. Energy: by energy content.");
            // An unknown saved region is not in the list, so AddComboRow falls back to the first
            // entry, World Average.
            _cboGridMix = AddComboRow(tblL, ref rc, "Electricity Grid Mix:", GridRegions, Settings.GridMixRegion, "Regional electricity grid mix determining the carbon intensity\nof electrical energy (kg CO2-eq/kWh). Affects all electricity-related impacts.");
            // Checkbox rows are added by hand with 24-pixel rows instead of the 26-pixel rows of
            // the helpers, so the counter is advanced manually below.
            tblL.RowStyles.Add(new RowStyle(SizeType.Absolute, (int)(24 * GlobalSettings.Settings.DpiScale)));
            _chkUpstream = new CheckBox { Padding = new Padding(0, 4, 0, 0) , Text = "Include upstream (raw material) impacts", Checked = Settings.IncludeUpstreamImpacts, AutoSize = true };
            tblL.Controls.Add(_chkUpstream, 0, rc);
            tblL.Controls.Add(MakeInfoIcon("Include cradle-to-gate environmental impacts from raw material\nproduction (e.g., mining, refining, transport to plant gate)."), 1, rc);
            rc++;
            tblL.RowStyles.Add(new RowStyle(SizeType.Absolute, (int)(24 * GlobalSettings.Settings.DpiScale)));
            _chkDirect = new CheckBox { Padding = new Padding(0, 4, 0, 0) , Text = "Include direct process emissions", Checked = Settings.IncludeDirectEmissions, AutoSize = true };
            tblL.Controls.Add(_chkDirect, 0, rc);
            tblL.Controls.Add(MakeInfoIcon("Include direct emissions from reactors and combustion processes\n(CO2, CH4, SO2, NOx, etc. from mass balance)."), 1, rc);
            rc++;
            tblL.RowStyles.Add(new RowStyle(SizeType.Absolute, (int)(24 * GlobalSettings.Settings.DpiScale)));
            _chkUtility = new CheckBox { Padding = new Padding(0, 4, 0, 0) , Text = "Include utility emissions", Checked = Settings.IncludeUtilityEmissions, AutoSize = true };
            tblL.Controls.Add(_chkUtility, 0, rc);
            // This is the last row of the table, so the counter is not advanced.
            tblL.Controls.Add(MakeInfoIcon("Include emissions from electricity consumption, heating\n(natural gas boiler), and cooling (cooling tower) utilities."), 1, rc);
            gbLCA.Controls.Add(tblL);
            mainLayout.Controls.Add(gbLCA);

            // The fill panel goes in before the button strip. WinForms docks from the back of the
            // collection forward, so the later-added bottom strip claims its edge first and the
            // scroll panel fills the rest.
            scrollPanel.Controls.Add(mainLayout);
            Controls.Add(scrollPanel);

            // buttons
            var btnPanel = new FlowLayoutPanel
            {
                Dock = DockStyle.Bottom,
                FlowDirection = FlowDirection.RightToLeft,
                Height = (int)(40 * GlobalSettings.Settings.DpiScale),
                Padding = new Padding(4)
            };
            // Its DialogResult closes the modal dialog without calling ApplySettings.
            var btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Height = (int)(26 * GlobalSettings.Settings.DpiScale), Width = (int)(80 * GlobalSettings.Settings.DpiScale) };
            // OK has no preset DialogResult, so its click handler can copy the values before the
            // dialog closes.
            var btnOk = new Button { Text = "OK", Height = (int)(26 * GlobalSettings.Settings.DpiScale), Width = (int)(80 * GlobalSettings.Settings.DpiScale) };
            btnOk.Click += (s, e) =>
            {
                ApplySettings();
                DialogResult = DialogResult.OK;
                Close();
            };
            // With right-to-left flow, the first-added Cancel sits at the far right and OK sits to
            // its left.
            btnPanel.Controls.Add(btnCancel);
            btnPanel.Controls.Add(btnOk);
            // Enter runs the OK click handler, including ApplySettings, and Escape acts as Cancel.
            AcceptButton = btnOk;
            CancelButton = btnCancel;
            Controls.Add(btnPanel);

            ResumeLayout(false);
        }

        /// <summary>
        /// Writes every control back into Settings. Percentage editors are divided by 100, so a tax
        /// rate of 35.00 becomes 0.35. Integer fields are cast from editors with zero decimal
        /// places, so nothing is lost in the cast.
        /// </summary>
        private void ApplySettings()
        {
            Settings.EnableTEA = _chkEnableTEA.Checked;
            Settings.EnableLCA = _chkEnableLCA.Checked;
            // SelectedItem is null only when the flowsheet offered no material streams.
            Settings.ProductStreamName = _cboProductStream.SelectedItem?.ToString() ?? "";
            Settings.OperatingHoursPerYear = (double)_nudOpHours.Value;
            Settings.CarbonTaxPerTonneCO2 = (double)_nudCarbonTax.Value;
            Settings.DiscountRate = (double)_nudDiscount.Value / 100.0;
            Settings.PlantLifeYears = (int)_nudPlantLife.Value;
            Settings.TaxRate = (double)_nudTaxRate.Value / 100.0;
            Settings.ConstructionPeriodYears = (int)_nudConstructionYears.Value;
            Settings.WorkingCapitalFraction = (double)_nudWorkingCapital.Value / 100.0;
            Settings.DepreciationYears = (int)_nudDeprecYears.Value;
            Settings.SalvageValueFraction = (double)_nudSalvage.Value / 100.0;
            Settings.ProductSellingPricePerKg = (double)_nudProductPrice.Value;
            Settings.AnnualProductionKgPerYear = (double)_nudAnnualProd.Value;
            Settings.FunctionalUnitKg = (double)_nudFunctionalUnit.Value;
            // These are stored as positions rather than text, so they depend on the item order
            // used when building the combos.
            Settings.Boundary = _cboBoundary.SelectedIndex;
            Settings.Allocation = _cboAllocation.SelectedIndex;
            // This fallback string matches the first entry of GridRegions.
            Settings.GridMixRegion = _cboGridMix.SelectedItem?.ToString() ?? "World Average";
            Settings.IncludeUpstreamImpacts = _chkUpstream.Checked;
            Settings.IncludeDirectEmissions = _chkDirect.Checked;
            Settings.IncludeUtilityEmissions = _chkUtility.Checked;
        }

        /// <summary>
        /// All callers pass 3: two auto-size columns for the label and the icon, and a 100 percent
        /// column that takes the remaining width for the editor.
        /// </summary>
        private static TableLayoutPanel MakeTable(int cols)
        {
            var t = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = cols, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink };
            t.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            if (cols == 3)
            {
                t.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
                t.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            }
            else
            {
                t.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            }
            return t;
        }

        /// <summary>
        /// Registers the text with the form's single ToolTip, so it can only run after InitializeUI
        /// has created _toolTip and _infoIcon.
        /// </summary>
        private PictureBox MakeInfoIcon(string tooltip)
        {
            var pb = new PictureBox
            {
                Image = _infoIcon,
                SizeMode = PictureBoxSizeMode.AutoSize,
                Cursor = Cursors.Hand,
                Margin = new Padding(2, 4, 4, 0)
            };
            _toolTip.SetToolTip(pb, tooltip);
            return pb;
        }

        /// <summary>
        /// Adds a 26-pixel row of label, info icon and editor at the current row, then advances the
        /// caller's counter through the post-increment.
        /// </summary>
        private NumericUpDown AddNumericRow(TableLayoutPanel tbl, ref int row, string label, decimal min, decimal max, int decimals, decimal value, string tooltip)
        {
            tbl.RowStyles.Add(new RowStyle(SizeType.Absolute, (int)(26 * GlobalSettings.Settings.DpiScale)));
            tbl.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left, Margin = new Padding(0, 2, 5, 3), Padding = new Padding(0, 0, 0, 4) }, 0, row);
            tbl.Controls.Add(MakeInfoIcon(tooltip), 1, row);
            // Minimum and Maximum are assigned before Value in the initializer, and the value is
            // clamped first, because NumericUpDown rejects a Value outside its range.
            var nud = new NumericUpDown { Minimum = min, Maximum = max, DecimalPlaces = decimals, Width = 150, Anchor = AnchorStyles.Left, Value = Math.Max(min, Math.Min(max, value)) };
            tbl.Controls.Add(nud, 2, row++);
            return nud;
        }

        /// <summary>
        /// Adds a label, an icon and a pick-only combo at the current row. An exact, case-sensitive
        /// match selects the saved item. With no match the first item is selected, and an empty
        /// list leaves nothing selected.
        /// </summary>
        private ComboBox AddComboRow(TableLayoutPanel tbl, ref int row, string label, string[] items, string selected, string tooltip)
        {
            tbl.RowStyles.Add(new RowStyle(SizeType.Absolute, (int)(26 * GlobalSettings.Settings.DpiScale)));
            tbl.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left, Padding = new Padding(0, 0, 0, 3), Margin = new Padding(0, 6, 5, 0) }, 0, row);
            tbl.Controls.Add(MakeInfoIcon(tooltip), 1, row);
            // DropDownList allows only listed items, so the selected text can always be written
            // back as-is.
            var cbo = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDownList };
            cbo.Items.AddRange(items);
            int idx = Array.IndexOf(items, selected);
            if (idx >= 0) cbo.SelectedIndex = idx;
            else if (items.Length > 0) cbo.SelectedIndex = 0;
            tbl.Controls.Add(cbo, 2, row++);
            return cbo;
        }

        /// <summary>
        /// The first entry doubles as the default both when a saved region is not found and when
        /// ApplySettings sees no selection.
        /// </summary>
        private static readonly string[] GridRegions = new[]
        {
            "World Average", "United States", "European Union", "China",
            "India", "Japan", "South Korea", "Canada", "Australia", "Brazil",
            "Russia", "Germany", "France", "United Kingdom", "Norway",
            "Sweden", "South Africa", "Saudi Arabia", "Mexico", "Indonesia"
        };
    }
}
