// Stand-in for the host program: answers a modal dialog that an extender menu item opens, as a user
// would: types the <DialogInput control= value=/> values (file= a path from the input's folder) into
// its controls, runs the element's other children as steps on it (EditorInput), writes a screenshot
// (png=) and presses a button (button=, default OK). A message box the dialog raises then (such as
// "replace the file?") is answered Yes. A control is found by its name, its text, or as the input
// right of its label; visible ones first.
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
            bool busy = false, answered = false;
            EventHandler idle = (s, e) =>
            {
                if (busy) return;
                var d = Application.OpenForms.Cast<Form>().Except(before).FirstOrDefault(x => x.Modal && x.Visible);
                if (d == null) return;
                busy = true;
                before.Add(d);
                try
                {
                    run.Out.WriteLine("Dialog opened: \"" + d.Text + "\" (" + d.GetType().Name + ")");
                    if (answered)
                    {
                        run.Out.WriteLine("Dialog button: Yes");
                        if (Find(d, "Yes") is Button yes) yes.PerformClick(); else d.Close();
                        return;
                    }
                    answered = true;
                    foreach (var input in el.Elements("DialogInput"))
                    {
                        string name = (string)input.Attribute("control"), value = Value(run, input);
                        var c = Find(d, name) ?? throw new ArgumentException("No control " + name + " in the dialog.");
                        Set(c, value);
                        run.Out.WriteLine("Dialog input: " + name + " = " + value);
                    }
                    if (el.Elements().Any(x => x.Name != "DialogInput")) Editors.Keep(run, new List<Form> { d });
                    foreach (var step in el.Elements().Where(x => x.Name != "DialogInput")) Program.RunStep(run, step);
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
                finally { busy = false; }
            };
            Application.Idle += idle;
            try { show(); }
            finally { Application.Idle -= idle; }
        }

        /// <summary>The value= of an input element, or its file= as a path from the input's folder.</summary>
        internal static string Value(HostRun run, XElement input) =>
            (string)input.Attribute("value") ?? Program.FindPath(run, (string)input.Attribute("file"), false);

        /// <summary>Types a value into a control: a combo box takes the item of that text (an editable one
        /// the text itself), a check box true/false, a numeric box the number, a tab page is selected.</summary>
        internal static void Set(Control c, string value)
        {
            var item = (c as ComboBox)?.Items.Cast<object>().FirstOrDefault(x => x.ToString() == value);
            if (c is ComboBox cb && (item != null || cb.DropDownStyle == ComboBoxStyle.DropDownList)) cb.SelectedItem = item ?? throw new ArgumentException("No item " + value);
            else if (c is CheckBox chk) chk.Checked = bool.Parse(value);
            else if (c is NumericUpDown nud) nud.Value = decimal.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
            else if (c is TabPage page) ((TabControl)page.Parent).SelectedTab = page;
            else c.Text = value;
        }

        internal static Control Find(Control root, string key)
        {
            var all = All(root).OrderBy(x => !x.Visible).ToList();
            var c = all.FirstOrDefault(x => x.Name == key) ?? all.FirstOrDefault(x => !(x is Label) && x.Text == key);
            if (c != null) return c;
            var label = all.OfType<Label>().FirstOrDefault(x => x.Text == key);
            // The first input (not a label, picture or button) to the right of the label on its row.
            Func<Control, bool> input = x => !(x is Label || x is PictureBox || x is Button);
            if (label?.Parent is TableLayoutPanel t)
                return t.Controls.Cast<Control>().Where(x => input(x) && t.GetRow(x) == t.GetRow(label) && t.GetColumn(x) > t.GetColumn(label))
                    .OrderBy(t.GetColumn).FirstOrDefault();
            return label?.Parent.Controls.Cast<Control>().Where(x => input(x) && x.Left > label.Left && Math.Abs(x.Top - label.Top) < 8)
                .OrderBy(x => x.Left).FirstOrDefault();
        }

        private static System.Collections.Generic.IEnumerable<Control> All(Control root) =>
            root.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));
    }
}
