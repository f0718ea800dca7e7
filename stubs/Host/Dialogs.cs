// Stand-in for the host program: answers a modal dialog that an extender menu item opens, as a user
// would: types the <DialogInput control= value=/> values into its controls, writes a screenshot (png=)
// and presses a button (button=, default OK). A control is found by its name, its text, the label on its
// row (or above it, or before it in a flow of controls) or its type; an input on a button clicks it. Where
// the element holds <Dialog> children, each answers the next dialog that opens, in turn (a dialog beyond
// them is an error and is closed). What an input changed on screen is printed (Changes).
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace WELNOLIO.Host
{
    public static class Dialogs
    {
        public static void Answer(HostRun run, XElement el, Action show)
        {
            var before = Application.OpenForms.Cast<Form>().ToList();
            var specs = el.Elements("Dialog").Any() ? el.Elements("Dialog").ToList() : new List<XElement> { el };
            EventHandler idle = null;
            idle = (s, e) =>
            {
                var d = Application.OpenForms.Cast<Form>().Except(before).FirstOrDefault(x => x.Modal && x.Visible);
                if (d == null) return;
                before.Add(d);
                var spec = specs.FirstOrDefault();
                try
                {
                    run.Out.WriteLine("Dialog opened: \"" + d.Text + "\" (" + d.GetType().Name + ")");
                    if (spec == null) throw new InvalidOperationException("A dialog the input does not answer.");
                    specs.Remove(spec);
                    foreach (var input in spec.Elements("DialogInput"))
                    {
                        string name = (string)input.Attribute("control"), value = (string)input.Attribute("value");
                        var c = Find(d, name) ?? throw new ArgumentException("No control " + name + " in the dialog.");
                        var shown = Shown(d);
                        if (c is ComboBox cb) cb.SelectedItem = cb.Items.Cast<object>().First(x => x.ToString() == value);
                        else if (c is ListBox lb) lb.SelectedItem = lb.Items.Cast<object>().First(x => x.ToString() == value);
                        else if (c is CheckBox chk) chk.Checked = bool.Parse(value);
                        else if (c is NumericUpDown nud) nud.Value = decimal.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
                        else if (c is Button btn) btn.PerformClick();
                        else c.Text = value;
                        run.Out.WriteLine("Dialog input: " + name + " = " + value);
                        Changes(run, d, shown);
                    }
                    var png = (string)spec.Attribute("png");
                    if (png != null)
                    {
                        Editors.Screenshot(d).Save(Program.FindPath(run, png, false), ImageFormat.Png);
                        run.Out.WriteLine("Screenshot: " + png);
                    }
                    var button = (string)spec.Attribute("button") ?? "OK";
                    run.Out.WriteLine("Dialog button: " + button);
                    if (Find(d, button) is Button b) b.PerformClick(); else d.Close();
                }
                catch (Exception ex)
                {
                    run.Errors++;
                    run.Out.WriteLine("ERROR in dialog: " + ex.GetType().Name + ": " + ex.Message);
                    d.Close();
                }
            };
            Application.Idle += idle;
            try { show(); }
            finally { Application.Idle -= idle; }
            if (el.Elements("Dialog").Any() && specs.Count > 0) throw new InvalidOperationException(specs.Count + " dialog(s) did not open.");
        }

        /// <summary>A control by its name, its text, its label or its type name; visible ones first.</summary>
        internal static Control Find(Control root, string key)
        {
            var all = All(root).OrderBy(x => !x.Visible).ToList();
            var c = all.FirstOrDefault(x => x.Name == key) ?? all.FirstOrDefault(x => !(x is Label) && x.Text == key);
            if (c != null) return c;
            var label = all.OfType<Label>().FirstOrDefault(x => x.Text == key);
            if (label?.Parent is TableLayoutPanel t)
            {
                // The input on the label's row, else the one below it (labels above their inputs).
                int row = t.GetRow(label);
                return t.Controls.Cast<Control>().Where(x => t.GetRow(x) == row && !(x is Label)).OrderBy(t.GetColumn).LastOrDefault()
                    ?? t.GetControlFromPosition(t.GetColumn(label), row + 1);
            }
            if (label != null) return label.Parent.Controls.Cast<Control>().SkipWhile(x => x != label).Skip(1).FirstOrDefault();
            return all.FirstOrDefault(x => x.GetType().Name == key);
        }

        /// <summary>The texts of the labels and the tables of the grids of a window.</summary>
        internal static Dictionary<Control, object> Shown(Control root) =>
            All(root).Where(x => x is Label || x is DataGridView)
                .ToDictionary(x => x, x => x is DataGridView g ? g.DataSource : (object)x.Text);

        /// <summary>Prints the visible labels whose text and grids whose table an input changed (grids: up to 10 rows).</summary>
        internal static void Changes(HostRun run, Control root, Dictionary<Control, object> before)
        {
            foreach (var kv in Shown(root).Where(kv => kv.Key.Visible && (!before.TryGetValue(kv.Key, out var v) || !Equals(v, kv.Value))))
            {
                if (kv.Key is DataGridView g)
                {
                    run.Out.WriteLine("  grid: " + g.Rows.Count + " row(s): " + string.Join(" | ", g.Columns.Cast<DataGridViewColumn>().Select(x => x.HeaderText)));
                    foreach (DataGridViewRow r in g.Rows.Cast<DataGridViewRow>().Take(10))
                        run.Out.WriteLine("    " + string.Join(" | ", r.Cells.Cast<DataGridViewCell>().Select(x => Printer.Show(x.Value))));
                }
                else if (!string.IsNullOrEmpty((string)kv.Value)) run.Out.WriteLine("  shows: " + ((string)kv.Value).Replace("\n", " / "));
            }
        }

        private static System.Collections.Generic.IEnumerable<Control> All(Control root) =>
            root.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));
    }
}
