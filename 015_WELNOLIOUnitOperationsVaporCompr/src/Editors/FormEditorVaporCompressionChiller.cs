/*
 * Builds a docked editor for a vapor compression chiller unit operation and keeps it in two-way
 * sync with that object. UpdateInfo reads the object and its flowsheet into the status labels,
 * connection grids, parameter, refrigerant and results grids, and the property-package combo. It
 * holds the Loaded flag false while doing so, so the change handlers ignore the form's own writes.
 * User edits then flow back through the CellValueChanged handlers: parameter rows go through
 * ApplyParameterChange by their Row.Tag string, refrigerant edits update a composition dictionary,
 * and connection edits link or unlink streams and then rebuild the form.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Globalization;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.ExtensionMethods;
using WeifenLuo.WinFormsUI.Docking;

namespace WELNOLIO.UnitOperations.VaporCompressionChiller.Editors
{
    /// <summary>
    /// Vapor Compression Chiller editor with five tabs:
    /// Connections, Parameters, Refrigerant, Results and Annotations.
    /// Grid columns: [Parameter | Value | Unit]
    /// with a property-pack bar at the bottom.
    /// </summary>
    public class FormEditorVaporCompressionChiller : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// The unit operation being edited. It must be assigned before the form's Load event,
        /// because UpdateInfo and every handler dereference it and its FlowSheet without a null
        /// check.
        /// </summary>
        public VaporCompressionChillerUnitOperation SimObject = null;
        /// <summary>
        /// False while UpdateInfo is filling the controls and true afterward. Every change handler
        /// except the Configure button returns early while it is false, so programmatic cell and
        /// combo writes are not echoed back into SimObject.
        /// </summary>
        public bool Loaded = false;

        /// <summary>
        /// Unit system of the flowsheet, captured on each UpdateInfo. Inputs are converted with it
        /// from SI for display and back to SI when edited.
        /// </summary>
        private SharedClasses.SystemsOfUnits.Units units;
        /// <summary>
        /// Number format string for editable parameter values, replaced by the flowsheet's format
        /// on each UpdateInfo. Results use fixed formats such as F2 instead.
        /// </summary>
        private string nf = ";";

        // ── Parameter tags (stored in Row.Tag) ───────────────────────────────
        private const string P_STAGES           = "Stages";
        /// <summary>
        /// Each tag is stored on its grid row and is the key ApplyParameterChange switches on, so a
        /// tag must match one case there exactly or the edit is ignored.
        /// </summary>
        private const string P_ECON1            = "Econ1";
        private const string P_ECON2            = "Econ2";
        private const string P_REF_PP           = "RefPP";
        private const string P_EVAP_SPEC        = "EvapSpec";
        private const string P_EVAP_T           = "EvapT";
        private const string P_EVAP_P           = "EvapP";
        private const string P_EVAP_HX          = "EvapHX";
        private const string P_EVAP_U           = "EvapU";
        private const string P_EVAP_FOUL        = "EvapFoul";
        private const string P_EVAP_H           = "EvapH";
        private const string P_COND_SPEC        = "CondSpec";
        private const string P_COND_T           = "CondT";
        private const string P_COND_P           = "CondP";
        private const string P_COND_DT          = "CondDT";
        private const string P_COND_HX          = "CondHX";
        private const string P_COND_U           = "CondU";
        private const string P_COND_FOUL        = "CondFoul";
        private const string P_COND_H           = "CondH";
        private const string P_COMP_TYPE_1      = "CompType1";
        private const string P_COMP_TYPE_2      = "CompType2";
        private const string P_COMP_TYPE_3      = "CompType3";
        private const string P_COMP_ETA_IS_1    = "CompEtaIs1";
        private const string P_COMP_ETA_IS_2    = "CompEtaIs2";
        private const string P_COMP_ETA_IS_3    = "CompEtaIs3";
        private const string P_COMP_ETA_MECH_1  = "CompEtaMech1";
        private const string P_COMP_ETA_MECH_2  = "CompEtaMech2";
        private const string P_COMP_ETA_MECH_3  = "CompEtaMech3";
        private const string P_COMP_SPEED_1     = "CompSpeed1";
        private const string P_COMP_SPEED_2     = "CompSpeed2";
        private const string P_COMP_SPEED_3     = "CompSpeed3";
        private const string P_COMP_CLR_1       = "CompClr1";
        private const string P_COMP_CLR_2       = "CompClr2";
        private const string P_COMP_CLR_3       = "CompClr3";

        /// <summary>
        /// Only builds the controls; nothing is read from SimObject until the Load event fires.
        /// </summary>
        public FormEditorVaporCompressionChiller()
        {
            this.InitializeComponent();
            // The default dock position comes from global settings and is cast straight to the
            // docking library's DockState.
            this.ShowHint = (DockState)GlobalSettings.Settings.DefaultEditFormLocation;
        }

        /// <summary>
        /// Populates everything on first show, then applies the shared default font to the controls
        /// just built.
        /// </summary>
        private void Form_Load(object sender, EventArgs e)
        {
            UpdateInfo();
            this.ChangeDefaultFont();
        }

        // ══════════════════════════════════════════════════════════════════════
        //  UpdateInfo
        // ══════════════════════════════════════════════════════════════════════

        public void UpdateInfo()
        {
            // Refreshed on every call so a unit-system change in the flowsheet shows up the next
            // time the editor is rebuilt.
            units = (SharedClasses.SystemsOfUnits.Units)SimObject.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            nf = SimObject.FlowSheet.FlowsheetOptions.NumberFormat;
            // Cleared first so the Rows.Clear and Rows.Add calls below, which raise
            // CellValueChanged, do not write back into the object.
            Loaded = false;

            this.Text = SimObject.GraphicObject.Tag + " (" + SimObject.GetDisplayName() + ")";
            lblTag.Text = SimObject.GraphicObject.Tag;
            rtbAnnotations.Text = SimObject.Annotation;

            // Status is chosen in priority order: calculated wins, then inactive, then an error
            // message, then plain not calculated. For example, an active object with an error is
            // shown red only when it is not also marked calculated.
            if (SimObject.Calculated)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Calculado") + " (" + SimObject.LastUpdated.ToString() + ")";
                lblStatus.ForeColor = System.Drawing.Color.Blue;
            }
            else if (!SimObject.GraphicObject.Active)
            {
                lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Inativo");
                lblStatus.ForeColor = System.Drawing.Color.Gray;
            }
            else
            {
                // The null-conditional makes a null message compare false, so it falls through to
                // the not-calculated branch.
                if (SimObject.ErrorMessage?.Length > 0)
                {
                    var msg = SimObject.ErrorMessage;
                    // Long messages are cut to keep the label short. An 80-character message shows
                    // its first 50 characters plus "...", while a 30-character message shows in
                    // full.
                    lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("Erro") + " (" + (msg.Length > 50 ? msg.Substring(0, 50) + "..." : msg) + ")";
                    lblStatus.ForeColor = System.Drawing.Color.Red;
                }
                else
                {
                    lblStatus.Text = SimObject.FlowSheet.GetTranslatedString("NoCalculado");
                    lblStatus.ForeColor = System.Drawing.Color.Black;
                }
            }

            // When both a spec and an adjust are attached, the adjust's tag wins because it is
            // assigned last.
            lblConnectedTo.Text = "";
            if (SimObject.IsSpecAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedSpecId].GraphicObject.Tag;
            if (SimObject.IsAdjustAttached)
                lblConnectedTo.Text = SimObject.FlowSheet.SimulationObjects[SimObject.AttachedAdjustId].GraphicObject.Tag;

            // Build combo cells for stream connections
            var cell1 = new DataGridViewComboBoxCell();
            // The leading blank entry is the "not connected" choice; selecting it makes
            // ConnectionChanged disconnect the port.
            cell1.Items.Add("");
            cell1.Items.AddRange(
                SimObject.FlowSheet.SimulationObjects.Values
                    .Where(x => x.GraphicObject.ObjectType == ObjectType.MaterialStream)
                    .Select(x => x.GraphicObject.Tag)
                    .ToArray());

            // Energy-stream tags are collected separately so energy ports can offer only energy
            // streams.
            var cell2 = new DataGridViewComboBoxCell();
            cell2.Items.Add("");
            cell2.Items.AddRange(
                SimObject.FlowSheet.SimulationObjects.Values
                    .Where(x => x.GraphicObject.ObjectType == ObjectType.EnergyStream)
                    .Select(x => x.GraphicObject.Tag)
                    .ToArray());

            ((DataGridViewComboBoxColumn)gridFeeds.Columns[2]).CellTemplate = cell1;
            ((DataGridViewComboBoxColumn)gridProducts.Columns[2]).CellTemplate = cell1;

            // Column 0 holds the connector's index as an int. The feeds handler casts it back to
            // find the same connector, so rows must stay in connector order.
            gridFeeds.Rows.Clear();
            int idx = 0;
            foreach (var cp in SimObject.GraphicObject.InputConnectors)
            {
                gridFeeds.Rows.Add(new object[]
                {
                    idx,
                    cp.ConnectorName,
                    cp.IsAttached ? cp.AttachedConnector.AttachedFrom.Tag : ""
                });

                // After Rows.Add the new row is the last one, so this condition holds for every
                // energy connector and its cell is swapped for an energy-stream list.
                if (cp.IsEnergyConnector && idx < gridFeeds.Rows.Count)
                {
                    var c = new DataGridViewComboBoxCell();
                    c.Items.Add("");
                    // Skip(1) drops cell2's own blank entry, and one blank is added above, so the
                    // list has exactly one blank entry followed by the energy-stream tags.
                    c.Items.AddRange(cell2.Items.Cast<object>().Skip(1).ToArray());
                    c.Value = cp.IsAttached ? cp.AttachedConnector.AttachedFrom.Tag : "";
                    // Replacing the cell on this one row leaves the material-stream template in
                    // place for the other feed rows.
                    gridFeeds.Rows[gridFeeds.Rows.Count - 1].Cells[2] = c;
                }
                idx++;
            }

            gridProducts.Rows.Clear();
            idx = 0;
            // Products are shown by the object their outlet points to (AttachedTo), while feeds
            // are shown by the object they come from (AttachedFrom).
            foreach (var cp in SimObject.GraphicObject.OutputConnectors)
            {
                gridProducts.Rows.Add(new object[]
                {
                    idx,
                    cp.ConnectorName,
                    cp.IsAttached ? cp.AttachedConnector.AttachedTo.Tag : ""
                });
                idx++;
            }

            // Each Populate call clears and refills its own grid, so calling UpdateInfo again
            // never duplicates rows.
            PopulateParameters();
            PopulateRefrigerant();
            PopulateResults();

            // Property pack
            PopulatePropPacks();

            // Set only after all grids and the combo are filled, which re-enables the change
            // handlers.
            Loaded = true;
        }

        // ── Parameters grid population ─────────────────────────────────────

        private void PopulateParameters()
        {
            // Rows are added in a fixed order with a tag on each, and edits find their target by
            // tag rather than by position.
            gridInput.Rows.Clear();

            // General section header
            EditorGridHelpers.AddSectionHeader(gridInput, "General");
            // Combo values are strings. NumberOfStages is shown as "1".."3" and parsed back with
            // int.TryParse, and economizer flags use "Yes"/"No", which ApplyParameterChange
            // compares literally.
            EditorGridHelpers.AddComboRow(gridInput, "Number of Stages", new[] { "1", "2", "3" }, SimObject.NumberOfStages.ToString(), "", P_STAGES);
            EditorGridHelpers.AddComboRow(gridInput, "Economizer after Stage 1", new[] { "Yes", "No" }, SimObject.HasEconomizerAfterStage(1) ? "Yes" : "No", "", P_ECON1);
            EditorGridHelpers.AddComboRow(gridInput, "Economizer after Stage 2", new[] { "Yes", "No" }, SimObject.HasEconomizerAfterStage(2) ? "Yes" : "No", "", P_ECON2);
            // Property package tags fill the combo, so the refrigerant package is stored and set
            // by tag text.
            var propPackNames = SimObject.FlowSheet.PropertyPackages.Values
                .Select(pp => pp.Tag)
                .ToArray();
            // With no packages in the flowsheet, the combo gets a single blank item so the row can
            // still be created. A null current package is shown as blank.
            EditorGridHelpers.AddComboRow(gridInput, "Refrigerant Property Package",
                propPackNames.Length > 0 ? propPackNames : new[] { "" },
                SimObject.RefrigerantPropertyPackage ?? "", "", P_REF_PP);

            // Evaporator section
            EditorGridHelpers.AddSectionHeader(gridInput, "Evaporator");
            // The combo strings here must equal the EvaporatorSpec enum names, because edits are
            // parsed back with Enum.TryParse.
            EditorGridHelpers.AddComboRow(gridInput, "Spec Mode", new[] { "Temperature", "Pressure" }, SimObject.EvaporatorSpecification.ToString(), "", P_EVAP_SPEC);
            // Temperature and pressure are kept in SI on the object and converted to the flowsheet
            // units for display. The edit path converts them back with ConvertToSI.
            EditorGridHelpers.AddTextRow(gridInput, "Temperature", SimObject.EvaporatorTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_EVAP_T);
            EditorGridHelpers.AddTextRow(gridInput, "Pressure", SimObject.EvaporatorPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_EVAP_P);
            EditorGridHelpers.AddComboRow(gridInput, "HX Type", Enum.GetNames(typeof(HeatExchangerType)), SimObject.EvaporatorHXType.ToString(), "", P_EVAP_HX);
            // The U, fouling and h values are shown and stored without conversion in the fixed
            // units in the Unit column. Entering 0 for U or h selects the correlation or default
            // named in the label.
            EditorGridHelpers.AddTextRow(gridInput, "U Override (0=corr.)", SimObject.EvaporatorU_Override.ToString(nf), "W/m2.K", P_EVAP_U);
            EditorGridHelpers.AddTextRow(gridInput, "Fouling Resistance", SimObject.EvaporatorFoulingResistance.ToString(nf), "m2.K/W", P_EVAP_FOUL);
            EditorGridHelpers.AddTextRow(gridInput, "Process-side h (0=default)", SimObject.EvaporatorProcessSideH_Override.ToString(nf), "W/m2.K", P_EVAP_H);

            // Condenser section
            EditorGridHelpers.AddSectionHeader(gridInput, "Condenser");
            // As with the evaporator, these three strings must match the CondenserSpec enum names
            // for edits to take effect.
            EditorGridHelpers.AddComboRow(gridInput, "Spec Mode", new[] { "FixedTemperature", "FixedPressure", "ApproachDeltaT" }, SimObject.CondenserSpecification.ToString(), "", P_COND_SPEC);
            EditorGridHelpers.AddTextRow(gridInput, "Temperature", SimObject.CondenserTemperature.ConvertFromSI(units.temperature).ToString(nf), units.temperature, P_COND_T);
            EditorGridHelpers.AddTextRow(gridInput, "Pressure", SimObject.CondenserPressure.ConvertFromSI(units.pressure).ToString(nf), units.pressure, P_COND_P);
            // Approach DeltaT is a difference, so it is shown in K with no unit-system conversion
            // and written back as entered.
            EditorGridHelpers.AddTextRow(gridInput, "Approach DeltaT", SimObject.CondenserApproachDeltaT.ToString(nf), "K", P_COND_DT);
            EditorGridHelpers.AddComboRow(gridInput, "HX Type", Enum.GetNames(typeof(HeatExchangerType)), SimObject.CondenserHXType.ToString(), "", P_COND_HX);
            EditorGridHelpers.AddTextRow(gridInput, "U Override (0=corr.)", SimObject.CondenserU_Override.ToString(nf), "W/m2.K", P_COND_U);
            EditorGridHelpers.AddTextRow(gridInput, "Fouling Resistance", SimObject.CondenserFoulingResistance.ToString(nf), "m2.K/W", P_COND_FOUL);
            EditorGridHelpers.AddTextRow(gridInput, "Cooling-side h (0=auto)", SimObject.CondenserCoolingSideH_Override.ToString(nf), "W/m2.K", P_COND_H);

            // Compressor sections (3 stages)
            var etas    = SimObject.IsentropicEfficiencies;
            var mechs   = SimObject.MechanicalEfficiencies;
            var types   = SimObject.CompressorTypes;
            var speeds  = SimObject.CompressorSpeeds;
            var clears  = SimObject.ClearanceRatios;

            // The tag arrays line up with the stage index, so row i of each kind carries the tag
            // ApplyParameterChange maps back to element i.
            var tagsType  = new[] { P_COMP_TYPE_1,    P_COMP_TYPE_2,    P_COMP_TYPE_3 };
            var tagsEtaIs = new[] { P_COMP_ETA_IS_1,  P_COMP_ETA_IS_2,  P_COMP_ETA_IS_3 };
            var tagsEtaM  = new[] { P_COMP_ETA_MECH_1,P_COMP_ETA_MECH_2,P_COMP_ETA_MECH_3 };
            var tagsSpeed = new[] { P_COMP_SPEED_1,   P_COMP_SPEED_2,   P_COMP_SPEED_3 };
            var tagsClr   = new[] { P_COMP_CLR_1,     P_COMP_CLR_2,     P_COMP_CLR_3 };

            // Each stage gets its own header, but the labels inside repeat, so the row tags, not
            // the labels, tell the stages apart.
            for (int i = 0; i < 3; i++)
            {
                EditorGridHelpers.AddSectionHeader(gridInput, $"Compressor Stage {i+1}");
                // The combo strings must match the CompressorType enum names for SetCompType to
                // accept an edit.
                EditorGridHelpers.AddComboRow(gridInput, "Type",                new[] { "Centrifugal", "Reciprocating" }, types[i].ToString(), "", tagsType[i]);
                EditorGridHelpers.AddTextRow(gridInput, "Isentropic Efficiency", etas[i].ToString(nf),   "-",         tagsEtaIs[i]);
                EditorGridHelpers.AddTextRow(gridInput, "Mechanical Efficiency", mechs[i].ToString(nf),  "-",         tagsEtaM[i]);
                EditorGridHelpers.AddTextRow(gridInput, "Speed",                 speeds[i].ToString(nf), "rpm",       tagsSpeed[i]);
                EditorGridHelpers.AddTextRow(gridInput, "Clearance Ratio",       clears[i].ToString(nf), "-",         tagsClr[i]);
            }

            // Apply parameter tooltips
            EditorGridHelpers.ApplyTooltips(gridInput, _tooltipParams);
        }

        // ── Refrigerant tab ───────────────────────────────────────────────

        private void PopulateRefrigerant()
        {
            // Cleared before the null check so a missing flowsheet leaves an empty grid rather
            // than stale rows.
            gridRefrigerant.Rows.Clear();

            if (SimObject.FlowSheet == null) return;

            // One row is built per selected compound, so the grid lists the flowsheet's compounds,
            // not just those already in the composition.
            var compounds = SimObject.FlowSheet.SelectedCompounds;
            var composition = SimObject.RefrigerantComposition;

            foreach (var kvp in compounds)
            {
                double val = 0;
                // Compounds absent from the composition, or a null composition, show 0. For
                // example, with only one of two compounds in the dictionary, the other compound
                // shows 0.
                if (composition != null && composition.ContainsKey(kvp.Key))
                    val = composition[kvp.Key];

                // G6 keeps up to six significant digits, so 0.123456789 displays as 0.123457.
                gridRefrigerant.Rows.Add(new object[] { kvp.Key, val.ToString("G6") });
            }
        }

        // ── Results tab ───────────────────────────────────────────────────

        private void PopulateResults()
        {
            // The results grid is read-only and rebuilt in full on every UpdateInfo, so it only
            // reflects the object's values at that moment.
            gridOutput.Rows.Clear();

            EditorGridHelpers.AddResultHeader(gridOutput, "Cycle Performance");
            // COP is dimensionless and shown to four decimals without unit conversion.
            EditorGridHelpers.AddResultRow(gridOutput, "COP", SimObject.COP.ToString("F4"), "-");
            // The duty is divided by 1000 before conversion. For example, an EvaporatorDuty of
            // 25000 reaches ConvertFromSI as 25. The same scaling is used for condenser duty and
            // shaft power.
            EditorGridHelpers.AddResultRow(gridOutput, "Evaporator Duty",
                (SimObject.EvaporatorDuty / 1000).ConvertFromSI(units.heatflow).ToString("F2"), units.heatflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Condenser Duty",
                (SimObject.CondenserDuty / 1000).ConvertFromSI(units.heatflow).ToString("F2"), units.heatflow);
            EditorGridHelpers.AddResultRow(gridOutput, "Total Shaft Power",
                (SimObject.TotalShaftPower / 1000).ConvertFromSI(units.heatflow).ToString("F2"), units.heatflow);
            // Molar flow is converted directly, with no scaling.
            EditorGridHelpers.AddResultRow(gridOutput, "Refrigerant Flow",
                SimObject.RefrigerantMolarFlow.ConvertFromSI(units.molarflow).ToString("F4"), units.molarflow);

            // The pressures section appears only when the array exists and has elements. Rows are
            // labeled by zero-based index, e.g. P[0], P[1].
            if (SimObject.InterstagePressures?.Length > 0)
            {
                EditorGridHelpers.AddResultHeader(gridOutput, "Pressures");
                for (int i = 0; i < SimObject.InterstagePressures.Length; i++)
                    EditorGridHelpers.AddResultRow(gridOutput, $"P[{i}]", SimObject.InterstagePressures[i].ConvertFromSI(units.pressure).ToString("F4"), units.pressure);
            }

            // One block per stage result, headed by the stage's own StageNumber rather than the
            // loop position.
            if (SimObject.StageResults?.Count > 0)
            {
                foreach (var sr in SimObject.StageResults)
                {
                    // Suction and discharge use the same unit conversions as the inputs. Discharge
                    // values come from the DischargeActual state.
                    EditorGridHelpers.AddResultHeader(gridOutput, $"Compressor Stage {sr.StageNumber}");
                    EditorGridHelpers.AddResultRow(gridOutput, "Suction T",
                        sr.Suction.Temperature.ConvertFromSI(units.temperature).ToString("F2"), units.temperature);
                    EditorGridHelpers.AddResultRow(gridOutput, "Suction P",
                        sr.Suction.Pressure.ConvertFromSI(units.pressure).ToString("F4"), units.pressure);
                    EditorGridHelpers.AddResultRow(gridOutput, "Discharge T",
                        sr.DischargeActual.Temperature.ConvertFromSI(units.temperature).ToString("F2"), units.temperature);
                    EditorGridHelpers.AddResultRow(gridOutput, "Discharge P",
                        sr.DischargeActual.Pressure.ConvertFromSI(units.pressure).ToString("F4"), units.pressure);
                    EditorGridHelpers.AddResultRow(gridOutput, "Pressure Ratio",
                        sr.PressureRatio.ToString("F3"), "-");
                    EditorGridHelpers.AddResultRow(gridOutput, "Shaft Power",
                        (sr.ShaftPower / 1000).ConvertFromSI(units.heatflow).ToString("F2"), units.heatflow);
                }
            }

            // Economizer blocks use each result's Position to name the stage it follows. The flash
            // fraction is a ratio and is not converted.
            if (SimObject.EconomizerResults?.Count > 0)
            {
                foreach (var er in SimObject.EconomizerResults)
                {
                    EditorGridHelpers.AddResultHeader(gridOutput, $"Economizer after Stage {er.Position}");
                    EditorGridHelpers.AddResultRow(gridOutput, "Flash Vapor Fraction",
                        er.VaporFractionFlash.ToString("F4"), "mol/mol");
                    EditorGridHelpers.AddResultRow(gridOutput, "Vapor Injected",
                        er.VaporFlowInjected.ConvertFromSI(units.molarflow).ToString("F4"), units.molarflow);
                }
            }

            // Sizing results are listed per stage. Which extra rows appear depends on the
            // compressor type recorded with each result.
            if (SimObject.CompressorSizing?.Count > 0)
            {
                foreach (var cs in SimObject.CompressorSizing)
                {
                    EditorGridHelpers.AddResultHeader(gridOutput, $"Sizing Stage {cs.StageNumber} ({cs.Type})");
                    EditorGridHelpers.AddResultRow(gridOutput, "Vol. Flow (suction)",
                        cs.ActualVolumetricFlow.ConvertFromSI(units.volumetricFlow).ToString("F2"), units.volumetricFlow);
                    EditorGridHelpers.AddResultRow(gridOutput, "Suction Density",
                        cs.SuctionDensity.ConvertFromSI(units.density).ToString("F3"), units.density);
                    EditorGridHelpers.AddResultRow(gridOutput, "Polytropic Index n",  cs.PolytropicIndex.ToString("F4"), "-");
                    // Polytropic head gets the same divide-by-1000 scaling as the duties before
                    // conversion with the enthalpy unit.
                    EditorGridHelpers.AddResultRow(gridOutput, "Polytropic Head",
                        (cs.PolytropicHead / 1000).ConvertFromSI(units.enthalpy).ToString("F2"), units.enthalpy);
                    EditorGridHelpers.AddResultRow(gridOutput, "Polytropic Efficiency", cs.PolytropicEfficiency.ToString("F4"), "-");
                    // Centrifugal stages show only the specific speed. Every other type gets
                    // volumetric efficiency and displacement instead.
                    if (cs.Type == CompressorType.Centrifugal)
                        EditorGridHelpers.AddResultRow(gridOutput, "Specific Speed Ns", cs.SpecificSpeed.ToString("F4"), "-");
                    else
                    {
                        EditorGridHelpers.AddResultRow(gridOutput, "Vol. Efficiency", cs.VolumetricEfficiency.ToString("F4"), "-");
                        EditorGridHelpers.AddResultRow(gridOutput, "Displacement",
                            cs.DisplacementVolume.ConvertFromSI(units.volumetricFlow).ToString("F3"), units.volumetricFlow);
                    }
                }
            }

            // Evaporator is appended before condenser, and either block is skipped when its sizing
            // result is null.
            AppendHXResults(SimObject.EvaporatorSizing);
            AppendHXResults(SimObject.CondenserSizing);

            // Tooltips are attached only after all rows exist. The keys are the result labels, so
            // repeated labels such as "Shaft Power" share one tooltip.
            EditorGridHelpers.ApplyTooltips(gridOutput, _tooltipResults);
        }

        /// <summary>
        /// Adds one block of sizing rows for a single heat exchanger to gridOutput, headed by the
        /// exchanger's own name and type.
        /// </summary>
        private void AppendHXResults(HeatExchangerSizingResult hx)
        {
            if (hx == null) return;
            EditorGridHelpers.AddResultHeader(gridOutput, $"{hx.Name} Sizing ({hx.Type})");
            // The duty is scaled by 1000 before conversion, the same as the cycle duties above.
            EditorGridHelpers.AddResultRow(gridOutput, "Duty",
                (hx.Duty / 1000).ConvertFromSI(units.heatflow).ToString("F2"), units.heatflow);
            EditorGridHelpers.AddResultRow(gridOutput, "LMTD",
                hx.LMTD.ConvertFromSI(units.deltaT).ToString("F2"), units.deltaT);
            EditorGridHelpers.AddResultRow(gridOutput, "h refrigerant",
                hx.U_refrigerant.ConvertFromSI(units.heat_transf_coeff).ToString("F1"), units.heat_transf_coeff);
            EditorGridHelpers.AddResultRow(gridOutput, "h process/cool",
                hx.U_processSide.ConvertFromSI(units.heat_transf_coeff).ToString("F1"), units.heat_transf_coeff);
            // The " (override)" suffix is added to the value text when the sizing result reports
            // that the U value was overridden, not computed.
            EditorGridHelpers.AddResultRow(gridOutput, "U overall",
                hx.U_overall.ConvertFromSI(units.heat_transf_coeff).ToString("F1") + (hx.U_overridden ? " (override)" : ""), units.heat_transf_coeff);
            // G3 keeps three significant digits, which suits the small magnitudes typical of
            // fouling resistances.
            EditorGridHelpers.AddResultRow(gridOutput, "Fouling",
                hx.FoulingResistance.ConvertFromSI(units.foulingfactor).ToString("G3"), units.foulingfactor);
            EditorGridHelpers.AddResultRow(gridOutput, "Required Area",
                hx.Area.ConvertFromSI(units.area).ToString("F2"), units.area);
            // Inlet and outlet temperatures share one cell as "in / out", each formatted with one
            // decimal.
            EditorGridHelpers.AddResultRow(gridOutput, "Ref in/out",
                $"{hx.T_ref_in.ConvertFromSI(units.temperature):F1} / {hx.T_ref_out.ConvertFromSI(units.temperature):F1}", units.temperature);
            EditorGridHelpers.AddResultRow(gridOutput, "Fluid in/out",
                $"{hx.T_fluid_in.ConvertFromSI(units.temperature):F1} / {hx.T_fluid_out.ConvertFromSI(units.temperature):F1}", units.temperature);
        }

        // ── Cell-value-changed handlers ────────────────────────────────────

        private void gridInput_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only the Value column (index 1) is editable. Header row events (index -1) and
            // changes made while loading are ignored.
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;

            var row = gridInput.Rows[e.RowIndex];
            // Section-header rows have no tag in this code, so their tag is null and
            // ApplyParameterChange ignores them.
            string tag = row.Tag?.ToString();
            string val = row.Cells[1].Value?.ToString() ?? "";

            ApplyParameterChange(tag, val);
            // Asks the flowsheet to refresh its interface after each accepted edit.
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Dispatches one edited value to the matching SimObject property by row tag. A numeric
        /// value is parsed once up front and used by whichever case needs it.
        /// </summary>
        private void ApplyParameterChange(string tag, string val)
        {
            // Rows without a tag, such as section headers, are ignored.
            if (string.IsNullOrEmpty(tag)) return;
            double dval;
            // Parsing uses the current culture, matching how values were displayed. If parsing
            // fails, dval is left at 0, and that 0 is what the numeric cases store.
            double.TryParse(val, System.Globalization.NumberStyles.Any,
                System.Globalization.CultureInfo.CurrentCulture, out dval);

            switch (tag)
            {
                case P_STAGES:
                    // A failed parse leaves n at 0, and that 0 is what gets assigned.
                    int.TryParse(val, out int n);
                    SimObject.NumberOfStages = n;
                    break;
                case P_ECON1:
                {
                    // Economizers are held as a bit mask: bit 0x01 for after stage 1 and 0x02 for
                    // after stage 2. For example, with mask 3 and "No" chosen here, 3 & ~1 gives
                    // 2, so only the stage-2 economizer stays on.
                    int m = SimObject.EconomizerMask;
                    if (val == "Yes") m |= 0x01; else m &= ~0x01;
                    SimObject.EconomizerMask = m;
                    break;
                }
                case P_ECON2:
                {
                    // Same read-modify-write as stage 1 on bit 0x02, so the stage-1 bit is left
                    // untouched. Mask 1 with "Yes" becomes 3.
                    int m = SimObject.EconomizerMask;
                    if (val == "Yes") m |= 0x02; else m &= ~0x02;
                    SimObject.EconomizerMask = m;
                    break;
                }
                case P_REF_PP:
                    // Stored as the package tag text chosen in the combo; a blank choice stores an
                    // empty string.
                    SimObject.RefrigerantPropertyPackage = val;
                    break;
                case P_EVAP_SPEC:
                    // Enum.TryParse guards against a combo string that is not an enum name, in
                    // which case the current value is kept.
                    if (Enum.TryParse<EvaporatorSpec>(val, out var es)) SimObject.EvaporatorSpecification = es;
                    break;
                case P_EVAP_T:
                    // The value is in the display unit, so it is converted back to SI before
                    // storing.
                    SimObject.EvaporatorTemperature = dval.ConvertToSI(units.temperature);
                    break;
                case P_EVAP_P:
                    SimObject.EvaporatorPressure = dval.ConvertToSI(units.pressure);
                    break;
                case P_EVAP_HX:
                    if (Enum.TryParse<HeatExchangerType>(val, out var ehxt)) SimObject.EvaporatorHXType = ehxt;
                    break;
                case P_EVAP_U:
                    // U, fouling and h values are stored as entered, matching the unconverted way
                    // PopulateParameters shows them.
                    SimObject.EvaporatorU_Override = dval;
                    break;
                case P_EVAP_FOUL:
                    SimObject.EvaporatorFoulingResistance = dval;
                    break;
                case P_EVAP_H:
                    SimObject.EvaporatorProcessSideH_Override = dval;
                    break;
                case P_COND_SPEC:
                    if (Enum.TryParse<CondenserSpec>(val, out var cs)) SimObject.CondenserSpecification = cs;
                    break;
                case P_COND_T:
                    SimObject.CondenserTemperature = dval.ConvertToSI(units.temperature);
                    break;
                case P_COND_P:
                    SimObject.CondenserPressure = dval.ConvertToSI(units.pressure);
                    break;
                case P_COND_DT:
                    SimObject.CondenserApproachDeltaT = dval;
                    break;
                case P_COND_HX:
                    if (Enum.TryParse<HeatExchangerType>(val, out var chxt)) SimObject.CondenserHXType = chxt;
                    break;
                case P_COND_U:
                    SimObject.CondenserU_Override = dval;
                    break;
                case P_COND_FOUL:
                    SimObject.CondenserFoulingResistance = dval;
                    break;
                case P_COND_H:
                    SimObject.CondenserCoolingSideH_Override = dval;
                    break;
                // Stage tags map to zero-based array indexes: stage 1 is index 0, stage 3 is index
                // 2.
                case P_COMP_TYPE_1: SetCompType(0, val); break;
                case P_COMP_TYPE_2: SetCompType(1, val); break;
                case P_COMP_TYPE_3: SetCompType(2, val); break;
                case P_COMP_ETA_IS_1: SetEtaIS(0, dval); break;
                case P_COMP_ETA_IS_2: SetEtaIS(1, dval); break;
                case P_COMP_ETA_IS_3: SetEtaIS(2, dval); break;
                case P_COMP_ETA_MECH_1: SetEtaMech(0, dval); break;
                case P_COMP_ETA_MECH_2: SetEtaMech(1, dval); break;
                case P_COMP_ETA_MECH_3: SetEtaMech(2, dval); break;
                case P_COMP_SPEED_1: SetSpeed(0, dval); break;
                case P_COMP_SPEED_2: SetSpeed(1, dval); break;
                case P_COMP_SPEED_3: SetSpeed(2, dval); break;
                case P_COMP_CLR_1: SetClear(0, dval); break;
                case P_COMP_CLR_2: SetClear(1, dval); break;
                case P_COMP_CLR_3: SetClear(2, dval); break;
            }
        }

        /// <summary>
        /// The type is written only when the text parses as a CompressorType name; otherwise the
        /// array is not touched.
        /// </summary>
        private void SetCompType(int idx, string val)
        {
            if (Enum.TryParse<CompressorType>(val, out var ct))
            {
                // The array is read, changed at one index and assigned back, so the change goes
                // through the property setter.
                var arr = SimObject.CompressorTypes;
                arr[idx] = ct;
                SimObject.CompressorTypes = arr;
            }
        }
        /// <summary>
        /// Same read-modify-write pattern for isentropic efficiency. The value is stored as
        /// entered, with no range check here.
        /// </summary>
        private void SetEtaIS(int idx, double val)
        {
            var arr = SimObject.IsentropicEfficiencies; arr[idx] = val; SimObject.IsentropicEfficiencies = arr;
        }
        private void SetEtaMech(int idx, double val)
        {
            var arr = SimObject.MechanicalEfficiencies; arr[idx] = val; SimObject.MechanicalEfficiencies = arr;
        }
        private void SetSpeed(int idx, double val)
        {
            var arr = SimObject.CompressorSpeeds; arr[idx] = val; SimObject.CompressorSpeeds = arr;
        }
        private void SetClear(int idx, double val)
        {
            var arr = SimObject.ClearanceRatios; arr[idx] = val; SimObject.ClearanceRatios = arr;
        }

        /// <summary>
        /// Writes an edited mole fraction for the compound named in column 0 back into the
        /// refrigerant composition.
        /// </summary>
        private void gridRefrigerant_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (!Loaded || e.ColumnIndex != 1 || e.RowIndex < 0) return;
            var row = gridRefrigerant.Rows[e.RowIndex];
            string compound = row.Cells[0].Value?.ToString() ?? "";
            // A blank cell is parsed as "0". Text that fails to parse changes nothing, but the
            // interface refresh below still runs.
            if (double.TryParse(row.Cells[1].Value?.ToString() ?? "0",
                System.Globalization.NumberStyles.Any,
                System.Globalization.CultureInfo.CurrentCulture, out double val))
            {
                // A null composition is replaced by a new dictionary. Only the edited entry is
                // set, so fractions are stored as typed and are not normalized here.
                var comp = SimObject.RefrigerantComposition ?? new Dictionary<string, double>();
                comp[compound] = val;
                SimObject.RefrigerantComposition = comp;
            }
            SimObject.FlowSheet.UpdateInterface();
        }

        /// <summary>
        /// Shared by all editable grids. A combo selection is committed at once so CellValueChanged
        /// fires on selection, not only when the cell loses focus; text cells still commit on
        /// leaving the cell.
        /// </summary>
        private void gridAny_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            var g = (DataGridView)sender;
            if (g.IsCurrentCellDirty && g.CurrentCell is DataGridViewComboBoxCell)
                g.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Cancelling here handles grid data errors, such as a cell value not found in its combo
        /// list, instead of letting the grid show its default error dialog.
        /// </summary>
        private void gridAny_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            e.Cancel = true;
        }

        private void gridFeeds_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only the Connected Object column (index 2) triggers a connection change.
            if (!Loaded || e.ColumnIndex != 2 || e.RowIndex < 0) return;
            // Column 0 holds the boxed int stored by UpdateInfo, which is the position in
            // InputConnectors.
            int idx = (int)gridFeeds.Rows[e.RowIndex].Cells[0].Value;
            string val = gridFeeds.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            ConnectionChanged(SimObject.GraphicObject.InputConnectors[idx], "In", val);
            // The whole form is rebuilt so both connection grids show the flowsheet's new links.
            UpdateInfo();
        }

        private void gridProducts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Same guard as for feeds, applied to the product grid's Connected Object column.
            if (!Loaded || e.ColumnIndex != 2 || e.RowIndex < 0) return;
            // The index from column 0 selects the matching entry in OutputConnectors.
            int idx = (int)gridProducts.Rows[e.RowIndex].Cells[0].Value;
            string val = gridProducts.Rows[e.RowIndex].Cells[2].Value?.ToString() ?? "";
            ConnectionChanged(SimObject.GraphicObject.OutputConnectors[idx], "Out", val);
            UpdateInfo();
        }

        /// <summary>
        /// Changes one port's link to match a chosen tag. A blank value disconnects the port; a tag
        /// connects it to that object, replacing any existing link. Errors from the flowsheet are
        /// shown as messages and not rethrown.
        /// </summary>
        private void ConnectionChanged(IConnectionPoint connector, string direction, string value)
        {
            var myGO = SimObject.GraphicObject;
            var flowsheet = SimObject.GetFlowsheet();

            // A blank choice on an attached port means disconnect. Feeds are unlinked from their
            // source and products from their destination.
            if (connector.IsAttached && value == "")
            {
                try
                {
                    if (direction == "In")
                        flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO);
                    else
                        flowsheet.DisconnectObjects(myGO, connector.AttachedConnector.AttachedTo);
                }
                catch (Exception ex)
                {
                    flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError);
                }
                flowsheet.UpdateInterface();
                return;
            }

            // A blank choice on a port that is already free needs no action.
            if (value == "") return;
            // The selected tag is resolved to a simulation object through the flowsheet, and only
            // its graphic object is used to connect.
            var targetGO = flowsheet.GetFlowsheetSimulationObject(value).GraphicObject;

            if (direction == "In")
            {
                // For feeds, the existing link is removed before the target is checked, so if the
                // target is rejected below, this port is left unattached.
                if (connector.IsAttached)
                    try { flowsheet.DisconnectObjects(connector.AttachedConnector.AttachedFrom, myGO); }
                    catch (Exception ex) { flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }

                // A feed, material or energy (Shaft Power In), is linked from the stream's outlet 0
                // to this unit's input at the connector's position. The stream's outlet must be free.
                if (targetGO.OutputConnectors[0].IsAttached)
                {
                    flowsheet.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                    return;
                }
                // The port's position in InputConnectors becomes the unit's input index. For
                // example, the third feed row connects to input index 2.
                try { flowsheet.ConnectObjects(targetGO, myGO, 0, myGO.InputConnectors.IndexOf(connector)); }
                catch (Exception ex) { flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
            }
            else
            {
                // For products, the target's inlet 0 must be free. The check runs before any
                // existing link is removed, so a rejected choice keeps the current link.
                if (targetGO.InputConnectors[0].IsAttached)
                {
                    flowsheet.ShowMessage("Selected object already connected.", IFlowsheet.MessageType.GeneralError);
                    return;
                }
                try
                {
                    if (connector.IsAttached)
                        flowsheet.DisconnectObjects(myGO, connector.AttachedConnector.AttachedTo);
                    // The port's position in OutputConnectors becomes the unit's output index, and
                    // the target is always joined at its inlet 0.
                    flowsheet.ConnectObjects(myGO, targetGO, myGO.OutputConnectors.IndexOf(connector), 0);
                }
                catch (Exception ex) { flowsheet.ShowMessage(ex.Message, IFlowsheet.MessageType.GeneralError); }
            }
            // Refreshes the flowsheet view after a connect attempt, whether or not it succeeded.
            flowsheet.UpdateInterface();
        }

        private void lblTag_TextChanged(object sender, EventArgs e)
        {
            // The tag is not saved while typing; the hint shows for three seconds, below the text
            // box, to say ENTER commits it.
            if (Loaded) ToolTipChangeTag.Show("Press ENTER to commit changes.", lblTag,
                new Point(0, lblTag.Height + 3), 3000);
        }

        private void lblTag_KeyUp(object sender, KeyEventArgs e)
        {
            // Only ENTER commits the typed tag, and only after loading has finished.
            if (e.KeyCode == Keys.Return && Loaded)
            {
                SimObject.GraphicObject.Tag = lblTag.Text;
                // Other open edit forms are refreshed because they may show this object's tag, for
                // example in their connection lists.
                SimObject.FlowSheet.UpdateOpenEditForms();
            }
        }

        // ── Property Pack (bottom bar) ─────────────────────────────────────

        /// <summary>Populate cbPropPack with all property packages and select the current one.</summary>
        private void PopulatePropPacks()
        {
            // Runs while Loaded is false, so setting the selection here does not trigger the
            // change handler.
            var fs = SimObject.FlowSheet;
            var names = fs.PropertyPackages.Values.Select(x => x.Tag).ToArray();
            cbPropPack.Items.Clear();
            cbPropPack.Items.AddRange(names);
            // A package already assigned is selected by tag. Otherwise the first entry is shown,
            // but nothing is written back to SimObject until the user changes the selection.
            if (SimObject.PropertyPackage != null)
                cbPropPack.SelectedItem = SimObject.PropertyPackage.Tag;
            else if (cbPropPack.Items.Count > 0)
                cbPropPack.SelectedIndex = 0;
        }

        /// <summary>Set the selected pack as the chiller's default property pack.</summary>
        private void cbPropPack_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Ignored during population; afterwards, each user selection sets the chiller's
            // property package.
            if (!Loaded) return;
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            // The package is found by tag. If two packages share a tag, the first match is
            // assigned; no match assigns null.
            SimObject.PropertyPackage = SimObject.FlowSheet.PropertyPackages.Values.FirstOrDefault(x => x.Tag == tag);
        }

        /// <summary>'Configure...' — opens the property package's own editing form.</summary>
        private void btnConfigurePP_Click(object sender, EventArgs e)
        {
            // Works whether or not loading has finished, and does nothing when no item is selected
            // or no package matches the tag.
            string tag = cbPropPack.SelectedItem?.ToString();
            if (tag == null) return;
            var pp = SimObject.FlowSheet.PropertyPackages.Values.FirstOrDefault(x => x.Tag == tag);
            pp?.DisplayEditingForm();
        }

        // ── Tooltip dictionaries ───────────────────────────────────────────

        private static readonly Dictionary<string, string> _tooltipParams = new Dictionary<string, string>
        {
            ["Number of Stages"] = "Number of compression stages in the refrigerant circuit (1–3). More stages improve COP at high pressure ratios.",
            ["Economizer after Stage 1"] = "When Yes, a flash-drum economizer is added after Stage 1 compression. Vapour from the flash is injected at the Stage 2 suction, improving COP.",
            ["Economizer after Stage 2"] = "When Yes, a flash-drum economizer is added after Stage 2 compression. Vapour is injected at the Stage 3 suction.",
            ["Refrigerant Property Package"] = "Property package used for the refrigerant-side thermodynamic calculations. Should contain the refrigerant compound(s).",
            ["Spec Mode"] = "Evaporator/condenser specification:\n  Temperature — fix the refrigerant saturation temperature.\n  Pressure — fix the refrigerant saturation pressure.\n  ApproachDeltaT — condenser: fix approach to cooling medium.",
            ["Temperature"] = "Refrigerant saturation temperature inside the heat exchanger (evaporating or condensing).",
            ["Pressure"] = "Refrigerant saturation pressure inside the heat exchanger.",
            ["Approach DeltaT"] = "Temperature difference between the refrigerant condensing temperature and the cooling medium inlet temperature (condenser only).",
            ["HX Type"] = "Heat exchanger type used for sizing and U-value correlations:\n  ShellAndTube, Plate or AirCooled.",
            ["U Override (0=corr.)"] = "Overall heat transfer coefficient [W/m²K]. Enter 0 to use built-in correlations.",
            ["Fouling Resistance"] = "Fouling resistance on the process/cooling side of the heat exchanger [m²K/W].",
            ["Process-side h (0=default)"] = "Process-side convective heat transfer coefficient override [W/m²K]. 0 = use default.",
            ["Cooling-side h (0=auto)"] = "Cooling-medium side convective heat transfer coefficient override [W/m²K]. 0 = auto.",
            ["Type"] = "Compressor type:\n  Centrifugal — continuous-flow dynamic compressor.\n  Reciprocating — positive-displacement piston compressor.",
            ["Isentropic Efficiency"] = "Ratio of isentropic shaft work to actual shaft work (0–1). Typical range: 0.70–0.85.",
            ["Mechanical Efficiency"] = "Fraction of shaft work converted to fluid work, accounting for bearing and seal losses.",
            ["Speed"] = "Rotational speed of the compressor shaft [rpm]. Used for sizing calculations.",
            ["Clearance Ratio"] = "Ratio of clearance volume to displacement volume (0–1) for reciprocating compressors. Affects volumetric efficiency.",
        };

        /// <summary>
        /// Keys are the result labels used in PopulateResults. Rows without a key, such as sizing
        /// rows, get no tooltip text from this table.
        /// </summary>
        private static readonly Dictionary<string, string> _tooltipResults = new Dictionary<string, string>
        {
            ["COP"] = "Coefficient of Performance = Evaporator Duty / Total Shaft Power. Higher is more efficient.",
            ["Evaporator Duty"] = "Heat absorbed from the process fluid in the evaporator (cooling capacity).",
            ["Condenser Duty"] = "Heat rejected to the cooling medium in the condenser.",
            ["Total Shaft Power"] = "Sum of shaft power consumed by all compressor stages.",
            ["Refrigerant Flow"] = "Molar flow rate of refrigerant circulating in the refrigerant loop.",
            ["Suction T"] = "Refrigerant temperature at compressor suction.",
            ["Suction P"] = "Refrigerant pressure at compressor suction.",
            ["Discharge T"] = "Refrigerant temperature at compressor discharge (actual, after compression).",
            ["Discharge P"] = "Refrigerant pressure at compressor discharge.",
            ["Pressure Ratio"] = "Ratio of discharge to suction absolute pressure for this compressor stage.",
            ["Shaft Power"] = "Actual shaft power consumed by this compressor stage.",
        };

        // ══════════════════════════════════════════════════════════════════
        //  InitializeComponent — complete layout
        // ══════════════════════════════════════════════════════════════════

        protected override void Dispose(bool disposing)
        {
            // Frees the components container, which owns the tag tooltip, before the base form
            // disposes its controls.
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and lays out every control and attaches all event handlers. Each grid's columns
        /// match the cell indexes the handlers read: connections use index 2 for the object,
        /// parameters use index 1 for the value, and refrigerant uses index 0 for the compound and
        /// index 1 for the fraction.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();

            // ── General Info ─────────────────────────────────────────────
            this.GroupBox5   = new GroupBox();
            this.lblTag      = new TextBox();
            this.lblStatus   = new Label();
            this.lblConnectedTo = new Label();
            this.Label11 = new Label();
            this.Label12 = new Label();
            this.Label13 = new Label();
            this.ToolTipChangeTag = new ToolTip(this.components);

            // ── Property Package bar ─────────────────────────────────────
            this.gbPropPack  = new GroupBox();
            this.lblPropPack = new Label();
            this.cbPropPack  = new ComboBox();
            this.btnConfigurePP = new Button();

            // ── Tab control + tabs ───────────────────────────────────────
            this.tabControl1  = new TabControl();
            this.tabPage1     = new TabPage();   // Connections
            this.tabPageParams = new TabPage();  // Parameters (Input Data)
            this.tabPageRefrig = new TabPage();  // Refrigerant
            this.tabPageResults = new TabPage(); // Results
            this.tabPage3     = new TabPage();   // Annotations

            // ── Connections sub-tabs ─────────────────────────────────────
            this.TabControl2 = new TabControl();
            this.TabPage4    = new TabPage();
            this.TabPage5    = new TabPage();

            // ── Grids ────────────────────────────────────────────────────
            this.gridFeeds     = new DataGridView();
            this.gridProducts  = new DataGridView();
            this.gridInput     = new DataGridView();
            this.gridRefrigerant = new DataGridView();
            this.gridOutput    = new DataGridView();
            this.rtbAnnotations = new RichTextBox();

            // ── Grid columns — Connections (# | Port | Connected Object) ──
            this.Column2   = new DataGridViewTextBoxColumn();
            this.c1        = new DataGridViewTextBoxColumn();
            this.c2        = new DataGridViewComboBoxColumn();
            this.Column3   = new DataGridViewTextBoxColumn();
            this.DataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
            this.DataGridViewComboBoxColumn1 = new DataGridViewComboBoxColumn();

            // ── Grid columns — Parameters (Parameter | Value | Unit) ────────
            this.DataGridViewTextBoxColumn3 = new DataGridViewTextBoxColumn();   // Parameter
            this.DataGridViewTextBoxColumn4 = new DataGridViewTextBoxColumn();   // Value
            this.DataGridViewTextBoxColumn5 = new DataGridViewTextBoxColumn();   // Unit

            // ── Grid columns — Refrigerant (Component | Mole Fraction) ────
            this.colRefComp   = new DataGridViewTextBoxColumn();
            this.colRefMoleFrac = new DataGridViewTextBoxColumn();

            // ── Grid columns — Results (Property | Value | Unit) ───────────
            this.dataGridViewTextBoxColumn2 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn6 = new DataGridViewTextBoxColumn();
            this.Column1 = new DataGridViewTextBoxColumn();

            // ════════════════════════════════════════════════════════════
            //  Layout — suspend
            // ════════════════════════════════════════════════════════════
            this.gbPropPack.SuspendLayout();
            this.GroupBox5.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.TabControl2.SuspendLayout();
            this.TabPage4.SuspendLayout();
            this.TabPage5.SuspendLayout();
            this.tabPageParams.SuspendLayout();
            this.tabPageRefrig.SuspendLayout();
            this.tabPageResults.SuspendLayout();
            this.tabPage3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.gridFeeds).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.gridProducts).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.gridInput).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.gridRefrigerant).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.gridOutput).BeginInit();
            this.SuspendLayout();

            // ════════════════════════════════════════════════════════════
            //  General Info GroupBox
            // ════════════════════════════════════════════════════════════
            this.GroupBox5.Anchor  = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.GroupBox5.Controls.AddRange(new Control[]
            {
                this.lblTag, this.lblConnectedTo, this.lblStatus,
                this.Label13, this.Label12, this.Label11
            });
            this.GroupBox5.Location  = new Point(10, 6);
            this.GroupBox5.Size      = new Size(460, 98);
            this.GroupBox5.TabStop   = false;
            this.GroupBox5.Text      = "General Info";

            // Labels at x=9, values at x=133:
            this.lblTag.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblTag.Location = new Point(133, 19);
            this.lblTag.Size = new Size(320, 20);
            this.lblTag.TextChanged += new System.EventHandler(this.lblTag_TextChanged);
            this.lblTag.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lblTag_KeyUp);

            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new Point(133, 47);
            this.lblStatus.Text = "-";

            this.lblConnectedTo.AutoSize = true;
            this.lblConnectedTo.Location = new Point(133, 72);
            this.lblConnectedTo.Text = "-";

            this.Label11.AutoSize = true; this.Label11.Location = new Point(9, 22); this.Label11.Text = "Object";
            this.Label12.AutoSize = true; this.Label12.Location = new Point(9, 47); this.Label12.Text = "Status";
            this.Label13.AutoSize = true; this.Label13.Location = new Point(9, 72); this.Label13.Text = "Linked to";

            // ════════════════════════════════════════════════════════════
            //  TabControl — fills the middle
            // ════════════════════════════════════════════════════════════
            this.tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.tabControl1.Location = new Point(10, 110);
            this.tabControl1.Size     = new Size(460, 390);
            this.tabControl1.Controls.AddRange(new TabPage[]
            {
                this.tabPage1, this.tabPageParams, this.tabPageRefrig,
                this.tabPageResults, this.tabPage3
            });

            // ── Connections tab (with Feeds / Products sub-tabs) ──────────
            this.tabPage1.Text = "Connections";
            this.tabPage1.Controls.Add(this.TabControl2);
            this.TabControl2.Dock = DockStyle.Fill;
            this.TabControl2.Controls.AddRange(new TabPage[] { this.TabPage4, this.TabPage5 });
            this.TabPage4.Text = "Feeds"; this.TabPage4.Controls.Add(this.gridFeeds);
            this.TabPage5.Text = "Products"; this.TabPage5.Controls.Add(this.gridProducts);

            ConfigureConnGrid(this.gridFeeds);
            this.gridFeeds.CellValueChanged += new DataGridViewCellEventHandler(this.gridFeeds_CellValueChanged);
            this.gridFeeds.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridFeeds.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);
            this.gridFeeds.Columns.AddRange(new DataGridViewColumn[]
            {
                this.Column2, this.c1, this.c2
            });
            this.Column2.HeaderText = "#"; this.Column2.Width = 30; this.Column2.ReadOnly = true;
            this.c1.HeaderText = "Port"; this.c1.Width = 160; this.c1.ReadOnly = true;
            this.c2.HeaderText = "Connected Object"; this.c2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

            ConfigureConnGrid(this.gridProducts);
            this.gridProducts.CellValueChanged += new DataGridViewCellEventHandler(this.gridProducts_CellValueChanged);
            this.gridProducts.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridProducts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);            this.gridProducts.Columns.AddRange(new DataGridViewColumn[]
            {
                this.Column3, this.DataGridViewTextBoxColumn1, this.DataGridViewComboBoxColumn1
            });
            this.Column3.HeaderText = "#"; this.Column3.Width = 30; this.Column3.ReadOnly = true;
            this.DataGridViewTextBoxColumn1.HeaderText = "Port"; this.DataGridViewTextBoxColumn1.Width = 160; this.DataGridViewTextBoxColumn1.ReadOnly = true;
            this.DataGridViewComboBoxColumn1.HeaderText = "Connected Object"; this.DataGridViewComboBoxColumn1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

            // ── Parameters tab ───────────────────────────────────────────
            this.tabPageParams.Text = "Parameters";
            this.tabPageParams.Controls.Add(this.gridInput);
            ConfigureParamGrid(this.gridInput);
            this.gridInput.CellValueChanged += new DataGridViewCellEventHandler(this.gridInput_CellValueChanged);
            this.gridInput.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridInput.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);            // Column headers: name | value | unit
            this.gridInput.Columns.AddRange(new DataGridViewColumn[]
            {
                this.DataGridViewTextBoxColumn3,
                this.DataGridViewTextBoxColumn4,
                this.DataGridViewTextBoxColumn5
            });
            this.DataGridViewTextBoxColumn3.HeaderText = "Parameter";
            this.DataGridViewTextBoxColumn3.Width = 220;
            this.DataGridViewTextBoxColumn3.ReadOnly = true;
            this.DataGridViewTextBoxColumn3.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.DataGridViewTextBoxColumn4.HeaderText = "Value";
            this.DataGridViewTextBoxColumn4.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            this.DataGridViewTextBoxColumn5.HeaderText = "Unit";
            this.DataGridViewTextBoxColumn5.Width = 80;
            this.DataGridViewTextBoxColumn5.ReadOnly = true;
            this.DataGridViewTextBoxColumn5.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;

            // ── Refrigerant tab ──────────────────────────────────────────
            this.tabPageRefrig.Text = "Refrigerant";
            this.tabPageRefrig.Controls.Add(this.gridRefrigerant);
            ConfigureParamGrid(this.gridRefrigerant);
            // Component | Mole Fraction columns for compound list
            this.gridRefrigerant.Columns.AddRange(new DataGridViewColumn[]
            {
                this.colRefComp, this.colRefMoleFrac
            });
            this.colRefComp.HeaderText = "Component";
            this.colRefComp.Width = 200;
            this.colRefComp.ReadOnly = true;
            this.colRefComp.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.colRefMoleFrac.HeaderText = "Mole Fraction";
            this.colRefMoleFrac.Width = 120;
            this.colRefMoleFrac.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            this.gridRefrigerant.CellValueChanged += new DataGridViewCellEventHandler(this.gridRefrigerant_CellValueChanged);
            this.gridRefrigerant.CurrentCellDirtyStateChanged += new System.EventHandler(this.gridAny_CurrentCellDirtyStateChanged);
            this.gridRefrigerant.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.gridAny_DataError);

            // ── Results tab (3 cols) ─────────────────────────────────────
            this.tabPageResults.Text = "Results";
            this.tabPageResults.Controls.Add(this.gridOutput);
            ConfigureParamGrid(this.gridOutput);
            this.gridOutput.ReadOnly = true;
            this.gridOutput.Columns.AddRange(new DataGridViewColumn[]
            {
                this.dataGridViewTextBoxColumn2,
                this.dataGridViewTextBoxColumn6,
                this.Column1
            });
            this.dataGridViewTextBoxColumn2.HeaderText = "Property";
            this.dataGridViewTextBoxColumn2.Width = 220;
            this.dataGridViewTextBoxColumn2.ReadOnly = true;
            this.dataGridViewTextBoxColumn2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn6.HeaderText = "Value";
            this.dataGridViewTextBoxColumn6.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            this.dataGridViewTextBoxColumn6.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            this.Column1.HeaderText = "Unit";
            this.Column1.Width = 80;
            this.Column1.ReadOnly = true;

            // ── Annotations ──────────────────────────────────────────────
            this.tabPage3.Text = "Annotations";
            this.rtbAnnotations.Dock = DockStyle.Fill;
            this.rtbAnnotations.TextChanged += (s, e) => { if (Loaded) SimObject.Annotation = this.rtbAnnotations.Text; };
            this.tabPage3.Controls.Add(this.rtbAnnotations);

            // ════════════════════════════════════════════════════════════
            //  Property Package bar
            // ════════════════════════════════════════════════════════════
            this.gbPropPack.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.gbPropPack.Controls.AddRange(new Control[]
            {
                this.btnConfigurePP, this.cbPropPack, this.lblPropPack
            });
            this.gbPropPack.Location = new Point(10, 506);
            this.gbPropPack.Size     = new Size(460, 54);
            this.gbPropPack.TabStop  = false;
            this.gbPropPack.Text     = "Property Package";

            this.lblPropPack.AutoSize = true;
            this.lblPropPack.Location = new Point(9, 20);
            this.lblPropPack.Text     = "Property Package";

            this.cbPropPack.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.cbPropPack.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbPropPack.FormattingEnabled = true;
            this.cbPropPack.Location = new Point(120, 17);
            this.cbPropPack.Size     = new Size(215, 21);
            this.cbPropPack.SelectedIndexChanged += new EventHandler(this.cbPropPack_SelectedIndexChanged);

            this.btnConfigurePP.Anchor   = AnchorStyles.Top | AnchorStyles.Right;
            this.btnConfigurePP.Location = new Point(341, 15);
            this.btnConfigurePP.Size     = new Size(110, 25);
            this.btnConfigurePP.Text     = "Configure...";
            this.btnConfigurePP.Click   += new EventHandler(this.btnConfigurePP_Click);

            // ════════════════════════════════════════════════════════════
            //  Form root
            // ════════════════════════════════════════════════════════════
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize  = new Size(480, 570);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.gbPropPack);
            this.Controls.Add(this.GroupBox5);
            this.DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight;
            this.Text      = "Vapor Compression Chiller";
            this.Load += new System.EventHandler(this.Form_Load);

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
            this.tabPageRefrig.ResumeLayout(false);
            this.tabPageResults.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.gridFeeds).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.gridProducts).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.gridInput).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.gridRefrigerant).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.gridOutput).EndInit();
            this.ResumeLayout(false);
        }

        // Shared grid configuration helpers

        // Connections grid: fill + fixed columns (no row headers)
        private static void ConfigureConnGrid(DataGridView g)
        {
            // The connection grids fill their tab page and show only a fixed list of ports.
            g.Dock                                = DockStyle.Fill;
            // Rows mirror the unit's connectors, so users may not add, delete or resize them; row
            // positions must stay equal to connector indexes.
            g.AllowUserToAddRows                  = false;
            g.AllowUserToDeleteRows               = false;
            g.AllowUserToResizeRows               = false;
            g.RowHeadersVisible                   = false;
            g.SelectionMode                       = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor                     = SystemColors.Window;
            g.BorderStyle                         = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode         = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
        }

        // Parameter / Results grids: no row headers, fill, 22px rows
        private static void ConfigureParamGrid(DataGridView g)
        {
            // Used for the parameter, refrigerant and results grids. The results grid is made
            // read-only separately after this call.
            g.Dock                            = DockStyle.Fill;
            // Rows come only from the Populate methods, so user row insertion and deletion are
            // turned off.
            g.AllowUserToAddRows              = false;
            g.AllowUserToDeleteRows           = false;
            g.AllowUserToResizeRows           = false;
            g.RowHeadersVisible               = false;
            g.SelectionMode                   = DataGridViewSelectionMode.CellSelect;
            g.BackgroundColor                 = SystemColors.Window;
            g.BorderStyle                     = BorderStyle.None;
            g.ColumnHeadersHeightSizeMode     = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            // Sets the fixed row height for every row added to these grids.
            g.RowTemplate.Height              = 22;
        }

        // ── Designer field declarations ──────────────────────────────────
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Designer controls. The names do not always match the control type; for example, lblTag
        /// is an editable TextBox.
        /// </summary>
        private GroupBox GroupBox5;
        private TextBox lblTag;
        private Label lblStatus, lblConnectedTo, Label11, Label12, Label13;
        private ToolTip ToolTipChangeTag;

        private GroupBox gbPropPack;
        private Label lblPropPack;
        private ComboBox cbPropPack;
        private Button btnConfigurePP;

        private TabControl tabControl1;
        private TabPage tabPage1, tabPageParams, tabPageRefrig, tabPageResults, tabPage3;
        private TabControl TabControl2;
        private TabPage TabPage4, TabPage5;

        /// <summary>
        /// Each grid is cleared and refilled by UpdateInfo and its Populate helpers, so it does not
        /// keep rows between refreshes.
        /// </summary>
        private DataGridView gridFeeds, gridProducts, gridInput, gridRefrigerant, gridOutput;
        private RichTextBox rtbAnnotations;

        // Connections grid columns
        private DataGridViewTextBoxColumn Column2, c1;
        /// <summary>
        /// Its cell template is replaced in UpdateInfo with the material-stream combo cell.
        /// </summary>
        private DataGridViewComboBoxColumn c2;
        private DataGridViewTextBoxColumn Column3, DataGridViewTextBoxColumn1;
        /// <summary>
        /// Like c2, its template is replaced in UpdateInfo with the material-stream list.
        /// </summary>
        private DataGridViewComboBoxColumn DataGridViewComboBoxColumn1;

        // Parameters grid columns (3 cols: Parameter | Value | Unit)
        private DataGridViewTextBoxColumn DataGridViewTextBoxColumn3, DataGridViewTextBoxColumn4, DataGridViewTextBoxColumn5;

        // Refrigerant grid columns (Component | Mole Fraction)
        private DataGridViewTextBoxColumn colRefComp, colRefMoleFrac;

        // Results grid columns (3 cols: Property | Value | Unit)
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2, dataGridViewTextBoxColumn6, Column1;
    }
}
