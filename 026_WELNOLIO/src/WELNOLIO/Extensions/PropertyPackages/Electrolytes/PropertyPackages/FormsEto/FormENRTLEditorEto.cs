/*
 * Builds an eNRTL parameter editor with Eto. Three grids are bound to observable collections of
 * the JSON model classes, and numeric steppers hold the model constants. The constructor fills the
 * grids from the package's parameter JSON and the steppers from the package's model properties.
 * Apply sends the filtered pair tables back as JSON and sets the constants directly on the
 * package. Load JSON, Save JSON and Reset only touch the editor's collections and steppers; the
 * package changes only through Apply or OK.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using Eto.Drawing;
using Eto.Forms;
using Newtonsoft.Json;
using ENRTLData;
using static WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.FormsEto.EtoEditorParts;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.FormsEto
{
    /// <summary>
    /// Cross-platform (Eto) eNRTL parameter editor: the same four tabs and buttons as the Windows
    /// Forms FormENRTLEditor, working on the package through its scripting API.
    /// </summary>
    public class FormENRTLEditorEto : Form
    {
        /// <summary>
        /// The constructor reads from the package at once, so one must be supplied.
        /// </summary>
        private readonly ElectrolyteNRTLPropertyPackage _pp;
        /// <summary>
        /// These collections are the grids' data stores. Cell edits write straight into the model
        /// objects through the column delegates.
        /// </summary>
        private readonly ObservableCollection<WaterElectrolytePair> _we = new ObservableCollection<WaterElectrolytePair>();
        private readonly ObservableCollection<TemperaturePair> _td = new ObservableCollection<TemperaturePair>();
        private readonly ObservableCollection<ElectrolyteElectrolytePair> _ee = new ObservableCollection<ElectrolyteElectrolytePair>();
        /// <summary>
        /// The min and max values bound what the user can enter. Apply copies the values as they
        /// are into the package properties.
        /// </summary>
        private readonly NumericStepper _alpha = new NumericStepper { DecimalPlaces = 4, MinValue = 0.01, MaxValue = 1.0, Increment = 0.01 };
        private readonly NumericStepper _dielectric = new NumericStepper { DecimalPlaces = 2, MinValue = 1, MaxValue = 500 };
        private readonly NumericStepper _density = new NumericStepper { DecimalPlaces = 1, MinValue = 1, MaxValue = 20000 };
        private readonly NumericStepper _rho = new NumericStepper { DecimalPlaces = 2, MinValue = 1, MaxValue = 100 };

        /// <summary>
        /// NullValueHandling.Ignore leaves null properties out of the written JSON and skips them
        /// when reading. Indented formatting keeps saved files readable.
        /// </summary>
        private static readonly JsonSerializerSettings Json = new JsonSerializerSettings
        {
            MetadataPropertyHandling = MetadataPropertyHandling.Ignore,
            NullValueHandling = NullValueHandling.Ignore,
            Formatting = Formatting.Indented
        };

        public FormENRTLEditorEto(ElectrolyteNRTLPropertyPackage pp)
        {
            _pp = pp;
            Title = "Electrolyte NRTL — Parameter Editor";
            ClientSize = new Size(876, 600);
            Resizable = true;

            var weGrid = new GridView<WaterElectrolytePair>();
            // Setting the salt also sets Id to the same text, e.g. typing NaCl makes both Salt and
            // Id "NaCl".
            weGrid.Columns.Add(Text<WaterElectrolytePair>("Salt", p => p.Salt, (p, v) => { p.Salt = v; p.Id = v; }));
            weGrid.Columns.Add(Text<WaterElectrolytePair>("Cation", p => p.Cation, (p, v) => p.Cation = v));
            weGrid.Columns.Add(Text<WaterElectrolytePair>("Anion", p => p.Anion, (p, v) => p.Anion = v));
            weGrid.Columns.Add(Text<WaterElectrolytePair>("Charge Type", p => p.ChargeType, (p, v) => p.ChargeType = v));
            weGrid.Columns.Add(Number<WaterElectrolytePair>("α", p => p.Alpha, (p, v) => p.Alpha = v));
            weGrid.Columns.Add(Number<WaterElectrolytePair>("τ(w,ca)", p => p.TauWaterCa, (p, v) => p.TauWaterCa = v));
            weGrid.Columns.Add(Number<WaterElectrolytePair>("τ(ca,w)", p => p.TauCaWater, (p, v) => p.TauCaWater = v));
            weGrid.Columns.Add(Number<WaterElectrolytePair>("mₘₐₓ mol/kg", p => p.MolalityMax, (p, v) => p.MolalityMax = v));
            weGrid.Columns.Add(Text<WaterElectrolytePair>("Notes", p => p.Notes, (p, v) => p.Notes = v));

            var tdGrid = new GridView<TemperaturePair>();
            tdGrid.Columns.Add(Text<TemperaturePair>("Salt", p => p.Salt, (p, v) => p.Salt = v));
            tdGrid.Columns.Add(Text<TemperaturePair>("Pair Label", p => p.PairLabel, (p, v) => p.PairLabel = v));
            tdGrid.Columns.Add(Number<TemperaturePair>("Δg(w,ca)", p => p.Dg_WCa, (p, v) => p.Dg_WCa = v));
            tdGrid.Columns.Add(Number<TemperaturePair>("Δh(w,ca)", p => p.Dh_WCa, (p, v) => p.Dh_WCa = v));
            tdGrid.Columns.Add(Number<TemperaturePair>("Δcp(w,ca)", p => p.Dcp_WCa, (p, v) => p.Dcp_WCa = v));
            tdGrid.Columns.Add(Number<TemperaturePair>("Δg(ca,w)", p => p.Dg_CaW, (p, v) => p.Dg_CaW = v));
            tdGrid.Columns.Add(Number<TemperaturePair>("Δh(ca,w)", p => p.Dh_CaW, (p, v) => p.Dh_CaW = v));
            tdGrid.Columns.Add(Number<TemperaturePair>("Δcp(ca,w)", p => p.Dcp_CaW, (p, v) => p.Dcp_CaW = v));
            // The bounds are stored as a two-element TRange list. Editing one bound rebuilds the
            // list with the other bound read back, e.g. Tmin 273.15 with Tmax 373.15 gives
            // [273.15, 373.15].
            tdGrid.Columns.Add(Number<TemperaturePair>("Tₘᵢₙ (K)", p => p.TMin, (p, v) => p.TRange = new List<double> { v, p.TMax }));
            tdGrid.Columns.Add(Number<TemperaturePair>("Tₘₐₓ (K)", p => p.TMax, (p, v) => p.TRange = new List<double> { p.TMin, v }));
            tdGrid.Columns.Add(Text<TemperaturePair>("Classification", p => p.Classification, (p, v) => p.Classification = v));

            var eeGrid = new GridView<ElectrolyteElectrolytePair>();
            eeGrid.Columns.Add(Text<ElectrolyteElectrolytePair>("Salt 1", p => p.Salt1, (p, v) => p.Salt1 = v));
            eeGrid.Columns.Add(Text<ElectrolyteElectrolytePair>("Cation 1", p => p.Cation1, (p, v) => p.Cation1 = v));
            eeGrid.Columns.Add(Text<ElectrolyteElectrolytePair>("Anion 1", p => p.Anion1, (p, v) => p.Anion1 = v));
            eeGrid.Columns.Add(Text<ElectrolyteElectrolytePair>("Salt 2", p => p.Salt2, (p, v) => p.Salt2 = v));
            eeGrid.Columns.Add(Text<ElectrolyteElectrolytePair>("Cation 2", p => p.Cation2, (p, v) => p.Cation2 = v));
            eeGrid.Columns.Add(Text<ElectrolyteElectrolytePair>("Anion 2", p => p.Anion2, (p, v) => p.Anion2 = v));
            eeGrid.Columns.Add(Number<ElectrolyteElectrolytePair>("τ(1→2)", p => p.Tau12, (p, v) => p.Tau12 = v));
            eeGrid.Columns.Add(Number<ElectrolyteElectrolytePair>("τ(2→1)", p => p.Tau21, (p, v) => p.Tau21 = v));
            eeGrid.Columns.Add(Text<ElectrolyteElectrolytePair>("System", p => p.System, (p, v) => p.System = v));

            var constants = new DynamicLayout { Padding = 8, Spacing = new Size(6, 6) };
            constants.AddRow(new Label { Text = "Default non-randomness (α):" }, _alpha, new Label { Text = "ion–water pairs: 0.2 (Chen & Evans, 1986)" }, null);
            constants.AddRow(new Label { Text = "Dielectric constant (ε):" }, _dielectric, new Label { Text = "water at 298 K ≈ 78.54" }, null);
            constants.AddRow(new Label { Text = "Solvent density (kg/m³):" }, _density, new Label { Text = "water at 298 K ≈ 997.0 kg/m³" }, null);
            constants.AddRow(new Label { Text = "DH closest approach (ρ, Å):" }, _rho, new Label { Text = "Pitzer–Debye–Hückel; default 14.9 Å (Chen & Evans, 1986)" }, null);
            // The final empty row takes the spare height, so the constant rows stay at the top.
            constants.AddRow(null);

            var tabs = new TabControl();
            tabs.Pages.Add(GridPage("Water–Electrolyte Pairs", weGrid, _we));
            tabs.Pages.Add(GridPage("Temperature Dependence", tdGrid, _td));
            tabs.Pages.Add(GridPage("Electrolyte–Electrolyte Pairs", eeGrid, _ee));
            tabs.Pages.Add(new TabPage { Text = "Model Parameters", Content = constants });

            var layout = new DynamicLayout();
            layout.Add(tabs, yscale: true);
            // OK applies and then closes. Cancel closes without applying.
            layout.Add(ButtonBar(LoadJson, SaveJson, ResetDefaults,
                () => { Apply(); Close(); }, Close, Apply));
            Content = layout;

            // The grids must exist before this call, since ShowData fills the collections they are
            // bound to. The steppers are set from the package properties, not from the JSON.
            ShowData(JsonConvert.DeserializeObject<ENRTLDatabaseRoot>(_pp.Parameters().ToJson(), Json));
            _alpha.Value = _pp.ModelAlpha;
            _dielectric.Value = _pp.ModelDielectricConstant;
            _density.Value = _pp.ModelSolventDensity;
            _rho.Value = _pp.ModelDHClosestApproach;
        }

        /// <summary>
        /// A null database or a missing section leaves the matching table empty, as Fill treats
        /// null as no items.
        /// </summary>
        private void ShowData(ENRTLDatabaseRoot db)
        {
            Fill(_we, db?.WaterElectrolytePairs);
            Fill(_td, db?.TemperatureDependence?.Pairs);
            Fill(_ee, db?.ElectrolyteElectrolytePairs);
        }

        /// <summary>
        /// Clears and refills the same collection instead of replacing it, so the grid bound to it
        /// stays attached.
        /// </summary>
        private static void Fill<T>(ObservableCollection<T> rows, IEnumerable<T> items)
        {
            rows.Clear();
            foreach (var item in items ?? Enumerable.Empty<T>()) rows.Add(item);
        }

        /// <summary>The pair tables as a database; rows without a salt are dropped.</summary>
        private ENRTLDatabaseRoot Collect() => new ENRTLDatabaseRoot
        {
            WaterElectrolytePairs = _we.Where(p => !string.IsNullOrWhiteSpace(p.Salt)).ToList(),
            TemperatureDependence = new TemperatureDependenceSection
            {
                Expression = "tau_ij(T) = dg + dh*(1/T - 1/Tref) + dcp*((Tref-T)/T + ln(T/Tref)), Tref = 298.15 K",
                Pairs = _td.Where(p => !string.IsNullOrWhiteSpace(p.Salt)).ToList()
            },
            ElectrolyteElectrolytePairs = _ee.Where(p => !string.IsNullOrWhiteSpace(p.Salt1)).ToList()
        };

        /// <summary>
        /// The steppers are written after the JSON has been applied. They go to the package
        /// properties and are not part of the JSON.
        /// </summary>
        private void Apply()
        {
            _pp.Parameters().LoadJson(JsonConvert.SerializeObject(Collect(), Json)).Apply();
            _pp.ModelAlpha = _alpha.Value;
            _pp.ModelDielectricConstant = _dielectric.Value;
            _pp.ModelSolventDensity = _density.Value;
            _pp.ModelDHClosestApproach = _rho.Value;
        }

        /// <summary>
        /// Only the pair tables are replaced; the steppers keep their values. A file that fails to
        /// read or parse leaves the tables untouched.
        /// </summary>
        private void LoadJson()
        {
            string path = AskOpenJson(this, "Load eNRTL Parameter File");
            if (path == null) return;
            try { ShowData(JsonConvert.DeserializeObject<ENRTLDatabaseRoot>(File.ReadAllText(path), Json)); }
            catch (Exception ex) { MessageBox.Show(this, "Failed to load file:\n\n" + ex.Message, "Load Error", MessageBoxType.Error); }
        }

        /// <summary>
        /// The file holds only the pair tables from Collect. The model constants in the steppers
        /// are not written.
        /// </summary>
        private void SaveJson()
        {
            string path = AskSaveJson(this, "Save eNRTL Parameter File", "enrtl_parameters.json");
            if (path == null) return;
            try { File.WriteAllText(path, JsonConvert.SerializeObject(Collect(), Json)); }
            catch (Exception ex) { MessageBox.Show(this, "Failed to save file:\n\n" + ex.Message, "Save Error", MessageBoxType.Error); }
        }

        /// <summary>
        /// Default pair tables come from the Windows Forms editor's default loader. The constants
        /// are reset to the values quoted next to each stepper. The package is unchanged until
        /// Apply or OK.
        /// </summary>
        private void ResetDefaults()
        {
            if (MessageBox.Show(this, "Reset all parameters to the built-in defaults?\nUnsaved edits will be lost.",
                    "Reset to Defaults", MessageBoxButtons.YesNo, MessageBoxType.Question) != DialogResult.Yes) return;
            ShowData(Forms.FormENRTLEditor.LoadDefaultDatabase());
            _alpha.Value = 0.2;
            _dielectric.Value = 78.54;
            _density.Value = 997.0;
            _rho.Value = 14.9;
        }
    }
}
