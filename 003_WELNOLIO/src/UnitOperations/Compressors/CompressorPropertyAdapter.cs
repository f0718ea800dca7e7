/*
 * Read-only wrapper that shows a catalog entry in a PropertyGrid. ExpandableObjectConverter lets
 * it expand in place when it is itself a property of another object. The numbered Category names
 * sort the groups as identification, then ratings, then construction. Every getter reads the
 * wrapped entry when it is called, so changes to the entry show on the next refresh.
 */
using System.ComponentModel;

namespace WELNOLIO.UnitOperations.Compressors
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class CompressorPropertyAdapter
    {
        private readonly CompressorEntry _c;

        public CompressorPropertyAdapter(CompressorEntry c)
        {
            _c = c;
        }

        [Category("1. Identification")]
        public string ID => _c.Id;
        [Category("1. Identification")]
        public string Category => _c.Category.ToString();
        [Category("1. Identification")]
        public string Subtype => _c.Subtype.ToString();
        [Category("1. Identification")]
        public string API => _c.ApiStandard;
        [Category("1. Identification")]
        public string Description => _c.Description;

        [Category("2. Ratings")]
        public int MaxStages => _c.MaxStages;
        [Category("2. Ratings")]
        public double MaxPd_bara => _c.MaxDischargePressureBara;
        [Category("2. Ratings")]
        public double MaxPower_kW => _c.MaxPowerKW;
        [Category("2. Ratings")]
        public double MaxPR_per_stage => _c.MaxPressureRatioPerStage;
        /// <summary>
        /// Formats as, for example, "3000–12000 rpm".
        /// </summary>
        [Category("2. Ratings")]
        public string SpeedRange => $"{_c.SpeedMin}–{_c.SpeedMax} rpm";

        [Category("3. Construction")]
        public string CasingMaterials
        {
            get
            {
                // An entry without a "casing" key shows an empty string rather than failing.
                if (!_c.AvailableMaterials.TryGetValue("casing", out var mats)) return "";
                return string.Join(", ", mats);
            }
        }

        [Category("3. Construction")]
        public string Seals => string.Join(", ", _c.SealTypes);
        [Category("3. Construction")]
        public string Drivers => string.Join(", ", _c.DriverTypes);

        /// <summary>
        /// Text shown on the collapsed row in the grid.
        /// </summary>
        public override string ToString() => _c.Id + " — " + _c.Description;
    }
}
