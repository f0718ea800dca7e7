// Stand-in for the host program: opens an object's or package's Windows Forms editor, writes a screenshot
// of it to a PNG and closes it (or keeps it open for EditorInput), as the simulator would show it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Host
{
    public static class Editors
    {
        private static readonly List<Form> open = new List<Form>();

        public static void Open(HostRun run, XElement el, object target)
        {
            var before = Application.OpenForms.Cast<Form>().ToList();
            int shown = run.Flowsheet.Forms.Count;
            int modal = 0;
            if (target is IPropertyPackage pp)
            {
                // A package editor may be modal (ShowDialog): it is shot and closed from the dialog's own loop.
                EventHandler idle = null;
                idle = (s, e) =>
                {
                    var d = Application.OpenForms.Cast<Form>().Except(before).FirstOrDefault(x => x.Modal && x.Visible);
                    if (d == null) return;
                    Application.Idle -= idle;
                    Show(run, el, d, modal++);
                    d.Close();
                };
                Application.Idle += idle;
                pp.DisplayEditingForm();
                Application.Idle -= idle;
            }
            else ((ISimulationObject)target).DisplayEditForm();
            var forms = Application.OpenForms.Cast<Form>().Except(before).Union(run.Flowsheet.Forms.Skip(shown)).ToList();
            if (forms.Count == 0 && modal == 0) throw new InvalidOperationException("No Windows Forms editor opened.");
            Pump();
            for (int i = 0; i < forms.Count; i++)
            {
                var f = forms[i];
                Show(run, el, f, i);
                if ((string)el.Attribute("keepOpen") == "true") open.Add(f); else f.Close();
            }
            Pump();
        }

        /// <summary>Reports an editor and writes its screenshot (png, numbered from the second on).</summary>
        private static void Show(HostRun run, XElement el, Form f, int i)
        {
            run.Out.WriteLine("Editor opened: \"" + f.Text + "\" (" + f.GetType().Name + ", " + f.Width + "x" + f.Height + ")");
            var png = (string)el.Attribute("png");
            if (png == null) return;
            if (i > 0) png = System.IO.Path.ChangeExtension(png, null) + "-" + i + ".png";
            Shoot(run, f, Program.FindPath(run, png, false));
        }

        /// <summary>Writes the form's screenshot to png (a path from the input's folder).</summary>
        internal static void Shoot(HostRun run, Form f, string png)
        {
            Screenshot(f).Save(Program.FindPath(run, png, false), ImageFormat.Png);
            run.Out.WriteLine("Screenshot: " + png);
        }

        /// <summary>Types a value into a control (by Name, or the form's field of that name) of the editors kept open: text for text boxes,
        /// the item's text for combo boxes, true/false for check boxes, the page's text for tab
        /// controls, the value column (or `column`) of the row named `row` for grids; `png` takes a screenshot.
        /// Tool strip items: a combo box takes the item's text, a button is clicked (a dialog it opens is
        /// answered, Dialogs.Answer). Tree views: the node whose text holds the value is selected (and
        /// checked or unchecked by `check`). A control without a Name is found as in dialogs (its text,
        /// its label, its type): a button is clicked (its dialogs answered; a value other than "click" is
        /// the item to pick in the menu it shows; while it stays disabled, a background run, the Host
        /// waits), a tab page selected. `file=` gives a path as in dialogs. What the input changed on
        /// screen is printed.</summary>
        public static void Input(HostRun run, XElement el)
        {
            string name = (string)el.Attribute("control"), value = Dialogs.Value(run, el);
            var forms = open.Where(f => !f.IsDisposed && f.Visible).Reverse().ToList();
            var strips = forms.SelectMany(f => Dialogs.All(f).OfType<ToolStrip>()).ToList();
            var item = strips.SelectMany(t => t.Items.Find(name, true)).FirstOrDefault()
                ?? strips.SelectMany(t => t.Items.Cast<ToolStripItem>()).FirstOrDefault(x => x.Text == name);
            var c = item?.Owner
                ?? forms.Select(f => f.GetType().GetField(name, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(f) as Control).FirstOrDefault(x => x != null)
                ?? forms.Select(f => Dialogs.Find(f, name)).FirstOrDefault(x => x != null);
            if (c == null) throw new ArgumentException("No control named " + name + " in the open editors.");
            var shown = Dialogs.Shown(c.FindForm());
            if (item is ToolStripComboBox tcb) tcb.SelectedItem = tcb.Items.Cast<object>().First(x => x.ToString() == value);
            else if (item != null) Dialogs.Answer(run, el, item.PerformClick);
            else if (c is Button btn)
            {
                Dialogs.Answer(run, el, btn.PerformClick);
                if (value != "click") Dialogs.Answer(run, el, MenuItems().First(x => x.Text == value).PerformClick);
                for (var t0 = DateTime.Now; !btn.Enabled && !btn.IsDisposed && DateTime.Now - t0 < TimeSpan.FromMinutes(10);) Pump();
            }
            else if (c is TreeView tree)
            {
                tree.SelectedNode = Nodes(tree.Nodes).First(n => n.Text.Contains(value));
                if (el.Attribute("check") != null) tree.SelectedNode.Checked = (bool)el.Attribute("check");
            }
            else if (c is DataGridView grid)
                grid.Rows.Cast<DataGridViewRow>().First(r => r.Cells[0].Value?.ToString() == (string)el.Attribute("row")).Cells[(int?)el.Attribute("column") ?? 1].Value = value;
            else if (c is TabControl tabs)
                tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().First(t => t.Text == value);
            else Dialogs.Set(c, value);
            Pump();
            run.Out.WriteLine("Editor input: " + name + " " + (string)el.Attribute("row") + " = " + value);
            Dialogs.Changes(run, c.FindForm(), shown);
            if (el.Attribute("png") != null) Shoot(run, c.FindForm(), (string)el.Attribute("png"));
        }

        /// <summary>Windows an extender menu item left open: reported and kept for EditorInput and CloseEditors.</summary>
        public static void Keep(HostRun run, List<Form> forms)
        {
            Pump();
            foreach (var f in forms.Where(f => !f.IsDisposed && f.Visible))
            {
                run.Out.WriteLine("Window opened: \"" + f.Text + "\" (" + f.GetType().Name + ", " + f.Width + "x" + f.Height + ")");
                open.Add(f);
            }
        }

        /// <summary>The items of the menus shown (Mono keeps the tool strips it made in ToolStripManager).</summary>
        private static IEnumerable<ToolStripItem> MenuItems() =>
            ((List<WeakReference>)typeof(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null))
            .Select(w => w.Target).OfType<ToolStripDropDown>().Where(t => t.Visible).SelectMany(t => t.Items.Cast<ToolStripItem>());

        private static IEnumerable<TreeNode> Nodes(TreeNodeCollection nodes) => nodes.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(Nodes(n.Nodes)));

        public static void CloseAll(HostRun run)
        {
            foreach (var f in open.Where(f => !f.IsDisposed)) f.Close();
            open.Clear();
            Pump();
        }

        private static void Pump()
        {
            for (int i = 0; i < 10; i++) { Application.DoEvents(); Thread.Sleep(20); }
        }

        /// <summary>What the display shows of the form (Mono's DrawToBitmap leaves child controls out), within the screen.</summary>
        public static Bitmap Screenshot(Form f)
        {
            // New windows open further down the screen each time; one past its edge cannot be read back.
            f.Location = Point.Empty;
            f.Activate();
            Pump();
            var r = Rectangle.Intersect(f.RectangleToScreen(f.ClientRectangle), Screen.PrimaryScreen.Bounds);
            var bmp = new Bitmap(r.Width, r.Height);
            using (var g = Graphics.FromImage(bmp)) g.CopyFromScreen(r.Location, Point.Empty, r.Size);
            return bmp;
        }
    }
}
