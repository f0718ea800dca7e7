/*
 * Takes a centrifugal duty (flow, head, available NPSH and SG) from four text boxes, asks the
 * catalog service for matching pumps, and lists the matches in a read-only grid. Nothing is
 * calculated until the "Find Matches" button runs OnCalc. Each run replaces the grid's data with a
 * freshly built table. Parse or service errors appear in a message box and leave the previous
 * results on screen.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using System.Data;
using WELNOLIO.Extensions.EquipmentDB.Properties;
using WELNOLIO.UnitOperations.Pumps;

namespace WELNOLIO.UnitOperations.Pumps
{
    public class PumpSizingDialog : Form
    {
        private PumpCatalogService _catalog;
        /// <summary>
        /// Default texts (100, 50, 10, 1.0) are written with a '.' decimal point to match the
        /// invariant-culture parsing in OnCalc.
        /// </summary>
        private TextBox _txtFlow, _txtHead, _txtNPSHa, _txtSG;
        private DataGridView _gridResults;

        public PumpSizingDialog(PumpCatalogService catalog)
        {
            _catalog = catalog;
            this.Text = "Centrifugal Pump Sizing";
            this.MinimumSize = new Size(600, 400);
            this.Font = SystemFonts.MessageBoxFont;

            this.StartPosition = FormStartPosition.CenterParent;
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoScaleDimensions = new SizeF(96F, 96F);

            this.Icon = Resources.Pump1;

            this.Size = new Size(800, 540);

            this.SuspendLayout();

            // ── Duty group box ─────────────────────────────────────────────────────
            var grpDuty = new GroupBox
            {
                Text = "Duty",
                Dock = DockStyle.Top,
                AutoSize = true,
                AutoSizeMode = AutoSizeMode.GrowAndShrink,
                Padding = new Padding(10, 6, 10, 10)
            };

            var grid = new TableLayoutPanel
            {
                Dock = DockStyle.Fill,
                ColumnCount = 4,
                RowCount = 2,
                AutoSize = true,
                AutoSizeMode = AutoSizeMode.GrowAndShrink
            };
            // Four equal 25 % columns put each label directly above its own input box.
            for (int i = 0; i < 4; i++)
                grid.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 25f));
            grid.RowStyles.Add(new RowStyle(SizeType.AutoSize));  // labels
            grid.RowStyles.Add(new RowStyle(SizeType.AutoSize));  // inputs

            // Label row
            grid.Controls.Add(new Label { Text = "Q (m³/h):", AutoSize = true, Margin = new Padding(3, 4, 3, 0) }, 0, 0);
            grid.Controls.Add(new Label { Text = "H (m):", AutoSize = true, Margin = new Padding(3, 4, 3, 0) }, 1, 0);
            grid.Controls.Add(new Label { Text = "NPSHa (m):", AutoSize = true, Margin = new Padding(3, 4, 3, 0) }, 2, 0);
            grid.Controls.Add(new Label { Text = "SG:", AutoSize = true, Margin = new Padding(3, 4, 3, 0) }, 3, 0);

            // Input row
            _txtFlow = new TextBox { Text = "100", Dock = DockStyle.Fill, Margin = new Padding(3, 2, 3, 4) };
            _txtHead = new TextBox { Text = "50", Dock = DockStyle.Fill, Margin = new Padding(3, 2, 3, 4) };
            _txtNPSHa = new TextBox { Text = "10", Dock = DockStyle.Fill, Margin = new Padding(3, 2, 3, 4) };
            _txtSG = new TextBox { Text = "1.0", Dock = DockStyle.Fill, Margin = new Padding(3, 2, 3, 4) };
            grid.Controls.Add(_txtFlow, 0, 1);
            grid.Controls.Add(_txtHead, 1, 1);
            grid.Controls.Add(_txtNPSHa, 2, 1);
            grid.Controls.Add(_txtSG, 3, 1);

            grpDuty.Controls.Add(grid);

            // ── Calculate button ───────────────────────────────────────────────────
            Button btn = new Button
            {
                Text = "Find Matches",
                Dock = DockStyle.Top,
                Height = 34,
                Font = new Font(this.Font, FontStyle.Bold),
                FlatStyle = FlatStyle.System
            };
            btn.Click += OnCalc;

            // ── Results grid ───────────────────────────────────────────────────────
            _gridResults = new DataGridView
            {
                Dock = DockStyle.Fill,
                ReadOnly = true,
                AllowUserToAddRows = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
                RowHeadersVisible = false,
                BackgroundColor = SystemColors.Window,
                BorderStyle = BorderStyle.None,
                AlternatingRowsDefaultCellStyle = new DataGridViewCellStyle
                {
                    BackColor = Color.FromArgb(245, 248, 252)
                }
            };

            // WinForms docks controls in reverse order of addition, so the group box added last
            // sits at the very top, the button sits below it, and the Fill-docked grid takes
            // whatever space is left. Changing this order changes the layout.
            this.Controls.Add(_gridResults);
            this.Controls.Add(btn);
            this.Controls.Add(grpDuty);

            this.ResumeLayout(true);

            try { WELNOLIO.ExtensionMethods.FormExtensions.ChangeDefaultFont(this); }
            catch { }
        }

        private void OnCalc(object sender, EventArgs e)
        {
            try
            {
                // All four inputs are parsed invariant, as their defaults are written. Any bad or
                // empty entry throws, the message box below reports it, and the previous results
                // stay shown.
                double q = double.Parse(_txtFlow.Text, CultureInfo.InvariantCulture);
                double h = double.Parse(_txtHead.Text, CultureInfo.InvariantCulture);
                double npsha = double.Parse(_txtNPSHa.Text, CultureInfo.InvariantCulture);
                double sg = double.Parse(_txtSG.Text, CultureInfo.InvariantCulture);

                // Matches are shown in the order the service returns them, with no sorting here.
                var result = _catalog.SizeCentrifugal(q, h, npsha, sg);

                // A new table is built on every click, so the grid's columns and rows are fully
                // replaced rather than appended to.
                var dt = new DataTable();
                dt.Columns.Add("Pump");
                dt.Columns.Add("Frame");
                dt.Columns.Add("Impeller (mm)");
                dt.Columns.Add("H at Q (m)");
                dt.Columns.Add("eta");
                dt.Columns.Add("NPSHr (m)");
                dt.Columns.Add("Power (kW)");
                dt.Columns.Add("% BEP");
                dt.Columns.Add("NPSH Margin (m)");

                // With no matches the grid shows the column headers and no rows.
                foreach (var m in result.Matches)
                {
                    // All numbers except the impeller diameter are pre-formatted strings, so the
                    // grid shows them as text. Efficiency 0.72 becomes "72%". PercentBEP is
                    // already a percentage, so 95.4 is rounded and given a literal sign: "95%".
                    dt.Rows.Add(
                        m.Pump.Id,
                        m.Size.Frame,
                        m.RecommendedImpellerMm,
                        $"{m.OperatingPoint.HeadM:F1}",
                        $"{m.OperatingPoint.Efficiency:P0}",
                        $"{m.OperatingPoint.NPSHrM:F1}",
                        $"{m.OperatingPoint.ShaftPowerKw:F1}",
                        $"{m.OperatingPoint.PercentBEP:F0}%",
                        $"{m.NPSHMarginM:F1}"
                    );
                }

                _gridResults.DataSource = dt;
            }
            catch (Exception ex)
            {
                // Shows only the exception text. The grid keeps whatever it showed before, because
                // DataSource is set only after every row has been built.
                MessageBox.Show(ex.Message);
            }
        }

    }
}
