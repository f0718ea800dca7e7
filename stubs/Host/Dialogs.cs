// Stand-in for the host program: answers a modal dialog that an extender menu item opens, as a user
// would: types the <DialogInput control= value=/> values into its controls, writes a screenshot (png=)
// and presses a button (button=, default OK). A control is found by its name, its text, or the label
// on its row.
using System;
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
            EventHandler idle = null;
            idle = (s, e) =>
            {
                var d = Application.OpenForms.Cast<Form>().Except(before).FirstOrDefault(x => x.Modal && x.Visible);
                if (d == null) return;
                Application.Idle -= idle;
                try
                {
                    run.Out.WriteLine("Dialog opened: \"" + d.Text + "\" (" + d.GetType().Name + ")");
                    foreach (var input in el.Elements("DialogInput"))
                    {
                        string name = (string)input.Attribute("control"), value = (string)input.Attribute("value");
                        var c = Find(d, name) ?? throw new ArgumentException("No control " + name + " in the dialog.");
                        if (c is ComboBox cb) cb.SelectedItem = cb.Items.Cast<object>().First(x => x.ToString() == value);
                        else if (c is CheckBox chk) chk.Checked = bool.Parse(value);
                        else if (c is NumericUpDown nud) nud.Value = decimal.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
                        else c.Text = value;
                        run.Out.WriteLine("Dialog input: " + name + " = " + value);
                    }
                    var png = (string)el.Attribute("png");
                    if (png != null)
                    {
                        Editors.Screenshot(d).Save(Program.FindPath(run, png, false), ImageFormat.Png);
                        run.Out.WriteLine("Screenshot: " + png);
                    }
                    var button = (string)el.Attribute("button") ?? "OK";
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
        }

        private static Control Find(Control root, string key)
        {
            var all = All(root).ToList();
            var c = all.FirstOrDefault(x => x.Name == key) ?? all.FirstOrDefault(x => !(x is Label) && x.Text == key);
            if (c != null) return c;
            var label = all.OfType<Label>().FirstOrDefault(x => x.Text == key);
            if (!(label?.Parent is TableLayoutPanel t)) return null;
            int row = t.GetRow(label);
            return t.Controls.Cast<Control>().Where(x => t.GetRow(x) == row && x != label).OrderBy(t.GetColumn).LastOrDefault();
        }

        private static System.Collections.Generic.IEnumerable<Control> All(Control root) =>
            root.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));
    }
}
