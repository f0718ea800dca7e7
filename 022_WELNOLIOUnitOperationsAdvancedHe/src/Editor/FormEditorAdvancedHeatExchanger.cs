using System;
using System.Collections.Generic;
using System.Windows.Forms;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger.Editor
{
    /// <summary>
    /// The dockable editor for one exchanger. Its rows are the unit's own property names
    /// (GetProperties), read with GetPropertyValue and written back with SetPropertyValue in the
    /// flowsheet's unit system.
    /// </summary>
    public class FormEditorAdvancedHeatExchanger : UnitOpEditorForm<AdvancedHeatExchanger>
    {
        /// <summary>
        /// The exchanger shown (the editor's SimObject); set before the form loads.
        /// </summary>
        public AdvancedHeatExchanger HeatExchanger { get => SimObject; set => SimObject = value; }

        /// <summary>
        /// The properties edited through a list; the texts are the ones SetPropertyValue accepts.
        /// </summary>
        static readonly Dictionary<string, string[]> _choices = new Dictionary<string, string[]>
        {
            ["Calculation Mode"]   = Enum.GetNames(typeof(AdvHXCalcMode)),
            ["Flow Direction"]     = Enum.GetNames(typeof(FlowDirection)),
            ["Tube Layout"]        = Enum.GetNames(typeof(TubeLayoutEnum)),
            ["Baffle Type"]        = new[] { "Single-Segmental", "Double-Segmental", "No-Tubes-in-Window" },
            ["Baffle Orientation"] = new[] { "Horizontal", "Vertical" },
            ["Shell-Side Fluid"]   = new[] { "Hot", "Cold" },
            ["Tube-Side Fluid"]    = new[] { "Hot", "Cold" },
        };

        public FormEditorAdvancedHeatExchanger() : base(_choices) => Text = "Advanced Heat Exchanger";

        protected override void FillRows()
        {
            foreach (var p in HeatExchanger.GetProperties(PropertyType.RW))
            {
                string val = Format(HeatExchanger.GetPropertyValue(p, units)), unit = HeatExchanger.GetPropertyUnit(p, units);
                if (_choices.ContainsKey(p)) gridInput.AddComboRow(p, _choices[p], val, unit, p);
                else gridInput.AddTextRow(p, val, unit, p);
            }

            foreach (var p in HeatExchanger.GetProperties(PropertyType.RO))
                gridOutput.AddResultRow(p, Format(HeatExchanger.GetPropertyValue(p, units)), HeatExchanger.GetPropertyUnit(p, units));
            foreach (var w in HeatExchanger.VibrationWarnings ?? new List<string>())
                gridOutput.AddResultRow("Vibration Warning", w, "");
        }

        /// <summary>
        /// Small values use exponent format, so that a tolerance of 1E-06 stays readable.
        /// </summary>
        protected override string Format(object v) => v is double d ? (d != 0 && Math.Abs(d) < 1e-3 ? d.ToString("E3") : d.ToString(nf)) : v?.ToString() ?? "";
    }
}
