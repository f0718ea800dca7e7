/*
 * Shows a valve catalogue in a window with five tabs: a filterable valve list with a property
 * panel, read-only tables of materials and trims, pressure-temperature ratings for a chosen class,
 * and a sizing calculator. All data and calculations come from the catalogue object passed to the
 * constructor, and every table is rebuilt as a new DataTable and bound to its grid. The
 * constructor builds the controls first, because the loaders that follow write into them. Picking
 * a valve in the list or in the sizing results opens an import dialog. Confirming that dialog
 * raises ValveImportRequested so the host can take the valve.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace WELNOLIO.UnitOperations.Valves
{
    /// <summary>
    /// Interactive catalog manager
    /// </summary>
    public class ValveCatalogManager : Form
    {
        /// <summary>
        /// The only source of valves, materials, trims, ratings and sizing results; every loader
        /// and handler queries it directly and keeps no cached copy.
        /// </summary>
        private readonly IValveCatalog _catalog;

        private TabControl _tabs;
        private SplitContainer _splitBrowse;
        private DataGridView _gridValves, _gridMat, _gridTrim, _gridPT, _gridSizing;
        private PropertyGrid _propGrid;
        private ComboBox _cboCategory, _cboType, _cboPressClass, _cboMaterial;
        private TextBox _txtMinCv, _txtMaxCv, _txtNPS;
        private CheckBox _chkNACE;
        private Label _lblStatus;

        // P-T tab
        private ComboBox _cboPTClass;

        // Sizing tab
        private ComboBox _cboSvcType;
        private TextBox _txtFlow, _txtSG, _txtMW, _txtP1, _txtP2, _txtPv, _txtPc, _txtT1, _txtZ, _txtGamma;
        private Label _lblSizingResult;

        /// <summary>
        /// Raised only after the import dialog closes with OK, and it carries the arguments that
        /// dialog builds; nothing is raised if there are no subscribers.
        /// </summary>
        public event System.EventHandler<ValveImportEventArgs> ValveImportRequested;

        public ValveCatalogManager(IValveCatalog catalog)
        {
            _catalog = catalog;
            // BuildUI has to run first, since PopulateFilters, RefreshGrid and the loaders all
            // write into controls it creates.
            BuildUI();
            PopulateFilters();
            RefreshGrid(_catalog.GetAllValves());
            LoadMaterials();
            LoadTrims();
            LoadPT();
            // Any exception from the font change is swallowed, so the form still opens with the
            // system message-box font set in BuildUI.
            try { WELNOLIO.ExtensionMethods.FormExtensions.ChangeDefaultFont(this); } catch { }
        }

        private void BuildUI()
        {
            // Layout is suspended while several hundred controls' worth of docking is set up, so
            // that docking is worked out once when ResumeLayout runs.
            SuspendLayout();
            Text = "Valve Catalog Manager";
            Size = new Size(1300, 820);
            StartPosition = FormStartPosition.CenterScreen;
            Font = SystemFonts.MessageBoxFont;
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            Icon = WELNOLIO.Extensions.EquipmentDB.Properties.Resources.Relief_Valve1;

            _tabs = new TabControl { Dock = DockStyle.Fill };
            Controls.Add(_tabs);

            // ---- Tab 1: Valve Catalog ----
            var t1 = new TabPage("Valve Catalog");
            _tabs.TabPages.Add(t1);

            // The filter bar docks at the top and wraps its contents, so on a narrow window its
            // controls flow onto extra rows and push the list down.
            var bar = new FlowLayoutPanel
            {
                Dock = DockStyle.Top,
                AutoSize = true,
                WrapContents = true,
                Padding = new Padding(4)
            };
            t1.Controls.Add(bar);

            bar.Controls.Add(new Label { Text = "Category:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _cboCategory = new ComboBox { Width = 125, DropDownStyle = ComboBoxStyle.DropDownList };
            bar.Controls.Add(_cboCategory);

            bar.Controls.Add(new Label { Text = "Type:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _cboType = new ComboBox { Width = 115, DropDownStyle = ComboBoxStyle.DropDownList };
            bar.Controls.Add(_cboType);

            bar.Controls.Add(new Label { Text = "Class:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _cboPressClass = new ComboBox { Width = 68, DropDownStyle = ComboBoxStyle.DropDownList };
            bar.Controls.Add(_cboPressClass);

            bar.Controls.Add(new Label { Text = "Material:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _cboMaterial = new ComboBox { Width = 95, DropDownStyle = ComboBoxStyle.DropDownList };
            bar.Controls.Add(_cboMaterial);

            _chkNACE = new CheckBox { Text = "NACE", AutoSize = true, Margin = new Padding(3, 4, 0, 0) };
            bar.Controls.Add(_chkNACE);

            bar.Controls.Add(new Label { Text = "Cv min:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtMinCv = new TextBox { Width = 55 };
            bar.Controls.Add(_txtMinCv);

            bar.Controls.Add(new Label { Text = "Cv max:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtMaxCv = new TextBox { Width = 55 };
            bar.Controls.Add(_txtMaxCv);

            bar.Controls.Add(new Label { Text = "NPS:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtNPS = new TextBox { Width = 45 };
            bar.Controls.Add(_txtNPS);

            var btnF = new Button { Text = "Filter", Width = 60, FlatStyle = FlatStyle.Flat };
            btnF.Click += (s, e) => DoFilter();
            bar.Controls.Add(btnF);

            var btnC = new Button { Text = "Clear", Width = 52, FlatStyle = FlatStyle.Flat };
            btnC.Click += (s, e) => DoClear();
            bar.Controls.Add(btnC);

            var btnI = new Button
            {
                Text = "Import to WELNOLIO →",
                Width = 145,
                FlatStyle = FlatStyle.Flat,
                BackColor = Color.FromArgb(0, 120, 215),
                ForeColor = Color.White
            };
            btnI.Click += (s, e) => DoImport();
            bar.Controls.Add(btnI);

            _lblStatus = new Label { Dock = DockStyle.Bottom, Height = 22, TextAlign = ContentAlignment.MiddleLeft };
            t1.Controls.Add(_lblStatus);

            // Docking is worked out from the back of the z-order forward. Bringing the split
            // container to the front makes its Fill docking take whatever space remains after the
            // top bar and the bottom status label.
            _splitBrowse = new SplitContainer
            {
                Dock = DockStyle.Fill,
                SplitterDistance = 780
            };
            t1.Controls.Add(_splitBrowse);
            _splitBrowse.BringToFront();

            _gridValves = MakeGrid();
            _splitBrowse.Panel1.Controls.Add(_gridValves);
            _gridValves.SelectionChanged += (s, e) => ShowSelectedValve();
            // A row index of -1 means the header was double-clicked, so only real rows open the
            // detail dialog.
            _gridValves.CellDoubleClick += (s, e) => { if (e.RowIndex >= 0) ShowDetail(); };

            _propGrid = new PropertyGrid
            {
                Dock = DockStyle.Fill,
                ToolbarVisible = false,
                HelpVisible = true,
                PropertySort = PropertySort.Categorized
            };
            _splitBrowse.Panel2.Controls.Add(_propGrid);

            // ---- Tab 2: Materials ----
            var t2 = new TabPage("Materials");
            _tabs.TabPages.Add(t2);
            _gridMat = MakeGrid();
            t2.Controls.Add(_gridMat);

            // ---- Tab 3: Trims ----
            var t3 = new TabPage("Trim Types");
            _tabs.TabPages.Add(t3);
            _gridTrim = MakeGrid();
            t3.Controls.Add(_gridTrim);

            // ---- Tab 4: P-T ----
            var t4 = new TabPage("P-T Ratings");
            _tabs.TabPages.Add(t4);

            var ptBar = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(4) };
            ptBar.Controls.Add(new Label { Text = "Class:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _cboPTClass = new ComboBox { Width = 75, DropDownStyle = ComboBoxStyle.DropDownList };
            ptBar.Controls.Add(_cboPTClass);
            _cboPTClass.Items.AddRange(new object[] { "150", "300", "600", "900", "1500", "2500" });
            // The index is set before the handler is attached, so building the form does not load
            // the table; the constructor calls LoadPT itself.
            _cboPTClass.SelectedIndex = 0;
            _cboPTClass.SelectedIndexChanged += (s, e) => LoadPT();
            t4.Controls.Add(ptBar);

            _gridPT = MakeGrid();
            t4.Controls.Add(_gridPT);
            _gridPT.BringToFront();

            // ---- Tab 5: Sizing (ISA-75.01) ----
            var t5 = new TabPage("Valve Sizing (ISA-75.01)");
            _tabs.TabPages.Add(t5);

            var szBar = new FlowLayoutPanel
            {
                Dock = DockStyle.Top,
                AutoSize = true,
                WrapContents = true,
                Padding = new Padding(4)
            };
            t5.Controls.Add(szBar);

            szBar.Controls.Add(new Label { Text = "Service:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _cboSvcType = new ComboBox { Width = 95, DropDownStyle = ComboBoxStyle.DropDownList };
            szBar.Controls.Add(_cboSvcType);
            _cboSvcType.Items.AddRange(new object[] { "Liquid", "Gas/Vapor", "Steam" });
            _cboSvcType.SelectedIndex = 0;

            szBar.Controls.Add(new Label { Text = "Flow (m³/h or kg/h):", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtFlow = new TextBox { Width = 65 };
            szBar.Controls.Add(_txtFlow);

            szBar.Controls.Add(new Label { Text = "SG:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtSG = new TextBox { Width = 50 };
            szBar.Controls.Add(_txtSG);

            szBar.Controls.Add(new Label { Text = "MW:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            // MW, T1, Z and γ boxes start hidden because the service list starts on Liquid;
            // ToggleSizingFields swaps them later. Their labels stay visible in every mode.
            _txtMW = new TextBox { Width = 50, Visible = false };
            szBar.Controls.Add(_txtMW);

            szBar.Controls.Add(new Label { Text = "P1 (bara):", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtP1 = new TextBox { Width = 55 };
            szBar.Controls.Add(_txtP1);

            szBar.Controls.Add(new Label { Text = "P2:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtP2 = new TextBox { Width = 55 };
            szBar.Controls.Add(_txtP2);

            szBar.Controls.Add(new Label { Text = "Pvap:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtPv = new TextBox { Width = 55 };
            szBar.Controls.Add(_txtPv);

            szBar.Controls.Add(new Label { Text = "Pcrit:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtPc = new TextBox { Width = 55 };
            szBar.Controls.Add(_txtPc);

            szBar.Controls.Add(new Label { Text = "T1 (K):", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtT1 = new TextBox { Width = 55, Visible = false };
            szBar.Controls.Add(_txtT1);

            szBar.Controls.Add(new Label { Text = "Z:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            // Z and γ get defaults of 1.0 and 1.4, so gas sizing works without typing them; every
            // other field starts empty and must be filled before sizing.
            _txtZ = new TextBox { Width = 40, Text = "1.0", Visible = false };
            szBar.Controls.Add(_txtZ);

            szBar.Controls.Add(new Label { Text = "γ:", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            _txtGamma = new TextBox { Width = 40, Text = "1.4", Visible = false };
            szBar.Controls.Add(_txtGamma);

            var btnSz = new Button
            {
                Text = "Size Valve",
                Width = 90,
                FlatStyle = FlatStyle.Flat,
                BackColor = Color.FromArgb(0, 120, 215),
                ForeColor = Color.White
            };
            btnSz.Click += (s, e) => DoSize();
            szBar.Controls.Add(btnSz);

            _cboSvcType.SelectedIndexChanged += (s, e) => ToggleSizingFields();

            _lblSizingResult = new Label
            {
                Dock = DockStyle.Top,
                Height = 26,
                ForeColor = Color.DarkGreen,
                Font = new Font("Segoe UI", 9.5f, FontStyle.Bold),
                TextAlign = ContentAlignment.MiddleLeft
            };
            t5.Controls.Add(_lblSizingResult);
            // The result label and the grid are both brought to the front in turn, so the label
            // docks below the input bar and the grid fills the rest.
            _lblSizingResult.BringToFront();

            _gridSizing = MakeGrid();
            t5.Controls.Add(_gridSizing);
            _gridSizing.BringToFront();
            _gridSizing.CellDoubleClick += (s, e) =>
            {
                if (e.RowIndex >= 0) DoImportFromSizing(e.RowIndex);
            };

            ResumeLayout(false);
        }

        // 1. Filters

        private void PopulateFilters()
        {
            // Index 0 of each filter list is the "(All)" entry; DoFilter relies on this and
            // applies a criterion only when the index is above 0.
            _cboCategory.Items.Add("(All)");
            foreach (var c in Enum.GetValues(typeof(ValveCategory))) _cboCategory.Items.Add(c);
            _cboCategory.SelectedIndex = 0;

            _cboType.Items.Add("(All)");
            foreach (var t in Enum.GetValues(typeof(ValveType))) _cboType.Items.Add(t);
            _cboType.SelectedIndex = 0;

            _cboPressClass.Items.Add("(All)");
            foreach (var p in new[] { 150, 300, 600, 900, 1500, 2500 }) _cboPressClass.Items.Add(p);
            _cboPressClass.SelectedIndex = 0;

            _cboMaterial.Items.Add("(All)");
            // Materials are listed by designation text, not by id, so DoFilter has to look the id
            // up again from that text.
            foreach (var m in _catalog.GetAllMaterials()) _cboMaterial.Items.Add(m.Designation);
            _cboMaterial.SelectedIndex = 0;
        }

        // 2. Display

        private void RefreshGrid(IReadOnlyList<ValveEntry> valves)
        {
            var dt = new DataTable();
            foreach (var c in new[] { "ID", "Category", "Type", "Subtype", "Description",
                "Sizes", "Cv Range", "Classes" })
                dt.Columns.Add(c);
            // Materials and Trims hold counts as integer columns, so those two columns sort by
            // number, while the text columns sort alphabetically.
            dt.Columns.Add("Materials", typeof(int));
            dt.Columns.Add("Trims", typeof(int));

            foreach (var v in valves)
            {
                var sizes = v.NominalSizes;
                // A valve with no positive NPS is shown by its count of sizes. For example, sizes
                // of NPS 1, 2 and 4 show as 1"–4", while an empty size list shows "0 orifices".
                string ss = sizes.Any(s => s.NPS > 0)
                    ? $"{sizes.Where(s => s.NPS > 0).Min(s => s.NPS)}\"–{sizes.Where(s => s.NPS > 0).Max(s => s.NPS)}\""
                    : $"{sizes.Count} orifices";
                // The Cv range uses only positive rated values and is rounded to whole numbers,
                // for example 12.4 to 185.6 becomes "12–186". If no size has a rated Cv, the text
                // falls back to the first and last orifice letters as listed, or to a dash.
                string cs = sizes.Any(s => s.CvRated > 0)
                    ? $"{sizes.Where(s => s.CvRated > 0).Min(s => s.CvRated):F0}–{sizes.Where(s => s.CvRated > 0).Max(s => s.CvRated):F0}"
                    : (sizes.Any(s => s.OrificeLetter != null)
                        ? sizes.First().OrificeLetter + "–" + sizes.Last().OrificeLetter
                        : "–");

                dt.Rows.Add(v.Id, v.Category, v.Type, v.Subtype, v.Description,
                    ss, cs, string.Join("/", v.AvailablePressureClasses),
                    v.AvailableBodyMaterialIds.Count, v.AvailableTrimIds.Count);
            }

            _gridValves.DataSource = dt;
            // The count is the number of valves passed in, so after filtering it shows how many
            // matched.
            _lblStatus.Text = $"{valves.Count} valve(s)";
            // Called again here because the grid's columns are recreated each time a new table is
            // bound.
            try { WELNOLIO.ExtensionMethods.FormExtensions.ChangeDefaultFont(this); } catch { }
        }

        private void LoadMaterials()
        {
            var dt = new DataTable();
            foreach (var c in new[] { "ID", "Designation", "Standard", "Type" })
                dt.Columns.Add(c);
            dt.Columns.Add("Min °C", typeof(double));
            dt.Columns.Add("Max °C", typeof(double));
            dt.Columns.Add("NACE", typeof(bool));
            dt.Columns.Add("Services");

            foreach (var m in _catalog.GetAllMaterials())
                dt.Rows.Add(m.Id, m.Designation, m.Standard, m.Type,
                    m.MinTemperatureC, m.MaxTemperatureC, m.NACE_MR0175,
                    string.Join(", ", m.Services));

            _gridMat.DataSource = dt;
        }

        private void LoadTrims()
        {
            var dt = new DataTable();
            foreach (var c in new[] { "ID", "Name", "Characteristic" })
                dt.Columns.Add(c);
            foreach (var c in new[] { "Rangeability", "Fd" })
                dt.Columns.Add(c, typeof(double));
            dt.Columns.Add("Description");

            foreach (var t in _catalog.GetAllTrims())
                dt.Rows.Add(t.Id, t.Name, t.FlowCharacteristic,
                    t.Rangeability, t.Fd, t.Description);

            _gridTrim.DataSource = dt;
        }

        private void LoadPT()
        {
            // An unparsable or missing selection leaves the existing P-T table as it is.
            if (!int.TryParse(_cboPTClass.SelectedItem?.ToString(), out int cls)) return;

            var dt = new DataTable();
            dt.Columns.Add("Temperature (°C)", typeof(double));
            dt.Columns.Add("Max Pressure (barg)", typeof(double));

            // The rating is looked up at ten fixed temperatures from -29 to 425 °C and rounded to
            // 0.1 bar.
            foreach (double temp in new[] { -29, 38, 100, 150, 200, 250, 300, 350, 400, 425 })
            {
                try
                {
                    dt.Rows.Add(temp, Math.Round(_catalog.GetMaxPressureBar(cls, temp), 1));
                }
                catch { }
            }

            _gridPT.DataSource = dt;
        }

        // 3. Filter gestión

        private void DoFilter()
        {
            var c = new ValveFilterCriteria();
            if (_cboCategory.SelectedIndex > 0) c.Category = (ValveCategory)_cboCategory.SelectedItem;
            if (_cboType.SelectedIndex > 0) c.Type = (ValveType)_cboType.SelectedItem;
            if (_cboPressClass.SelectedIndex > 0) c.PressureClass = (int)_cboPressClass.SelectedItem;
            if (_cboMaterial.SelectedIndex > 0)
            {
                // The first material whose designation equals the selected text supplies the id;
                // if none matches, no material criterion is applied.
                var sel = _catalog.GetAllMaterials()
                    .FirstOrDefault(x => x.Designation == _cboMaterial.SelectedItem.ToString());
                if (sel != null) c.BodyMaterialId = sel.Id;
            }
            if (double.TryParse(_txtMinCv.Text, out double mn)) c.MinCv = mn;
            if (double.TryParse(_txtMaxCv.Text, out double mx)) c.MaxCv = mx;
            if (double.TryParse(_txtNPS.Text, out double nps)) c.NPS = nps;
            if (_chkNACE.Checked) c.RequireNACE = true;
            RefreshGrid(_catalog.FindValves(c));
        }

        private void DoClear()
        {
            // The chained assignment sets all four lists back to "(All)". None of them has a
            // change handler, so the list is reloaded only once, by the last call.
            _cboCategory.SelectedIndex = _cboType.SelectedIndex =
                _cboPressClass.SelectedIndex = _cboMaterial.SelectedIndex = 0;
            _txtMinCv.Clear(); _txtMaxCv.Clear(); _txtNPS.Clear(); _chkNACE.Checked = false;
            RefreshGrid(_catalog.GetAllValves());
        }

        // 4. How to display valve info

        private void ShowSelectedValve()
        {
            // This fires when the grid is cleared or rebound too, so there may be no current row.
            if (_gridValves.CurrentRow == null) return;

            var id = _gridValves.CurrentRow.Cells["ID"].Value?.ToString();

            // Any failure while looking up or wrapping the valve is swallowed, and the property
            // grid keeps showing the previously selected object.
            try
            {
                _propGrid.SelectedObject = new ValvePropertyAdapter(
                    _catalog.GetValveById(id), _catalog);
            }
            catch { }
        }

        private void ShowDetail()
        {
            var id = _gridValves.CurrentRow?.Cells["ID"].Value?.ToString();

            if (id == null) return;

            // The detail dialog is modal and is disposed when it closes.
            using (var d = new ValveDetailDialog(_catalog.GetValveById(id)))
                d.ShowDialog(this);
        }

        // 5. WELNOLIO import manager

        private void DoImport()
        {
            var id = _gridValves.CurrentRow?.Cells["ID"].Value?.ToString();

            // Without a selected row the user is told to pick one and no dialog opens.
            if (id == null) { MessageBox.Show("Select a valve first."); return; }

            LaunchImportDialog(_catalog.GetValveById(id));
        }

        private void DoImportFromSizing(int rowIdx)
        {
            // Reads the "Valve ID" column that DoSize builds, so the two methods must keep that
            // column name in step.
            var id = _gridSizing.Rows[rowIdx].Cells["Valve ID"].Value?.ToString();

            if (id == null) return;

            LaunchImportDialog(_catalog.GetValveById(id));
        }

        private void LaunchImportDialog(ValveEntry v)
        {
            using (var d = new ValveImportDialog(v, _catalog))
            {
                if (d.ShowDialog(this) == DialogResult.OK)
                {
                    // Copying the delegate to a local means a subscriber removed between the null
                    // check and the call cannot cause a null call.
                    var handler = ValveImportRequested;
                    if (handler != null)
                        handler(this, d.GetImportArgs());
                }
            }
        }

        // 6. Sizing

        private void ToggleSizingFields()
        {
            // Liquid (index 0) shows SG, Pvap and Pcrit. Gas/Vapor and Steam both show MW, T1, Z
            // and γ, but steam sizing reads only flow, P1, P2 and T1.
            bool liq = _cboSvcType.SelectedIndex == 0;
            _txtSG.Visible = _txtPv.Visible = _txtPc.Visible = liq;
            _txtMW.Visible = _txtT1.Visible = _txtZ.Visible = _txtGamma.Visible = !liq;
        }

        /// <summary>
        /// Runs the liquid, gas or steam calculation chosen by service index with the values typed
        /// in, writes a one-line summary, and lists matching valve sizes. Any error, including an
        /// empty or badly formatted field, ends up in the message box and leaves the previous
        /// result showing.
        /// </summary>
        private void DoSize()
        {
            try
            {
                ValveSizingResult r;
                if (_cboSvcType.SelectedIndex == 0)
                    r = _catalog.SizeLiquid(D(_txtFlow), D(_txtSG), D(_txtP1), D(_txtP2),
                        D(_txtPv), D(_txtPc));
                else if (_cboSvcType.SelectedIndex == 1)
                    r = _catalog.SizeGas(D(_txtFlow), D(_txtMW), D(_txtP1), D(_txtP2),
                        D(_txtT1), D(_txtZ), D(_txtGamma));
                else
                    r = _catalog.SizeSteam(D(_txtFlow), D(_txtP1), D(_txtP2), D(_txtT1));

                // The summary reports the full match count, even though the grid below lists at
                // most 25 matches.
                _lblSizingResult.Text = $"Cv req = {r.CvRequired:F1}  |  Kv = {r.KvRequired:F1}  |  " +
                    $"Choked: {(r.IsChoked ? "YES" : "No")}  |  σ = {r.CavitationIndex:F2}  |  " +
                    $"ΔP_allow = {r.DeltaPAllowableBar:F2} bar  |  {r.Matches.Count} matches";

                var dt = new DataTable();
                foreach (var c in new[] { "Valve ID", "Type" })
                    dt.Columns.Add(c);
                foreach (var c in new[] { "NPS", "Cv Rated" })
                    dt.Columns.Add(c, typeof(double));
                // Percent columns are preformatted strings, so they sort as text. For example, a
                // utilisation of 0.624 shows as "62.4%" and a travel of 0.5 as "50%".
                foreach (var c in new[] { "% Cv", "Travel %" })
                    dt.Columns.Add(c);
                foreach (var c in new[] { "FL", "xT", "Fd" })
                    dt.Columns.Add(c, typeof(double));

                // Matches are shown in the order the catalogue returns them, and only the first 25
                // are listed.
                foreach (var m in r.Matches.Take(25))
                    dt.Rows.Add(m.Valve.Id, m.Valve.Type, m.Size.NPS, m.Size.CvRated,
                        $"{m.PercentCvUtilisation * 100:F1}%",
                        $"{m.EstimatedTravel * 100:F0}%",
                        m.Size.FL, m.Size.xT, m.Size.Fd);

                _gridSizing.DataSource = dt;
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message, "Sizing Error");
            }
        }

        // Helpers

        private static double D(TextBox t) => double.Parse(t.Text, CultureInfo.InvariantCulture);

        /// <summary>
        /// Every grid is read-only and selects whole single rows, so CurrentRow always stands for
        /// one valve. Rows cannot be added by the user, so no blank new-row line appears and each
        /// row index reaches a real entry.
        /// </summary>
        private static DataGridView MakeGrid() => new DataGridView
        {
            Dock = DockStyle.Fill,
            ReadOnly = true,
            AllowUserToAddRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
            RowHeadersVisible = false,
            MultiSelect = false
        };
    }
}
