/*
 * Lets a user browse a valve catalog entry and turn a chosen configuration into a property
 * dictionary. ValvePropertyAdapter wraps a ValveEntry as read-only, grouped strings for a
 * PropertyGrid. ValveDetailDialog lists the nominal sizes in a table whose columns depend on
 * whether the entry is a pressure relief valve. ValveImportDialog fills one combo box per option
 * from the entry's lists. GetImportArgs then maps the selected indexes back into those same lists,
 * so the order in which items are added matters. WELNOLIOValveImporter.CreateProperties flattens
 * the resulting ValveImportEventArgs into a name-to-value dictionary.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.UnitOperations.Valves
{
    /// <summary>
    /// ExpandableObjectConverter lets a PropertyGrid expand this object. The numeric prefixes on
    /// the Category names keep the groups in order, because the grid sorts categories
    /// alphabetically.
    /// </summary>
    [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
    public class ValvePropertyAdapter
    {
        private readonly ValveEntry _v;
        private readonly IValveCatalog _c;
        public ValvePropertyAdapter(ValveEntry v, IValveCatalog c) { _v = v; _c = c; }

        [System.ComponentModel.Category("1. Identification")]
        public string ID => _v.Id;
        [System.ComponentModel.Category("1. Identification")]
        public string Category => _v.Category.ToString();
        [System.ComponentModel.Category("1. Identification")]
        public string Type => _v.Type.ToString();
        [System.ComponentModel.Category("1. Identification")]
        public string Subtype => _v.Subtype;
        [System.ComponentModel.Category("1. Identification")]
        public string Description => _v.Description;

        [System.ComponentModel.Category("2. Capacity")]
        public string NPS_Range => _v.NominalSizes.Any(s => s.NPS > 0)
            ? $"{_v.NominalSizes.Where(s => s.NPS > 0).Min(s => s.NPS)}\" – {_v.NominalSizes.Where(s => s.NPS > 0).Max(s => s.NPS)}\"" : "N/A";
        [System.ComponentModel.Category("2. Capacity")]
        public string Cv_Range => _v.NominalSizes.Any(s => s.CvRated > 0)
            ? $"{_v.NominalSizes.Where(s => s.CvRated > 0).Min(s => s.CvRated):F0} – {_v.NominalSizes.Where(s => s.CvRated > 0).Max(s => s.CvRated):F0}" : "N/A";

        [System.ComponentModel.Category("3. Construction")]
        public string PressureClasses => string.Join(", ", _v.AvailablePressureClasses);
        [System.ComponentModel.Category("3. Construction")]
        public string EndConnections => string.Join(", ", _v.EndConnections);
        [System.ComponentModel.Category("3. Construction")]
        public string LeakageClasses => string.Join(", ", _v.LeakageClasses);

        [System.ComponentModel.Category("4. Materials")]
        public string BodyMaterials => string.Join(", ",
            _v.AvailableBodyMaterialIds.Select(id => { try { return _c.GetMaterialById(id).Designation; } catch { return id; } }));

        [System.ComponentModel.Category("5. Actuation")]
        public string Actuators => string.Join(", ", _v.ActuatorTypes);
        [System.ComponentModel.Category("5. Actuation")]
        public string FailActions => string.Join(", ", _v.FailActions);

        [System.ComponentModel.Category("6. Trims")]
        public string Trims => string.Join(", ",
            _v.AvailableTrimIds.Select(id => { try { return _c.GetTrimById(id).Name; } catch { return id; } }));

        /// <summary>
        /// The PropertyGrid shows this text on the collapsed row.
        /// </summary>
        public override string ToString() => _v.Id + " — " + _v.Description;
    }

    /// <summary>
    /// A read-only grid of the entry's nominal sizes, built from a DataTable.
    /// </summary>
    public class ValveDetailDialog : Form
    {
        public ValveDetailDialog(ValveEntry v)
        {
            this.AutoScaleDimensions = new SizeF(96, 96);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            Text = v.Id + ": " + v.Description; Size = new Size(920, 420); StartPosition = FormStartPosition.CenterParent;
            Font = SystemFonts.MessageBoxFont;
            var dg = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells, RowHeadersVisible = false };
            var dt = new System.Data.DataTable();
            // Relief valves get inlet and outlet NPS, orifice letter and area columns. Every other
            // category gets the capacity-coefficient columns.
            if (v.Category == ValveCategory.PressureReliefValve)
            {
                dt.Columns.Add("Inlet NPS", typeof(double)); dt.Columns.Add("Outlet NPS", typeof(double)); dt.Columns.Add("Orifice"); dt.Columns.Add("Area mm²", typeof(double));
                foreach (var s in v.NominalSizes) dt.Rows.Add(s.NpsInlet, s.NpsOutlet, s.OrificeLetter, s.OrificeAreaMm2);
            }
            else
            {
                dt.Columns.Add("NPS", typeof(double)); dt.Columns.Add("DN", typeof(int)); dt.Columns.Add("Cv", typeof(double)); dt.Columns.Add("Kv", typeof(double));
                dt.Columns.Add("FL", typeof(double)); dt.Columns.Add("xT", typeof(double)); dt.Columns.Add("Fd", typeof(double)); dt.Columns.Add("Face-to-Face");
                // Face-to-face values are joined per pressure class; for example, key "300" with
                // value 229 shows as "CL300=229".
                foreach (var s in v.NominalSizes) dt.Rows.Add(s.NPS, s.DN, s.CvRated, s.KvRated, s.FL, s.xT, s.Fd,
                    string.Join(", ", s.FaceToFaceMm.Select(kv => $"CL{kv.Key}={kv.Value}")));
            }
            dg.DataSource = dt;
            Controls.Add(dg);
            // Any exception from the font change is swallowed, so the dialog still opens.
            try { this.ChangeDefaultFont(); } catch { }
        }
    }

    public class ValveImportDialog : Form
    {
        private readonly ValveEntry _v;
        private readonly IValveCatalog _c;
        /// <summary>
        /// One combo per import option. Their item order mirrors the entry's lists, which
        /// GetImportArgs depends on.
        /// </summary>
        private ComboBox _cboSz, _cboTr, _cboMt, _cboCl, _cboEc, _cboAc, _cboFa, _cboPk;
        private TextBox _txtTag;

        /// <summary>
        /// Build runs in the constructor, so the controls exist before GetImportArgs is called.
        /// </summary>
        public ValveImportDialog(ValveEntry v, IValveCatalog c) { _v = v; _c = c; Build(); }

        private void Build()
        {
            SuspendLayout();
            Text = "Import — " + _v.Id; Size = new Size(480, 440);
            FormBorderStyle = FormBorderStyle.FixedDialog; StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false; Font = SystemFonts.MessageBoxFont;
            AutoScaleDimensions = new SizeF(96, 96); AutoScaleMode = AutoScaleMode.Dpi;
            var tlp = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, Padding = new Padding(12) };
            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 110)); tlp.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            int r = 0;
            AddRow(tlp, "Tag:", _txtTag = new TextBox { Dock = DockStyle.Fill, Text = "V-" + _v.Id }, ref r);
            // One item is added per NominalSizes row, in order, so the selected index equals the
            // list index. Rows without an NPS show their orifice letter instead.
            AddRow(tlp, "Size:", _cboSz = ComboB(), ref r); foreach (var s in _v.NominalSizes) _cboSz.Items.Add(s.NPS > 0 ? $"{s.NPS}\" DN{s.DN} Cv={s.CvRated:F0}" : $"Orifice {s.OrificeLetter}"); if (_cboSz.Items.Count > 0) _cboSz.SelectedIndex = 0;
            // "(Default)" sits at index 0, which puts trim i at combo index i+1; GetImportArgs
            // subtracts one to undo this.
            AddRow(tlp, "Trim:", _cboTr = ComboB(), ref r); _cboTr.Items.Add("(Default)"); foreach (var t in _v.AvailableTrimIds) { try { _cboTr.Items.Add(_c.GetTrimById(t).Name); } catch { _cboTr.Items.Add(t); } } _cboTr.SelectedIndex = 0;
            // Material items match AvailableBodyMaterialIds one to one, with no placeholder item.
            AddRow(tlp, "Material:", _cboMt = ComboB(), ref r); foreach (var m in _v.AvailableBodyMaterialIds) { try { _cboMt.Items.Add(_c.GetMaterialById(m).Designation); } catch { _cboMt.Items.Add(m); } } if (_cboMt.Items.Count > 0) _cboMt.SelectedIndex = 0;
            AddRow(tlp, "Class:", _cboCl = ComboB(), ref r); foreach (var cl in _v.AvailablePressureClasses) _cboCl.Items.Add($"Class {cl}"); if (_cboCl.Items.Count > 0) _cboCl.SelectedIndex = 0;
            AddRow(tlp, "End Conn:", _cboEc = ComboB(), ref r); foreach (var ec in _v.EndConnections) _cboEc.Items.Add(ec); if (_cboEc.Items.Count > 0) _cboEc.SelectedIndex = 0;
            // The first real actuator is preselected when one exists; otherwise the selection
            // stays on "(None)". The fail action combo below works the same way.
            AddRow(tlp, "Actuator:", _cboAc = ComboB(), ref r); _cboAc.Items.Add("(None)"); foreach (var a in _v.ActuatorTypes) _cboAc.Items.Add(a); _cboAc.SelectedIndex = _cboAc.Items.Count > 1 ? 1 : 0;
            AddRow(tlp, "Fail Action:", _cboFa = ComboB(), ref r); _cboFa.Items.Add("(N/A)"); foreach (var f in _v.FailActions) _cboFa.Items.Add(f); _cboFa.SelectedIndex = _cboFa.Items.Count > 1 ? 1 : 0;
            AddRow(tlp, "Packing:", _cboPk = ComboB(), ref r); _cboPk.Items.Add("(Default)"); foreach (var p in _v.PackingTypes) _cboPk.Items.Add(p); _cboPk.SelectedIndex = 0;

            var fp = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 45 };
            var btnC = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Width = 70 }; fp.Controls.Add(btnC); CancelButton = btnC;
            var btnI = new Button { Text = "Import to Flowsheet", DialogResult = DialogResult.OK, Width = 130, BackColor = Color.FromArgb(0, 120, 215), ForeColor = Color.White, FlatStyle = FlatStyle.Flat }; fp.Controls.Add(btnI); AcceptButton = btnI;
            // The Fill panel is added before the bottom panel, so the button bar takes its strip
            // first and the table fills only the space above it.
            Controls.Add(tlp); Controls.Add(fp);
            ResumeLayout(false);
            try { this.ChangeDefaultFont(); } catch { }
        }

        /// <summary>
        /// Places the label in column 0 and the control in column 1 of row r, then moves r down one
        /// row.
        /// </summary>
        private void AddRow(TableLayoutPanel t, string l, Control c, ref int r) { t.Controls.Add(new Label { Text = l, AutoSize = true }, 0, r); t.Controls.Add(c, 1, r++); }
        /// <summary>
        /// DropDownList stops free typing, so SelectedIndex always points to a listed item or is
        /// -1.
        /// </summary>
        private ComboBox ComboB() => new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDownList };

        public ValveImportEventArgs GetImportArgs()
        {
            // A missing selection (-1) falls back to the first size. If NominalSizes is empty, the
            // indexer throws.
            int si = Math.Max(0, _cboSz.SelectedIndex);
            // A trim index of 0 ("(Default)") gives null, and index 2 gives AvailableTrimIds[1].
            // Material uses its index directly. The pressure class falls back to 150 when nothing
            // is selected. The remaining options keep their display text, and the placeholder
            // texts such as "(None)" are passed through as they are.
            return new ValveImportEventArgs
            {
                TagName = _txtTag.Text, ValveEntry = _v, SelectedSize = _v.NominalSizes[si],
                SelectedTrimId = _cboTr.SelectedIndex > 0 && _cboTr.SelectedIndex - 1 < _v.AvailableTrimIds.Count ? _v.AvailableTrimIds[_cboTr.SelectedIndex - 1] : null,
                SelectedMaterialId = _cboMt.SelectedIndex >= 0 && _cboMt.SelectedIndex < _v.AvailableBodyMaterialIds.Count ? _v.AvailableBodyMaterialIds[_cboMt.SelectedIndex] : null,
                SelectedPressureClass = _cboCl.SelectedIndex >= 0 && _cboCl.SelectedIndex < _v.AvailablePressureClasses.Count ? _v.AvailablePressureClasses[_cboCl.SelectedIndex] : 150,
                SelectedEndConnection = _cboEc.SelectedItem?.ToString(), SelectedActuator = _cboAc.SelectedItem?.ToString(),
                SelectedFailAction = _cboFa.SelectedItem?.ToString(), SelectedPacking = _cboPk.SelectedItem?.ToString()
            };
        }
    }

    /// <summary>
    /// Converts the import arguments into the property dictionary.
    /// </summary>
    public static class WELNOLIOValveImporter
    {
        public static Dictionary<string, object> CreateProperties(ValveImportEventArgs a)
        {
            // Keys are fixed strings. Values such as the trim, material or orifice fields may be
            // null, depending on the chosen size and options.
            var p = new Dictionary<string, object>
            {
                ["Tag"] = a.TagName, ["ComponentDescription"] = a.ValveEntry.Description,
                ["Cv"] = a.SelectedSize.CvRated, ["Kv"] = a.SelectedSize.KvRated, ["FL"] = a.SelectedSize.FL,
                ["xT"] = a.SelectedSize.xT, ["Fd"] = a.SelectedSize.Fd, ["NPS"] = a.SelectedSize.NPS,
                ["DN"] = a.SelectedSize.DN, ["PressureClass"] = a.SelectedPressureClass,
                ["CatalogId"] = a.ValveEntry.Id, ["Category"] = a.ValveEntry.Category.ToString(),
                ["Type"] = a.ValveEntry.Type.ToString(), ["Subtype"] = a.ValveEntry.Subtype,
                ["BodyMaterial"] = a.SelectedMaterialId, ["TrimType"] = a.SelectedTrimId,
                ["EndConnection"] = a.SelectedEndConnection, ["Actuator"] = a.SelectedActuator,
                ["FailAction"] = a.SelectedFailAction, ["Packing"] = a.SelectedPacking,
                ["OrificeLetter"] = a.SelectedSize.OrificeLetter, ["OrificeAreaMm2"] = a.SelectedSize.OrificeAreaMm2,
            };
            // Face-to-face is looked up by the class written as text, so class 300 looks for key
            // "300". If the key is missing, FaceToFaceMm is left out of the dictionary.
            string cl = a.SelectedPressureClass.ToString();
            if (a.SelectedSize.FaceToFaceMm.TryGetValue(cl, out double ff)) p["FaceToFaceMm"] = ff;
            // The gas and liquid discharge coefficients are added only when the entry carries API
            // 526 coefficients.
            if (a.ValveEntry.Api526Coefficients != null) { p["PRV_Kd_Gas"] = a.ValveEntry.Api526Coefficients.GasVaporKd; p["PRV_Kd_Liquid"] = a.ValveEntry.Api526Coefficients.LiquidKd; }
            return p;
        }
    }
}
