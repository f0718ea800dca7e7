/*
 * Lets a user choose one size of a catalog pump, an impeller, a material group and a seal
 * arrangement, and packs that choice into a PumpImportResult that can then be applied to a
 * flowsheet pump object. The frame list is built from the centrifugal, reciprocating and rotary
 * size lists in that order. Both UpdateInfo and OnOk map the selected frame index back onto those
 * lists by subtracting each list's count in turn. UpdateInfo runs once at the end of construction
 * and again on every frame change, refilling the impeller list and the design-point text. OnOk
 * fills Result and closes the dialog with OK. The caller then reads Result and may pass a pump
 * object to ApplyToWELNOLIOPump.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.UnitOperations.Pumps;

namespace WELNOLIO.UnitOperations.Pumps
{
    /// <summary>
    /// Result returned from the import dialog — everything needed to configure a WELNOLIO pump.
    /// </summary>
    public class PumpImportResult
    {
        public string CatalogId { get; set; }
        public string Description { get; set; }
        public PumpCategory Category { get; set; }
        public string Api610Type { get; set; }

        // Selected frame and impeller
        public string Frame { get; set; }
        /// <summary>
        /// Parsed back from the impeller combo text in OnOk, so it keeps its default of 0 for
        /// reciprocating and rotary frames.
        /// </summary>
        public double SelectedImpellerMm { get; set; }
        /// <summary>
        /// This and the next four values are copied from the centrifugal size's
        /// best-efficiency-point data, with efficiency kept as a fraction (0.78 means 78 %).
        /// </summary>
        public double QDesignM3h { get; set; }
        public double HDesignM { get; set; }
        public double EfficiencyDesign { get; set; }
        public double NPSHrDesignM { get; set; }
        public double ShaftPowerKw { get; set; }
        /// <summary>
        /// These three arrays are taken from the curve entry whose key equals the selected impeller
        /// text without " mm". They stay null when no curve has that key.
        /// </summary>
        public double[] HeadCoeffs { get; set; }
        public double[] EfficiencyCoeffs { get; set; }
        public double[] NPSHrCoeffs { get; set; }

        // Materials
        public string MaterialGroup { get; set; }
        public string SealArrangement { get; set; }

        // PD-specific
        public double? DisplacementCcRev { get; set; }
        /// <summary>
        /// Copied from the catalog entry for every frame type, not only positive-displacement ones.
        /// </summary>
        public int? SpeedRpm { get; set; }
        public double? VolumetricEfficiency { get; set; }

        /// <summary>
        /// Applies the import results to a WELNOLIO AdvancedPumpUO.
        /// Maps catalog id and frame → Tag, design point and materials → ComponentDescription.
        /// </summary>
        public void ApplyToWELNOLIOPump(dynamic pumpUO)
        {
            // Joins the id and frame with one space: id P1 and frame 2x3 give the tag "P1 2x3".
            pumpUO.Tag = CatalogId + " " + Frame;
            // Builds a three-line description. The P0 format turns an EfficiencyDesign of 0.78
            // into a whole percentage such as "78%".
            pumpUO.ComponentDescription = $"{Description}\nFrame: {Frame} | Imp: {SelectedImpellerMm} mm\n" +
                $"Q={QDesignM3h:F1} m3/h | H={HDesignM:F1} m | eta={EfficiencyDesign:P0}\n" +
                $"Material: {MaterialGroup} | Seal: {SealArrangement}";

            // The result holds efficiency as a fraction while this pump property takes a
            // percentage, so 0.78 is written as 78.0. The zero guard means reciprocating and
            // rotary imports, whose efficiency stays 0, leave the pump's existing value untouched.
            if (EfficiencyDesign > 0) pumpUO.Eficiencia = EfficiencyDesign * 100.0;

            // Store EquipmentDB data as extra properties if the pump UO supports it
            try
            {
                // pumpUO is dynamic, so a pump without an ExtraProperties member makes the runtime
                // binder throw, and the empty catch swallows that. A member that is not an
                // IDictionary<string, object> turns into null through 'as', and then nothing is
                // stored.
                var extra = pumpUO.ExtraProperties as System.Collections.Generic.IDictionary<string, object>;
                if (extra != null)
                {
                    extra["CatalogId"] = CatalogId;
                    extra["Frame"] = Frame;
                    extra["ImpellerDiameterMm"] = SelectedImpellerMm;
                    // Each array is flattened to one string with ';' between values, for example
                    // {1.5, -0.02} becomes "1.5;-0.02". Each double uses the current culture's
                    // format. A null array is stored as an empty string.
                    extra["HeadCoeffs"] = HeadCoeffs != null ? string.Join(";", HeadCoeffs) : "";
                    extra["EtaCoeffs"] = EfficiencyCoeffs != null ? string.Join(";", EfficiencyCoeffs) : "";
                    extra["NPSHrCoeffs"] = NPSHrCoeffs != null ? string.Join(";", NPSHrCoeffs) : "";
                    extra["MaterialGroup"] = MaterialGroup;
                    extra["SealArrangement"] = SealArrangement;
                }
            }
            catch { }
        }
    }

    /// <summary>
    /// Dialog for importing a pump catalog entry into a WELNOLIO flowsheet.
    /// Shows frame selection, impeller trim, material group, and seal arrangement.
    /// </summary>
    public class ImportToPumpDialog : Form
    {
        /// <summary>
        /// Catalog entry being imported. The frame combo's indexes are positions in its three size
        /// lists taken end to end.
        /// </summary>
        private PumpEntry _pump;
        private PumpCatalogService _catalog;

        /// <summary>
        /// Dropdown-list style on all four combos means the only text they can hold is an item
        /// added in code, which OnOk relies on when it parses the impeller text.
        /// </summary>
        private ComboBox _cmbFrame, _cmbImpeller, _cmbMaterial, _cmbSeal;
        private Label _lblInfo;

        /// <summary>The import result. Null until DialogResult = OK.</summary>
        public PumpImportResult Result { get; private set; }

        public ImportToPumpDialog(PumpEntry pump, PumpCatalogService catalog)
        {
            _pump = pump;
            _catalog = catalog;

            this.Text = $"Import {pump.Id} to WELNOLIO";
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.StartPosition = FormStartPosition.CenterParent;
            this.MaximizeBox = false;
            this.MinimizeBox = false;

            this.Font = SystemFonts.MessageBoxFont;
            // Paired with ResumeLayout(true) near the end of the constructor, so the nested panels
            // are laid out once after every control has been added.
            this.SuspendLayout();

            // Three rows: the selection grid sizes to its content, the design-point group takes
            // all leftover height, and the button row sizes to the buttons.
            var root = new TableLayoutPanel
            {
                Dock = DockStyle.Fill,
                ColumnCount = 1,
                RowCount = 3,
                Padding = new Padding(10)
            };
            root.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            root.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            root.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            root.RowStyles.Add(new RowStyle(SizeType.AutoSize));

            // Selection grid
            var selGrid = new TableLayoutPanel
            {
                Dock = DockStyle.Fill,
                ColumnCount = 2,
                RowCount = 5,
                AutoSize = true,
                AutoSizeMode = AutoSizeMode.GrowAndShrink,
                Margin = new Padding(0, 0, 0, 6)
            };
            selGrid.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            selGrid.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            for (int r = 0; r < 5; r++)
                selGrid.RowStyles.Add(new RowStyle(SizeType.AutoSize));

            selGrid.Controls.Add(MakeLabel("Pump:"), 0, 0);
            selGrid.Controls.Add(new Label
            {
                Text = $"{pump.Id} — {pump.Api610Type?.ToString() ?? pump.Category.ToString()}",
                Font = new Font(this.Font, FontStyle.Bold),
                AutoSize = true,
                Dock = DockStyle.Fill,
                TextAlign = System.Drawing.ContentAlignment.MiddleLeft,
                Margin = new Padding(3, 6, 3, 6)
            }, 1, 0);

            // Frame
            _cmbFrame = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDownList, Margin = new Padding(3, 4, 3, 4) };
            // The frame order here (centrifugal, then reciprocating, then rotary) is what
            // UpdateInfo and OnOk decode by subtracting list counts. Reordering these loops would
            // make the wrong size data show and import.
            foreach (var s in pump.CentrifugalSizes) _cmbFrame.Items.Add(s.Frame);
            foreach (var s in pump.ReciprocatingSizes) _cmbFrame.Items.Add(s.Frame);
            foreach (var s in pump.RotarySizes) _cmbFrame.Items.Add(s.Frame);
            // With no sizes at all the index stays -1, UpdateInfo returns before writing any text,
            // and OnOk imports an empty frame with no design data.
            if (_cmbFrame.Items.Count > 0) _cmbFrame.SelectedIndex = 0;
            // The handler is attached only after the first selection is set. At this point
            // _cmbImpeller and _lblInfo are still null, so UpdateInfo would throw if it ran during
            // that assignment.
            _cmbFrame.SelectedIndexChanged += (s, e) => UpdateInfo();

            selGrid.Controls.Add(MakeLabel("Frame:"), 0, 1);
            selGrid.Controls.Add(_cmbFrame, 1, 1);

            // Impeller
            _cmbImpeller = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDownList, Margin = new Padding(3, 4, 3, 4) };
            selGrid.Controls.Add(MakeLabel("Impeller:"), 0, 2);
            selGrid.Controls.Add(_cmbImpeller, 1, 2);

            // Material
            _cmbMaterial = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDownList, Margin = new Padding(3, 4, 3, 4) };
            foreach (var m in pump.AvailableMaterialGroups) _cmbMaterial.Items.Add(m);
            // With no material groups nothing is selected, and OnOk stores an empty string as the
            // material.
            if (_cmbMaterial.Items.Count > 0) _cmbMaterial.SelectedIndex = 0;
            selGrid.Controls.Add(MakeLabel("Material:"), 0, 3);
            selGrid.Controls.Add(_cmbMaterial, 1, 3);

            // Seal
            _cmbSeal = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDownList, Margin = new Padding(3, 4, 3, 4) };
            // The "Arrangement " prefix is kept in the text that OnOk copies into SealArrangement.
            foreach (var sa in pump.AvailableSealArrangements) _cmbSeal.Items.Add("Arrangement " + sa);
            // The placeholder guarantees that the unconditional SelectedIndex = 0 below has an
            // item to select. "(N/A)" is then imported as the seal text.
            if (_cmbSeal.Items.Count == 0) _cmbSeal.Items.Add("(N/A)");
            _cmbSeal.SelectedIndex = 0;
            selGrid.Controls.Add(MakeLabel("Seal:"), 0, 4);
            selGrid.Controls.Add(_cmbSeal, 1, 4);

            root.Controls.Add(selGrid, 0, 0);

            // Info
            var infoGrp = new GroupBox { Text = "Design Point", Dock = DockStyle.Fill, ForeColor = Color.DarkBlue, Font = new Font(this.Font, FontStyle.Bold), Margin = new Padding(0, 0, 0, 6) };
            _lblInfo = new Label { Dock = DockStyle.Fill, ForeColor = Color.DarkBlue, Font = this.Font, AutoSize = false, TextAlign = System.Drawing.ContentAlignment.TopLeft, Padding = new Padding(6, 4, 6, 4), BackColor = Color.FromArgb(240, 245, 255) };
            infoGrp.Controls.Add(_lblInfo);
            root.Controls.Add(infoGrp, 0, 1);

            // Buttons
            var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Margin = new Padding(0) };
            // Only Cancel carries a DialogResult, so it closes the form with Result still null.
            // The import button relies on OnOk to set OK.
            var btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, AutoSize = true, Padding = new Padding(12, 2, 12, 2) };
            var btnOk = new Button { Text = "Import to WELNOLIO", Font = new Font(this.Font, FontStyle.Bold), AutoSize = true, Padding = new Padding(12, 2, 12, 2) };
            btnOk.Click += OnOk;
            flow.Controls.Add(btnCancel);
            flow.Controls.Add(btnOk);
            root.Controls.Add(flow, 0, 2);

            this.Controls.Add(root);
            // Enter runs OnOk and Escape cancels.
            AcceptButton = btnOk;
            CancelButton = btnCancel;

            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.Size = new Size(520, 440);
            this.ResumeLayout(true);

            // Any failure while changing the form font is ignored, so the dialog still opens with
            // the message-box font.
            try { WELNOLIO.ExtensionMethods.FormExtensions.ChangeDefaultFont(this); }
            catch { }

            // Fills the impeller list and info text for the preselected first frame now that every
            // control exists.
            UpdateInfo();
        }

        private Label MakeLabel(string text) => new Label
        {
            Text = text,
            AutoSize = true,
            Dock = DockStyle.Fill,
            TextAlign = System.Drawing.ContentAlignment.MiddleLeft,
            Margin = new Padding(3, 6, 8, 6)
        };

        private void UpdateInfo()
        {
            // The list is cleared before the index check, so when no frame is selected the
            // impeller list is left empty while _lblInfo keeps its earlier text.
            _cmbImpeller.Items.Clear();

            int idx = _cmbFrame.SelectedIndex;
            if (idx < 0) return;

            // Index decoding, for example with 2 centrifugal, 1 reciprocating and 3 rotary sizes:
            // indexes 0–1 are centrifugal, index 2 gives rIdx 0 (reciprocating), and index 4 gives
            // rIdx 2 and rIdx2 1 (the second rotary size).
            if (idx < _pump.CentrifugalSizes.Count)
            {
                var s = _pump.CentrifugalSizes[idx];
                foreach (var d in s.ImpellerDiameters)
                    _cmbImpeller.Items.Add($"{d} mm");
                if (_cmbImpeller.Items.Count > 0) _cmbImpeller.SelectedIndex = 0;
                _cmbImpeller.Enabled = true;

                _lblInfo.Text =
                    $"Q BEP = {s.Q_BEP:F1} m³/h   |   H BEP = {s.H_BEP:F1} m\n" +
                    $"η BEP = {s.Eta_BEP:P1}   |   NPSHr = {s.NPSHr_BEP:F1} m\n" +
                    $"Flow range: {s.Q_Min:F0} – {s.Q_Max:F0} m³/h\n" +
                    $"Suction: {s.SuctionNPS}\"   |   Discharge: {s.DischargeNPS}\"\n" +
                    $"Impellers: {s.ImpellerDiameters.Count} sizes ({s.ImpellerDiameters.Min()}–{s.ImpellerDiameters.Max()} mm)";
            }
            else
            {
                // Positive-displacement sizes have no impeller, so a disabled placeholder is
                // shown. OnOk never reads the impeller combo for these frames.
                _cmbImpeller.Items.Add("(N/A)");
                _cmbImpeller.SelectedIndex = 0;
                _cmbImpeller.Enabled = false;

                int rIdx = idx - _pump.CentrifugalSizes.Count;
                if (rIdx < _pump.ReciprocatingSizes.Count)
                {
                    var s = _pump.ReciprocatingSizes[rIdx];
                    _lblInfo.Text = $"Reciprocating Pump\n" +
                        $"Flow range: {s.Q_Min:F1} – {s.Q_Max:F1} m³/h\n" +
                        $"Max pressure: {s.P_MaxBarg:F0} barg\n" +
                        $"Max speed: {s.MaxSpeedRpm} rpm\n" +
                        $"Vol. efficiency: {s.VolumetricEfficiency:P0}";
                }
                else
                {
                    int rIdx2 = rIdx - _pump.ReciprocatingSizes.Count;
                    if (rIdx2 < _pump.RotarySizes.Count)
                    {
                        var s = _pump.RotarySizes[rIdx2];
                        _lblInfo.Text = $"Rotary Pump\n" +
                            $"Displacement: {s.DisplacementCcPerRev:F1} cc/rev\n" +
                            $"Flow range: {s.Q_Min:F1} – {s.Q_Max:F1} m³/h\n" +
                            $"Max ΔP: {s.MaxDpBar:F0} bar\n" +
                            $"Viscosity: {s.ViscosityMinCp}–{s.ViscosityMaxCp} cP";
                    }
                    else
                    {
                        // Reached only when the index lies past all three lists.
                        _lblInfo.Text = "PD pump selected";
                    }
                }
            }
        }

        /// <summary>
        /// Result is set before the centrifugal fields are filled. For reciprocating or rotary
        /// frames, only the identity, rated speed, frame, material and seal are populated. Numeric fields stay
        /// 0, and the coefficient arrays stay null.
        /// </summary>
        private void OnOk(object sender, EventArgs e)
        {
            int idx = _cmbFrame.SelectedIndex;

            var result = new PumpImportResult
            {
                CatalogId = _pump.Id,
                Description = _pump.Description,
                Category = _pump.Category,
                Api610Type = _pump.Api610Type?.ToString(),
                SpeedRpm = _pump.SpeedRpm,
                Frame = _cmbFrame.SelectedItem?.ToString() ?? "",
                MaterialGroup = _cmbMaterial.SelectedItem?.ToString() ?? "",
                SealArrangement = _cmbSeal.SelectedItem?.ToString() ?? ""
            };

            // Result refers to the same object as result, so the centrifugal fields written below
            // are still visible through Result.
            Result = result;

            if (idx >= 0 && idx < _pump.CentrifugalSizes.Count)
            {
                var s = _pump.CentrifugalSizes[idx];
                // Turns "250 mm" into "250". If nothing is selected it falls back to the first
                // catalog diameter.
                string impStr = _cmbImpeller.SelectedItem?.ToString()?.Replace(" mm", "") ?? s.ImpellerDiameters[0].ToString();
                // Parsed with the current culture, matching the culture the diameter was formatted
                // with when the combo was filled.
                result.SelectedImpellerMm = double.Parse(impStr);
                result.QDesignM3h = s.Q_BEP;
                result.HDesignM = s.H_BEP;
                result.EfficiencyDesign = s.Eta_BEP;
                result.NPSHrDesignM = s.NPSHr_BEP;
                // Shaft power at the best-efficiency point, with the third argument fixed at 1.0
                // rather than taken from any input in this dialog.
                result.ShaftPowerKw = _catalog.ShaftPowerKw(s.Q_BEP, s.H_BEP, 1.0, s.Eta_BEP);

                // The curve key must equal the stripped impeller text exactly. Without a match the
                // three coefficient arrays stay null, and ApplyToWELNOLIOPump then stores empty
                // strings for them.
                if (s.Curves.TryGetValue(impStr, out var crv))
                {
                    result.HeadCoeffs = crv.HeadCoeffs;
                    result.EfficiencyCoeffs = crv.EtaCoeffs;
                    result.NPSHrCoeffs = crv.NpshrCoeffs;
                }
            }

            // Setting DialogResult on a modal form already ends it; the owner then checks for OK
            // before reading Result.
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
