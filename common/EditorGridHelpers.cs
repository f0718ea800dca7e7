// EditorGridHelpers: the Parameter/Value/Units grid rows of the unit-operation editors (012-016, 021, 022).
// One definition, compiled into each of those projects (linked source). It sits in the namespace
// that encloses every plug-in's editor, so the editors reach it without a using, both as
// EditorGridHelpers.AddTextRow(grid, …) and as grid.AddTextRow(…).
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WELNOLIO.UnitOperations
{
    internal static class EditorGridHelpers
    {
        /// <summary>Sets each row's column-0 tooltip from the text of that cell; rows without a key get none.</summary>
        public static void ApplyTooltips(this DataGridView grid, Dictionary<string, string> tips)
        {
            foreach (DataGridViewRow row in grid.Rows)
            {
                if (row.Cells.Count == 0) continue;
                string param = row.Cells[0].Value?.ToString();
                if (param != null && tips.TryGetValue(param, out string tip))
                    row.Cells[0].ToolTipText = tip;
            }
        }

        /// <summary>Editable value row [param | value | unit]. The change handlers switch on the row's tag.</summary>
        public static void AddTextRow(this DataGridView grid, string param, string value, string unit, string tag)
            => AddRow(grid, param, new DataGridViewTextBoxCell { Value = value }, unit, tag, false);

        /// <summary>Choice row [param | combo | unit]. A current value that is not an option leaves the cell blank.</summary>
        public static void AddComboRow(this DataGridView grid, string param, string[] options, string current, string unit, string tag)
        {
            var combo = new DataGridViewComboBoxCell();
            foreach (var o in options) combo.Items.Add(o);
            if (options.Contains(current)) combo.Value = current;
            combo.Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            AddRow(grid, param, combo, unit, tag, false);
        }

        /// <summary>Read-only result row [param | value | unit].</summary>
        public static void AddResultRow(this DataGridView grid, string param, string value, string unit)
            => AddRow(grid, param, new DataGridViewTextBoxCell { Value = value }, unit, null, true);

        /// <summary>Bold read-only section header across the three cells.</summary>
        public static void AddResultHeader(this DataGridView grid, string title)
        {
            var row = new DataGridViewRow();
            var cells = new[] { new DataGridViewTextBoxCell { Value = title }, new DataGridViewTextBoxCell(), new DataGridViewTextBoxCell() };
            foreach (var c in cells) c.Style.BackColor = SystemColors.ControlLight;
            cells[0].Style.Font = new Font(SystemFonts.MessageBoxFont, FontStyle.Bold);
            row.Cells.AddRange(cells);
            grid.Rows.Add(row);
            foreach (var c in cells) c.ReadOnly = true;
        }

        /// <summary>Section header in a parameter grid; it carries no tag, so edits ignore it.</summary>
        public static void AddSectionHeader(this DataGridView grid, string title) => AddResultHeader(grid, title);

        static void AddRow(DataGridView grid, string param, DataGridViewCell value, string unit, string tag, bool readOnly)
        {
            var row = new DataGridViewRow();
            var cParam = new DataGridViewTextBoxCell { Value = param };
            cParam.Style.BackColor = SystemColors.Control;
            if (value is DataGridViewTextBoxCell) value.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
            var cUnit = new DataGridViewTextBoxCell { Value = unit };
            cUnit.Style.BackColor = SystemColors.Control;
            row.Cells.Add(cParam); row.Cells.Add(value); row.Cells.Add(cUnit);
            row.Tag = tag;
            grid.Rows.Add(row);
            // Read-only is set once the row is in the grid; only the value cell of an input row stays editable.
            cParam.ReadOnly = true; cUnit.ReadOnly = true;
            if (readOnly) value.ReadOnly = true;
        }
    }
}
