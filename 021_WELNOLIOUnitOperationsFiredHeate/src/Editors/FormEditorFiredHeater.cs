using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.UnitOperations.FiredHeater.Enums;
using WELNOLIO.UnitOperations.FiredHeater.Models;

namespace WELNOLIO.UnitOperations.FiredHeater.Editors
{
    /// <summary>
    /// The dockable editor for one fired heater. Its rows are the unit's own property names
    /// (GetProperties), grouped by section, read with GetPropertyValue and written back with
    /// SetPropertyValue in the flowsheet's unit system. The Report tab shows the results report.
    /// </summary>
    public class FormEditorFiredHeater : UnitOpEditorForm<FiredHeaterUnitOperation>
    {
        /// <summary>
        /// The properties edited through a list; the texts are the ones SetPropertyValue accepts.
        /// </summary>
        static readonly Dictionary<string, string[]> _choices = new Dictionary<string, string[]>
        {
            ["Furnace Type"]                = Enum.GetNames(typeof(FurnaceType)),
            ["Draft Type"]                  = Enum.GetNames(typeof(DraftType)),
            ["Specification Mode"]          = Enum.GetNames(typeof(FurnaceSpecMode)),
            ["Convection Tube Arrangement"] = Enum.GetNames(typeof(TubeArrangement)),
            ["Convection Fin Type"]         = Enum.GetNames(typeof(FinType)),
            ["Shield Section Enabled"]      = new[] { "Yes", "No" },
        };

        /// <summary>
        /// A row whose name starts with one of these words opens that section of the grid.
        /// </summary>
        static readonly string[] _sections = { "Radiant", "Shield", "Convection", "Stack" };

        private readonly TextBox txtReport;

        public FormEditorFiredHeater() : base(_choices)
        {
            txtReport = new TextBox { Name = "txtReport", Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill };
            txtReport.Font = new System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 8f);
            var tabPageReport = new TabPage("Report");
            tabPageReport.Controls.Add(txtReport);
            tabControl1.TabPages.Insert(2, tabPageReport);
            ClientSize = new System.Drawing.Size(540, 670);
            Text = "Fired Heater";
        }

        protected override void FillRows()
        {
            FillGrid(gridInput, PropertyType.WR);
            FillGrid(gridOutput, PropertyType.RO);
            // The report reads every section's results, which a failed calculation may leave unset.
            txtReport.Text = SimObject.Calculated && SimObject.Results != null ? SimObject.Results.GenerateReport() : "Not calculated.";
        }

        private void FillGrid(DataGridView grid, PropertyType type)
        {
            grid.AddSectionHeader("General");
            string section = null;
            foreach (var p in SimObject.GetProperties(type))
            {
                var s = _sections.FirstOrDefault(x => p.StartsWith(x + " "));
                if (s != null && s != section) { section = s; grid.AddSectionHeader(s == "Stack" ? s : s + " Section"); }
                string val = Format(SimObject.GetPropertyValue(p, units)), unit = SimObject.GetPropertyUnit(p, units);
                if (type == PropertyType.RO) grid.AddResultRow(p, val, unit);
                else if (_choices.ContainsKey(p)) grid.AddComboRow(p, _choices[p], val, unit, p);
                else grid.AddTextRow(p, val, unit, p);
            }
        }
    }
}
