/*
 * Models a shell-and-tube heat exchanger as a flowsheet unit with two material-stream inlets and
 * two outlets, where connector index 0 carries the hot stream and index 1 the cold stream. Editor
 * sub-forms and the property interface write user input into this object's settings and into the
 * STProperties geometry. That geometry keeps diameters, pitch, clearances and roughness in
 * millimetres, but lengths and baffle spacings in metres. Calculate dispatches on CalculationMode,
 * and Design, Simulation and Fouling Factor all call CalculateRating, the incremental march that
 * fills the result properties and writes both outlet streams. The results are then shown by the
 * results form, exposed through GetPropertyValue and persisted by SaveData and LoadData.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using WELNOLIO.Drawing.SkiaSharp;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.DrawingTools;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using Eto.Forms;
using SkiaSharp;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.AdvancedHeatExchanger.Editor;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.XMLSerializer;
using Newtonsoft.Json;
using System.Xml.Serialization;
using WELNOLIO.UnitOperations.AdvancedHeatExchanger;

namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger
{
    /// <summary>
    /// Advanced Heat Exchanger — Rigorous shell-and-tube heat exchanger unit operation
    /// with multiphase heat transfer and pressure drop
    /// using Bell-Delaware correlations.
    /// </summary>
    [Serializable]
    public class AdvancedHeatExchanger : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Cached SkiaSharp images for the icon and photo draw modes, decoded once on the first
        /// Draw and reused on every later frame. They and their temporary file paths are excluded
        /// from binary and XML serialization, so a loaded or cloned object rebuilds them when it is
        /// first drawn.
        /// </summary>
        [NonSerialized] [XmlIgnore] private SKImage Image = null;
        [NonSerialized] [XmlIgnore] private SKImage PhotoImage = null;
        [NonSerialized] [XmlIgnore] private string ImagePath = "";
        [NonSerialized] [XmlIgnore] private string PhotoImagePath = "";

        /// <summary>
        /// The open editor window, if any. DisplayEditForm reuses it while it is not disposed,
        /// UpdateEditForm refreshes it, and CloseEditForm closes it and sets it back to null.
        /// </summary>
        [NonSerialized] [XmlIgnore] public FormEditorAdvancedHeatExchanger _editorForm;

        /// <summary>
        /// Fixed to true for every instance.
        /// </summary>
        public bool IsPremium => true;

        /// <summary>Calculation mode: Rating, Design, Simulation, or Fouling Factor.</summary>
        public AdvHXCalcMode CalculationMode { get; set; }

        /// <summary>Flow direction: CounterCurrent or CoCurrent.</summary>
        public FlowDirection FlowDir { get; set; }

        /// <summary>Number of increments for discretization.</summary>
        public int NumberOfIncrements { get; set; } = 20;

        /// <summary>Maximum number of iterations for coupling energy/hydraulic calculations.</summary>
        public int MaxIterations { get; set; } = 100;

        /// <summary>Convergence tolerance.</summary>
        public double Tolerance { get; set; } = 1e-6;

        /// <summary>User-specified overall heat transfer coefficient (W/m2.K), used in Simulation mode.</summary>
        public double? OverallCoefficient { get; set; }

        /// <summary>Max allowable shell-side pressure drop (Pa).</summary>
        public double? MaxShellPressureDrop { get; set; }

        /// <summary>Max allowable tube-side pressure drop (Pa).</summary>
        public double? MaxTubePressureDrop { get; set; }

        /// <summary>Specified hot-side outlet temperature (K), used in Design and Fouling Factor modes.</summary>
        public double? HotSideOutletTemperatureSpec { get; set; }

        /// <summary>Specified cold-side outlet temperature (K), used in Design and Fouling Factor modes.</summary>
        public double? ColdSideOutletTemperatureSpec { get; set; }

        /// <summary>Comprehensive STHX geometry and property data.</summary>
        public STHXPropertiesAdvanced STProperties { get; set; } = new STHXPropertiesAdvanced();

        /// <summary>Computed heat duty (W).</summary>
        public double Q { get; set; }

        /// <summary>Computed hot-side outlet temperature (K).</summary>
        public double HotSideOutletTemperature { get; set; }

        /// <summary>Computed cold-side outlet temperature (K).</summary>
        public double ColdSideOutletTemperature { get; set; }

        /// <summary>Computed overall U (W/m2.K). In rating mode this is the calculated value.</summary>
        public double OverallCoefficientCalc { get; set; }

        /// <summary>LMTD (K).</summary>
        public double LMTD { get; set; }

        /// <summary>LMTD correction factor F.</summary>
        public double LMTD_F { get; set; } = 1.0;

        /// <summary>Thermal efficiency (0-1).</summary>
        public double ThermalEfficiency { get; set; }

        /// <summary>Total tube heat transfer area (m2).</summary>
        public double Area { get; set; }

        /// <summary>Shell-side HTC (W/m2.K).</summary>
        public double ShellSideCoefficient { get; set; }

        /// <summary>Tube-side HTC (W/m2.K).</summary>
        public double TubeSideCoefficient { get; set; }

        /// <summary>Overall fouling factor from U measurements (m2.K/W).</summary>
        public double OverallFoulingFactor { get; set; }

        /// <summary>Shell-side pressure drop (Pa).</summary>
        public double ShellSidePressureDrop { get; set; }

        /// <summary>Tube-side pressure drop (Pa).</summary>
        public double TubeSidePressureDrop { get; set; }

        /// <summary>Temperature profile on hot side per increment (K).</summary>
        [XmlIgnore]
        [JsonIgnore]
        public double[] TemperatureProfileHot { get; set; }

        /// <summary>Temperature profile on cold side per increment (K).</summary>
        [XmlIgnore]
        [JsonIgnore]
        public double[] TemperatureProfileCold { get; set; }

        /// <summary>Duty profile per increment (W).</summary>
        [XmlIgnore]
        [JsonIgnore]
        public double[] DutyProfile { get; set; }

        /// <summary>Vapor fraction profile on hot side per increment.</summary>
        [XmlIgnore]
        [JsonIgnore]
        public double[] VaporFractionProfileHot { get; set; }

        /// <summary>Vapor fraction profile on cold side per increment.</summary>
        [XmlIgnore]
        [JsonIgnore]
        public double[] VaporFractionProfileCold { get; set; }

        /// <summary>Vibration warnings from the last rating calculation.</summary>
        public List<string> VibrationWarnings { get; set; } = new List<string>();

        /// <summary>
        /// Names of the editable properties that GetProperties returns for RW and ALL requests.
        /// Each entry must match a case label in GetPropertyValue, SetPropertyValue and
        /// GetPropertyUnit exactly, because a name with no match falls through to the base class in
        /// each of them.
        /// </summary>
        private static readonly string[] _rwProps = new string[]
        {
            "Calculation Mode",
            "Flow Direction",
            "Number of Increments",
            "Max Iterations",
            "Tolerance",
            "Overall Coefficient",
            "Hot Side Outlet Temperature Spec",
            "Cold Side Outlet Temperature Spec",
            "Shell TEMA Type",
            "Shell Inside Diameter",
            "Shell Number of Passes",
            "Shells in Series",
            "Shell Fouling Factor",
            "Baffle Type",
            "Baffle Orientation",
            "Baffle Cut",
            "Central Baffle Spacing",
            "Inlet Baffle Spacing",
            "Outlet Baffle Spacing",
            "Sealing Strip Pairs",
            "Shell-Baffle Diametral Clearance",
            "Shell-Side Fluid",
            "Tube Outside Diameter",
            "Tube Inside Diameter",
            "Tube Length",
            "Tube Fouling Factor",
            "Number of Tubes per Shell",
            "Tube Passes per Shell",
            "Tube Pitch",
            "Tube Layout",
            "Tube Thermal Conductivity",
            "Tube Roughness",
            "Tube-Baffle Diametral Clearance",
            "Tube-Side Fluid",
            "Shell Inlet Nozzle Diameter",
            "Shell Outlet Nozzle Diameter",
            "Tube Inlet Nozzle Diameter",
            "Tube Outlet Nozzle Diameter"
        };

        /// <summary>
        /// Names of the calculated results returned for RO and ALL requests. They have getters and
        /// units but no case in SetPropertyValue, so an attempt to set one is handed to the base
        /// class.
        /// </summary>
        private static readonly string[] _roProps = new string[]
        {
            "Heat Duty",
            "Thermal Efficiency",
            "Hot Side Outlet Temperature",
            "Cold Side Outlet Temperature",
            "LMTD",
            "F Factor",
            "Overall Coefficient Calc",
            "Heat Transfer Area",
            "Shell-Side Coefficient",
            "Tube-Side Coefficient",
            "Overall Fouling Factor",
            "Shell-Side Pressure Drop",
            "Tube-Side Pressure Drop"
        };

        /// <summary>
        /// Leaves every setting at its initializer default (20 increments, 100 iterations, a
        /// tolerance of 1e-6) with a fresh STProperties; ReturnInstance and both clone methods
        /// start from this constructor.
        /// </summary>
        public AdvancedHeatExchanger()
        {
        }

        // ========================================================================
        //  IExternalUnitOperation
        // ========================================================================

        public string Prefix => "AHX-";
        /// <summary>
        /// Explicit interface members route the interface's name and description to the display
        /// overrides, so both paths report the same fixed strings.
        /// </summary>
        string IExternalUnitOperation.Name => GetDisplayName();
        string IExternalUnitOperation.Description => GetDisplayDescription();

        /// <summary>
        /// The getter always returns HeatExchangers, and the setter ignores the value it is given
        /// and stores HeatExchangers in the base, so the object class cannot be changed from
        /// outside.
        /// </summary>
        public override SimulationObjectClass ObjectClass
        {
            get => SimulationObjectClass.HeatExchangers;
            set { base.ObjectClass = SimulationObjectClass.HeatExchangers; }
        }

        public override bool MobileCompatible => false;

        public override string GetDisplayName() { return "Advanced Heat Exchanger"; }
        public override string GetDisplayDescription() { return "Multiphase Rigorous Shell-And-Tube Heat Exchanger"; }
        /// <summary>
        /// The setter discards its value, so the component description always follows
        /// GetDisplayDescription.
        /// </summary>
        public override string ComponentDescription { get => GetDisplayDescription(); set { } }

        /// <summary>
        /// Ignores typename and always returns a new default instance with no streams attached.
        /// </summary>
        public object ReturnInstance(string typename) => new AdvancedHeatExchanger();

        // ========================================================================
        //  EDITOR PANEL
        // ========================================================================

        public void PopulateEditorPanel(object ctner)
        {
            // Builds the compact editor panel from one button per parameter group. Each button
            // lambda captures the number format nf and the unit system su read here, so a sub-form
            // opened later still uses the units that were selected when the panel was built. Every
            // sub-form is a separate non-modal window whose handlers write straight into this
            // object.
            var container = (DynamicLayout)ctner;
            var su = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            string nf = FlowSheet.FlowsheetOptions.NumberFormat;

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Advanced Heat Exchanger");
            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container,
                "Rigorous shell-and-tube heat exchanger with multiphase heat transfer. Use the buttons below to edit each group of parameters.", false);

            // --- Settings ---
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Settings");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Calculation Settings...", null,
                (sender, e) => ShowSettingsForm(nf, su));

            // --- Geometry ---
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Geometry");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Shell Side...", null,
                (sender, e) => ShowShellForm(nf, su));
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Tube Side...", null,
                (sender, e) => ShowTubeForm(nf, su));
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Nozzles...", null,
                (sender, e) => ShowNozzlesForm(nf, su));

            // --- Results ---
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "View Results...", null,
                (sender, e) => ShowResultsForm(nf, su));
        }

        /// <summary>
        /// Asks the flowsheet for a recalculation after each accepted edit, but only when the
        /// global setting for calling the solver on editor changes is on; otherwise the edit just
        /// updates the stored value.
        /// </summary>
        private void CallSolverIfNeeded()
        {
            if (GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
            {
                FlowSheet.RequestCalculation(null, false);
            }
        }

        // ---------------------------------------------------------------
        //  Settings sub-form
        // ---------------------------------------------------------------
        private void ShowSettingsForm(string nf, IUnitsOfMeasure su)
        {
            // Each row shows the stored SI value converted to the display unit, and its handler
            // converts back. A drop-down index is cast straight to the enum, so each list's order
            // must match AdvHXCalcMode and FlowDirection. Typed counts go through the expression
            // parser and are truncated by the int cast, so 20.9 becomes 20; text that is not a
            // valid expression is ignored and the old value stays.
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            // Calculation Mode
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Calculation Mode");
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Mode",
                new List<string> { "Rating", "Design", "Simulation", "Fouling Factor" }, (int)CalculationMode,
                (sender, e) => { CalculationMode = (AdvHXCalcMode)((DropDown)sender).SelectedIndex; CallSolverIfNeeded(); }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Flow Direction",
                new List<string> { "CounterCurrent", "CoCurrent" }, (int)FlowDir,
                (sender, e) => { FlowDir = (FlowDirection)((DropDown)sender).SelectedIndex; CallSolverIfNeeded(); }, null);

            // Solver parameters
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Solver");
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Number of Increments", NumberOfIncrements,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { NumberOfIncrements = (int)((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Max Iterations", MaxIterations,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { MaxIterations = (int)((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tolerance", Tolerance,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { Tolerance = ((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            // Specifications
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Specifications (optional)");
            // The optional specifications show 0 when unset, because a null value is converted as
            // 0. Clearing a box to blank or whitespace sets the property back to null, which is
            // how Simulation, Design and Fouling Factor modes tell an unset spec from a given one.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Overall U (" + su.heat_transf_coeff + ")",
                General.ConvertFromSI(OverallCoefficient ?? 0, su.heat_transf_coeff),
                (sender, e) => { if (string.IsNullOrWhiteSpace(((TextBox)sender).Text)) { OverallCoefficient = null; CallSolverIfNeeded(); } else if (((TextBox)sender).Text.IsValidDoubleExpression()) { OverallCoefficient = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.heat_transf_coeff); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Hot Side Outlet T (" + su.temperature + ")",
                General.ConvertFromSI(HotSideOutletTemperatureSpec ?? 0, su.temperature),
                (sender, e) => { if (string.IsNullOrWhiteSpace(((TextBox)sender).Text)) { HotSideOutletTemperatureSpec = null; CallSolverIfNeeded(); } else if (((TextBox)sender).Text.IsValidDoubleExpression()) { HotSideOutletTemperatureSpec = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.temperature); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Cold Side Outlet T (" + su.temperature + ")",
                General.ConvertFromSI(ColdSideOutletTemperatureSpec ?? 0, su.temperature),
                (sender, e) => { if (string.IsNullOrWhiteSpace(((TextBox)sender).Text)) { ColdSideOutletTemperatureSpec = null; CallSolverIfNeeded(); } else if (((TextBox)sender).Text.IsValidDoubleExpression()) { ColdSideOutletTemperatureSpec = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.temperature); CallSolverIfNeeded(); } }, null);

            // Pressure drop limits
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Max Shell ΔP (" + su.deltaP + ")",
                General.ConvertFromSI(MaxShellPressureDrop ?? 0, su.deltaP),
                (sender, e) => { if (string.IsNullOrWhiteSpace(((TextBox)sender).Text)) { MaxShellPressureDrop = null; CallSolverIfNeeded(); } else if (((TextBox)sender).Text.IsValidDoubleExpression()) { MaxShellPressureDrop = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.deltaP); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Max Tube ΔP (" + su.deltaP + ")",
                General.ConvertFromSI(MaxTubePressureDrop ?? 0, su.deltaP),
                (sender, e) => { if (string.IsNullOrWhiteSpace(((TextBox)sender).Text)) { MaxTubePressureDrop = null; CallSolverIfNeeded(); } else if (((TextBox)sender).Text.IsValidDoubleExpression()) { MaxTubePressureDrop = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.deltaP); CallSolverIfNeeded(); } }, null);

            // The form is shown without waiting, so this method returns at once while the handlers
            // keep writing into this object for as long as the window is open.
            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Advanced HX — Settings", 600, 560, container).Show();
        }

        // ---------------------------------------------------------------
        //  Shell sub-form
        // ---------------------------------------------------------------
        private void ShowShellForm(string nf, IUnitsOfMeasure su)
        {
            // Edits shell and baffle geometry in STProperties through the alias p. Diameters and
            // the diametral clearance are stored in millimetres: the typed value is converted to
            // metres by ConvertToSI and then multiplied by 1000, and the reverse happens on
            // display, so 12 typed in inches is stored as 304.8. Baffle spacings and fouling are
            // stored in SI without that factor.
            var p = STProperties;
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            // TEMA type
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "TEMA / Layout");
            WELNOLIO.UI.Shared.Common.CreateAndAddStringEditorRow(container, "TEMA Type", p.Shell_TEMA_Type,
                (sender, e) => { p.Shell_TEMA_Type = ((TextBox)sender).Text; CallSolverIfNeeded(); }, null);
            // The drop-down index is stored as an int, where 0 puts the hot stream on the shell
            // and 1 the cold stream. CalculateRating and CalculateSimulation decide which side is
            // hot from Shell_Fluid alone.
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Shell-Side Fluid", new List<string> { "Hot", "Cold" }, p.Shell_Fluid,
                (sender, e) => { p.Shell_Fluid = ((DropDown)sender).SelectedIndex; CallSolverIfNeeded(); }, null);

            // Shell geometry
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Shell");
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Inside Diameter (" + su.diameter + ")",
                General.ConvertFromSI(p.Shell_Di / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_Di = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Number of Passes", p.Shell_NumberOfPasses,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_NumberOfPasses = (int)((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Shells in Series", p.Shell_NumberOfShellsInSeries,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_NumberOfShellsInSeries = (int)((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Shell Fouling (" + su.foulingfactor + ")",
                General.ConvertFromSI(p.Shell_Fouling, su.foulingfactor),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_Fouling = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.foulingfactor); CallSolverIfNeeded(); } }, null);

            // Baffle parameters
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Baffles");
            // The index of the chosen entry is stored as the baffle type, so this order must stay
            // in step with the name array used by GetPropertyValue and SetPropertyValue.
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Baffle Type",
                new List<string> { "Single-segmental", "Double-segmental", "No-tubes-in-window" }, p.Shell_BaffleType,
                (sender, e) => { p.Shell_BaffleType = ((DropDown)sender).SelectedIndex; CallSolverIfNeeded(); }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Baffle Orientation", new List<string> { "Horizontal", "Vertical" }, p.Shell_BaffleOrientation,
                (sender, e) => { p.Shell_BaffleOrientation = ((DropDown)sender).SelectedIndex; CallSolverIfNeeded(); }, null);
            // The baffle cut is kept as a plain percentage with no unit conversion.
            // ValidateGeometry later rejects any value outside the open range from 0 to 50.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Baffle Cut (%)", p.Shell_BaffleCut,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_BaffleCut = ((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Central Baffle Spacing (" + su.distance + ")",
                General.ConvertFromSI(p.Shell_BaffleSpacing, su.distance),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_BaffleSpacing = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.distance); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Inlet Baffle Spacing (" + su.distance + ")",
                General.ConvertFromSI(p.Shell_BaffleSpacingIn, su.distance),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_BaffleSpacingIn = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.distance); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Outlet Baffle Spacing (" + su.distance + ")",
                General.ConvertFromSI(p.Shell_BaffleSpacingOut, su.distance),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_BaffleSpacingOut = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.distance); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Sealing Strip Pairs", p.Shell_SealingStrips,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_SealingStrips = (int)((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Shell-Baffle Diametral Clearance (" + su.diameter + ")",
                General.ConvertFromSI(p.Shell_BaffleDiametralClearance / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Shell_BaffleDiametralClearance = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Advanced HX — Shell Side", 620, 580, container).Show();
        }

        // ---------------------------------------------------------------
        //  Tube sub-form
        // ---------------------------------------------------------------
        private void ShowTubeForm(string nf, IUnitsOfMeasure su)
        {
            // Uses the same conversion pattern as the shell form: tube diameters, pitch, roughness
            // and tube-baffle clearance are stored in millimetres, while tube length and fouling
            // are stored in SI. ValidateGeometry needs the inside diameter below the outside
            // diameter and the pitch above it, but these rows accept any valid number, so a
            // conflict only surfaces on the next calculation.
            var p = STProperties;
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Tubes");
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Outside Diameter (" + su.diameter + ")",
                General.ConvertFromSI(p.Tube_De / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_De = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Inside Diameter (" + su.diameter + ")",
                General.ConvertFromSI(p.Tube_Di / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_Di = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tube Length (" + su.distance + ")",
                General.ConvertFromSI(p.Tube_Length, su.distance),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_Length = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.distance); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Number of Tubes per Shell", p.Tube_NumberPerShell,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_NumberPerShell = (int)((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Tube Passes per Shell", p.Tube_PassesPerShell,
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_PassesPerShell = (int)((TextBox)sender).Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tube Pitch (" + su.diameter + ")",
                General.ConvertFromSI(p.Tube_Pitch / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_Pitch = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            // The layout index is cast to TubeLayoutEnum, so the list order has to match that
            // enum. The square and rotated-square entries are the ones that ValidateGeometry and
            // CalculateDesign treat as square pitch.
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Tube Layout", new List<string> { "Triangular 30°", "Square 90°", "Rotated Triangular 60°", "Rotated Square 45°" }, (int)p.Tube_Layout,
                (sender, e) => { p.Tube_Layout = (TubeLayoutEnum)((DropDown)sender).SelectedIndex; CallSolverIfNeeded(); }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Thermal Conductivity (" + su.thermalConductivity + ")",
                General.ConvertFromSI(p.Tube_ThermalConductivity, su.thermalConductivity),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_ThermalConductivity = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.thermalConductivity); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Roughness (" + su.diameter + ")",
                General.ConvertFromSI(p.Tube_Roughness / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_Roughness = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tube-Baffle Clearance (" + su.diameter + ")",
                General.ConvertFromSI(p.Tube_BaffleClearance / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_BaffleClearance = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tube Fouling (" + su.foulingfactor + ")",
                General.ConvertFromSI(p.Tube_Fouling, su.foulingfactor),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Tube_Fouling = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.foulingfactor); CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Tube-Side Fluid", new List<string> { "Hot", "Cold" }, p.Tube_Fluid,
                (sender, e) => { p.Tube_Fluid = ((DropDown)sender).SelectedIndex; CallSolverIfNeeded(); }, null);

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Advanced HX — Tube Side", 620, 580, container).Show();
        }

        // ---------------------------------------------------------------
        //  Nozzle sub-form
        // ---------------------------------------------------------------
        private void ShowNozzlesForm(string nf, IUnitsOfMeasure su)
        {
            // Nozzle diameters use the same millimetre storage. CalculateRating adds a tube-side
            // nozzle loss only when a tube nozzle diameter is above zero, so entering 0 removes
            // that loss.
            var p = STProperties;
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Nozzle Diameters");
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Shell Inlet (" + su.diameter + ")",
                General.ConvertFromSI(p.Nozzle_ShellIn_Di / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Nozzle_ShellIn_Di = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Shell Outlet (" + su.diameter + ")",
                General.ConvertFromSI(p.Nozzle_ShellOut_Di / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Nozzle_ShellOut_Di = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tube Inlet (" + su.diameter + ")",
                General.ConvertFromSI(p.Nozzle_TubeIn_Di / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Nozzle_TubeIn_Di = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tube Outlet (" + su.diameter + ")",
                General.ConvertFromSI(p.Nozzle_TubeOut_Di / 1000.0, su.diameter),
                (sender, e) => { if (((TextBox)sender).Text.IsValidDoubleExpression()) { p.Nozzle_TubeOut_Di = General.ConvertToSI(((TextBox)sender).Text.ParseExpressionToDouble(), su.diameter) * 1000.0; CallSolverIfNeeded(); } }, null);
            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Advanced HX — Nozzles", 520, 340, container).Show();
        }

        // ---------------------------------------------------------------
        //  Results sub-form
        // ---------------------------------------------------------------
        private void ShowResultsForm(string nf, IUnitsOfMeasure su)
        {
            // Shows the values stored by the last calculation without recalculating. Heat duty is
            // divided by 1000 before conversion, so the heat-flow unit receives a value in kW.
            // Area is printed in m² with no conversion, and efficiency is scaled to percent.
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Heat Balance");
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Heat Duty", General.ConvertFromSI(Q / 1000.0, su.heatflow).ToString(nf) + " " + su.heatflow);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Hot Side Outlet T", General.ConvertFromSI(HotSideOutletTemperature, su.temperature).ToString(nf) + " " + su.temperature);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Cold Side Outlet T", General.ConvertFromSI(ColdSideOutletTemperature, su.temperature).ToString(nf) + " " + su.temperature);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "LMTD", General.ConvertFromSI(LMTD, su.deltaT).ToString(nf) + " " + su.deltaT);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "LMTD F", (LMTD_F).ToString(nf));
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Thermal Efficiency (%)", (ThermalEfficiency * 100).ToString(nf));

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Coefficients / Area");
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Overall U (calc)", General.ConvertFromSI(OverallCoefficientCalc, su.heat_transf_coeff).ToString(nf) + " " + su.heat_transf_coeff);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Shell-Side Coeff", General.ConvertFromSI(ShellSideCoefficient, su.heat_transf_coeff).ToString(nf) + " " + su.heat_transf_coeff);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Tube-Side Coeff", General.ConvertFromSI(TubeSideCoefficient, su.heat_transf_coeff).ToString(nf) + " " + su.heat_transf_coeff);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Heat Transfer Area", Area.ToString(nf) + " m²");
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Overall Fouling Factor", General.ConvertFromSI(OverallFoulingFactor, su.foulingfactor).ToString(nf) + " " + su.foulingfactor);

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Pressure Drops");
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Shell-Side ΔP", General.ConvertFromSI(ShellSidePressureDrop, su.deltaP).ToString(nf) + " " + su.deltaP);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Tube-Side ΔP", General.ConvertFromSI(TubeSidePressureDrop, su.deltaP).ToString(nf) + " " + su.deltaP);

            // The vibration section appears only when the last rating produced warnings; it is
            // left out when the list is empty or null.
            if (VibrationWarnings != null && VibrationWarnings.Count > 0)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Vibration Warnings");
                foreach (var warning in VibrationWarnings)
                {
                    WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container, warning, false);
                }
            }

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Advanced HX — Results", 560, 560, container).Show();
        }

        // ========================================================================
        //  GRAPHICS AND CONNECTORS
        // ========================================================================

        public void CreateConnectors()
        {
            // Places the four stream connectors. When two inputs already exist, as after loading,
            // they and the two outputs are only renamed and moved to match the icon, with both
            // cold-side connectors pointing down; this branch expects two outputs to exist as
            // well. Otherwise four new connectors are added, with inputs on the left edge and
            // outputs on the right, at a quarter and three quarters of the height. Calculate
            // relies on this index order: 0 is hot and 1 is cold.
            float w = GraphicObject.Width;
            float h = GraphicObject.Height;
            float x = GraphicObject.X;
            float y = GraphicObject.Y;

            if (GraphicObject.InputConnectors.Count == 2)
            {
                GraphicObject.InputConnectors[0].Position = new DrawingTools.Point.Point(x, y + 0.5f * h);
                GraphicObject.InputConnectors[0].ConnectorName = "Hot Side In";
                GraphicObject.InputConnectors[1].Position = new DrawingTools.Point.Point(x + 0.257f * w, y + 0.234f * h);
                GraphicObject.InputConnectors[1].ConnectorName = "Cold Side In";
                GraphicObject.InputConnectors[1].Direction = ConDir.Down;
                GraphicObject.OutputConnectors[0].Position = new DrawingTools.Point.Point(x + w, y + 0.5f * h);
                GraphicObject.OutputConnectors[0].ConnectorName = "Hot Side Out";
                GraphicObject.OutputConnectors[1].Position = new DrawingTools.Point.Point(x + 0.765f * w, y + 0.7825f * h);
                GraphicObject.OutputConnectors[1].ConnectorName = "Cold Side Out";
                GraphicObject.OutputConnectors[1].Direction = ConDir.Down;
            }
            else
            {
                var hi = new ConnectionPoint
                {
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    Position = new DrawingTools.Point.Point(x, y + 0.25f * h),
                    ConnectorName = "Hot Side In"
                };
                GraphicObject.InputConnectors.Add(hi);

                var ci = new ConnectionPoint
                {
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    Position = new DrawingTools.Point.Point(x, y + 0.75f * h),
                    ConnectorName = "Cold Side In"
                };
                GraphicObject.InputConnectors.Add(ci);

                var ho = new ConnectionPoint
                {
                    Type = ConType.ConOut,
                    Direction = ConDir.Right,
                    Position = new DrawingTools.Point.Point(x + w, y + 0.25f * h),
                    ConnectorName = "Hot Side Out"
                };
                GraphicObject.OutputConnectors.Add(ho);

                var co = new ConnectionPoint
                {
                    Type = ConType.ConOut,
                    Direction = ConDir.Right,
                    Position = new DrawingTools.Point.Point(x + w, y + 0.75f * h),
                    ConnectorName = "Cold Side Out"
                };
                GraphicObject.OutputConnectors.Add(co);
            }

            // The energy connector is switched off, so duty passes only between the two material
            // streams.
            GraphicObject.EnergyConnector.Active = false;
        }

        /// <summary>
        /// A preferred size of 50 by 50 keeps the square icon and the silhouette proportions
        /// undistorted.
        /// </summary>
        public override double GetPreferredGraphicObjectHeight() => 50;
        public override double GetPreferredGraphicObjectWidth() => 50;

        // ---------------------------------------------------------------
        //  Draw — with embedded PNG resources
        // ---------------------------------------------------------------
        public void Draw(object g)
        {
            // Draws the block in one of three styles chosen by DrawMode: 2 draws the photo, 1 the
            // vector silhouette, and any other value the icon. If the photo cannot be loaded,
            // control falls through to the icon. Resources come as System.Drawing bitmaps, so each
            // one is written to a temporary PNG file and decoded by SkiaSharp once, and the cached
            // SKImage is reused on later calls.
            var gR = (SKCanvas)g;
            float x = GraphicObject.X;
            float y = GraphicObject.Y;
            float w = GraphicObject.Width;
            float h = GraphicObject.Height;

            if (GraphicObject.DrawMode == 2)
            {
                // Draw photo resource, falling back to the icon if it cannot be loaded
                if (PhotoImage == null)
                {
                    try
                    {
                        // Any failure while loading the photo is swallowed, and PhotoImage then
                        // stays null, so the next call tries again and this call draws the icon.
                        var bmp = Properties.Resources.shell_and_tube;
                        if (bmp != null)
                        {
                            PhotoImagePath = Path.GetTempFileName();
                            bmp.Save(PhotoImagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var fs = new FileStream(PhotoImagePath, FileMode.Open))
                            {
                                using (var sk = SKBitmap.Decode(fs))
                                {
                                    PhotoImage = SKImage.FromBitmap(sk);
                                }
                            }
                        }
                    }
                    catch
                    {
                    }
                }
                // The temporary file is deleted after the first load. The path stays set, so later
                // calls find no file and skip the delete.
                try { if (File.Exists(PhotoImagePath)) File.Delete(PhotoImagePath); } catch { }
                if (PhotoImage != null)
                {
                    // The image is scaled into the object's bounding rectangle, and antialiasing
                    // follows the global drawing setting.
                    var paint = new SKPaint() { IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High };
                    using (paint) { gR.DrawImage(PhotoImage, new SKRect(x, y, x + w, y + h), paint); }
                    return;
                }
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // Draw silhouette using lines and shapes
                DrawShellAndTubeSilhouette(gR, x, y, w, h);
                return;
            }

            // Default drawing using embedded PNG resource (icons only)
            if (Image == null)
            {
                // The icon is loaded the same way: it is saved to a temporary file, decoded into
                // an SKBitmap and turned into an SKImage. The bitmap is then disposed while the
                // image is kept.
                ImagePath = Path.GetTempFileName();
                Properties.Resources.icons8_shell_and_tube_heat_exchanger_100.Save(ImagePath);
                using (var stream = new FileStream(ImagePath, FileMode.Open))
                {
                    using (var bitmap = SKBitmap.Decode(stream))
                    {
                        Image = SKImage.FromBitmap(bitmap);
                    }
                }
            }
            try { File.Delete(ImagePath); } catch { }
            var paint2 = new SKPaint() { IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High };
            using (paint2)
            {
                gR.DrawImage(Image, new SKRect(x, y, x + w, y + h), paint2);
            }
        }

        // ---------------------------------------------------------------
        //  Simple vector silhouette of a shell-and-tube exchanger (for Draw mode 1)
        // ---------------------------------------------------------------
        private static void DrawShellAndTubeSilhouette(SKCanvas canvas, float x, float y, float w, float h)
        {
            // Draws a black outline with a 1.5 pixel stroke and no fill. A margin of 8% of the
            // smaller side is kept, and the shell is a rounded rectangle between 30% and 70% of
            // the inner height. For a 50 by 50 block the margin is 4 and the inner box is 42 wide,
            // so the shell spans y+16.6 to y+33.4 with a corner radius of 3.36.
            var paint = new SKPaint() { Color = SKColors.Black, StrokeWidth = 1.5f, IsStroke = true, IsAntialias = GlobalSettings.Settings.DrawingAntiAlias };
            using (paint)
            {
                // Rough shell outline
                float margin = Math.Min(w, h) * 0.08f;
                float cx = x + margin;
                float cy = y + margin;
                float cw = w - 2 * margin;
                float ch = h - 2 * margin;
                float shellTop = cy + ch * 0.3f;
                float shellBot = cy + ch * 0.7f;
                float r = cw * 0.08f;
                var rect = new SKRect(cx, shellTop, cx + cw, shellBot);
                canvas.DrawRoundRect(rect, r, r, paint);
                // Nozzles
                float nw = cw * 0.08f;
                // The two top nozzles sit at 15% and 77% of the inner width; each is 8% of that
                // width wide and 12% of the inner height tall. The end stubs span 45% to 55% of
                // the height and are 0.8 of a nozzle width long.
                canvas.DrawRect(new SKRect(cx + cw * 0.15f, shellTop - ch * 0.12f, cx + cw * 0.15f + nw, shellTop), paint);
                canvas.DrawRect(new SKRect(cx + cw * 0.77f, shellTop - ch * 0.12f, cx + cw * 0.77f + nw, shellTop), paint);
                canvas.DrawRect(new SKRect(cx - nw * 0.8f, cy + ch * 0.45f, cx, cy + ch * 0.55f), paint);
                canvas.DrawRect(new SKRect(cx + cw, cy + ch * 0.45f, cx + cw + nw * 0.8f, cy + ch * 0.55f), paint);
            }
        }

        public override object GetIconBitmap()
        {
            return Properties.Resources.icons8_shell_and_tube_heat_exchanger_100;
        }

        /// <summary>
        /// Returns the icon encoded as PNG bytes in a new array, and disposes the memory stream
        /// after copying.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using (MemoryStream ms = new MemoryStream())
            {
                Properties.Resources.icons8_shell_and_tube_heat_exchanger_100.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                return ms.ToArray();
            }
        }

        // ========================================================================
        //  CALCULATION ENTRY POINT
        // ========================================================================

        public void Calculate()
        {
            // All four connectors must be attached before any mode runs, and each missing one
            // throws with its side named. The modes assume that input 0 is hot and input 1 is
            // cold; only CalculateRating checks which inlet is actually hotter. An enum value with
            // no case falls through, and nothing is calculated.
            if (!GraphicObject.InputConnectors[0].IsAttached)
                throw new Exception("Hot-side inlet stream not connected.");
            if (!GraphicObject.InputConnectors[1].IsAttached)
                throw new Exception("Cold-side inlet stream not connected.");
            if (!GraphicObject.OutputConnectors[0].IsAttached)
                throw new Exception("Hot-side outlet stream not connected.");
            if (!GraphicObject.OutputConnectors[1].IsAttached)
                throw new Exception("Cold-side outlet stream not connected.");

            switch (CalculationMode)
            {
                case AdvHXCalcMode.Rating: CalculateRating(); break;
                case AdvHXCalcMode.Design: CalculateDesign(); break;
                case AdvHXCalcMode.Simulation: CalculateSimulation(); break;
                case AdvHXCalcMode.FoulingFactor: CalculateFoulingFactor(); break;
            }
        }

        /// <summary>
        /// The flowsheet calls this override, and args is ignored.
        /// </summary>
        public override void Calculate(object args = null)
        {
            Calculate();
        }

        // ---------------------------------------------------------------
        //  Helper: get inlet stream
        // ---------------------------------------------------------------
        private MaterialStream GetInletMaterialStream(int index)
        {
            // Finds the upstream object by the name of whatever is attached to the inlet connector
            // and casts it to a material stream, so a source that is not a MaterialStream throws
            // an invalid cast.
            return (MaterialStream)FlowSheet.SimulationObjects[GraphicObject.InputConnectors[index].AttachedConnector.AttachedFrom.Name];
        }

        // ---------------------------------------------------------------
        //  Helper: get outlet stream
        // ---------------------------------------------------------------
        private MaterialStream GetOutletMaterialStream(int index)
        {
            // Performs the same lookup for outlets, using the downstream object attached to the
            // output connector.
            return (MaterialStream)FlowSheet.SimulationObjects[GraphicObject.OutputConnectors[index].AttachedConnector.AttachedTo.Name];
        }

        // ---------------------------------------------------------------
        //  Helper: set outlet stream properties
        // ---------------------------------------------------------------
        private void SetOutletStream(MaterialStream outStream, MaterialStream inStream, double P_out, double H_out)
        {
            // Rebuilds an outlet from its inlet: the outlet is cleared and takes the inlet's data
            // through Assign, then receives the new pressure in Pa, the new mass enthalpy and the
            // PH flash spec. The callers compute H_out as inlet enthalpy minus duty over mass flow
            // times 1000. AtEquilibrium is set false to mark the stream as not yet flashed at
            // these values.
            outStream.Clear();
            outStream.ClearAllProps();
            outStream.Assign(inStream);
            outStream.SetPressure(P_out);
            outStream.SetMassEnthalpy(H_out);
            outStream.SetFlashSpec("PH");
            outStream.AtEquilibrium = false;
        }

        // ---------------------------------------------------------------
        //  Helper: validate geometry before calculations
        // ---------------------------------------------------------------
        private void ValidateGeometry()
        {
            // Checks geometry before rating and throws with the offending values. Every value read
            // here is in its stored unit: diameters, pitch and clearance in mm, tube length and
            // baffle spacing in m, and baffle cut in percent.
            var p = STProperties;
            double Do = p.Tube_De;
            double Di = p.Tube_Di;
            double Pt = p.Tube_Pitch;
            double Ds = p.Shell_Di;
            double clearance = p.Shell_BaffleDiametralClearance;
            int Nt = p.Tube_NumberPerShell;
            int passes = p.Tube_PassesPerShell;
            double L = p.Tube_Length;
            double Lb = p.Shell_BaffleSpacing;
            double baffleCut = p.Shell_BaffleCut;

            if (Do <= 0)
                throw new Exception("Tube outside diameter must be positive.");
            if (Di <= 0)
                throw new Exception("Tube inside diameter must be positive.");
            if (Di >= Do)
                throw new Exception(string.Format("Tube inside diameter ({0} mm) must be less than outside diameter ({1} mm).", Di, Do));
            if (Pt <= Do)
                throw new Exception(string.Format("Tube pitch ({0} mm) must be greater than tube outside diameter ({1} mm).", Pt, Do));
            if (Ds <= 0)
                throw new Exception("Shell inside diameter must be positive.");
            if (L <= 0)
                throw new Exception("Tube length must be positive.");
            if (Nt <= 0)
                throw new Exception("Number of tubes per shell must be positive.");
            if (passes <= 0)
                throw new Exception("Number of tube passes must be positive.");
            if (Lb <= 0)
                throw new Exception("Baffle spacing must be positive.");
            // Both bounds are exclusive, so a cut of exactly 0 or exactly 50 percent is rejected.
            if (baffleCut <= 0 || baffleCut >= 50)
                throw new Exception(string.Format("Baffle cut ({0}%) must be between 0 and 50%.", baffleCut));

            // Check tube pattern fit
            double DotlEff = Ds - clearance;
            // DotlEff is the shell diameter less the shell-baffle clearance, which is the room
            // left for the bundle, and it has to exceed one tube outside diameter.
            if (DotlEff <= Do)
                throw new Exception(string.Format("Shell diameter ({0} mm) minus baffle clearance ({1} mm) = {2} mm, which is too small for a single tube ({3} mm OD).",
                    Ds, clearance, DotlEff, Do));

            // Estimate the maximum tube count from the layout and the pass factor
            double layoutAngle = STProperties.Tube_Layout == TubeLayoutEnum.Square90 || STProperties.Tube_Layout == TubeLayoutEnum.RotatedSquare45 ? 1.0 : 0.866;
            double passFactor;
            switch (passes)
            {
                case 1: passFactor = 0.93; break;
                case 2: passFactor = 0.9; break;
                default: passFactor = 0.85; break;
            }
            // The tube-count limit is the pass factor over the layout factor, times the bundle
            // circle area, divided by the pitch squared. Take a 300 mm shell with 5 mm clearance,
            // a 25 mm triangular pitch and one pass: Dotl = 295, and 0.93 / 0.866 × 0.7854 × 295²
            // / 25² ≈ 117.4, so up to 117 tubes pass. Square layouts divide by 1.0 instead of
            // 0.866, so fewer tubes fit on the same pitch, and every count above two passes shares
            // the 0.85 factor.
            double maxAreaBased =
                passFactor / layoutAngle * (Math.PI / 4.0) * (DotlEff * DotlEff) / (Pt * Pt);
            int maxTubes = (int)Math.Floor(maxAreaBased);
            if (Nt > maxTubes)
            {
                throw new Exception(
                    string.Format("Too many tubes for this shell: {0} tubes specified, but only ~{1} tubes of ", Nt, maxTubes) +
                    string.Format("{0} mm OD at {1} mm {2} pitch fit inside a {3} mm shell ", 
                        Do, Pt, STProperties.Tube_Layout, Ds) +
                    string.Format("({0}-pass, Dotl = {1:F1} mm).", passes, DotlEff));
            }

            // Warnings
            double pr = Pt / Do;
            // The remaining checks only write warnings to the debug log and do not stop the
            // calculation. The pitch ratio is compared with 1.25. Ds is in mm while Lb is in m, so
            // Ds is converted first, and a spacing under 20% of Ds or above Ds is flagged: for Ds
            // = 300 mm, that means below 0.06 m or above 0.3 m.
            if (pr < 1.25)
                AppendDebugLine(string.Format("AHX Warning: Tube pitch ratio ({0:F3}) is below the TEMA minimum of 1.25.", pr));
            double Ds_m = Ds / 1000.0;
            if (Lb < 0.2 * Ds_m)
                AppendDebugLine(string.Format("AHX Warning: Baffle spacing ({0:F4} m) is less than 20% of shell diameter ({1:F4} m). This may cause excessive pressure drop.", Lb, Ds_m));
            if (Lb > Ds_m)
                AppendDebugLine(string.Format("AHX Warning: Baffle spacing ({0:F4} m) exceeds shell diameter ({1:F4} m). Baffles may be ineffective.", Lb, Ds_m));
        }

        // ========================================================================
        //  CALCULATION METHODS
        // ========================================================================

        private void CalculateRating()
        {
            // Rating finds duty, outlet states and pressure drops for a fixed geometry. After
            // checking the inlets and the geometry, it makes a first outlet estimate by
            // effectiveness-NTU. It then marches through NumberOfIncrements slices repeatedly,
            // each pass taking fluid properties at the temperatures of the previous pass, until
            // the total duty changes by less than Tolerance in relative terms or MaxIterations is
            // reached. Finally it computes pressure drops, LMTD, U and efficiency and writes both
            // outlet streams, throwing if a temperature or outlet pressure turns non-positive or
            // non-finite.
            var inStream0 = GetInletMaterialStream(0);
            var inStream1 = GetInletMaterialStream(1);

            var hotOut = GetOutletMaterialStream(0);
            var coldOut = GetOutletMaterialStream(1);

            // Inlet conditions are read from Phases[0] of each stream in K, Pa and kg/s.
            // GetValueOrDefault turns a missing value into 0, which the checks below then reject.
            double t0 = inStream0.Phases[0].Properties.temperature.GetValueOrDefault();
            double p0 = inStream0.Phases[0].Properties.pressure.GetValueOrDefault();
            double m0 = inStream0.Phases[0].Properties.massflow.GetValueOrDefault();
            double t1 = inStream1.Phases[0].Properties.temperature.GetValueOrDefault();
            double p1 = inStream1.Phases[0].Properties.pressure.GetValueOrDefault();
            double m1 = inStream1.Phases[0].Properties.massflow.GetValueOrDefault();

            if (m0 <= 0 || m1 <= 0)
                throw new Exception("Both inlet streams must have positive mass flow.");
            if (t0 <= 0 || double.IsNaN(t0) || double.IsInfinity(t0))
                throw new Exception(string.Format("Invalid hot-side inlet temperature: {0} K.", t0));
            if (t1 <= 0 || double.IsNaN(t1) || double.IsInfinity(t1))
                throw new Exception(string.Format("Invalid cold-side inlet temperature: {0} K.", t1));
            if (p0 <= 0 || double.IsNaN(p0) || double.IsInfinity(p0))
                throw new Exception(string.Format("Invalid hot-side inlet pressure: {0} Pa.", p0));
            if (p1 <= 0 || double.IsNaN(p1) || double.IsInfinity(p1))
                throw new Exception(string.Format("Invalid cold-side inlet pressure: {0} Pa.", p1));
            // The stream on input 0 must be hotter than the one on input 1; the code does not swap
            // them.
            if (t0 <= t1)
                throw new Exception(string.Format("Hot-side inlet temperature ({0:F2} K) must be greater than cold-side inlet temperature ({1:F2} K).", t0, t1));

            ValidateGeometry();

            // The derived geometry supplies the total area, the area per increment, the crossflow
            // area Sm and the count Ncl used below, and Area is stored from it at once.
            var geo = BellDelawareCorrelations.ComputeDerivedGeometry(STProperties, NumberOfIncrements);
            Area = geo.AreaTotal;

            // A Shell_Fluid of 0 means the shell carries the hot stream. Tube diameters are
            // converted here from mm to m, while tube length is already in m.
            bool shellSideHot = STProperties.Shell_Fluid == 0;
            double De = STProperties.Tube_De / 1000.0;
            double Di = STProperties.Tube_Di / 1000.0;
            double L = STProperties.Tube_Length;
            int Nt = STProperties.Tube_NumberPerShell;
            int passes = STProperties.Tube_PassesPerShell;
            int incs = NumberOfIncrements;
            double A_inc = geo.AreaPerIncrement;

            // Each profile holds incs + 1 node values, from index 0 at the hot inlet end to index
            // incs at the hot outlet end. They are overwritten on every pass and are not
            // serialized.
            TemperatureProfileHot = new double[incs + 1];
            TemperatureProfileCold = new double[incs + 1];
            DutyProfile = new double[incs + 1];
            VaporFractionProfileHot = new double[incs + 1];
            VaporFractionProfileCold = new double[incs + 1];

            // The inlet heat capacity is multiplied by 1000 to give J/(kg·K) and floored at 100,
            // so a missing value cannot make a capacity rate zero.
            double cpHot = Math.Max(inStream0.Phases[0].Properties.heatCapacityCp.GetValueOrDefault() * 1000.0, 1.0e2);
            double cpCold = Math.Max(inStream1.Phases[0].Properties.heatCapacityCp.GetValueOrDefault() * 1000.0, 1.0e2);
            double C_hot = m0 * cpHot;
            double C_cold = m1 * cpCold;
            double Cmin = Math.Min(C_hot, C_cold);
            double Cmax = Math.Max(C_hot, C_cold);
            double Cr = Cmin / (Cmax + 1e-30);
            // The first guess uses counter-current effectiveness with an assumed U of 500
            // W/(m²·K). For C_hot = 2000 W/K, C_cold = 4000 W/K and 10 m², NTU = 2.5, Cr = 0.5 and
            // eps ≈ 0.833. With a 100 K inlet difference that gives about 166.6 kW, a hot drop of
            // 83.3 K and a cold rise of 41.6 K. When Cr reaches 1 the balanced form NTU/(1+NTU) is
            // used, which avoids 0/0.
            double NTU = 500.0 * geo.AreaTotal / (Cmin + 1e-30);
            double eps = Cr < 1.0 ?
                (1.0 - Math.Exp(-NTU * (1.0 - Cr))) / (1.0 - Cr * Math.Exp(-NTU * (1.0 - Cr))) :
                NTU / (1.0 + NTU);
            // Clamping eps between 0.01 and 0.99 keeps each estimated outlet short of the other
            // stream's inlet temperature, so the starting profiles never meet.
            eps = Math.Max(0.01, Math.Min(eps, 0.99));
            double Qmax = eps * Cmin * (t0 - t1);
            double T_hot_out_est = t0 - Qmax / (C_hot + 1e-30);
            double T_cold_out_est = t1 + Qmax / (C_cold + 1e-30);

            double T_hot_out = T_hot_out_est;
            double T_cold_out = T_cold_out_est;
            // Q_prev starts at the estimated duty. In counter-current flow the first pass uses it
            // to set the cold enthalpy at the cold outlet end, and every pass compares its own
            // total against it.
            double Q_prev = Qmax;

            double Q_cum = 0.0;
            double ShellPD = 0.0;
            double TubePD = 0.0;
            double hShell_sum = 0.0;
            double hTube_sum = 0.0;
            bool converged = false;
            int iter = 0;

            double tHot = t0;
            double tCold = t1;

            WELNOLIO.Thermodynamics.Streams.MaterialStream hotS = inStream0;
            WELNOLIO.Thermodynamics.Streams.MaterialStream coldS = inStream1;

            double hIn_h = inStream0.Phases[0].Properties.enthalpy.GetValueOrDefault();
            double hIn_c = inStream1.Phases[0].Properties.enthalpy.GetValueOrDefault();

            // Each pass recomputes the whole profile from the previous one. The loop ends early on
            // convergence or else after MaxIterations passes with converged left false, and the
            // last pass's values are used either way.
            for (iter = 1; iter <= MaxIterations; iter++)
            {
                Q_cum = 0.0;
                ShellPD = 0.0;
                TubePD = 0.0;
                hShell_sum = 0.0;
                hTube_sum = 0.0;
                // Every pass restarts from the inlet enthalpies and temperatures. The outlet
                // values are therefore those of the last pass only. In counter-current flow the
                // march starts where the cold stream leaves, so the cold side starts from its
                // inlet enthalpy plus the previous pass's duty and gives up each increment's duty.
                hIn_h = inStream0.Phases[0].Properties.enthalpy.GetValueOrDefault();
                hIn_c = inStream1.Phases[0].Properties.enthalpy.GetValueOrDefault() +
                    (FlowDir == FlowDirection.CounterCurrent ? Q_prev / (m1 * 1000.0 + 1e-30) : 0.0);

                tHot = t0;
                tCold = t1;
                // Vapor fraction tracking is seeded from Phases[2] of each inlet and replaced
                // after each increment by the flash result.
                double vf_hot_prev = inStream0.Phases[2].Properties.molarfraction.GetValueOrDefault();
                double vf_cold_prev = inStream1.Phases[2].Properties.molarfraction.GetValueOrDefault();

                // On the first pass the profiles are straight lines between the inlets and the
                // estimated outlets, so with 20 increments node 10 lies halfway. In
                // counter-current flow the cold line runs from the estimated cold outlet at node 0
                // down to the cold inlet at node incs.
                if (iter == 1)
                {
                    for (int i = 0; i <= incs; i++)
                    {
                        double ratio = (double)i / incs;
                        TemperatureProfileHot[i] = t0 - ratio * (t0 - T_hot_out_est);
                        TemperatureProfileCold[i] = FlowDir == FlowDirection.CounterCurrent ?
                            T_cold_out_est - ratio * (T_cold_out_est - t1) :
                            t1 + ratio * (T_cold_out_est - t1);
                    }
                }
                else if (FlowDir == FlowDirection.CounterCurrent)
                {
                    // On later counter-current passes, the cold temperature at node 0 is recovered
                    // by a PH flash at the shifted cold enthalpy, using the old node value as the
                    // guess. If the flash throws, the sensible-heat estimate t1 + Q_prev / (m1 ·
                    // cp) is used instead.
                    try
                    {
                        inStream1.AssignSelfToPP();
                        TemperatureProfileCold[0] = inStream1.PropertyPackage.CalculateEquilibrium2(WELNOLIO.Interfaces.Enums.FlashCalculationType.PressureEnthalpy, p1, hIn_c, TemperatureProfileCold[0]).CalculatedTemperature.GetValueOrDefault();
                    }
                    catch
                    {
                        TemperatureProfileCold[0] = t1 + Q_prev / (m1 * cpCold + 1e-30);
                    }
                }
                // The march starts the cold side at node 0, which in counter-current flow is the
                // cold outlet end.
                if (FlowDir == FlowDirection.CounterCurrent)
                    tCold = TemperatureProfileCold[0];

                for (int inc = 0; inc < incs; inc++)
                {
                    double t_h = TemperatureProfileHot[inc];
                    double t_c = TemperatureProfileCold[inc];
                    // The local driving force is floored at 0.01 K, so an increment where the
                    // profiles touch or cross still transfers a small positive duty rather than a
                    // negative one.
                    double dT_local = Math.Max(t_h - t_c, 0.01);

                    // The shell and tube sides are mapped to hot and cold here, so the rest of the
                    // increment can be written per side.
                    double tShell = shellSideHot ? t_h : t_c;
                    double pShell = shellSideHot ? p0 : p1;
                    double mShell = shellSideHot ? m0 : m1;
                    double tTube = shellSideHot ? t_c : t_h;
                    double pTube = shellSideHot ? p1 : p0;
                    double mTube = shellSideHot ? m1 : m0;

                    // These fallback properties apply whenever the flash below fails or a phase
                    // property is missing: 800 kg/m³, 1 mPa·s, 0.15 W/(m·K) and 2000 J/(kg·K).
                    double rhoS = 800.0;
                    double muS = 1e-3;
                    double kS = 0.15;
                    double cpS = 2000.0;
                    double VF_hot = 0.0;

                    // A clone of the inlet is flashed at the node temperature and side pressure,
                    // so the connected inlet itself is not changed. Density is the
                    // mass-fraction-weighted sum of the liquid and vapor densities. Viscosity,
                    // conductivity and heat capacity come from the liquid phase alone, with cp
                    // converted to J/(kg·K), and any exception leaves the defaults in place.
                    try
                    {
                        var psShell = shellSideHot ? hotS : coldS;
                        var clone = (WELNOLIO.Thermodynamics.Streams.MaterialStream)psShell.Clone();
                        clone.PropertyPackage = psShell.PropertyPackage;
                        clone.SetPressure(pShell);
                        clone.SetTemperature(tShell);
                        clone.SetFlashSpec("PT");
                        clone.AssignSelfToPP();
                        clone.Calculate(null);
                        VF_hot = clone.GetPhaseMolarFraction("Vapor");
                        if (clone.GetPhase("OverallLiquid").Properties.density.HasValue)
                        {
                            rhoS = clone.GetPhaseMassFraction("OverallLiquid") *
                                clone.GetPhase("OverallLiquid").Properties.density.GetValueOrDefault() +
                                clone.GetPhaseMassFraction("Vapor") * clone.GetPhase("Vapor").Properties.density.GetValueOrDefault();
                        }
                    if (clone.GetPhase("OverallLiquid").Properties.viscosity.HasValue)
                        muS = clone.GetPhase("OverallLiquid").Properties.viscosity.GetValueOrDefault();
                    if (clone.GetPhase("OverallLiquid").Properties.thermalConductivity.HasValue)
                        kS = clone.GetPhase("OverallLiquid").Properties.thermalConductivity.GetValueOrDefault();
                    if (clone.GetPhase("OverallLiquid").Properties.heatCapacityCp.HasValue)
                        cpS = clone.GetPhase("OverallLiquid").Properties.heatCapacityCp.GetValueOrDefault() * 1000.0;
                    }
                    catch { }

                    double rhoT = 800.0;
                    double muT = 1e-3;
                    double kT = 0.15;
                    double cpT = 2000.0;
                    double VF_tube = 0.0;
                    try
                    {
                        // Performs the same property lookup for the tube side, with its own
                        // defaults and its own vapor fraction.
                        var psTube = shellSideHot ? coldS : hotS;
                        var clone = (WELNOLIO.Thermodynamics.Streams.MaterialStream)psTube.Clone();
                        clone.PropertyPackage = psTube.PropertyPackage;
                        clone.SetPressure(pTube);
                        clone.SetTemperature(tTube);
                        clone.SetFlashSpec("PT");
                        clone.AssignSelfToPP();
                        clone.Calculate(null);
                        VF_tube = clone.GetPhaseMolarFraction("Vapor");
                        if (clone.GetPhase("OverallLiquid").Properties.density.HasValue)
                        {
                            rhoT = clone.GetPhaseMassFraction("OverallLiquid") *
                                clone.GetPhase("OverallLiquid").Properties.density.GetValueOrDefault() +
                                clone.GetPhaseMassFraction("Vapor") * clone.GetPhase("Vapor").Properties.density.GetValueOrDefault();
                        }
                        if (clone.GetPhase("OverallLiquid").Properties.viscosity.HasValue)
                            muT = clone.GetPhase("OverallLiquid").Properties.viscosity.GetValueOrDefault();
                        if (clone.GetPhase("OverallLiquid").Properties.thermalConductivity.HasValue)
                            kT = clone.GetPhase("OverallLiquid").Properties.thermalConductivity.GetValueOrDefault();
                        if (clone.GetPhase("OverallLiquid").Properties.heatCapacityCp.HasValue)
                            cpT = clone.GetPhase("OverallLiquid").Properties.heatCapacityCp.GetValueOrDefault() * 1000.0;
                    }
                    catch { }

                    // Prandtl numbers come from the local properties. The 1e-30 terms here and
                    // below only guard against division by zero.
                    double Pr_S = cpS * muS / (kS + 1e-30);
                    double Pr_T = cpT * muT / (kT + 1e-30);
                    // The shell mass velocity is the shell flow divided by the crossflow area Sm,
                    // and the shell Reynolds number is based on the tube outside diameter.
                    double Ss = mShell / (geo.Sm + 1e-30);
                    double Re_S = De * Ss / (muS + 1e-30);

                    // The ideal crossflow coefficient is multiplied by the product of the J
                    // correction factors computed for this Reynolds number, which gives the
                    // single-phase shell coefficient.
                    double hShell = BellDelawareCorrelations.ComputeIdealCrossFlowCoeff(Re_S, Pr_S, cpS, Ss, muS, muS, STProperties.Tube_Layout, STProperties.TubePitchRatio);
                    var jf = BellDelawareCorrelations.ComputeJFactors(STProperties, geo, Re_S);
                    double hShellCorr = hShell * jf.Product;

                    // The regime is judged from this node's vapor fraction and the one stored for
                    // the previous node on the same side. The first increment compares the flashed
                    // value with itself.
                    double vf_local = inc > 0 ?
                        (shellSideHot ? VaporFractionProfileHot[inc - 1] : VaporFractionProfileCold[inc - 1]) :
                        VF_hot;

                    var regime = TwoPhaseCorrelations.DetectFlowRegime(VF_hot, vf_local);

                    // A second PT flash of the shell side at the same state supplies phase
                    // properties for the two-phase branches. It has no try block, so an exception
                    // from this flash ends the calculation.
                    var psFlash = shellSideHot ? hotS : coldS;
                    var flashClone = (WELNOLIO.Thermodynamics.Streams.MaterialStream)psFlash.Clone();
                    flashClone.PropertyPackage = psFlash.PropertyPackage;
                    flashClone.SetPressure(pShell);
                    flashClone.SetTemperature(tShell);
                    flashClone.SetFlashSpec("PT");
                    flashClone.AssignSelfToPP();
                    flashClone.Calculate(null);

                    // In the condensing and vaporising regimes, the single-phase value seeds a
                    // two-phase correlation, and the result is then multiplied by Jc, Jl and Jb;
                    // other regimes keep hShellCorr as computed. The defaults take vapor density
                    // as 1% of liquid but at least 1 kg/m³, and latent heat as 200 kJ/kg when the
                    // phase enthalpies are missing.
                    if (regime == FlowRegime.Condensing)
                    {
                        double rhoL_c = Math.Max(rhoS, 500.0);
                        double rhoV_c = Math.Max(rhoS * 0.01, 1.0);
                        double muL_c = muS;
                        double kL_c = kS;
                        double hfg = 200000.0;
                        try
                        {
                            if (flashClone.GetPhase("OverallLiquid").Properties.density.HasValue) rhoL_c = flashClone.GetPhase("OverallLiquid").Properties.density.GetValueOrDefault();
                            if (flashClone.GetPhase("Vapor").Properties.density.HasValue) rhoV_c = flashClone.GetPhase("Vapor").Properties.density.GetValueOrDefault();
                            if (flashClone.GetPhase("OverallLiquid").Properties.viscosity.HasValue) muL_c = flashClone.GetPhase("OverallLiquid").Properties.viscosity.GetValueOrDefault();
                            if (flashClone.GetPhase("OverallLiquid").Properties.thermalConductivity.HasValue) kL_c = flashClone.GetPhase("OverallLiquid").Properties.thermalConductivity.GetValueOrDefault();
                            if (flashClone.GetPhase("OverallLiquid").Properties.enthalpyF.HasValue && flashClone.GetPhase("Vapor").Properties.enthalpyF.HasValue)
                                hfg = Math.Abs(flashClone.GetPhase("Vapor").Properties.enthalpyF.GetValueOrDefault() - flashClone.GetPhase("OverallLiquid").Properties.enthalpyF.GetValueOrDefault()) * 1000.0;
                        }
                        catch { }
                        // The driving force passed here is floored at 1 K, and the row count Ncl
                        // at 1.
                        hShellCorr = TwoPhaseCorrelations.ShellSideCondensation(VF_hot, rhoL_c, rhoV_c, muL_c, kL_c, hfg, De, Math.Max(dT_local, 1.0), Math.Max(geo.Ncl, 1), hShellCorr);
                        hShellCorr *= jf.Jc * jf.Jl * jf.Jb;
                    }
                    else if (regime == FlowRegime.Vaporising)
                    {
                        double rhoL_v = Math.Max(rhoS, 500.0);
                        double rhoV_v = Math.Max(rhoS * 0.01, 1.0);
                        double muL_v = muS;
                        double muV_v = muS * 0.01;
                        try
                        {
                            if (flashClone.GetPhase("OverallLiquid").Properties.density.HasValue) rhoL_v = flashClone.GetPhase("OverallLiquid").Properties.density.GetValueOrDefault();
                            if (flashClone.GetPhase("Vapor").Properties.density.HasValue) rhoV_v = flashClone.GetPhase("Vapor").Properties.density.GetValueOrDefault();
                            if (flashClone.GetPhase("OverallLiquid").Properties.viscosity.HasValue) muL_v = flashClone.GetPhase("OverallLiquid").Properties.viscosity.GetValueOrDefault();
                            if (flashClone.GetPhase("Vapor").Properties.viscosity.HasValue) muV_v = flashClone.GetPhase("Vapor").Properties.viscosity.GetValueOrDefault();
                        }
                        catch { }
                        // The heat flux passed in is the current coefficient times the local
                        // driving force, floored at 1.
                        hShellCorr = TwoPhaseCorrelations.ShellSideVaporisation(VF_hot, 4.0e6, pShell, Math.Max(hShellCorr * dT_local, 1.0), hShellCorr, rhoL_v, rhoV_v, muL_v, muV_v);
                        hShellCorr *= jf.Jc * jf.Jl * jf.Jb;
                    }

                    hShell_sum += hShellCorr;

                    // The tube flow area per pass is the tubes per pass times the inside
                    // cross-section. For 100 tubes, 2 passes and Di = 0.02 m it is 50 × π/4 ×
                    // 0.0004 ≈ 0.0157 m², so 10 kg/s at 1000 kg/m³ flows at about 0.64 m/s.
                    double Ac = (double)Nt / passes * Math.PI / 4.0 * Di * Di;
                    double Vt = mTube / (rhoT * Ac + 1e-30);
                    double Re_T = rhoT * Vt * Di / (muT + 1e-30);

                    // The last argument tells the correlation whether the tube fluid is colder
                    // than the shell fluid at this node.
                    double hTube = BellDelawareCorrelations.ComputeTubeSideCoeff(Re_T, Pr_T, kT, Di, L, muT, muT, (tTube < tShell));

                    double vf_tube = inc > 0 ?
                        (shellSideHot ? VaporFractionProfileCold[inc - 1] : VaporFractionProfileHot[inc - 1]) :
                        VF_tube;

                    var regime_tube = TwoPhaseCorrelations.DetectFlowRegime(VF_tube, vf_tube);
                    // Two-phase tube flow modifies the coefficient in one of two ways.
                    // Condensation passes it through its correlation. Vaporisation multiplies it
                    // by 2.35 (1/Xtt + 0.213)^0.736, applied only when 1/Xtt exceeds 0.1 and never
                    // below 1; at Xtt = 1 the factor is about 2.71.
                    if (regime_tube == FlowRegime.Condensing)
                    {
                        double rhoL_c = Math.Max(rhoT, 500.0), rhoV_c = Math.Max(rhoT * 0.01, 1.0);
                        double muL_c = muT, muV_c = muT * 0.01;
                        try
                        {
                            var psTubeFlash = shellSideHot ? coldS : hotS;
                            var tubeClone = (WELNOLIO.Thermodynamics.Streams.MaterialStream)psTubeFlash.Clone();
                            tubeClone.PropertyPackage = psTubeFlash.PropertyPackage;
                            tubeClone.SetPressure(pTube);
                            tubeClone.SetTemperature(tTube);
                            tubeClone.SetFlashSpec("PT");
                            tubeClone.AssignSelfToPP();
                            tubeClone.Calculate(null);
                            if (tubeClone.GetPhase("OverallLiquid").Properties.density.HasValue) rhoL_c = tubeClone.GetPhase("OverallLiquid").Properties.density.GetValueOrDefault();
                            if (tubeClone.GetPhase("Vapor").Properties.density.HasValue) rhoV_c = tubeClone.GetPhase("Vapor").Properties.density.GetValueOrDefault();
                            if (tubeClone.GetPhase("OverallLiquid").Properties.viscosity.HasValue) muL_c = tubeClone.GetPhase("OverallLiquid").Properties.viscosity.GetValueOrDefault();
                            if (tubeClone.GetPhase("Vapor").Properties.viscosity.HasValue) muV_c = tubeClone.GetPhase("Vapor").Properties.viscosity.GetValueOrDefault();
                        }
                        catch { }
                        hTube = TwoPhaseCorrelations.TubeSideCondensation(hTube, VF_tube, rhoL_c, rhoV_c, muL_c, muV_c);
                    }
                    else if (regime_tube == FlowRegime.Vaporising)
                    {
                        var rhoL_v = Math.Max(rhoT, 500.0);
                        var rhoV_v = Math.Max(rhoT * 0.01, 1.0);
                        var muL_v = muT;
                        var muV_v = muT * 0.01;
                        double Xtt = TwoPhaseCorrelations.LockhartMartinelliXtt(VF_tube, rhoL_v, rhoV_v, muL_v, muV_v);
                        double phi = 1.0 / (Xtt + 1e-30);
                        if (phi > 0.1)
                        {
                            hTube *= Math.Max(1.0, 2.35 * Math.Pow(phi + 0.213, 0.736));
                        }
                    }

                    hTube_sum += hTube;

                    // The local U combines both film coefficients, wall conduction and both
                    // fouling resistances. The increment's duty is U times the increment area
                    // times the local driving force, so U = 500, 1 m² and 30 K give 15 kW.
                    double U_loc = TwoPhaseCorrelations.ComputeOverallU(hShellCorr, hTube, De, Di,
                        STProperties.Tube_ThermalConductivity, STProperties.Shell_Fouling, STProperties.Tube_Fouling);
                    double Q_loc = U_loc * A_inc * dT_local;
                    Q_cum += Q_loc;

                    // Enthalpies are in kJ/kg, so the duty in W is divided by mass flow times
                    // 1000: 15 kW on 5 kg/s lowers the hot enthalpy by 3 kJ/kg. The hot side
                    // always loses heat. The cold side gains heat in co-current flow; in
                    // counter-current flow it marches from its outlet and so gives heat back.
                    double dH_hot = Q_loc / (m0 * 1000.0 + 1e-30);
                    double dH_cold = Q_loc / (m1 * 1000.0 + 1e-30);
                    hIn_h -= dH_hot;
                    hIn_c += FlowDir == FlowDirection.CounterCurrent ? -dH_cold : dH_cold;

                    try
                    {
                        inStream0.AssignSelfToPP();
                        // The new hot temperature comes from a PH flash at the inlet pressure,
                        // with the previous temperature as the initial guess, and a non-positive
                        // result is ignored. If the flash throws, a sensible-heat step with the
                        // inlet heat capacity is used. Both sides stay at inlet pressure through
                        // the march, and pressure drop is applied only to the outlets.
                        var flashres = inStream0.PropertyPackage.CalculateEquilibrium2(WELNOLIO.Interfaces.Enums.FlashCalculationType.PressureEnthalpy, p0, hIn_h, tHot);
                        double tNew = flashres.CalculatedTemperature.GetValueOrDefault();
                        if (tNew > 0.0) tHot = tNew;
                        vf_hot_prev = flashres.GetVaporPhaseMoleFraction();
                    }
                    catch
                    {
                        tHot = tHot - Q_loc / (m0 * cpHot + 1e-30);
                    }
                    // An invalid temperature stops the calculation and reports the 1-based
                    // increment number.
                    if (tHot <= 0.0 || double.IsNaN(tHot) || double.IsInfinity(tHot))
                        throw new Exception(string.Format("Hot-side temperature became invalid ({0} K) at increment {1}. Check stream conditions and geometry.", tHot, inc + 1));

                    try
                    {
                        inStream1.AssignSelfToPP();
                        // The cold side is updated the same way, with the sensible-heat fallback
                        // signed by flow direction.
                        var flashres1 = inStream1.PropertyPackage.CalculateEquilibrium2(WELNOLIO.Interfaces.Enums.FlashCalculationType.PressureEnthalpy, p1, hIn_c, tCold);
                        double tNew1 = flashres1.CalculatedTemperature.GetValueOrDefault();
                        if (tNew1 > 0.0) tCold = tNew1;
                        vf_cold_prev = flashres1.GetVaporPhaseMoleFraction();
                    }
                    catch
                    {
                        tCold = tCold + (FlowDir == FlowDirection.CounterCurrent ? -Q_loc : Q_loc) / (m1 * cpCold + 1e-30);
                    }
                    if (tCold <= 0.0 || double.IsNaN(tCold) || double.IsInfinity(tCold))
                        throw new Exception(string.Format("Cold-side temperature became invalid ({0} K) at increment {1}. Check stream conditions and geometry.", tCold, inc + 1));

                    // Node inc+1 receives the new temperatures and the running duty, so
                    // DutyProfile[incs] equals the pass total while DutyProfile[0] stays 0.
                    TemperatureProfileHot[inc + 1] = tHot;
                    VaporFractionProfileHot[inc + 1] = vf_hot_prev;
                    VaporFractionProfileCold[inc] = vf_cold_prev;
                    // The cold temperature is written at the far end of the increment, together
                    // with the hot one.
                    TemperatureProfileCold[inc + 1] = tCold;
                    DutyProfile[inc + 1] = Q_cum;

                    if (Re_T > 0.0)
                    {
                        // This is a Blasius friction term (Darcy form) over one increment length L/incs,
                        // multiplied by the pass count. Summed over all increments it covers the
                        // tube length once per pass. It is skipped when Re_T is zero, where
                        // Re^-0.25 would be infinite.
                        double f = 0.316 * Math.Pow(Re_T, -0.25) * (L / incs) / Di * rhoT * Vt * Vt / 2.0 * passes;
                        TubePD += f;
                    }
                }

                // The reported film coefficients are plain arithmetic means over the increments,
                // with no area or duty weighting.
                hShell_sum /= incs;
                hTube_sum /= incs;

                // The hot outlet is the last node. In counter-current flow the cold outlet is node
                // 0, and the cold outlet enthalpy is rebuilt as inlet enthalpy plus this pass's
                // duty, which matches the hot side's loss.
                T_hot_out = tHot;
                T_cold_out = FlowDir == FlowDirection.CounterCurrent ? TemperatureProfileCold[0] : tCold;
                if (FlowDir == FlowDirection.CounterCurrent)
                    hIn_c = inStream1.Phases[0].Properties.enthalpy.GetValueOrDefault() + Q_cum / (m1 * 1000.0 + 1e-30);

                // Node incs is reset to the cold inlet temperature, so the counter-current profile
                // stays anchored at the cold inlet for the next pass.
                if (FlowDir == FlowDirection.CounterCurrent)
                    TemperatureProfileCold[incs] = t1;

                // Convergence needs at least two passes, a duty above 1 W and a relative change
                // below Tolerance. With the default 1e-6, a 100 kW duty must settle within 0.1 W.
                if (iter > 1 && Math.Abs(Q_cum) > 1.0 &&
                    Math.Abs(Q_cum - Q_prev) / Math.Abs(Q_cum) < Tolerance)
                {
                    converged = true;
                    break;
                }
                Q_prev = Q_cum;
            }

            // Shell-side pressure drop
            double rho_shell_mean = 800.0;
            // The shell pressure drop uses properties at the mean of the shell-side inlet and
            // outlet temperatures, taking only liquid density and viscosity, with 800 kg/m³ and 1
            // mPa·s when they are unavailable.
            double mu_shell_mean = 1e-3;
            try
            {
                double t_mean_shell = ((shellSideHot ? t0 : t1) + (shellSideHot ? T_hot_out : T_cold_out)) / 2.0;
                var psMean = shellSideHot ? hotS : coldS;
                var clone = (WELNOLIO.Thermodynamics.Streams.MaterialStream)psMean.Clone();
                clone.PropertyPackage = psMean.PropertyPackage;
                clone.SetPressure(shellSideHot ? p0 : p1);
                clone.SetTemperature(t_mean_shell);
                clone.SetFlashSpec("PT");
                clone.AssignSelfToPP();
                clone.Calculate(null);
                if (clone.GetPhase("OverallLiquid").Properties.density.HasValue) rho_shell_mean = clone.GetPhase("OverallLiquid").Properties.density.GetValueOrDefault();
                if (clone.GetPhase("OverallLiquid").Properties.viscosity.HasValue) mu_shell_mean = clone.GetPhase("OverallLiquid").Properties.viscosity.GetValueOrDefault();
            }
            catch { }

            double m_shell = (shellSideHot ? m0 : m1);
            double mdot_shell = m_shell / (geo.Sm + 1e-30);
            // The mass velocity and Reynolds number are recomputed with the mean viscosity, and
            // the J factors are recomputed for that Reynolds number before the pressure-drop call.
            // Its result replaces whatever ShellPD held from the march.
            double Re_shell = De * mdot_shell / (mu_shell_mean + 1e-30);

            ShellPD = BellDelawareCorrelations.ComputeShellPressureDrop(
                mdot_shell, rho_shell_mean, Re_shell, geo, STProperties,
                BellDelawareCorrelations.ComputeJFactors(STProperties, geo, Re_shell));

            // Tube-side pressure drop
            double rho_tube_mean = 800.0;
            // The tube mean density is taken at the mean of the tube-side inlet and outlet
            // temperatures, with 800 kg/m³ as the fallback.
            try
            {
                double t_mean_tube = ((shellSideHot ? t1 : t0) + (shellSideHot ? T_cold_out : T_hot_out)) / 2.0;
                var psMean = shellSideHot ? coldS : hotS;
                var clone = (WELNOLIO.Thermodynamics.Streams.MaterialStream)psMean.Clone();
                clone.PropertyPackage = psMean.PropertyPackage;
                clone.SetPressure(shellSideHot ? p1 : p0);
                clone.SetTemperature(t_mean_tube);
                clone.SetFlashSpec("PT");
                clone.AssignSelfToPP();
                clone.Calculate(null);
                if (clone.GetPhase("OverallLiquid").Properties.density.HasValue) rho_tube_mean = clone.GetPhase("OverallLiquid").Properties.density.GetValueOrDefault();
            }
            catch { }

            // A return loss of four velocity heads per pass is added to the friction summed during
            // the last pass, so 2 passes at 1000 kg/m³ and 1 m/s add 4000 Pa.
            double Ac_tube = (double)Nt / passes * Math.PI / 4.0 * Di * Di;
            double m_tube = (shellSideHot ? m1 : m0);
            double Vt_tube = m_tube / (rho_tube_mean * Ac_tube + 1e-30);
            TubePD += 4.0 * passes * rho_tube_mean * Vt_tube * Vt_tube / 2.0;

            // Nozzle losses on tube side
            if (STProperties.Nozzle_TubeIn_Di > 0)
            {
                // Each tube nozzle adds one velocity head at its own velocity, after its diameter
                // is converted from mm to m. A 100 mm nozzle carrying 10 kg/s at 1000 kg/m³ runs
                // at about 1.27 m/s and adds about 810 Pa.
                double Anoz_in = (Math.PI / 4.0) * Math.Pow(STProperties.Nozzle_TubeIn_Di / 1000.0, 2.0);
                double Vin = (shellSideHot ? m1 : m0) / (rho_tube_mean * Anoz_in + 1e-30);
                TubePD += rho_tube_mean * Vin * Vin / 2.0;
            }
            if (STProperties.Nozzle_TubeOut_Di > 0)
            {
                double Anoz_out = (Math.PI / 4.0) * Math.Pow(STProperties.Nozzle_TubeOut_Di / 1000.0, 2.0);
                double Vout = (shellSideHot ? m1 : m0) / (rho_tube_mean * Anoz_out + 1e-30);
                TubePD += rho_tube_mean * Vout * Vout / 2.0;
            }

            // The results take the last pass's values, whether or not it converged.
            Q = Q_cum;
            HotSideOutletTemperature = T_hot_out;
            ColdSideOutletTemperature = T_cold_out;
            ShellSidePressureDrop = ShellPD;
            TubeSidePressureDrop = TubePD;
            ShellSideCoefficient = hShell_sum;
            TubeSideCoefficient = hTube_sum;

            // LMTD uses the computed outlets and the flow direction, while F depends on the shell
            // pass count.
            LMTD = TwoPhaseCorrelations.ComputeLMTD(t0, T_hot_out, t1, T_cold_out,
                FlowDir == FlowDirection.CounterCurrent);
            LMTD_F = TwoPhaseCorrelations.ComputeFCorrection(t0, T_hot_out, t1, T_cold_out,
                STProperties.Shell_NumberOfPasses);

            // U is Q / (A · LMTD · F) and is written only when all three are positive; otherwise
            // the property keeps the value from an earlier calculation.
            if (LMTD > 0 && LMTD_F > 0 && Area > 0)
                OverallCoefficientCalc = Q_cum / (Area * LMTD * LMTD_F);

            // Efficiency is the duty over Cmin times the inlet difference, using inlet heat
            // capacities, so 166.6 kW with Cmin = 2000 W/K and 100 K gives 0.833.
            ThermalEfficiency = Math.Min(C_hot, C_cold) * (t0 - t1) > 0 ?
                Q_cum / (Math.Min(C_hot, C_cold) * (t0 - t1)) : 0.0;

            // Each stream's outlet pressure loses the drop of the side it flows through, and
            // Shell_Fluid decides which stream takes the shell drop.
            double hot_P_out = p0 - (shellSideHot ? ShellPD : TubePD);
            double cold_P_out = p1 - (shellSideHot ? TubePD : ShellPD);

            if (hot_P_out <= 0)
                throw new Exception(string.Format("Hot-side outlet pressure is non-positive ({0:F0} Pa). Pressure drop ({1:F0} Pa) exceeds inlet pressure ({2:F0} Pa).", hot_P_out, (shellSideHot ? ShellPD : TubePD), p0));
            if (cold_P_out <= 0)
                throw new Exception(string.Format("Cold-side outlet pressure is non-positive ({0:F0} Pa). Pressure drop ({1:F0} Pa) exceeds inlet pressure ({2:F0} Pa).", cold_P_out, (shellSideHot ? TubePD : ShellPD), p1));

            // The outlets receive the final enthalpies of the march and the computed pressures.
            SetOutletStream(hotOut, inStream0, hot_P_out, hIn_h);
            SetOutletStream(coldOut, inStream1, cold_P_out, hIn_c);

            // The crossflow velocity for the vibration check is the shell mass velocity over the
            // mean density, and the returned list replaces the previous warnings.
            double v_crossflow = mdot_shell / (rho_shell_mean + 1e-30);
            VibrationWarnings = BellDelawareCorrelations.CheckVibration(STProperties, geo, v_crossflow, rho_shell_mean);

            // The debug line reports duty in kW, U, and whether the loop converged.
            if (DebugMode)
                AppendDebugLine(string.Format("AHX Rating: Q={0:F2} kW  U={1:F1} W/m²K  Converged={2}",
                    Q / 1e3, OverallCoefficientCalc, converged));
        }

        /// <summary>
        /// Sizes the tube count and shell diameter and sets the baffle spacing to meet an outlet
        /// temperature target, writing them into STProperties so that the existing geometry is
        /// overwritten. It first estimates duty and area with an assumed U. It then calls
        /// CalculateRating up to 20 times, scaling the tube count by the duty ratio each time,
        /// until the rated duty is within 2% of the target, and the outlet streams hold what the
        /// last rating wrote.
        /// </summary>
        private void CalculateDesign()
        {
            var inStream0 = GetInletMaterialStream(0);
            var inStream1 = GetInletMaterialStream(1);

            // The inlet values are not validated here; the first CalculateRating call performs the
            // flow, temperature and pressure checks.
            double t0 = inStream0.Phases[0].Properties.temperature.GetValueOrDefault();
            double t1 = inStream1.Phases[0].Properties.temperature.GetValueOrDefault();
            double m0 = inStream0.Phases[0].Properties.massflow.GetValueOrDefault();
            double m1 = inStream1.Phases[0].Properties.massflow.GetValueOrDefault();

            double cpHot = Math.Max(inStream0.Phases[0].Properties.heatCapacityCp.GetValueOrDefault() * 1000.0, 1.0e2);
            double cpCold = Math.Max(inStream1.Phases[0].Properties.heatCapacityCp.GetValueOrDefault() * 1000.0, 1.0e2);

            // Validate outlet temperature specs
            if (HotSideOutletTemperatureSpec.HasValue)
            {
                // Each given spec must be finite and positive, and it must lie strictly between
                // the two inlet temperatures.
                double T_hot_out_spec = HotSideOutletTemperatureSpec.Value;
                if (T_hot_out_spec <= 0 || double.IsNaN(T_hot_out_spec) || double.IsInfinity(T_hot_out_spec))
                    throw new Exception(string.Format("Invalid hot-side outlet temperature spec: {0} K.", T_hot_out_spec));
                if (T_hot_out_spec >= t0)
                    throw new Exception(string.Format("Hot-side outlet temperature spec ({0:F2} K) must be lower than hot-side inlet ({1:F2} K).", T_hot_out_spec, t0));
                if (T_hot_out_spec <= t1)
                    throw new Exception(string.Format("Hot-side outlet temperature spec ({0:F2} K) must be higher than cold-side inlet ({1:F2} K).", T_hot_out_spec, t1));
            }
            if (ColdSideOutletTemperatureSpec.HasValue)
            {
                double T_cold_out_spec = ColdSideOutletTemperatureSpec.Value;
                if (T_cold_out_spec <= 0 || double.IsNaN(T_cold_out_spec) || double.IsInfinity(T_cold_out_spec))
                    throw new Exception(string.Format("Invalid cold-side outlet temperature spec: {0} K.", T_cold_out_spec));
                if (T_cold_out_spec >= t0)
                    throw new Exception(string.Format("Cold-side outlet temperature spec ({0:F2} K) must be lower than hot-side inlet ({1:F2} K).", T_cold_out_spec, t0));
                if (T_cold_out_spec <= t1)
                    throw new Exception(string.Format("Cold-side outlet temperature spec ({0:F2} K) must be higher than cold-side inlet ({1:F2} K).", T_cold_out_spec, t1));
            }

            // If both specs are given, the hot one sets the duty and the cold one is only
            // validated. The duty uses inlet heat capacities, so 5 kg/s at 2000 J/(kg·K) cooled
            // from 400 K to 350 K gives 500 kW.
            double Q_duty;
            if (!HotSideOutletTemperatureSpec.HasValue)
            {
                if (!ColdSideOutletTemperatureSpec.HasValue)
                    throw new Exception("Design mode requires outlet temperature specification.");
                Q_duty = m1 * cpCold * (ColdSideOutletTemperatureSpec.Value - t1);
            }
            else
            {
                Q_duty = m0 * cpHot * (t0 - HotSideOutletTemperatureSpec.Value);
            }

            // The outlet estimates follow from that duty, so the specified side gets its spec
            // back.
            double T_hot_out_est = t0 - Q_duty / (m0 * cpHot + 1e-30);
            double T_cold_out_est = t1 + Q_duty / (m1 * cpCold + 1e-30);

            // The required area uses a U of 500 W/(m²·K) and a counter-current LMTD regardless of
            // FlowDir.
            double Uest = 500.0;
            double LMTD_m = TwoPhaseCorrelations.ComputeLMTD(t0, T_hot_out_est, t1, T_cold_out_est, true);
            double F = TwoPhaseCorrelations.ComputeFCorrection(t0, T_hot_out_est, t1, T_cold_out_est, STProperties.Shell_NumberOfPasses);
            double A_req = Q_duty / (Uest * LMTD_m * F + 1e-30);

            // Compute tube count
            double Do = STProperties.Tube_De / 1000.0;
            // The tubes needed are the required area over the outer area of one tube, with a
            // minimum of 4. For 20 m² with 19.05 mm tubes 4.877 m long, each tube gives about
            // 0.292 m², so 69 tubes.
            double L = STProperties.Tube_Length;
            double A_tube = Math.PI * Do * L;

            int Nt = Math.Max(4, (int)Math.Ceiling(A_req / A_tube));
            STProperties.Tube_NumberPerShell = Nt;

            // Compute shell diameter from tube count and pattern
            double Pt = STProperties.Tube_Pitch / 1000.0;
            bool isSquare = STProperties.Tube_Layout == TubeLayoutEnum.Square90 || STProperties.Tube_Layout == TubeLayoutEnum.RotatedSquare45;
            double Kl = isSquare ? 1.0 : 0.87;
            // The layout factor is 1.0 for square pitches and 0.87 otherwise. The pass factor is
            // 0.9 for two passes, 0.85 for four or more, and 0.93 for any other count.
            double passFactor = STProperties.Tube_PassesPerShell == 2 ? 0.9 : (STProperties.Tube_PassesPerShell >= 4 ? 0.85 : 0.93);

            // Bundle diameter reduces to Pt × sqrt(Kl / passFactor × Nt / (π/4)), the tube count that
            // ValidateGeometry allows for it. For example, 112 tubes on a 23.75 mm triangular pitch
            // with one pass give sqrt(0.87/0.93 × 112 / 0.7854) ≈ 11.55, so about 0.274 m before
            // the clearance is added.
            double Dotl = Do * Math.Sqrt(Kl / passFactor * Nt * Pt * Pt / (Do * Do) / (Math.PI / 4.0));
            // The shell diameter is the bundle diameter plus the shell-baffle clearance. The sum
            // is formed in metres, so the clearance is converted from mm, and the result is stored
            // back in mm.
            double newDs = Dotl + STProperties.Shell_BaffleDiametralClearance / 1000.0;
            STProperties.Shell_Di = newDs * 1000.0;

            // Set central baffle spacing to 30% of the shell diameter
            STProperties.Shell_BaffleSpacing = Math.Max(Math.Min(newDs * 0.3, newDs), 0.05);

            // Re-run rating to refine geometry
            for (int iter = 1; iter <= 20; iter++)
            {
                // Each rating call re-validates the geometry, so a sized layout that fails those
                // checks makes the design throw.
                CalculateRating();

                double Q_actual = Q;

                // Check if Q meets target (within 2%)
                double Q_err = Q_duty / (Q_actual + 1e-30) - 1.0;
                // The tube count scales by the ratio of target to rated duty and is rounded up: a
                // rating that reaches 80% of the target scales 69 tubes by 1.25, giving 87.
                if (Math.Abs(Q_err) < 0.02) break;

                // Adjust tube count
                Nt = Math.Max(4, (int)Math.Ceiling(STProperties.Tube_NumberPerShell * (Q_duty / (Q_actual + 1e-30))));
                STProperties.Tube_NumberPerShell = Nt;
                Dotl = Do * Math.Sqrt(Kl / passFactor * Nt * Pt * Pt / (Do * Do) / (Math.PI / 4.0));
                newDs = Dotl + STProperties.Shell_BaffleDiametralClearance / 1000.0;
                STProperties.Shell_Di = newDs * 1000.0;

                // Widen baffle spacing when the shell-side pressure drop limit is exceeded
                if (MaxShellPressureDrop.HasValue)
                {
                    // The baffle spacing grows by 20% on each step while the shell drop is above
                    // its limit.
                    if (ShellSidePressureDrop > MaxShellPressureDrop.Value)
                        STProperties.Shell_BaffleSpacing *= 1.2;
                }
            }
        }

        /// <summary>
        /// Simulation replaces the rated U with a user-given U. A full rating runs first to supply
        /// area, LMTD, F and pressure drops, and it also writes outlets that are overwritten below.
        /// The duty then becomes U · A · LMTD · F, for example 300 × 50 m² × 20 K × 0.9 = 270 kW,
        /// and the outlet enthalpies follow from each inlet's energy balance.
        /// </summary>
        private void CalculateSimulation()
        {
            if (!OverallCoefficient.HasValue || OverallCoefficient.Value <= 0)
                throw new Exception("Simulation mode requires a positive overall coefficient U.");

            double U_user = OverallCoefficient.Value;
            CalculateRating();
            OverallCoefficientCalc = U_user;
            Q = U_user * Area * LMTD * LMTD_F;

            var inStream0 = GetInletMaterialStream(0);
            var inStream1 = GetInletMaterialStream(1);

            double mdot0 = inStream0.Phases[0].Properties.massflow.GetValueOrDefault();
            double mdot1 = inStream1.Phases[0].Properties.massflow.GetValueOrDefault();

            double p0 = inStream0.Phases[0].Properties.pressure.GetValueOrDefault();
            double p1 = inStream1.Phases[0].Properties.pressure.GetValueOrDefault();
            double h0 = inStream0.Phases[0].Properties.enthalpy.GetValueOrDefault();
            double h1 = inStream1.Phases[0].Properties.enthalpy.GetValueOrDefault();

            double hOut0 = h0 - Q / (mdot0 * 1000.0 + 1e-30);
            double hOut1 = h1 + Q / (mdot1 * 1000.0 + 1e-30);

            // When Shell_Fluid is 0 the hot stream takes the shell drop and the cold stream the
            // tube drop.
            double hotPout = p0 - (STProperties.Shell_Fluid == 0 ? ShellSidePressureDrop : TubeSidePressureDrop);
            double coldPout = p1 - (STProperties.Shell_Fluid == 0 ? TubeSidePressureDrop : ShellSidePressureDrop);

            if (hotPout <= 0)
                throw new Exception(string.Format("Hot-side outlet pressure is non-positive ({0:F0} Pa). Pressure drop ({1:F0} Pa) exceeds inlet pressure ({2:F0} Pa).", hotPout, ShellSidePressureDrop, p0));
            if (coldPout <= 0)
                throw new Exception(string.Format("Cold-side outlet pressure is non-positive ({0:F0} Pa). Pressure drop ({1:F0} Pa) exceeds inlet pressure ({2:F0} Pa).", coldPout, TubeSidePressureDrop, p1));

            // Update outlet temperatures from equilibrium
            try
            {
                // The outlet temperatures come from PH flashes at the outlet pressures with 0.0 as
                // the initial guess. When a flash throws, the temperature from the rating stays.
                inStream0.AssignSelfToPP();
                var res = inStream0.PropertyPackage.CalculateEquilibrium2(WELNOLIO.Interfaces.Enums.FlashCalculationType.PressureEnthalpy, hotPout, hOut0, 0.0);
                HotSideOutletTemperature = res.CalculatedTemperature.GetValueOrDefault();
            }
            catch { }
            try
            {
                inStream1.AssignSelfToPP();
                var res1 = inStream1.PropertyPackage.CalculateEquilibrium2(WELNOLIO.Interfaces.Enums.FlashCalculationType.PressureEnthalpy, coldPout, hOut1, 0.0);
                ColdSideOutletTemperature = res1.CalculatedTemperature.GetValueOrDefault();
            }
            catch { }

            // The outlets are rebuilt from the inlets with the new pressures and the
            // energy-balance enthalpies.
            SetOutletStream(GetOutletMaterialStream(0), inStream0, hotPout, hOut0);
            SetOutletStream(GetOutletMaterialStream(1), inStream1, coldPout, hOut1);
        }

        /// <summary>
        /// Backs out the fouling implied by two measured outlet temperatures on the given geometry.
        /// The actual U follows from the measured duty, and the clean U from a rating with both
        /// fouling resistances set to zero. The overall fouling is the difference of their
        /// reciprocals.
        /// </summary>
        private void CalculateFoulingFactor()
        {
            if (!HotSideOutletTemperatureSpec.HasValue || !ColdSideOutletTemperatureSpec.HasValue)
                throw new Exception("Fouling Factor mode requires both outlet temperatures to be specified.");

            var inStream0 = GetInletMaterialStream(0);
            var inStream1 = GetInletMaterialStream(1);

            // The duty comes from the hot side alone; the cold spec enters only through LMTD and
            // F.
            double t0 = inStream0.Phases[0].Properties.temperature.GetValueOrDefault();
            double t1 = inStream1.Phases[0].Properties.temperature.GetValueOrDefault();
            double m0 = inStream0.Phases[0].Properties.massflow.GetValueOrDefault();
            double T_hot_out_spec = HotSideOutletTemperatureSpec.Value;
            double T_cold_out_spec = ColdSideOutletTemperatureSpec.Value;

            if (T_hot_out_spec <= 0 || double.IsNaN(T_hot_out_spec) || double.IsInfinity(T_hot_out_spec))
                throw new Exception(string.Format("Invalid hot-side outlet temperature spec: {0} K.", T_hot_out_spec));
            if (T_cold_out_spec <= 0 || double.IsNaN(T_cold_out_spec) || double.IsInfinity(T_cold_out_spec))
                throw new Exception(string.Format("Invalid cold-side outlet temperature spec: {0} K.", T_cold_out_spec));
            if (T_hot_out_spec >= t0)
                throw new Exception(string.Format("Hot-side outlet temperature spec ({0:F2} K) must be lower than hot-side inlet ({1:F2} K).", T_hot_out_spec, t0));
            if (T_cold_out_spec <= t1)
                throw new Exception(string.Format("Cold-side outlet temperature spec ({0:F2} K) must be higher than cold-side inlet ({1:F2} K).", T_cold_out_spec, t1));

            double cpHot = Math.Max(inStream0.Phases[0].Properties.heatCapacityCp.GetValueOrDefault() * 1000.0, 1.0e2);
            Q = m0 * cpHot * (t0 - T_hot_out_spec);

            LMTD = TwoPhaseCorrelations.ComputeLMTD(t0, T_hot_out_spec, t1, T_cold_out_spec,
                FlowDir == FlowDirection.CounterCurrent);
            LMTD_F = TwoPhaseCorrelations.ComputeFCorrection(t0, T_hot_out_spec, t1, T_cold_out_spec,
                STProperties.Shell_NumberOfPasses);

            // Compute area from geometry
            var geo = BellDelawareCorrelations.ComputeDerivedGeometry(STProperties, NumberOfIncrements);
            Area = geo.AreaTotal;

            // This is the actual U for the measured duty: with Q = 500 kW, A = 50 m², LMTD = 25 K
            // and F = 1 it is 400 W/(m²·K).
            double Uact = Q / (Area * LMTD * LMTD_F + 1e-30);

            // Clean U: temporarily zero fouling to get Utot
            var prevSh_Fouling = STProperties.Shell_Fouling;
            // The original fouling values are restored in the finally block even if the rating
            // throws. The rating also rewrites LMTD, LMTD_F, pressure drops, film coefficients and
            // the outlet streams, so afterwards those hold clean-rating values except where they
            // are set again below.
            var prevT_Fouling = STProperties.Tube_Fouling;
            STProperties.Shell_Fouling = 0.0;
            STProperties.Tube_Fouling = 0.0;
            double Utot;
            try
            {
                CalculateRating();
                Utot = OverallCoefficientCalc;
            }
            finally
            {
                STProperties.Shell_Fouling = prevSh_Fouling;
                STProperties.Tube_Fouling = prevT_Fouling;
            }
            // The clean rating wrote its own duty; the outlets carry the duty of the specs.
            Q = m0 * cpHot * (t0 - T_hot_out_spec);

            if (Uact > 0 && Utot > 0)
            {
                // With Uact = 400 and a clean U of 500 W/(m²·K), 1/400 − 1/500 = 0.0005 m²·K/W. If
                // the clean U comes out below Uact the factor is negative, and a non-positive U
                // leaves the previous result in place.
                OverallFoulingFactor = 1.0 / Uact - 1.0 / Utot;
                STProperties.OverallFoulingFactor = OverallFoulingFactor;
            }

            HotSideOutletTemperature = T_hot_out_spec;
            ColdSideOutletTemperature = T_cold_out_spec;
            OverallCoefficientCalc = Uact;

            double p0 = inStream0.Phases[0].Properties.pressure.GetValueOrDefault();
            double p1 = inStream1.Phases[0].Properties.pressure.GetValueOrDefault();
            double m1 = inStream1.Phases[0].Properties.massflow.GetValueOrDefault();
            double hOut0 = inStream0.Phases[0].Properties.enthalpy.GetValueOrDefault() - Q / (m0 * 1000.0 + 1e-30);
            double hOut1 = inStream1.Phases[0].Properties.enthalpy.GetValueOrDefault() + Q / (m1 * 1000.0 + 1e-30);

            // The outlets keep the inlet pressures, so no pressure drop is applied in this mode.
            SetOutletStream(GetOutletMaterialStream(0), inStream0, p0, hOut0);
            SetOutletStream(GetOutletMaterialStream(1), inStream1, p1, hOut1);
        }

        // ========================================================================
        //  EDITOR FORM
        // ========================================================================

        public override void DisplayEditForm()
        {
            // Opens the full editor window once and only activates it on later calls; a disposed
            // window is replaced by a new one bound to this object.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorAdvancedHeatExchanger { HeatExchanger = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else
            {
                _editorForm.Activate();
            }
        }

        public override void UpdateEditForm()
        {
            // The refresh is marshalled onto the UI thread when the call arrives from another
            // thread.
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(() => _editorForm.UpdateInfo());
                else
                    _editorForm.UpdateInfo();
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // Clearing the reference lets the next DisplayEditForm build a fresh window.
                _editorForm.Close();
                _editorForm = null;
            }
        }

        // ========================================================================
        //  PROPERTIES INTERFACE
        // ========================================================================

        private WELNOLIO.SharedClasses.SystemsOfUnits.Units ResolveUnits(IUnitsOfMeasure su)
        {
            // Uses su when it is the concrete Units type, and otherwise the flowsheet's selected
            // unit system; every conversion in the three property methods goes through this
            // result.
            return su as WELNOLIO.SharedClasses.SystemsOfUnits.Units
                ?? FlowSheet?.FlowsheetOptions?.SelectedUnitSystem as WELNOLIO.SharedClasses.SystemsOfUnits.Units;
        }

        public override string[] GetProperties(PropertyType proptype)
        {
            // RW requests get the editable names, RO requests the results, and ALL requests both
            // in that order, always followed by the base class's names.
            string[] default_props = base.GetProperties(proptype);
            List<string> adv_props = new List<string>();

            // Read-write properties exposed in the Object Inspector
            if (proptype == PropertyType.RW || proptype == PropertyType.ALL)
                adv_props.AddRange(_rwProps);

            // Read-only results
            if (proptype == PropertyType.ALL || proptype == PropertyType.RO)
                adv_props.AddRange(_roProps);

            return adv_props.Concat(default_props).ToArray();
        }

        /// <summary>
        /// Values are returned in the requested units. Stored millimetre values are divided by 1000
        /// before conversion from SI, and heat duty is likewise divided by 1000, so heat-flow
        /// conversion starts from kW. Unset optional specs return 0.0, counts return as double, and
        /// enums and index-based choices return their names; a stored index outside its name array
        /// makes the lookup throw.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su = null)
        {
            var units = ResolveUnits(su);
            var p = STProperties;
            switch (prop)
            {
                case "Calculation Mode": return CalculationMode.ToString();
                case "Flow Direction": return FlowDir.ToString();
                case "Number of Increments": return (double)NumberOfIncrements;
                case "Max Iterations": return (double)MaxIterations;
                case "Tolerance": return Tolerance;
                case "Overall Coefficient": return OverallCoefficient == null ? 0.0 : WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.heat_transf_coeff, (double)OverallCoefficient);
                case "Hot Side Outlet Temperature Spec": return HotSideOutletTemperatureSpec == null ? 0.0 : WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.temperature, (double)HotSideOutletTemperatureSpec);
                case "Cold Side Outlet Temperature Spec": return ColdSideOutletTemperatureSpec == null ? 0.0 : WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.temperature, (double)ColdSideOutletTemperatureSpec);
                case "Shell TEMA Type": return p.Shell_TEMA_Type;
                case "Shell Inside Diameter": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Shell_Di / 1000.0);
                case "Shell Number of Passes": return (double)p.Shell_NumberOfPasses;
                case "Shells in Series": return (double)p.Shell_NumberOfShellsInSeries;
                case "Shell Fouling Factor": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.foulingfactor, p.Shell_Fouling);
                case "Baffle Type": return new string[] { "Single-Segmental", "Double-Segmental", "No-Tubes-in-Window" }[p.Shell_BaffleType];
                case "Baffle Orientation": return new string[] { "Horizontal", "Vertical" }[p.Shell_BaffleOrientation];
                case "Baffle Cut": return p.Shell_BaffleCut;
                case "Central Baffle Spacing": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.distance, p.Shell_BaffleSpacing);
                case "Inlet Baffle Spacing": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.distance, p.Shell_BaffleSpacingIn);
                case "Outlet Baffle Spacing": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.distance, p.Shell_BaffleSpacingOut);
                case "Sealing Strip Pairs": return (double)p.Shell_SealingStrips;
                case "Shell-Baffle Diametral Clearance": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Shell_BaffleDiametralClearance / 1000.0);
                case "Shell-Side Fluid": return new string[] { "Hot", "Cold" }[p.Shell_Fluid];
                case "Tube Outside Diameter": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Tube_De / 1000.0);
                case "Tube Inside Diameter": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Tube_Di / 1000.0);
                case "Tube Length": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.distance, p.Tube_Length);
                case "Tube Fouling Factor": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.foulingfactor, p.Tube_Fouling);
                case "Number of Tubes per Shell": return (double)p.Tube_NumberPerShell;
                case "Tube Passes per Shell": return (double)p.Tube_PassesPerShell;
                case "Tube Pitch": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Tube_Pitch / 1000.0);
                case "Tube Layout": return p.Tube_Layout.ToString();
                case "Tube Thermal Conductivity": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.thermalConductivity, p.Tube_ThermalConductivity);
                case "Tube Roughness": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Tube_Roughness / 1000.0);
                case "Tube-Baffle Diametral Clearance": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Tube_BaffleClearance / 1000.0);
                case "Tube-Side Fluid": return new string[] { "Hot", "Cold" }[p.Tube_Fluid];
                case "Shell Inlet Nozzle Diameter": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Nozzle_ShellIn_Di / 1000.0);
                case "Shell Outlet Nozzle Diameter": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Nozzle_ShellOut_Di / 1000.0);
                case "Tube Inlet Nozzle Diameter": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Nozzle_TubeIn_Di / 1000.0);
                case "Tube Outlet Nozzle Diameter": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.diameter, p.Nozzle_TubeOut_Di / 1000.0);
                // Read-only
                case "Heat Duty": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.heatflow, Q / 1000.0);
                // Efficiency is given in percent and area in m² without conversion, matching the
                // units that GetPropertyUnit reports.
                case "Thermal Efficiency": return ThermalEfficiency * 100.0;
                case "Hot Side Outlet Temperature": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.temperature, HotSideOutletTemperature);
                case "Cold Side Outlet Temperature": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.temperature, ColdSideOutletTemperature);
                case "LMTD": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.deltaT, LMTD);
                case "F Factor": return LMTD_F;
                case "Overall Coefficient Calc": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.heat_transf_coeff, OverallCoefficientCalc);
                case "Heat Transfer Area": return Area;
                case "Shell-Side Coefficient": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.heat_transf_coeff, ShellSideCoefficient);
                case "Tube-Side Coefficient": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.heat_transf_coeff, TubeSideCoefficient);
                case "Overall Fouling Factor": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.foulingfactor, OverallFoulingFactor);
                case "Shell-Side Pressure Drop": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.deltaP, ShellSidePressureDrop);
                case "Tube-Side Pressure Drop": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(units.deltaP, TubeSidePressureDrop);
                default: return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Returns the unit label for each property name and must cover the same names as
        /// GetPropertyValue. Counts, enums, choices and the F factor return an empty string, and
        /// the baffle cut and efficiency return a percent sign.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su = null)
        {
            var units = ResolveUnits(su);
            switch (prop)
            {
                case "Calculation Mode":
                case "Shell-Side Fluid":
                case "Flow Direction":
                case "Number of Increments":
                case "Number of Tubes per Shell":
                case "Shell Number of Passes":
                case "Shells in Series":
                case "Max Iterations":
                case "Tolerance":
                case "Shell TEMA Type":
                case "Tube-Side Fluid":
                case "Baffle Type":
                case "Tube Layout":
                case "Baffle Orientation":
                case "F Factor":
                case "Sealing Strip Pairs":
                case "Tube Passes per Shell":
                    return "";
                case "Baffle Cut":
                case "Thermal Efficiency":
                    return "%";
                case "Overall Coefficient":
                case "Overall Coefficient Calc":
                case "Shell-Side Coefficient":
                case "Tube-Side Coefficient":
                    return units.heat_transf_coeff;
                case "Hot Side Outlet Temperature Spec":
                case "Cold Side Outlet Temperature Spec":
                case "Hot Side Outlet Temperature":
                case "Cold Side Outlet Temperature":
                    return units.temperature;
                case "LMTD":
                    return units.deltaT;
                case "Heat Duty":
                    return units.heatflow;
                case "Shell-Side Pressure Drop":
                case "Tube-Side Pressure Drop":
                    return units.deltaP;
                case "Heat Transfer Area":
                    return "m²";
                case "Shell Fouling Factor":
                case "Tube Fouling Factor":
                case "Overall Fouling Factor":
                    return units.foulingfactor;
                case "Tube Roughness":
                case "Tube Inside Diameter":
                case "Tube Pitch":
                case "Shell Inside Diameter":
                case "Tube Outside Diameter":
                case "Shell-Baffle Diametral Clearance":
                case "Shell Inlet Nozzle Diameter":
                case "Tube Outlet Nozzle Diameter":
                case "Shell Outlet Nozzle Diameter":
                case "Tube-Baffle Diametral Clearance":
                case "Tube Inlet Nozzle Diameter":
                    return units.diameter;
                case "Inlet Baffle Spacing":
                case "Tube Length":
                case "Central Baffle Spacing":
                case "Outlet Baffle Spacing":
                    return units.distance;
                case "Tube Thermal Conductivity":
                    return units.thermalConductivity;
                default:
                    return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// Parses the incoming value with the invariant culture; when parsing fails, val stays 0,
        /// so a numeric property set from unreadable text becomes 0. Text and enum properties use
        /// the raw string instead. Every handled name returns true, even when nothing changed.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su = null)
        {
            var units = ResolveUnits(su);
            var p = STProperties;
            double val = 0;
            double.TryParse(propval?.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out val);
            string s = propval?.ToString() ?? "";

            switch (prop)
            {
                case "Calculation Mode":
                    AdvHXCalcMode mode;
                    // An unknown mode name leaves CalculationMode as it was.
                    if (Enum.TryParse(s, out mode)) CalculationMode = mode;
                    return true;
                // Any text other than exactly CoCurrent selects counter-current.
                case "Flow Direction": FlowDir = s == "CoCurrent" ? FlowDirection.CoCurrent : FlowDirection.CounterCurrent; return true;
                case "Number of Increments": NumberOfIncrements = (int)val; return true;
                case "Max Iterations": MaxIterations = (int)val; return true;
                case "Tolerance": Tolerance = val; return true;
                // An empty string clears an optional spec to null. Any other text is parsed, so a
                // non-numeric value stores the SI equivalent of 0 rather than null; for a
                // temperature in Celsius that is 273.15 K.
                case "Overall Coefficient": OverallCoefficient = s == "" ? (double?)null : WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.heat_transf_coeff, val); return true;
                case "Hot Side Outlet Temperature Spec": HotSideOutletTemperatureSpec = s == "" ? (double?)null : WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.temperature, val); return true;
                case "Cold Side Outlet Temperature Spec": ColdSideOutletTemperatureSpec = s == "" ? (double?)null : WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.temperature, val); return true;
                case "Shell TEMA Type": p.Shell_TEMA_Type = s; return true;
                case "Shell Inside Diameter": p.Shell_Di = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Shell Number of Passes": p.Shell_NumberOfPasses = (int)val; return true;
                case "Shells in Series": p.Shell_NumberOfShellsInSeries = (int)val; return true;
                case "Shell Fouling Factor": p.Shell_Fouling = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.foulingfactor, val); return true;
                case "Baffle Type":
                    // Unknown baffle type names fall back to index 0, single-segmental. These
                    // names must match the ones GetPropertyValue returns, and their capitalisation
                    // differs from the editor's drop-down text.
                    p.Shell_BaffleType = new string[] { "Single-Segmental", "Double-Segmental", "No-Tubes-in-Window" }.ToList().IndexOf(s);
                    if (p.Shell_BaffleType < 0) p.Shell_BaffleType = 0;
                    return true;
                case "Baffle Orientation": p.Shell_BaffleOrientation = s == "Vertical" ? 1 : 0; return true;
                case "Baffle Cut": p.Shell_BaffleCut = val; return true;
                case "Central Baffle Spacing": p.Shell_BaffleSpacing = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.distance, val); return true;
                case "Inlet Baffle Spacing": p.Shell_BaffleSpacingIn = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.distance, val); return true;
                case "Outlet Baffle Spacing": p.Shell_BaffleSpacingOut = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.distance, val); return true;
                case "Sealing Strip Pairs": p.Shell_SealingStrips = (int)val; return true;
                case "Shell-Baffle Diametral Clearance": p.Shell_BaffleDiametralClearance = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                // Only the exact text Cold selects index 1; anything else means hot.
                case "Shell-Side Fluid": p.Shell_Fluid = s == "Cold" ? 1 : 0; return true;
                case "Tube Outside Diameter": p.Tube_De = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Tube Inside Diameter": p.Tube_Di = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Tube Length": p.Tube_Length = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.distance, val); return true;
                case "Tube Fouling Factor": p.Tube_Fouling = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.foulingfactor, val); return true;
                case "Number of Tubes per Shell": p.Tube_NumberPerShell = (int)val; return true;
                case "Tube Passes per Shell": p.Tube_PassesPerShell = (int)val; return true;
                case "Tube Pitch": p.Tube_Pitch = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Tube Layout":
                    TubeLayoutEnum layout;
                    if (Enum.TryParse(s, out layout)) p.Tube_Layout = layout;
                    return true;
                case "Tube Thermal Conductivity": p.Tube_ThermalConductivity = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.thermalConductivity, val); return true;
                case "Tube Roughness": p.Tube_Roughness = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Tube-Baffle Diametral Clearance": p.Tube_BaffleClearance = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Tube-Side Fluid": p.Tube_Fluid = s == "Cold" ? 1 : 0; return true;
                case "Shell Inlet Nozzle Diameter": p.Nozzle_ShellIn_Di = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Shell Outlet Nozzle Diameter": p.Nozzle_ShellOut_Di = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Tube Inlet Nozzle Diameter": p.Nozzle_TubeIn_Di = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                case "Tube Outlet Nozzle Diameter": p.Nozzle_TubeOut_Di = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(units.diameter, val) * 1000.0; return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        /// <summary>
        /// Clones through a JSON round trip, so members marked JsonIgnore, such as the temperature,
        /// duty and vapor fraction profiles, come back null in the copy.
        /// </summary>
        public override object CloneJSON()
        {
            return JsonConvert.DeserializeObject<AdvancedHeatExchanger>(JsonConvert.SerializeObject(this));
        }

        public override object CloneXML()
        {
            // Clones by saving and reloading XML, so it is subject to the same access-level check
            // as SaveData.
            var newItem = new AdvancedHeatExchanger();
            ((ICustomXMLSerialization)newItem).LoadData(SaveData());
            return newItem;
        }

        public override List<System.Xml.Linq.XElement> SaveData()
        {
            // Saving throws when the access level reported by the platform is below 2, and the
            // message names the component.
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
            {
                throw new Exception(
                    string.Format(
                        "[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.",
                        ComponentName));
            }

            // The base elements come first, followed by this object's properties as serialized by
            // the XML serializer; members marked XmlIgnore, such as the profiles, are left out.
            var elements = base.SaveData();

            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));

            return elements;
        }

        public override bool LoadData(List<System.Xml.Linq.XElement> data)
        {
            // Base data is loaded first, then this class's properties, and the method returns only
            // the result of the second step.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }
    }
}
