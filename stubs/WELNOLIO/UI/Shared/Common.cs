// Stand-in for the host simulator: Eto.Forms layout helpers of the editors. They compile and build real Eto
// controls; no Eto platform is served here, so nothing made with them can be shown.
using System;
using System.Collections.Generic;
using System.Globalization;
using Eto.Drawing;
using Eto.Forms;

namespace WELNOLIO.UI.Shared
{
    /// <summary>A module as VB sees it: VB plug-ins call these unqualified, as Common.X(...) and as extensions.</summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class Common
    {
        public static DynamicLayout GetDefaultContainer()
        {
            return new DynamicLayout { Padding = new Padding(10), DefaultSpacing = new Size(5, 5) };
        }

        public static Label CreateAndAddLabelRow(this DynamicLayout container, string text)
        {
            var l = new Label { Text = text, Font = SystemFonts.Bold() };
            container.AddRow(l);
            return l;
        }

        public static Label CreateAndAddDescriptionRow(this DynamicLayout container, string text, bool small = false)
        {
            var l = new Label { Text = text, Wrap = WrapMode.Word };
            if (small) l.Font = SystemFonts.Label(SystemFonts.Default().Size - 1);
            container.AddRow(l);
            return l;
        }

        public static Label CreateAndAddTwoLabelsRow(this DynamicLayout container, string text1, string text2)
        {
            var l2 = new Label { Text = text2 };
            container.AddRow(new Label { Text = text1 }, null, l2);
            return l2;
        }

        public static Button CreateAndAddButtonRow(this DynamicLayout container, string text, Image image, Action<Button, EventArgs> command)
        {
            var b = new Button { Text = text, Image = image };
            if (command != null) b.Click += (s, e) => command((Button)s, e);
            container.AddRow(b);
            return b;
        }

        public static DropDown CreateAndAddDropDownRow(this DynamicLayout container, string text, List<string> options, int position,
            Action<DropDown, EventArgs> command, Action tooltip = null)
        {
            var dd = new DropDown();
            foreach (var o in options) dd.Items.Add(o);
            dd.SelectedIndex = position;
            if (command != null) dd.SelectedIndexChanged += (s, e) => command((DropDown)s, e);
            container.AddRow(new Label { Text = text }, null, dd);
            return dd;
        }

        public static TextBox CreateAndAddTextBoxRow(this DynamicLayout container, string numberformat, string text, double value,
            Action<TextBox, EventArgs> command, Action tooltip = null)
        {
            var tb = new TextBox { Text = value.ToString(numberformat, CultureInfo.CurrentCulture), Width = 120 };
            if (command != null) tb.TextChanged += (s, e) => command((TextBox)s, e);
            container.AddRow(new Label { Text = text }, null, tb);
            return tb;
        }

        public static TextArea CreateAndAddMultilineTextBoxRow(this DynamicLayout container, string text, bool readOnly, bool autoSized,
            Action<TextArea, EventArgs> command)
        {
            var ta = new TextArea { Text = text, ReadOnly = readOnly, Wrap = true };
            if (!autoSized) ta.Height = 100;
            if (command != null) ta.TextChanged += (s, e) => command((TextArea)s, e);
            container.AddRow(ta);
            return ta;
        }

        public static TextBox CreateAndAddStringEditorRow(this DynamicLayout container, string text, string value,
            Action<TextBox, EventArgs> command, Action tooltip = null)
        {
            var tb = new TextBox { Text = value, Width = 200 };
            if (command != null) tb.TextChanged += (s, e) => command((TextBox)s, e);
            container.AddRow(new Label { Text = text }, null, tb);
            return tb;
        }

        public static NumericStepper CreateAndAddNumericEditorRow(this DynamicLayout container, string text, double value,
            double minvalue, double maxvalue, int decimalplaces, Action<NumericStepper, EventArgs> command)
        {
            var ns = new NumericStepper { MinValue = minvalue, MaxValue = maxvalue, DecimalPlaces = decimalplaces, Value = value };
            if (command != null) ns.ValueChanged += (s, e) => command((NumericStepper)s, e);
            container.AddRow(new Label { Text = text }, null, ns);
            return ns;
        }

        public static void CreateAndAddEmptySpace(this DynamicLayout container)
        {
            container.AddRow(new Label { Text = "", Height = 10 });
        }

        public static CheckBox CreateAndAddCheckBoxRow(this DynamicLayout container, string text, bool value,
            Action<CheckBox, EventArgs> command, Action tooltip = null)
        {
            var chk = new CheckBox { Text = text, Checked = value };
            if (command != null) chk.CheckedChanged += (s, e) => command((CheckBox)s, e);
            container.AddRow(chk);
            return chk;
        }

        public static Form GetDefaultEditorForm(string title, int width, int height, DynamicLayout content)
        {
            return new Form { Title = title, ClientSize = new Size(width, height), Content = new Scrollable { Content = content }, Resizable = true };
        }

        public static Form GetDefaultTabbedForm(string title, int width, int height, params DynamicLayout[] contents)
        {
            var tabs = new TabControl();
            foreach (var c in contents) tabs.Pages.Add(new TabPage { Text = c.Tag as string ?? "", Content = new Scrollable { Content = c } });
            return new Form { Title = title, ClientSize = new Size(width, height), Content = tabs, Resizable = true };
        }
    }
}
