using System;
using System.Collections.ObjectModel;
using System.Globalization;
using Eto.Forms;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.FormsEto
{
    /// <summary>
    /// Pieces shared by the two Eto parameter editors: editable grid columns over the JSON model
    /// classes, a grid page with Add/Remove buttons, and the JSON file dialogs.
    /// </summary>
    internal static class EtoEditorParts
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public static GridColumn Text<T>(string header, Func<T, string> get, Action<T, string> set) =>
            new GridColumn
            {
                HeaderText = header, Editable = true,
                DataCell = new TextBoxCell { Binding = Binding.Delegate(get, set) }
            };

        /// <summary>A number column; text that does not parse leaves the value as it was.</summary>
        public static GridColumn Number<T>(string header, Func<T, double> get, Action<T, double> set) =>
            Text<T>(header, x => get(x).ToString("G6", Inv),
                (x, s) => { if (double.TryParse(s, NumberStyles.Any, Inv, out var v)) set(x, v); });

        /// <summary>A number column for values that may be unknown (blank).</summary>
        public static GridColumn Nullable<T>(string header, Func<T, double?> get, Action<T, double?> set) =>
            Text<T>(header, x => get(x)?.ToString("G6", Inv) ?? "",
                (x, s) => set(x, double.TryParse(s, NumberStyles.Any, Inv, out var v) ? v : (double?)null));

        /// <summary>A tab page holding the grid under an Add Row / Remove Selected bar.</summary>
        public static TabPage GridPage<T>(string title, GridView<T> grid, ObservableCollection<T> rows)
            where T : class, new()
        {
            grid.DataStore = rows;
            var add = new Button { Text = "Add Row" };
            add.Click += (s, e) => rows.Add(new T());
            var remove = new Button { Text = "Remove Selected" };
            remove.Click += (s, e) => { if (grid.SelectedItem != null) rows.Remove(grid.SelectedItem); };
            var layout = new DynamicLayout { Padding = 4, Spacing = new Eto.Drawing.Size(4, 4) };
            layout.AddRow(add, remove, null);
            layout.Add(grid, yscale: true);
            return new TabPage { Text = title, Content = layout };
        }

        public static string AskOpenJson(Control owner, string title)
        {
            var dlg = new OpenFileDialog { Title = title };
            dlg.Filters.Add(new FileFilter("JSON files", ".json"));
            return dlg.ShowDialog(owner) == DialogResult.Ok ? dlg.FileName : null;
        }

        public static string AskSaveJson(Control owner, string title, string fileName)
        {
            var dlg = new SaveFileDialog { Title = title, FileName = fileName };
            dlg.Filters.Add(new FileFilter("JSON files", ".json"));
            return dlg.ShowDialog(owner) == DialogResult.Ok ? dlg.FileName : null;
        }

        /// <summary>Load JSON, Save JSON and Reset on the left; OK, Cancel and Apply on the right.</summary>
        public static Control ButtonBar(Action load, Action save, Action reset, Action ok, Action cancel, Action apply)
        {
            Button B(string text, Action a) { var b = new Button { Text = text }; b.Click += (s, e) => a(); return b; }
            var bar = new DynamicLayout { Padding = 6, Spacing = new Eto.Drawing.Size(4, 4) };
            bar.AddRow(B("Load JSON…", load), B("Save JSON…", save), B("Reset Defaults", reset), null,
                       B("OK", ok), B("Cancel", cancel), B("Apply", apply));
            return bar;
        }
    }
}
