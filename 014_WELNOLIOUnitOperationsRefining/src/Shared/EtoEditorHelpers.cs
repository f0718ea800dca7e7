/*
 * Builds Eto layouts by reflection over public instance properties: editable rows for a
 * configuration object and read-only label rows for a results object, where nested reference-typed
 * properties are expanded in turn. Each edit writes straight back into the object through the
 * PropertyInfo captured for that row, then calls RequestCalc. RequestCalc asks the flowsheet to
 * recalculate only when the global solve-on-editor-change setting is on and a flowsheet was given.
 * Both layouts turn property names into row labels with FormatName.
 */
namespace WELNOLIO.UnitOperations.Refining.Shared
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;
    using WELNOLIO.ExtensionMethods;
    using WELNOLIO.Interfaces;
    using WELNOLIO.UI.Shared;
    using Eto.Forms;

    /// <summary>
    /// Eto-based editor helpers used by the Refining unit-operation editor forms.
    /// These build an Eto <see cref="DynamicLayout"/> listing the properties of configuration
    /// and results objects.
    /// </summary>
    internal static class EtoEditorHelpers
    {
        /// <summary>
        /// Build a layout listing the editable properties of the given configuration object.
        /// Supported property types: double, int, bool, string, enum.
        /// </summary>
        public static DynamicLayout BuildConfigLayout(object cfg, string nf, IFlowsheet flowsheet, string sectionLabel)
        {
            var layout = Common.GetDefaultContainer();
            // The section heading is added before the null check, so it still appears above the
            // placeholder row when there is no object.
            if (!string.IsNullOrEmpty(sectionLabel))
                Common.CreateAndAddLabelRow(layout, sectionLabel);
            if (cfg == null)
            {
                Common.CreateAndAddDescriptionRow(layout, "(no configuration)", false);
                return layout;
            }
            // Read-only properties are skipped here, and writable properties of types outside
            // double, int, bool, string and enums match no branch below and get no row.
            var props = cfg.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.CanRead && p.CanWrite).ToList();
            foreach (var prop in props)
            {
                var p = prop; // Capture for lambda
                if (p.PropertyType == typeof(double))
                {
                    // Doubles are shown in the caller's number format nf, while the int branch
                    // below always uses N0 (no decimals).
                    var value = (double)p.GetValue(cfg);
                    Common.CreateAndAddTextBoxRow(layout, nf, FormatName(p.Name), value, (tb, e) =>
                    {
                        // Text that is not a valid expression leaves the property and the
                        // flowsheet untouched, so the property keeps its last valid value while
                        // the box shows the rejected text.
                        if (tb.Text.IsValidDoubleExpression())
                        {
                            p.SetValue(cfg, tb.Text.ParseExpressionToDouble());
                            RequestCalc(flowsheet);
                        }
                    }, null);
                }
                else if (p.PropertyType == typeof(int))
                {
                    var value = (int)p.GetValue(cfg);
                    Common.CreateAndAddTextBoxRow(layout, "N0", FormatName(p.Name), value, (tb, e) =>
                    {
                        // Unlike the double row, this accepts only a plain integer, so input like
                        // "2.5" or an expression is ignored.
                        if (int.TryParse(tb.Text, out var v))
                        {
                            p.SetValue(cfg, v);
                            RequestCalc(flowsheet);
                        }
                    }, null);
                }
                else if (p.PropertyType == typeof(bool))
                {
                    var value = (bool)p.GetValue(cfg);
                    Common.CreateAndAddCheckBoxRow(layout, FormatName(p.Name), value, (chk, e) =>
                    {
                        // An indeterminate (null) check state is stored as false.
                        p.SetValue(cfg, chk.Checked.GetValueOrDefault());
                        RequestCalc(flowsheet);
                    }, null);
                }
                else if (p.PropertyType == typeof(string))
                {
                    var value = (string)p.GetValue(cfg) ?? "";
                    var tb = new TextBox { Text = value };
                    // Every text change writes the property and requests a calculation, with no
                    // validation; clearing the box stores an empty string, not null.
                    tb.TextChanged += (s, e) =>
                    {
                        p.SetValue(cfg, tb.Text);
                        RequestCalc(flowsheet);
                    };
                    layout.AddRow(new Label { Text = FormatName(p.Name), VerticalAlignment = VerticalAlignment.Center }, tb);
                }
                else if (p.PropertyType.IsEnum)
                {
                    var names = Enum.GetNames(p.PropertyType).ToList();
                    var current = p.GetValue(cfg)?.ToString() ?? names.FirstOrDefault();
                    // A value that matches no single defined name (for example an undefined
                    // number) formats as digits, so IndexOf gives -1 and no entry starts selected.
                    Common.CreateAndAddDropDownRow(layout, FormatName(p.Name), names, names.IndexOf(current), (dd, e) =>
                    {
                        if (dd.SelectedIndex < 0)
                            return;
                        // The selected name is parsed back to the enum value, so the names list
                        // and the dropdown order must stay in step.
                        var val = Enum.Parse(p.PropertyType, names[dd.SelectedIndex]);
                        p.SetValue(cfg, val);
                        RequestCalc(flowsheet);
                    }, null);
                }
            }
            return layout;
        }

        /// <summary>
        /// Build a read-only layout listing the public properties of any results object.
        /// Recurses into nested objects.
        /// </summary>
        public static DynamicLayout BuildResultsLayout(object results, string nf, string sectionLabel)
        {
            var layout = Common.GetDefaultContainer();
            if (!string.IsNullOrEmpty(sectionLabel))
                Common.CreateAndAddLabelRow(layout, sectionLabel);
            if (results == null)
            {
                Common.CreateAndAddDescriptionRow(layout, "No results available. Run the simulation first.", false);
                return layout;
            }
            // An empty prefix makes the top-level keys bare property names.
            AppendResultProps(layout, results, nf, "");
            return layout;
        }

        /// <summary>
        /// Keys join the chain of formatted names with " / ", e.g. a Name property inside
        /// IsoButaneInlet gives "Iso Butane Inlet / Name". The path is copied at each level, so it
        /// holds only ancestors: the same object reached in two sibling branches is expanded in
        /// each.
        /// </summary>
        private static void AppendResultProps(DynamicLayout layout, object obj, string nf, string prefix, List<object> path = null)
        {
            if (obj == null)
                return;
            // The objects being expanded, from the top down to this one.
            path = (path ?? new List<object>()).Append(obj).ToList();
            var props = obj.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.CanRead).ToList();
            foreach (var prop in props)
            {
                object value;
                // Getters that throw are skipped without a row; this also covers indexers, which
                // need an argument that GetValue is not given here.
                try { value = prop.GetValue(obj); }
                catch { continue; }
                var key = string.IsNullOrEmpty(prefix) ? FormatName(prop.Name) : prefix + " / " + FormatName(prop.Name);
                // Null values show "-". Non-null value types other than double, int and bool
                // (enums included) get no row. Other reference types are expanded recursively
                // under their own key, unless the object is already being expanded above (an
                // array's SyncRoot is the array itself), which would never end.
                if (value == null)
                    Common.CreateAndAddTwoLabelsRow(layout, key, "-");
                else if (prop.PropertyType == typeof(double))
                    Common.CreateAndAddTwoLabelsRow(layout, key, ((double)value).ToString(nf));
                else if (prop.PropertyType == typeof(int) || prop.PropertyType == typeof(bool) || prop.PropertyType == typeof(string))
                    Common.CreateAndAddTwoLabelsRow(layout, key, value.ToString());
                else if (prop.PropertyType.IsClass && !path.Any(o => ReferenceEquals(o, value)))
                    AppendResultProps(layout, value, nf, key, path);
            }
        }

        /// <summary>
        /// Insert spaces at CamelCase boundaries: "OuterDiameter" -> "Outer Diameter".
        /// </summary>
        private static string FormatName(string raw)
        {
            if (string.IsNullOrEmpty(raw))
                return raw;
            var sb = new System.Text.StringBuilder();
            // A space goes before each capital that follows a non-capital, so "OuterDiameter"
            // becomes "Outer Diameter". Runs of capitals stay together, so "AlkylateRON" becomes
            // "Alkylate RON". A digit also counts as a non-capital, so "C4Purge" becomes "C4
            // Purge".
            for (int i = 0; i < raw.Length; i++)
            {
                var c = raw[i];
                if (i > 0 && char.IsUpper(c) && !char.IsUpper(raw[i - 1]))
                    sb.Append(' ');
                sb.Append(c);
            }
            return sb.ToString();
        }

        private static void RequestCalc(IFlowsheet flowsheet)
        {
            // A null flowsheet makes edits update only the object in memory, with no
            // recalculation.
            if (WELNOLIO.GlobalSettings.Settings.CallSolverOnEditorPropertyChanged && flowsheet != null)
                flowsheet.RequestCalculation(null, false);
        }
    }
}
