/*
 * Provides a dockable editor window for a copper-bed mercury adsorber unit operation. It shows the
 * object's configuration in an editable parameter grid, its results in a read-only grid, and its
 * stream links in two combo-box grids. UpdateInfo reads the flowsheet's unit system and number
 * format first, then rebuilds status, connections, parameters, results, property packages and
 * annotation, and sets Loaded only at the end. The edit handlers return early while Loaded is
 * false, so values the form writes into its own controls are not taken as user edits. Parameter
 * edits are routed by row tag to the config, converted from display units to SI; connection edits
 * go through the flowsheet's connect and disconnect calls and then rebuild the whole form.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.SharedClasses.Extras;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics;
using WeifenLuo.WinFormsUI.Docking;

namespace WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.Editors
{
    public class FormEditorCopperBedAdsorber : DockContent
    {
        /// <summary>
        /// The edited unit operation. It must be assigned before the form loads, because UpdateInfo
        /// and every handler dereference it with no null check.
        /// </summary>
        public CopperBedMercuryAdsorberUnitOperation SimObject;
        /// <summary>
        /// Kept false while UpdateInfo refills the controls and set true at its end. The grid,
        /// annotation, tag and property-package handlers check it so that this filling does not
        /// write values back into SimObject.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// Display unit system, cached by UpdateInfo. Every ConvertFromSI and ConvertToSI call in
        /// this form uses it, so it stays null until the first UpdateInfo runs.
        /// </summary>
        private WELNOLIO.SharedClasses.SystemsOfUnits.Units units = null;
        /// <summary>
        /// Number format string from the flowsheet options. It is used for most parameter values;
        /// results use fixed formats instead.
        /// </summary>
        private string nf = null;

        #region Parameter tags

        /// <summary>
        /// These constants are the row tags of the parameter grid. ApplyParameterChange and
        /// ApplyConditionalStyles compare row.Tag against them to find the config field behind a
        /// row, so each value must stay distinct.
        /// </summary>
        const string P_OP_MODE   = "OperationMode";
        const string P_PRESET    = "Preset";
        const string P_ISO_MODEL = "IsothermModel";
        const string P_MASS      = "SorbentMass";
        const string P_BDEN      = "BulkDensity";
        const string P_VOID      = "VoidFraction";
        const string P_VDIA      = "VesselDia";
        const string P_BLEN      = "BedLen";
        const string P_PDIA      = "PartDia";
        const string P_PSPH      = "PartSph";
        const string P_MAXCAP    = "MaxHgCapacity";
        const string P_QSAT      = "qSat";
        const string P_B0        = "b0";
        const string P_DH        = "dH";
        const string P_KF        = "KF";
        const string P_NF        = "nF";
        const string P_KV        = "kv";
        const string P_BAGE      = "BedAge";
        const string P_USE_T     = "UseInletT";
        const string P_OPT       = "OperatingT";
        const string P_USE_HG    = "UseStreamHg";
        const string P_C_IN      = "C_in_Nm3";
        const string P_C_B       = "C_b_Nm3";
        const string P_HG_COMP   = "HgCompName";

        #endregion

        #region Field tooltips

        /// <summary>
        /// Tooltip texts for the parameter grid. Each key equals the label string passed to
        /// AddComboRow or AddTextRow in PopulateParameters, for example "Isotherm Model (WJ mode)",
        /// so renaming a label without renaming its key drops the pairing.
        /// </summary>
        static readonly Dictionary<string, string> _tooltipParams = new Dictionary<string, string>
        {
            ["Operation Mode"]   =
                "'CapacityBased' — simplified equilibrium capacity model; bed lifetime estimated from maximum Hg capacity.\n" +
                "'WheelerJonas' — applies the Wheeler-Jonas breakthrough model with mass transfer kinetics.",

            ["Sorbent Preset"]   =
                "Select a standard copper-impregnated sorbent to auto-fill bed and isotherm parameters, or 'Custom' to enter values manually.",

            ["Isotherm Model (WJ mode)"] =
                "Adsorption equilibrium isotherm used by the Wheeler-Jonas model:\n" +
                "  • Langmuir — monolayer model with temperature dependency.\n" +
                "  • Freundlich — empirical power-law model.",

            ["Sorbent Mass"]     =
                "Total dry mass of the copper-impregnated sorbent in the bed.",

            ["Bulk Density"]     =
                "Packed bulk density of the sorbent bed.",

            ["Void Fraction"]    =
                "Interparticle void fraction of the packed bed (0–1). Typical values: 0.35–0.45.",

            ["Vessel Inner Diameter"] =
                "Internal diameter of the adsorber vessel. Used for pressure drop and superficial velocity.",

            ["Bed Length"]       =
                "Length of the sorbent bed inside the vessel.",

            ["Particle Diameter"] =
                "Equivalent sphere diameter of sorbent particles. Used in the Ergun pressure drop equation.",

            ["Particle Sphericity"] =
                "Shape factor relative to a perfect sphere (0–1). 1 = perfect sphere.",

            ["Max Hg Capacity"]  =
                "Maximum mercury loading capacity of the sorbent [mg Hg/g sorbent]. Used by the capacity-based operation mode.",
        };

        /// <summary>
        /// Tooltip texts for the results grid. Each key matches a label passed to AddResultRow in
        /// PopulateResults.
        /// </summary>
        static readonly Dictionary<string, string> _tooltipResults = new Dictionary<string, string>
        {
            ["Feed Molar Flow"]    = "Total molar flow rate of the gas stream entering the adsorber.",
            ["Gas Flow (Nm³/h)"]   = "Volumetric gas flow rate at normal conditions (0 °C, 1 atm) [Nm³/h].",
            ["Inlet Hg"]           = "Mercury concentration in the inlet gas [µg/Nm³].",
            ["Outlet Hg"]          = "Mercury concentration in the treated outlet gas [µg/Nm³].",
            ["Removal Efficiency"] = "Fraction of inlet mercury removed by the sorbent bed [%].",
            ["Hg Removed"]         = "Mass flow rate of mercury removed from the gas stream [µg/s].",
            ["Equilibrium Capacity"] = "Mercury loading on the sorbent at equilibrium with the inlet concentration [mg Hg/g].",
            ["Total Bed Capacity"] = "Total mercury that can be held in the entire bed at full saturation [g Hg].",
            ["Bed Lifetime"]       = "Estimated service life before the sorbent reaches its breakthrough concentration [days].",
            ["Bed Pressure Drop"]  = "Gas-phase pressure drop across the packed sorbent bed.",
            ["Bed Saturation"]     = "Current fractional saturation of the bed with mercury [%].",
            ["Stoichiometric t_b"] = "Stoichiometric breakthrough time predicted by the Wheeler-Jonas model [days].",
            ["MTC correction"]     = "Mass transfer correction term in the Wheeler-Jonas model, which reduces the ideal stoichiometric time [h].",
        };

        #endregion

        public FormEditorCopperBedAdsorber()
        {
            InitializeComponent();
            // Sets the initial docking state by casting the global default edit-form location
            // setting to DockState.
            ShowHint = (DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        /// <summary>
        /// Fills every control when the window first loads. UpdateInfo is also called again after
        /// each connection edit.
        /// </summary>
        private void Form_Load(object sender, EventArgs e) => UpdateInfo();

        #region UpdateInfo

        /// <summary>
        /// Rebuilds the whole form from SimObject. It is public so the form can be refreshed from
        /// outside after the object changes.
        /// </summary>
        public void UpdateInfo()
        {
            units = (Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf    = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Cleared before any control is touched, so the handlers ignore the programmatic
            // changes that follow.
            Loaded = false;

            Text              = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text       = SimObject.GraphicObject.Tag;

            // Status is chosen by priority: calculated, then inactive, then error, then not
            // calculated. An error message is therefore shown only for an active object that has
            // not been calculated.
            if (SimObject.Calculated)
            { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated + ")"; lblStatus.ForeColor = System.Drawing.Color.Blue; }
            else if (!SimObject.GraphicObject.Active)
            { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");   lblStatus.ForeColor = System.Drawing.Color.Gray; }
            else if (SimObject.ErrorMessage?.Length > 0)
            {
                // Long messages are cut to 50 characters plus an ellipsis. An 80-character message
                // shows its first 50 characters followed by "…".
                string m = SimObject.ErrorMessage;
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " ("
                               + (m.Length > 50 ? m.Substring(0, 50) + "…" : m) + ")";
                lblStatus.ForeColor = System.Drawing.Color.Red;
            }
            else { lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado"); lblStatus.ForeColor = System.Drawing.Color.Black; }

            lblConnectedTo.Text = "";
            // When both a spec and an adjust are attached, the adjust's tag is shown because it is
            // assigned last.
            if (SimObject.IsSpecAttached)   lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached) lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // connections grid
            var cellTpl = new DataGridViewComboBoxCell();
            // The blank first item lets the user pick "" to unlink a port, which ConnectionChanged
            // treats as a disconnect.
            cellTpl.Items.Add("");
            // Only material streams are offered. The same template is shared by the feed and
            // product grids, so both lists hold the same items.
            cellTpl.Items.AddRange(SimObject.FlowSheet.SimulationObjects.Values
                .Where(x => x.GraphicObject.ObjectType == WELNOLIO.Interfaces.Enums.GraphicObjects.ObjectType.MaterialStream)
                .Select(x => x.GraphicObject.Tag).ToArray());
            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate    = cellTpl;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = cellTpl;

            // Each row holds the connector's index, its name and the tag of the linked object. The
            // index in column 0 is read back by the CellValueChanged handlers to find the
            // connector. Feeds show the upstream AttachedFrom object and products show the
            // downstream AttachedTo object.
            gridFeeds.Rows.Clear();
            int idx = 0;
            foreach (var cp in SimObject.GraphicObject.InputConnectors)
            { gridFeeds.Rows.Add(idx, cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedFrom.Tag : ""); idx++; }

            gridProducts.Rows.Clear();
            idx = 0;
            foreach (var cp in SimObject.GraphicObject.OutputConnectors)
            { gridProducts.Rows.Add(idx, cp.ConnectorName, cp.IsAttached ? cp.AttachedConnector.AttachedTo.Tag : ""); idx++; }

            // These run while Loaded is still false. This matters most for PopulatePropPacks,
            // whose selection change would otherwise reassign SimObject.PropertyPackage.
            PopulateParameters();
            PopulateResults();
            PopulatePropPacks();

            // Annotation
            rtbAnnotations.Text = SimObject.Annotation;

            // Applies the default font to every control after the grids have been refilled.
            FormExtensions.ChangeDefaultFont(this);
            Loaded = true;
        }

        #endregion

        #region Parameters grid population

        /// <summary>
        /// Clears and rebuilds the parameter grid from SimObject.Config. The isotherm and
        /// Wheeler-Jonas sections are added only in WheelerJonas mode, and within them Langmuir
        /// rows or Freundlich rows appear depending on the isotherm model. That is why a change of
        /// mode, isotherm or preset triggers a rebuild.
        /// </summary>
        private void PopulateParameters()
        {
            gridInput.Rows.Clear();
            var cfg    = SimObject.Config;
            bool isWJ  = cfg.OperationMode == CopperBedOperationMode.WheelerJonas;
            bool isLang = cfg.IsothermModel == HgIsothermModel.Langmuir;

            // --- model selection ---
            EditorGridHelpers.AddSectionHeader(gridInput, "Model Selection");
            EditorGridHelpers.AddComboRow(gridInput, "Operation Mode",      new[] { "CapacityBased", "WheelerJonas" }, cfg.OperationMode.ToString(), "", P_OP_MODE);
            // The combo item strings must match the enum member names exactly, because
            // ApplyParameterChange turns them back into enums with Enum.TryParse.
            EditorGridHelpers.AddComboRow(gridInput, "Sorbent Preset",      new[] { "Custom", "CuSOnAlumina", "CopperOnActivatedCarbon", "SulphurImpregnatedCarbon" }, cfg.SorbentPreset.ToString(), "", P_PRESET);
            EditorGridHelpers.AddComboRow(gridInput, "Isotherm Model (WJ mode)", new[] { "Langmuir", "Freundlich" }, cfg.IsothermModel.ToString(), "", P_ISO_MODEL);

            // --- bed ---
            EditorGridHelpers.AddSectionHeader(gridInput, "Bed");
            // Stored values are in SI and are converted to the display unit here.
            // ApplyParameterChange applies the reverse conversion when the value is edited.
            EditorGridHelpers.AddTextRow(gridInput, "Sorbent Mass",   cfg.Bed.SorbentMass.ConvertFromSI(units.mass).ToString(nf),   units.mass,   P_MASS);
            EditorGridHelpers.AddTextRow(gridInput, "Bulk Density",   cfg.Bed.BulkDensity.ConvertFromSI(units.density).ToString(nf), units.density, P_BDEN);
            // Void fraction and sphericity are dimensionless, so they are shown and stored without
            // conversion.
            EditorGridHelpers.AddTextRow(gridInput, "Void Fraction",  cfg.Bed.VoidFraction.ToString(nf),                             "–",        P_VOID);

            // --- vessel sizing ---
            EditorGridHelpers.AddSectionHeader(gridInput, "Vessel Sizing (Pressure Drop)");
            EditorGridHelpers.AddTextRow(gridInput, "Vessel Inner Diameter",  cfg.Bed.VesselDiameter.ConvertFromSI(units.diameter).ToString(nf),    units.diameter, P_VDIA);
            // Bed length and particle diameter are lengths, so they reuse the diameter display
            // unit.
            EditorGridHelpers.AddTextRow(gridInput, "Bed Length",             cfg.Bed.BedLength.ConvertFromSI(units.diameter).ToString(nf),         units.diameter, P_BLEN);
            EditorGridHelpers.AddTextRow(gridInput, "Particle Diameter",      cfg.Bed.ParticleDiameter.ConvertFromSI(units.diameter).ToString(nf),  units.diameter, P_PDIA);
            EditorGridHelpers.AddTextRow(gridInput, "Particle Sphericity",    cfg.Bed.ParticleSphericity.ToString(nf),                              "–",           P_PSPH);

            // --- capacity ---
            EditorGridHelpers.AddSectionHeader(gridInput, "Capacity-Based Parameters");
            // Max capacity is shown and stored in mg Hg/g with no unit-system conversion.
            EditorGridHelpers.AddTextRow(gridInput, "Max Hg Capacity",    cfg.MaxHgCapacity.ToString(nf),                                       "mg Hg/g",      P_MAXCAP);

            // --- Wheeler-Jonas ---
            if (isWJ)
            {
                EditorGridHelpers.AddSectionHeader(gridInput, "Isotherm Parameters (Wheeler-Jonas)");
                if (isLang)
                {
                    EditorGridHelpers.AddTextRow(gridInput, "  qSat  [mol/kg]",    cfg.qSat.ToString(nf),                                           "mol/kg",            P_QSAT);
                    // b0 and k_v use fixed "E3" formatting instead of nf so that very small values
                    // stay readable. For example, 1.5E-05 is shown as "1.500E-005".
                    EditorGridHelpers.AddTextRow(gridInput, "  b0  [Pa⁻¹]",        cfg.b0.ToString("E3"),                                           "Pa⁻¹",             P_B0);
                    EditorGridHelpers.AddTextRow(gridInput, "  dH  [J/mol]",       cfg.dH.ToString(nf),                                             "J/mol",             P_DH);
                }
                else
                {
                    EditorGridHelpers.AddTextRow(gridInput, "  K_F  [mol/(kg·Pa^(1/n))]", cfg.K_F.ToString(nf),                                     "mol/kg/Pa^(1/n)",  P_KF);
                    EditorGridHelpers.AddTextRow(gridInput, "  n_F  [–]",                cfg.n_F.ToString(nf),                                      "–",                P_NF);
                }
                EditorGridHelpers.AddSectionHeader(gridInput, "Wheeler-Jonas Parameters");
                EditorGridHelpers.AddTextRow(gridInput, "  k_v  [s⁻¹]",        cfg.k_v.ToString("E3"),                                          "s⁻¹",              P_KV);
                // Bed age is kept in hours and is not converted.
                EditorGridHelpers.AddTextRow(gridInput, "  Bed Age",           cfg.BedAgeHours.ToString(nf),                                     "h",                 P_BAGE);
            }

            // --- operating conditions ---
            EditorGridHelpers.AddSectionHeader(gridInput, "Operating Conditions");
            // The selected string becomes a boolean in ApplyParameterChange. Only "Inlet Stream"
            // means true, so these item strings must match that comparison.
            EditorGridHelpers.AddComboRow(gridInput, "Temperature Source",    new[] { "Inlet Stream", "Specified" }, cfg.UseInletTemperature ? "Inlet Stream" : "Specified", "", P_USE_T);
            EditorGridHelpers.AddTextRow(gridInput, "Operating Temperature",  cfg.OperatingTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_OPT);

            // --- mercury spec ---
            EditorGridHelpers.AddSectionHeader(gridInput, "Mercury Specification");
            EditorGridHelpers.AddComboRow(gridInput, "Hg Concentration Source", new[] { "From Stream", "Specified" }, cfg.UseStreamHgConcentration ? "From Stream" : "Specified", "", P_USE_HG);
            // Free text, passed to the config unchanged.
            EditorGridHelpers.AddTextRow(gridInput, "  Hg Compound Name",         cfg.HgCompoundName,                                           "–",   P_HG_COMP);
            EditorGridHelpers.AddTextRow(gridInput, "  Inlet Hg  [µg/Nm³]",       cfg.InletHgConcentrationNm3.ToString(nf),                     "µg/Nm³", P_C_IN);
            EditorGridHelpers.AddTextRow(gridInput, "  Breakthrough Spec  [µg/Nm³]", cfg.BreakthroughConcentrationNm3.ToString(nf),               "µg/Nm³", P_C_B);

            // Styling runs only after all rows exist, because it looks rows up by tag. Tooltips
            // are applied last, to the finished rows.
            ApplyConditionalStyles();
            EditorGridHelpers.ApplyTooltips(gridInput, _tooltipParams);
        }

        /// <summary>
        /// Greys out and locks the operating-temperature value when the inlet stream supplies the
        /// temperature, and does the same for the inlet Hg value when the stream supplies the
        /// concentration. Color.Empty restores the inherited colour when a source is switched back
        /// to Specified. The breakthrough spec and compound name rows are never locked.
        /// </summary>
        private void ApplyConditionalStyles()
        {
            var cfg = SimObject.Config;
            bool usingInlTemp = cfg.UseInletTemperature;
            bool usingStrHg   = cfg.UseStreamHgConcentration;

            foreach (DataGridViewRow row in gridInput.Rows)
            {
                string tag = row.Tag?.ToString();
                // Column 1 is the value column; locking only that cell leaves the name and unit
                // cells as they are.
                if (tag == P_OPT) { row.DefaultCellStyle.ForeColor = usingInlTemp ? Color.Gray : Color.Empty; row.Cells[1].ReadOnly = usingInlTemp; }
                if (tag == P_C_IN) { row.DefaultCellStyle.ForeColor = usingStrHg ? Color.Gray : Color.Empty; row.Cells[1].ReadOnly = usingStrHg; }
            }
        }
        #endregion

        #region Results grid

        /// <summary>
        /// Clears the results grid and refills it from SimObject.Results, or leaves it empty when
        /// there are no results. Several values are rescaled for display: fractions times 100 give
        /// percent, kilograms times 1000 give grams, seconds divided by 86400 give days, and
        /// seconds divided by 3600 give hours.
        /// </summary>
        private void PopulateResults()
        {
            gridOutput.Rows.Clear();
            var r = SimObject.Results;
            if (r == null) return;

            EditorGridHelpers.AddResultHeader(gridOutput, "Gas Flow");
            EditorGridHelpers.AddResultRow(gridOutput, "Feed Molar Flow",      r.FeedMolarFlow.ConvertFromSI(units.molarflow).ToString("F4"),   units.molarflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Gas Flow (Nm³/h)",     r.StandardVolumetricFlowNm3h.ToString("F1"),                     "Nm³/h");

            EditorGridHelpers.AddResultHeader(gridOutput, "Mercury Concentrations");
            EditorGridHelpers.AddResultRow(gridOutput, "Inlet Hg",             r.InletHgConcentrationNm3.ToString("F3"),                        "µg/Nm³");
            EditorGridHelpers.AddResultRow(gridOutput, "Outlet Hg",            r.OutletHgConcentrationNm3.ToString("F3"),                       "µg/Nm³");
            // The efficiency is a fraction, so 0.9876 is shown as "98.76" %.
            EditorGridHelpers.AddResultRow(gridOutput, "Removal Efficiency",   (r.HgRemovalEfficiency * 100.0).ToString("F2"),                  "%");
            EditorGridHelpers.AddResultRow(gridOutput, "Hg Removed",           r.HgRemovedMassFlow.ToString("F2"),                              "µg/s");

            EditorGridHelpers.AddResultHeader(gridOutput, "Sorbent State");
            EditorGridHelpers.AddResultRow(gridOutput, "Equilibrium Capacity", r.EquilibriumCapacity.ToString("F2"),                            "mg Hg/g");
            // The capacity is held in kg, so 0.0125 kg is shown as "12.50" g Hg.
            EditorGridHelpers.AddResultRow(gridOutput, "Total Bed Capacity",   (r.TotalBedCapacityKg * 1000.0).ToString("F2"),                  "g Hg");
            EditorGridHelpers.AddResultRow(gridOutput, "Bed Lifetime",         r.BedLifetimeDays.ToString("F1"),                                "days");

            // Pressure drop and saturation rows appear only when their value is positive; zero or
            // negative values hide the row.
            if (r.PressureDrop > 0)
                EditorGridHelpers.AddResultRow(gridOutput, "Bed Pressure Drop", r.PressureDrop.ConvertFromSI(units.deltaP).ToString("F4"), units.deltaP);
            if (r.BedSaturationFraction > 0)
                EditorGridHelpers.AddResultRow(gridOutput, "Bed Saturation", (r.BedSaturationFraction * 100).ToString("F1"), "%");
            // The diagnostics section appears only when a positive stoichiometric time is present.
            if (r.StoichiometricBreakthroughTime > 0)
            {
                EditorGridHelpers.AddResultHeader(gridOutput, "Wheeler-Jonas Diagnostics");
                // For example, 259200 s is shown as "3.00" days, and an MTC correction of 5400 s
                // is shown as "1.50" h.
                EditorGridHelpers.AddResultRow(gridOutput, "Stoichiometric t_b",  (r.StoichiometricBreakthroughTime / 86400.0).ToString("F2"), "days");
                EditorGridHelpers.AddResultRow(gridOutput, "MTC correction",       (r.MassTransferCorrection / 3600.0).ToString("F2"),          "h");
            }

            EditorGridHelpers.ApplyTooltips(gridOutput, _tooltipResults);
        }

        #endregion

        #region Cell value changed

        /// <summary>
        /// Reacts only to edits in the value column (index 1) of real rows, and only after loading.
        /// The change is applied first, so the optional rebuild and the restyling both read the
        /// updated config.
        /// </summary>
        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridInput.Rows[e.RowIndex];
            string tag = row.Tag?.ToString();
            string val = row.Cells[1].Value?.ToString() ?? "";
            ApplyParameterChange(tag, val);

            // A preset change also needs this rebuild so that the values filled in by ApplyPreset
            // appear in the grid.
            if (tag == P_OP_MODE || tag == P_ISO_MODEL || tag == P_PRESET)
                PopulateParameters();  // re-render grid for new visibility

            FormExtensions.ChangeDefaultFont(this);
            // When PopulateParameters ran above it has already restyled the grid; this call covers
            // the two source toggles, which do not trigger a rebuild.
            if (tag == P_USE_T || tag == P_USE_HG) ApplyConditionalStyles();
            // Lets the rest of the flowsheet interface reflect the edited configuration.
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Writes a single grid value into SimObject.Config, chosen by the row tag. Enum and combo
        /// rows use the raw text, and numeric rows use the parsed value, converted to SI where the
        /// field has units.
        /// </summary>
        private void ApplyParameterChange(string tag, string val)
        {
            // Rows with no tag change nothing.
            if (string.IsNullOrEmpty(tag)) return;
            var cfg = SimObject.Config;
            // When parsing fails, v stays 0, so any numeric field below takes 0. NumberStyles.Any
            // with the current culture accepts exponent text such as "1.5E-05", which matches
            // how b0 and k_v are shown.
            double.TryParse(val, System.Globalization.NumberStyles.Any,
                System.Globalization.CultureInfo.CurrentCulture, out double v);

            switch (tag)
            {
                case P_OP_MODE:
                    // If the text does not parse as an enum member, the previous mode is kept.
                    if (Enum.TryParse<CopperBedOperationMode>(val, out var m)) cfg.OperationMode = m;
                    break;
                case P_PRESET:
                    if (Enum.TryParse<SorbentPreset>(val, out var p))
                    {
                        cfg.SorbentPreset = p;
                        // The preset is both recorded and applied, so that ApplyPreset can
                        // overwrite the related config fields. The caller then rebuilds the grid
                        // to show them.
                        MercuryAdsorptionModel.ApplyPreset(cfg, p);
                    }
                    break;
                case P_ISO_MODEL:
                    if (Enum.TryParse<HgIsothermModel>(val, out var im)) cfg.IsothermModel = im;
                    break;
                // Converts the display-unit value back to SI, mirroring the conversion in
                // PopulateParameters.
                case P_MASS:      cfg.Bed.SorbentMass      = v.ConvertToSI(units.mass);      break;
                case P_BDEN:      cfg.Bed.BulkDensity      = v.ConvertToSI(units.density);   break;
                case P_VOID:      cfg.Bed.VoidFraction      = v;                              break;
                case P_VDIA:      cfg.Bed.VesselDiameter    = v.ConvertToSI(units.diameter);  break;
                case P_BLEN:      cfg.Bed.BedLength         = v.ConvertToSI(units.diameter);  break;
                case P_PDIA:      cfg.Bed.ParticleDiameter  = v.ConvertToSI(units.diameter);  break;
                case P_PSPH:      cfg.Bed.ParticleSphericity = v;                             break;
                case P_MAXCAP:    cfg.MaxHgCapacity         = v;                              break;
                case P_QSAT:      cfg.qSat                  = v;                              break;
                case P_B0:        cfg.b0                    = v;                              break;
                case P_DH:        cfg.dH                    = v;                              break;
                case P_KF:        cfg.K_F                   = v;                              break;
                case P_NF:        cfg.n_F                   = v;                              break;
                case P_KV:        cfg.k_v                   = v;                              break;
                case P_BAGE:      cfg.BedAgeHours           = v;                              break;
                // Any text other than "Inlet Stream" selects the specified temperature.
                case P_USE_T:     cfg.UseInletTemperature   = val == "Inlet Stream";          break;
                // The value is converted from the display temperature unit to SI.
                case P_OPT:       cfg.OperatingTemperature  = v.ConvertToSI(units.temperature); break;
                case P_USE_HG:    cfg.UseStreamHgConcentration = val == "From Stream";        break;
                case P_HG_COMP:   cfg.HgCompoundName        = val;                            break;
                // Concentrations are stored in µg/Nm³ exactly as entered.
                case P_C_IN:      cfg.InletHgConcentrationNm3 = v;                           break;
                case P_C_B:       cfg.BreakthroughConcentrationNm3 = v;                      break;
            }
        }

        /// <summary>
        /// Handles a new stream choice in the feed grid's combo column (index 2). The connector
        /// index comes from the row's column 0, which UpdateInfo filled with an int, so the
        /// unboxing cast matches. The full UpdateInfo afterwards rebuilds the grid from the actual
        /// links.
        /// </summary>
        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 2 || e.RowIndex < 0) return;
            int idx  = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
            string v = gridFeeds.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            ConnectionChanged(SimObject.GraphicObject.InputConnectors[idx], "In", v);
            UpdateInfo();
        }

        /// <summary>
        /// Mirrors the feed handler for output connectors, passing "Out" so ConnectionChanged links
        /// in the downstream direction.
        /// </summary>
        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 2 || e.RowIndex < 0) return;
            int idx  = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
            string v = gridProducts.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            ConnectionChanged(SimObject.GraphicObject.OutputConnectors[idx], "Out", v);
            UpdateInfo();
        }

        /// <summary>
        /// Handles three cases. A blank value on an attached port disconnects it. A non-blank value
        /// links the named object, first unlinking whatever the port held. A blank value on a free
        /// port does nothing. Exceptions from the flowsheet are shown as messages instead of being
        /// thrown.
        /// </summary>
        private void ConnectionChanged(WELNOLIO.Interfaces.IConnectionPoint connector, string direction, string value)
        {
            var myGO = SimObject.GraphicObject;
            var fs   = SimObject.GetFlowsheet();

            if (connector.IsAttached && value == "")
            {
                try
                {
                    // Disconnect takes the upstream object first, so for a feed the other object
                    // comes before this one, and for a product it comes after.
                    if (direction == "In") fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO);
                    else                   fs.DisconnectObjects(myGO, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
                fs.UpdateInterface();
            }
            else if (value != "")
            {
                // Finds the chosen object by the tag text picked in the combo.
                var target = fs.GetFlowsheetSimulationObject(value).GraphicObject;
                if (direction == "In")
                {
                    // Only the target's first output connector is checked. If it is already taken,
                    // the method stops without changing the current link.
                    if (target.OutputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    if (connector.IsAttached)
                        try { fs.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO); }
                        catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
                    // Links the target's output 0 to this object's input at the edited connector's
                    // position. This runs in its own try, so it is still attempted after a failed
                    // disconnect.
                    try { fs.ConnectObjects(target, myGO, 0, myGO.InputConnectors.IndexOf(connector)); }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                else
                {
                    // For products, the target's first input must be free.
                    if (target.InputConnectors[0].IsAttached) { fs.ShowMessage("Selected object already connected.", WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); return; }
                    try
                    {
                        // Here the disconnect and connect share one try, so a failed disconnect
                        // skips the connect.
                        if (connector.IsAttached) fs.DisconnectObjects(myGO, connector.AttachedConnector.AttachedTo);
                        fs.ConnectObjects(myGO, target, myGO.OutputConnectors.IndexOf(connector), 0);
                    }
                    catch (Exception ex) { fs.ShowMessage(ex.Message, WELNOLIO.Interfaces.IFlowsheet.MessageType.GeneralError); }
                }
                fs.UpdateInterface();
            }
        }
        #endregion

        #region Event helpers

        /// <summary>
        /// Commits combo-box edits as soon as the selection changes, so CellValueChanged fires at
        /// once rather than when the cell loses focus.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Shared by the feed, product and parameter grids. It sets Cancel on every DataError they
        /// raise.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e) => e.Cancel = true;

        private void rtbAnnotations_TextChanged(object sender, EventArgs e)
        {
            // Writes the annotation back on every text change once loading is done.
            if (Loaded) SimObject.Annotation = rtbAnnotations.Text;
        }

        /// <summary>
        /// Shows a 3-second hint below the tag box while the user types, because the new tag is not
        /// saved until Enter is pressed.
        /// </summary>
        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            if (Loaded)
                ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag, new Point(0, lblTag.Height + 3), 3000);
        }

        /// <summary>
        /// Commits the tag on Enter, then refreshes all open editors so they show the new name.
        /// </summary>
        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return && Loaded)
            {
                SimObject.GraphicObject.Tag = lblTag.Text;
                SimObject.FlowSheet.UpdateOpenEditForms();
            }
        }

        /// <summary>
        /// Lists the flowsheet's property packages by tag and selects the object's current one, or
        /// the first entry if it has none. Because it runs while Loaded is false, the handler below
        /// does not write this selection back.
        /// </summary>
        private void PopulatePropPacks()
        {
            var names = SimObject.FlowSheet.PropertyPackages.Values.Select(x => x.Tag).ToArray();
            cbPropPack.Items.Clear();
            cbPropPack.Items.AddRange(names);
            if (SimObject.PropertyPackage != null)
                cbPropPack.SelectedItem = SimObject.PropertyPackage.Tag;
            else if (cbPropPack.Items.Count > 0)
                cbPropPack.SelectedIndex = 0;
        }

        /// <summary>
        /// Maps the selected tag back to a package. If tags repeat, the first match is assigned.
        /// </summary>
        private void cbPropPack_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!Loaded) return;
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            var pp = SimObject.FlowSheet.PropertyPackages.Values.FirstOrDefault(x => x.Tag == tag);
            SimObject.PropertyPackage = pp;
        }

        /// <summary>
        /// Opens the editing form of the selected package. A missing selection or an unmatched tag
        /// does nothing.
        /// </summary>
        private void btnConfigurePP_Click(object sender, EventArgs e)
        {
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            var pp = SimObject.FlowSheet.PropertyPackages.Values.FirstOrDefault(x => x.Tag == tag);
            pp?.DisplayEditingForm();
        }
        #endregion

        #region Designer-generated code (IComponent / UI)

        /// <summary>
        /// Owns the tooltip component, which Dispose releases along with the form.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox GroupBox5;
        private System.Windows.Forms.TextBox lblTag;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Label lblConnectedTo;
        private System.Windows.Forms.Label Label11;
        private System.Windows.Forms.Label Label12;
        private System.Windows.Forms.Label Label13;
        private System.Windows.Forms.ToolTip ToolTipChangeTag;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPageParams;
        private System.Windows.Forms.TabPage tabPageResults;
        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.TabControl TabControl2;
        private System.Windows.Forms.TabPage TabPage4;
        private System.Windows.Forms.TabPage TabPage5;
        private System.Windows.Forms.DataGridView gridFeeds;
        private System.Windows.Forms.DataGridViewTextBoxColumn colFeedIdx;
        private System.Windows.Forms.DataGridViewTextBoxColumn colFeedPrt;
        private System.Windows.Forms.DataGridViewComboBoxColumn colFeedStr;
        private System.Windows.Forms.DataGridView gridProducts;
        private System.Windows.Forms.DataGridViewTextBoxColumn colProdIdx;
        private System.Windows.Forms.DataGridViewTextBoxColumn colProdPrt;
        private System.Windows.Forms.DataGridViewComboBoxColumn colProdStr;
        private System.Windows.Forms.DataGridView gridInput;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPrmName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPrmVal;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPrmUnit;
        private System.Windows.Forms.DataGridView gridOutput;
        private System.Windows.Forms.DataGridViewTextBoxColumn colResName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colResVal;
        private System.Windows.Forms.DataGridViewTextBoxColumn colResUnit;
        private System.Windows.Forms.RichTextBox rtbAnnotations;
        private System.Windows.Forms.GroupBox gbPropPack;
        private System.Windows.Forms.Label lblPropPack;
        private System.Windows.Forms.ComboBox cbPropPack;
        private System.Windows.Forms.Button btnConfigurePP;

        /// <summary>
        /// Disposes the component container before the base class disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout: a General Info group at the top, a four-tab control (connections,
        /// parameters, results, annotations) and a property-package group anchored at the bottom.
        /// It also wires the events. The handlers rely on the column positions set here: column 2
        /// of the connection grids holds the combo and column 1 of the parameter grid holds the
        /// value.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();

            this.GroupBox5          = new System.Windows.Forms.GroupBox();
            this.lblTag             = new System.Windows.Forms.TextBox();
            this.lblStatus          = new System.Windows.Forms.Label();
            this.lblConnectedTo     = new System.Windows.Forms.Label();
            this.Label11            = new System.Windows.Forms.Label();
            this.Label12            = new System.Windows.Forms.Label();
            this.Label13            = new System.Windows.Forms.Label();
            this.ToolTipChangeTag   = new System.Windows.Forms.ToolTip(this.components);

            this.gbPropPack         = new System.Windows.Forms.GroupBox();
            this.lblPropPack        = new System.Windows.Forms.Label();
            this.cbPropPack         = new System.Windows.Forms.ComboBox();
            this.btnConfigurePP     = new System.Windows.Forms.Button();

            this.tabControl1        = new System.Windows.Forms.TabControl();
            this.tabPage1           = new System.Windows.Forms.TabPage();
            this.tabPageParams      = new System.Windows.Forms.TabPage();
            this.tabPageResults     = new System.Windows.Forms.TabPage();
            this.tabPage3           = new System.Windows.Forms.TabPage();

            this.TabControl2        = new System.Windows.Forms.TabControl();
            this.TabPage4           = new System.Windows.Forms.TabPage();
            this.TabPage5           = new System.Windows.Forms.TabPage();

            this.gridFeeds          = new System.Windows.Forms.DataGridView();
            this.colFeedIdx         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colFeedPrt         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colFeedStr         = new System.Windows.Forms.DataGridViewComboBoxColumn();

            this.gridProducts       = new System.Windows.Forms.DataGridView();
            this.colProdIdx         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colProdPrt         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colProdStr         = new System.Windows.Forms.DataGridViewComboBoxColumn();

            this.gridInput          = new System.Windows.Forms.DataGridView();
            this.colPrmName         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPrmVal          = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPrmUnit         = new System.Windows.Forms.DataGridViewTextBoxColumn();

            this.gridOutput         = new System.Windows.Forms.DataGridView();
            this.colResName         = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colResVal          = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colResUnit         = new System.Windows.Forms.DataGridViewTextBoxColumn();

            this.rtbAnnotations     = new System.Windows.Forms.RichTextBox();

            this.gbPropPack.SuspendLayout();
            this.GroupBox5.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.TabControl2.SuspendLayout();
            this.TabPage4.SuspendLayout();
            this.TabPage5.SuspendLayout();
            this.tabPageParams.SuspendLayout();
            this.tabPageResults.SuspendLayout();
            this.tabPage3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridFeeds)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridProducts)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridInput)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridOutput)).BeginInit();
            this.SuspendLayout();

            // ---- GroupBox5 (General Info) ----
            this.GroupBox5.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.GroupBox5.Controls.AddRange(new System.Windows.Forms.Control[] { lblTag, lblConnectedTo, lblStatus, Label13, Label12, Label11 });
            this.GroupBox5.Location = new System.Drawing.Point(10, 6);
            this.GroupBox5.Size     = new System.Drawing.Size(460, 98);
            this.GroupBox5.TabStop  = false;
            this.GroupBox5.Text     = "General Info";
            this.lblTag.Anchor      = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.lblTag.Location    = new System.Drawing.Point(133, 19);
            this.lblTag.Size        = new System.Drawing.Size(320, 20);
            this.lblTag.TextChanged += new System.EventHandler(this.lblTag_TextChanged);
            this.lblTag.KeyUp       += new System.Windows.Forms.KeyEventHandler(this.lblTag_KeyUp);
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(133, 47);
            this.lblStatus.Text     = "–";
            this.lblConnectedTo.AutoSize = true;
            this.lblConnectedTo.Location = new System.Drawing.Point(133, 72);
            this.lblConnectedTo.Text     = "–";
            this.Label11.AutoSize   = true;
            this.Label11.Location   = new System.Drawing.Point(9, 22);
            this.Label11.Text       = "Object";
            this.Label12.AutoSize   = true;
            this.Label12.Location   = new System.Drawing.Point(9, 47);
            this.Label12.Text       = "Status";
            this.Label13.AutoSize   = true;
            this.Label13.Location   = new System.Drawing.Point(9, 72);
            this.Label13.Text       = "Linked to";

            // ---- tabControl1 ----
            this.tabControl1.Anchor  = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.tabControl1.Location = new System.Drawing.Point(10, 110);
            this.tabControl1.Size     = new System.Drawing.Size(460, 390);
            this.tabControl1.Controls.AddRange(new System.Windows.Forms.Control[] { this.tabPage1, this.tabPageParams, this.tabPageResults, this.tabPage3 });

            // Tab 1 – Connections
            this.tabPage1.Text = "Connections";
            this.tabPage1.Controls.Add(this.TabControl2);
            this.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TabControl2.Controls.AddRange(new System.Windows.Forms.Control[] { this.TabPage4, this.TabPage5 });
            this.TabPage4.Text = "Feeds";
            this.TabPage4.Controls.Add(this.gridFeeds);
            ConfigureConnGrid(this.gridFeeds);
            this.gridFeeds.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { colFeedIdx, colFeedPrt, colFeedStr });
            colFeedIdx.HeaderText = "#"; colFeedIdx.Width = 30; colFeedIdx.ReadOnly = true;
            colFeedPrt.HeaderText = "Port"; colFeedPrt.Width = 160; colFeedPrt.ReadOnly = true;
            colFeedStr.HeaderText = "Connected Object"; colFeedStr.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.gridFeeds.CellValueChanged              += new DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged  += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError                     += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            this.TabPage5.Text = "Products";
            this.TabPage5.Controls.Add(this.gridProducts);
            ConfigureConnGrid(this.gridProducts);
            this.gridProducts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { colProdIdx, colProdPrt, colProdStr });
            colProdIdx.HeaderText = "#"; colProdIdx.Width = 30; colProdIdx.ReadOnly = true;
            colProdPrt.HeaderText = "Port"; colProdPrt.Width = 160; colProdPrt.ReadOnly = true;
            colProdStr.HeaderText = "Connected Object"; colProdStr.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.gridProducts.CellValueChanged           += new DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError                  += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // Tab 2 – Parameters
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.Controls.Add(this.gridInput);
            ConfigureParamGrid(this.gridInput);
            this.gridInput.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { colPrmName, colPrmVal, colPrmUnit });
            colPrmName.HeaderText = "Parameter"; colPrmName.Width = 240; colPrmName.ReadOnly = true;
            colPrmVal.HeaderText = "Value";
            colPrmName.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; colPrmName.FillWeight = 55f;
            colPrmVal.AutoSizeMode  = DataGridViewAutoSizeColumnMode.Fill; colPrmVal.FillWeight  = 25f;
            colPrmUnit.HeaderText = "Unit"; colPrmUnit.Width = 90; colPrmUnit.ReadOnly = true;
            colPrmUnit.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; colPrmUnit.FillWeight = 20f;
            this.gridInput.CellValueChanged              += new DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged  += new EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError                     += new DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // Tab 3 – Results
            this.tabPageResults.Text = "Results";
            this.tabPageResults.Controls.Add(this.gridOutput);
            ConfigureParamGrid(this.gridOutput);
            this.gridOutput.ReadOnly = true;
            this.gridOutput.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { colResName, colResVal, colResUnit });
            colResName.HeaderText = "Property"; colResName.Width = 240; colResName.ReadOnly = true;
            colResVal.HeaderText  = "Value";
            colResName.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; colResName.FillWeight = 55f;
            colResVal.AutoSizeMode  = DataGridViewAutoSizeColumnMode.Fill;
            colResVal.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            colResVal.FillWeight    = 25f;
            colResUnit.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; colResUnit.HeaderText = "Unit"; colResUnit.Width = 90; colResUnit.ReadOnly = true;
            colResUnit.FillWeight   = 20f;

            // Tab 4 – Annotations
            this.tabPage3.Text = "Annotations";
            this.rtbAnnotations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbAnnotations.TextChanged += new System.EventHandler(this.rtbAnnotations_TextChanged);
            this.tabPage3.Controls.Add(this.rtbAnnotations);

            this.AutoScaleDimensions = new System.Drawing.SizeF(96, 96);
            this.AutoScaleMode       = System.Windows.Forms.AutoScaleMode.Dpi;

            // ---- Property Package group, fixed at bottom ----
            this.gbPropPack.Anchor   = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.gbPropPack.Controls.AddRange(new System.Windows.Forms.Control[] { this.btnConfigurePP, this.cbPropPack, this.lblPropPack });
            this.gbPropPack.Location = new System.Drawing.Point(10, 506);
            this.gbPropPack.Size     = new System.Drawing.Size(460, 54);
            this.gbPropPack.TabStop  = false;
            this.gbPropPack.Text     = "Property Package";

            this.lblPropPack.AutoSize = true;
            this.lblPropPack.Location = new System.Drawing.Point(9, 20);
            this.lblPropPack.Text     = "Property Package";

            this.cbPropPack.Anchor           = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.cbPropPack.DropDownStyle    = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbPropPack.FormattingEnabled = true;
            this.cbPropPack.Location         = new System.Drawing.Point(120, 17);
            this.cbPropPack.Size             = new System.Drawing.Size(215, 21);
            this.cbPropPack.SelectedIndexChanged += new System.EventHandler(this.cbPropPack_SelectedIndexChanged);

            this.btnConfigurePP.Anchor   = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.btnConfigurePP.Location = new System.Drawing.Point(341, 15);
            this.btnConfigurePP.Size     = new System.Drawing.Size(110, 25);
            this.btnConfigurePP.Text     = "Configure...";
            this.btnConfigurePP.Click   += new System.EventHandler(this.btnConfigurePP_Click);

            // ---- Form ----
            this.ClientSize = new System.Drawing.Size(480, 570);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.gbPropPack);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas  = WeifenLuo.WinFormsUI.Docking.DockAreas.Float | WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft | WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight;
            this.Text       = "Copper Bed Hg Adsorber";
            this.Load      += new System.EventHandler(this.Form_Load);

            this.gbPropPack.ResumeLayout(false);
            this.gbPropPack.PerformLayout();
            this.GroupBox5.ResumeLayout(false);
            this.GroupBox5.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.TabControl2.ResumeLayout(false);
            this.TabPage4.ResumeLayout(false);
            this.TabPage5.ResumeLayout(false);
            this.tabPageParams.ResumeLayout(false);
            this.tabPageResults.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridFeeds)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridProducts)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridInput)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridOutput)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Shared setup for the connection grids. Users cannot add or delete rows, so rows stay
        /// one-to-one with the connectors listed by UpdateInfo.
        /// </summary>
        private static void ConfigureConnGrid(DataGridView g)
        {
            g.Dock = System.Windows.Forms.DockStyle.Fill;
            g.AllowUserToAddRows = false; g.AllowUserToDeleteRows = false; g.AllowUserToResizeRows = false;
            g.RowHeadersVisible = false;
            g.SelectionMode = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor = System.Drawing.SystemColors.Window;
            g.BorderStyle = System.Windows.Forms.BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
        }

        /// <summary>
        /// Same setup as the connection grids, used for the parameter and result grids, plus a
        /// fixed row height.
        /// </summary>
        private static void ConfigureParamGrid(DataGridView g)
        {
            g.Dock = System.Windows.Forms.DockStyle.Fill;
            g.AllowUserToAddRows = false; g.AllowUserToDeleteRows = false; g.AllowUserToResizeRows = false;
            g.RowHeadersVisible = false;
            g.SelectionMode = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor = System.Drawing.SystemColors.Window;
            g.BorderStyle = System.Windows.Forms.BorderStyle.None;
            g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            // Sets the height that rows added later take from this template.
            g.RowTemplate.Height = 22;
            g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
        }

        #endregion
    }
}
