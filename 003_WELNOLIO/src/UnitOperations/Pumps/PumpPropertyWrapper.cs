/*
 * Wraps a PumpEntry so a PropertyGrid shows its values in Identity, Limits and Design groups. Each
 * getter reads the wrapped entry when called, so the grid reflects later changes to it. Nullable
 * values become text with a fallback, and lists become comma-joined strings.
 */
using System.ComponentModel;
using System.Linq;

namespace WELNOLIO.UnitOperations.Pumps
{
    /// <summary>
    /// Presents PumpEntry properties as a read-only, expandable object for the PropertyGrid.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class PumpPropertyWrapper
    {
        private readonly PumpEntry _p;

        public PumpPropertyWrapper(PumpEntry p) { _p = p; }

        [Category("Identity")]
        public string ID => _p.Id;
        [Category("Identity")]
        public string Category => _p.Category.ToString();
        [Category("Identity")]
        public string API610Type => _p.Api610Type?.ToString() ?? "N/A";
        [Category("Identity")]
        public string Description => _p.Description;

        [Category("Limits")]
        public double MaxPressureBarg => _p.MaxPressureBarg;
        [Category("Limits")]
        public double MaxTemperatureC => _p.MaxTemperatureC;
        [Category("Limits")]
        public double MinTemperatureC => _p.MinTemperatureC;

        [Category("Design")]
        public string Stages => _p.Stages?.ToString() ?? "N/A";
        /// <summary>
        /// A null speed shows as "Variable" rather than the "N/A" used by the other nullable
        /// values.
        /// </summary>
        [Category("Design")]
        public string Speed => _p.SpeedRpm?.ToString() ?? "Variable";
        [Category("Design")]
        public string CasingSplit => _p.CasingSplit?.ToString() ?? "N/A";
        [Category("Design")]
        public string Materials => string.Join(", ", _p.AvailableMaterialGroups);
        /// <summary>
        /// Each seal arrangement gets an "Arr. " prefix, so arrangements 2 and 3 read "Arr. 2, Arr.
        /// 3"; an empty list gives an empty string.
        /// </summary>
        [Category("Design")]
        public string Seals => string.Join(", ", _p.AvailableSealArrangements.Select(s => "Arr. " + s));
    }
}
