/*
 * Modal form that lets the user pick a tag, frame, speed, gas, casing material, seal and driver
 * for one catalog entry before it is imported. The constructor stores the entry and the catalog
 * and builds every control at once. Each combo is filled from the entry's lists or from the
 * catalog's gas references, and its first item is preselected when there is one. Once the form has
 * closed, GetImportArgs reads the controls back into a CompressorImportEventArgs. The frame combo
 * joins three frame lists into one, and GetImportArgs undoes that by subtracting list counts, so
 * both methods rely on the same order.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace WELNOLIO.UnitOperations.Compressors
{
    public class CompressorImportDialog : Form
    {
        private readonly CompressorEntry _c;
        /// <summary>
        /// Used only to fetch the gas reference list while the form is being built.
        /// </summary>
        private readonly ICompressorCatalog _cat;
        private ComboBox _cboFrame, _cboMat, _cboSeal, _cboDrv, _cboGas;
        private TextBox _txtTag, _txtSpeed;

        public CompressorImportDialog(CompressorEntry c, ICompressorCatalog cat)
        {
            _c = c;
            _cat = cat;
            Build();
        }

        private void Build()
        {
            // Paired with ResumeLayout at the end, so controls are added without a layout pass
            // after each one.
            SuspendLayout();
            Text = "Import — " + _c.Id;
            Size = new Size(480, 380);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Font = SystemFonts.MessageBoxFont;
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;

            // Column 0 is a fixed 100-pixel label column; column 1 takes the rest of the width.
            var tbl = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, Padding = new Padding(12) };
            tbl.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 100));
            tbl.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));

            int r = 0;
            // Puts a label in column 0 and the control in column 1 of row r, then advances r, so
            // rows appear in the order of the calls.
            void Add(string lbl, Control ctrl)
            {
                var a = new Label { Text = lbl, AutoSize = true };
                tbl.Controls.Add(a, 0, r);
                ctrl.Dock = DockStyle.Fill;
                tbl.Controls.Add(ctrl, 1, r); r++;
            }

            _txtTag = new TextBox { Text = "K-" + _c.Id };
            Add("Tag:", _txtTag);

            // Items go in as centrifugal, then reciprocating, then screw frames. With 2, 3 and 1
            // frames, indices 0–1 are centrifugal, 2–4 are reciprocating and 5 is screw.
            _cboFrame = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            foreach (var f in _c.CentrifugalFrames)
                _cboFrame.Items.Add($"{f.Frame} (D={f.ImpellerDiameterMm}mm, {f.InletFlowMinAm3h}–{f.InletFlowMaxAm3h} Am³/h)");
            foreach (var f in _c.ReciprocatingFrames)
                _cboFrame.Items.Add($"{f.Frame} ({f.Throws}-throw, {f.QMinNm3h}–{f.QMaxNm3h} Nm³/h)");
            foreach (var f in _c.ScrewFrames)
                _cboFrame.Items.Add($"{f.Frame} (D={f.RotorDiameterMm}mm, {f.QMinAm3h}–{f.QMaxAm3h} Am³/h)");
            // With no frames at all, nothing is selected and SelectedIndex stays -1.
            if (_cboFrame.Items.Count > 0) _cboFrame.SelectedIndex = 0;
            Add("Frame:", _cboFrame);

            // Free text; GetImportArgs parses it and falls back to SpeedMax if parsing fails.
            _txtSpeed = new TextBox { Text = _c.SpeedMax.ToString() };
            Add("Speed (rpm):", _txtSpeed);

            _cboGas = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            foreach (var g in _cat.GetGasReferences())
                _cboGas.Items.Add(g.Name);
            if (_cboGas.Items.Count > 0) _cboGas.SelectedIndex = 0;
            Add("Gas:", _cboGas);

            _cboMat = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            // Only the "casing" materials are offered; without that key the combo stays empty and
            // the casing choice comes back as null.
            if (_c.AvailableMaterials.TryGetValue("casing", out var mats))
                foreach (var m in mats) _cboMat.Items.Add(m);
            if (_cboMat.Items.Count > 0) _cboMat.SelectedIndex = 0;
            Add("Casing:", _cboMat);

            _cboSeal = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            foreach (var s in _c.SealTypes) _cboSeal.Items.Add(s);
            if (_cboSeal.Items.Count > 0) _cboSeal.SelectedIndex = 0;
            Add("Seal:", _cboSeal);

            _cboDrv = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            foreach (var d in _c.DriverTypes) _cboDrv.Items.Add(d);
            if (_cboDrv.Items.Count > 0) _cboDrv.SelectedIndex = 0;
            Add("Driver:", _cboDrv);

            // Right-to-left flow puts the first-added Cancel button at the right edge, with the OK
            // button to its left.
            var btns = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 45 };
            var btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Width = 70 };
            btns.Controls.Add(btnCancel);
            CancelButton = btnCancel;

            var btnOk = new Button
            {
                Text = "Import to Flowsheet",
                DialogResult = DialogResult.OK,
                Width = 130,
                BackColor = Color.FromArgb(0, 120, 215),
                ForeColor = Color.White,
                FlatStyle = FlatStyle.Flat
            };
            btns.Controls.Add(btnOk);
            // AcceptButton and CancelButton bind the Enter and Esc keys, and each button's
            // DialogResult closes the modal form with that value.
            AcceptButton = btnOk;

            // The fill table is added before the bottom-docked bar, so WinForms docks the bar
            // first and gives the table the space above it.
            Controls.Add(tbl);
            Controls.Add(btns);

            ResumeLayout(false);
            // Any exception from the font helper is swallowed, so the dialog still opens with the
            // font set above.
            try { WELNOLIO.ExtensionMethods.FormExtensions.ChangeDefaultFont(this); } catch { }
        }

        public CompressorImportEventArgs GetImportArgs()
        {
            // Map the combo index onto the centrifugal, reciprocating and screw frame lists in that order
            int sel = Math.Max(0, _cboFrame.SelectedIndex);
            // A speed that does not parse under the current culture becomes SpeedMax. Combos with
            // no selection yield null strings.
            var args = new CompressorImportEventArgs
            {
                TagName = _txtTag.Text,
                CompressorEntry = _c,
                SelectedGasName = _cboGas.SelectedItem?.ToString(),
                DesignSpeedRpm = double.TryParse(_txtSpeed.Text, out var spd) ? spd : _c.SpeedMax,
                SelectedCasingMaterial = _cboMat.SelectedItem?.ToString(),
                SelectedSealType = _cboSeal.SelectedItem?.ToString(),
                SelectedDriverType = _cboDrv.SelectedItem?.ToString()
            };

            // Example with 2, 3 and 1 frames: sel 4 is not below 2, and 4 − 2 = 2 is below 3, so
            // reciprocating frame 2 is chosen. sel 5 gives 5 − 2 − 3 = 0, so screw frame 0 is
            // chosen. With all lists empty, sel 0 sets no frame. At most one frame property is
            // ever set.
            if (sel < _c.CentrifugalFrames.Count)
            {
                args.SelectedCentrifugalFrame = _c.CentrifugalFrames[sel];
            }
            else if (sel - _c.CentrifugalFrames.Count < _c.ReciprocatingFrames.Count)
            {
                args.SelectedRecipFrame = _c.ReciprocatingFrames[sel - _c.CentrifugalFrames.Count];
            }
            else
            {
                int sIndex = sel - _c.CentrifugalFrames.Count - _c.ReciprocatingFrames.Count;
                if (sIndex < _c.ScrewFrames.Count)
                    args.SelectedScrewFrame = _c.ScrewFrames[sIndex];
            }
            return args;
        }
    }
}
