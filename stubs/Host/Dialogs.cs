// Stand-in for the host program: answers a modal dialog that an extender menu item opens, as a user
// would: types the <DialogInput control= value=/> values (file= a path from the input's folder) into its
// controls, runs the element's other children as steps on it (EditorInput), writes a screenshot (png=)
// and presses a button (button=, default OK). A control is found by its name, its text, the input right of
// its label on its row (or the label's row input, the one below it, or the next in a flow of controls) or
// its type; an input on a button clicks it. Where the element holds <Dialog> children, each answers the
// next dialog that opens, in turn; a dialog beyond them is confirmed where it asks (Yes, or OK beside
// Cancel: "replace the file?"), else it is an error and is closed. What an input changed on screen is printed
// (Changes).
using System;
using System.Collections.Generic;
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
            bool busy = false;
            EventHandler idle = (s, e) =>
            {
                // While the steps of a dialog run, the dialogs they open are theirs to answer.
                if (busy) return;
                var d = Application.OpenForms.Cast<Form>().Except(before).FirstOrDefault(x => x.Modal && x.Visible);
                var spec = specs.FirstOrDefault();
                if (d == null || spec == null && d.Controls.Count == 0) return;   // a message box places its buttons late
                busy = true;
                before.Add(d);
                try
                {
                    run.Out.WriteLine("Dialog opened: \"" + d.Text + "\" (" + d.GetType().Name + ")");
                    // A question (Yes, or OK beside Cancel) beyond the inputs is confirmed.
                    if (spec == null && (Find(d, "Yes") ?? (Find(d, "Cancel") is Button ? Find(d, "OK") : null)) is Button yes)
                    {
                        run.Out.WriteLine("Dialog button: " + yes.Text);
                        yes.PerformClick();
                        return;
                    }
                    if (spec == null) throw new InvalidOperationException("A dialog the input does not answer.");
                    specs.Remove(spec);
                    foreach (var input in spec.Elements("DialogInput"))
                    {
                        string name = (string)input.Attribute("control"), value = Value(run, input);
                        var c = Find(d, name) ?? throw new ArgumentException("No control " + name + " in the dialog.");
                        var shown = Shown(d);
                        Set(c, value);
                        run.Out.WriteLine("Dialog input: " + name + " = " + value);
                        Changes(run, d, shown);
                    }
                    var steps = spec.Elements().Where(x => x.Name != "DialogInput" && x.Name != "Dialog").ToList();
                    if (steps.Count > 0) Editors.Keep(run, new List<Form> { d });
                    foreach (var step in steps) Program.RunStep(run, step);
                    if (spec.Attribute("png") != null) Editors.Shoot(run, d, (string)spec.Attribute("png"));
                    var button = (string)spec.Attribute("button") ?? "OK";
                    run.Out.WriteLine("Dialog button: " + button);
                    busy = false;   // a message box the button raises is answered too
                    if (Find(d, button) is Button b) b.PerformClick(); else d.Close();
                }
                catch (Exception ex)
                {
                    run.Errors++;
                    run.Out.WriteLine("ERROR in dialog: " + ex.GetType().Name + ": " + ex.Message);
                    d.Close();
                }
                finally { busy = false; }
            };
            Application.Idle += idle;
            try { show(); }
            finally { Application.Idle -= idle; }
            if (el.Elements("Dialog").Any() && specs.Count > 0) throw new InvalidOperationException(specs.Count + " dialog(s) did not open.");
        }

        /// <summary>The value= of an input element, or its file= as a path from the input's folder.</summary>
        internal static string Value(HostRun run, XElement input) =>
            (string)input.Attribute("value") ?? (input.Attribute("file") == null ? null : Program.FindPath(run, (string)input.Attribute("file"), false));

        /// <summary>Types a value into a control: a list takes the item of that text (an editable combo box
        /// without it the text itself), a check box true/false, a numeric box the number; a button is
        /// clicked, a tab page selected.</summary>
        internal static void Set(Control c, string value)
        {
            var item = (c as ComboBox)?.Items.Cast<object>().FirstOrDefault(x => x.ToString() == value);
            if (c is ComboBox cb && (item != null || cb.DropDownStyle == ComboBoxStyle.DropDownList)) cb.SelectedItem = item ?? throw new ArgumentException("No item " + value);
            else if (c is ListBox lb) lb.SelectedItem = lb.Items.Cast<object>().First(x => x.ToString() == value);
            else if (c is CheckBox chk) chk.Checked = bool.Parse(value);
            else if (c is NumericUpDown nud) nud.Value = decimal.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
            else if (c is Button btn) btn.PerformClick();
            else if (c is TabPage page) ((TabControl)page.Parent).SelectedTab = page;
            else c.Text = value;
        }

        /// <summary>A control by its name, its text, its label or its type name; visible ones first.</summary>
        internal static Control Find(Control root, string key)
        {
            var all = All(root).OrderBy(x => !x.Visible).ToList();
            var c = all.FirstOrDefault(x => x.Name == key) ?? all.FirstOrDefault(x => !(x is Label) && x.Text == key);
            if (c != null) return c;
            var label = all.OfType<Label>().FirstOrDefault(x => x.Text == key);
            // The first input (not a label, picture or button) right of the label on its row.
            Func<Control, bool> input = x => !(x is Label || x is PictureBox || x is Button);
            var right = label?.Parent is TableLayoutPanel tl
                ? tl.Controls.Cast<Control>().Where(x => input(x) && tl.GetRow(x) == tl.GetRow(label) && tl.GetColumn(x) > tl.GetColumn(label)).OrderBy(tl.GetColumn).FirstOrDefault()
                : label?.Parent.Controls.Cast<Control>().Where(x => input(x) && x.Left > label.Left && Math.Abs(x.Top - label.Top) < 8).OrderBy(x => x.Left).FirstOrDefault();
            if (right != null) return right;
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

        internal static IEnumerable<Control> All(Control root) =>
            root.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));
    }
}
