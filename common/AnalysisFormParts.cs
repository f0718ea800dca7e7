// AnalysisFormParts: the pieces that the Windows Forms main windows of 004 (LCA) and 011 (TEA) share:
// tab pages, the settings table and its rows, the product-stream list, the report box, the summary
// line and the background run. One definition, compiled into each of those projects (linked source);
// the windows reach it with `using static`.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.Extensions
{
    internal static class AnalysisFormParts
    {
        internal static TabPage Page(string text, Control content)
        {
            var page = new TabPage(text);
            content.Dock = DockStyle.Fill;
            page.Controls.Add(content);
            return page;
        }

        internal static TableLayoutPanel SettingsTable()
        {
            var layout = new TableLayoutPanel { ColumnCount = 2, AutoScroll = true, Padding = new Padding(10) };
            layout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 260));
            layout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 300));
            return layout;
        }

        internal static void AddRow(TableLayoutPanel t, string label, Control c)
        {
            int row = ++t.RowCount;
            t.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left }, 0, row);
            c.Width = 280;
            t.Controls.Add(c, 1, row);
        }

        internal static void AddNumber(TableLayoutPanel t, string label, double value, double min, double max, int decimals, Action<double> changed)
        {
            var nud = new NumericUpDown { Minimum = (decimal)min, Maximum = (decimal)max, DecimalPlaces = decimals };
            nud.Value = Math.Max(nud.Minimum, Math.Min(nud.Maximum, (decimal)value));
            nud.ValueChanged += (s, e) => changed((double)nud.Value);
            AddRow(t, label, nud);
        }

        internal static void AddCombo(TableLayoutPanel t, string label, List<string> items, int selected, Action<ComboBox> changed)
        {
            var cb = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            cb.Items.AddRange(items.Cast<object>().ToArray());
            cb.SelectedIndex = Math.Min(selected, items.Count - 1);
            cb.SelectedIndexChanged += (s, e) => changed(cb);
            AddRow(t, label, cb);
        }

        internal static void AddButton(TableLayoutPanel t, string name, string text, Action click)
        {
            var button = new Button { Name = name, Text = text, AutoSize = true };
            button.Click += (s, e) => click();
            t.Controls.Add(button, 1, ++t.RowCount);
        }

        /// <summary>Product-stream candidates: all material streams in the flowsheet (one blank item if none).</summary>
        internal static List<string> MaterialStreams(IFlowsheet flowsheet)
        {
            var streams = new List<string>();
            try
            {
                streams = flowsheet.SimulationObjects.Values
                    .Where(o => o.GraphicObject.ObjectType == ObjectType.MaterialStream)
                    .Select(o => o.GraphicObject.Tag).OrderBy(t => t).ToList();
            }
            catch { }
            if (streams.Count == 0) streams.Add("");
            return streams;
        }

        internal static TextBox ReportBox() => new TextBox
        {
            Name = "txtReport",
            Multiline = true, ReadOnly = true, WordWrap = false, ScrollBars = ScrollBars.Both,
            Font = new Font(FontFamily.GenericMonospace, 9)
        };

        internal static Label SummaryLabel() =>
            new Label { Name = "lblSummary", Dock = DockStyle.Bottom, Height = 26, Padding = new Padding(6, 4, 6, 4), Text = "Ready." };

        /// <summary>
        /// Runs the analysis off the UI thread and shows its result (or its error, in the summary
        /// line) back on it. The window's tabs stay disabled until then, so no second run or edit
        /// meets the running one.
        /// </summary>
        internal static void RunInBackground<T>(Form form, IFlowsheet flowsheet, string title, Label summary, Func<T> analyze, Action<T> show)
        {
            if (flowsheet == null)
            {
                MessageBox.Show(form, "No active flowsheet.", title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            var tabs = form.Controls.OfType<TabControl>().First();
            tabs.Enabled = false;
            summary.Text = "Running analysis...";
            System.Threading.Tasks.Task.Run(() =>
            {
                T result = default(T);
                string error = null;
                try { result = analyze(); }
                catch (Exception ex) { error = ex.Message; }
                try
                {
                    form.BeginInvoke((Action)(() =>
                    {
                        tabs.Enabled = true;
                        if (error != null) summary.Text = "Error: " + error;
                        else show(result);
                    }));
                }
                catch { }
            });
        }
    }
}
