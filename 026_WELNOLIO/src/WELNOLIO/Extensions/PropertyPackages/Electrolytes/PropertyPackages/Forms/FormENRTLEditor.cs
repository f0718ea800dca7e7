/*
 * Edits the parameter tables of an electrolyte NRTL property package in a four-tab dialog: three
 * grids (water–electrolyte pairs, temperature-dependence coefficients, electrolyte–electrolyte
 * pairs) and four numeric model settings. On Load, LoadData fills the grids from the package's
 * custom JSON when that is switched on and parses, otherwise from an enrtl_parameters.json
 * searched for on disk, and copies the package's scalar settings into the spinners. Edits stay in
 * the controls until Apply or OK, when CollectData rebuilds a database object from the grid rows
 * and ApplyToPropertyPackage writes it as JSON, with the spinner values, back to the package. The
 * _loading flag is raised around the bulk grid fills and the new water–electrolyte row so the
 * cell-change handler does not recompute G values while rows are written. Load JSON, Save JSON and
 * Reset Defaults move data between the controls and files without touching the package.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using WELNOLIO.ExtensionMethods;
using Newtonsoft.Json;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms
{
    public partial class FormENRTLEditor : Form
    {
        /// <summary>
        /// Package whose parameters are read at Load and written by Apply or OK; when null, the
        /// grids still load from the default file, the spinners keep their designer values, and
        /// Apply does nothing.
        /// </summary>
        public ElectrolyteNRTLPropertyPackage PropertyPackage { get; set; }

        // suppress recalculation while building the grids programmatically
        private bool _loading;

        // ------------------------------------------------------------------ //
        // Water–Electrolyte column indices
        // ------------------------------------------------------------------ //
        private const int WE_SALT   = 0;
        /// <summary>
        /// These indices must match the order in which SetupWEColumns adds the columns; every
        /// populate, collect and recompute step addresses cells by them, so reordering columns
        /// there without changing these constants sends values to the wrong cells.
        /// </summary>
        private const int WE_CATION = 1;
        private const int WE_ANION  = 2;
        private const int WE_CHGTYPE = 3;
        private const int WE_ALPHA  = 4;
        private const int WE_TAU_WCA = 5;
        private const int WE_TAU_CAW = 6;
        private const int WE_G_WCA  = 7;
        private const int WE_G_CAW  = 8;
        private const int WE_MMAX   = 9;
        private const int WE_NOTES  = 10;

        // Temperature-dependence column indices
        private const int TD_SALT    = 0;
        /// <summary>
        /// Must follow the column order of SetupTDColumns, just as the WE indices follow
        /// SetupWEColumns.
        /// </summary>
        private const int TD_LABEL   = 1;
        private const int TD_DG_WCA  = 2;
        private const int TD_DH_WCA  = 3;
        private const int TD_DCP_WCA = 4;
        private const int TD_DG_CAW  = 5;
        private const int TD_DH_CAW  = 6;
        private const int TD_DCP_CAW = 7;
        private const int TD_TMIN    = 8;
        private const int TD_TMAX    = 9;
        private const int TD_CLASS   = 10;

        // Electrolyte–Electrolyte column indices
        private const int EE_SALT1 = 0;
        /// <summary>
        /// Must follow the column order of SetupEEColumns.
        /// </summary>
        private const int EE_CAT1  = 1;
        private const int EE_AN1   = 2;
        private const int EE_SALT2 = 3;
        private const int EE_CAT2  = 4;
        private const int EE_AN2   = 5;
        private const int EE_TAU12 = 6;
        private const int EE_TAU21 = 7;
        private const int EE_SYSTEM = 8;

        // ------------------------------------------------------------------ //
        // Constructor
        // ------------------------------------------------------------------ //

        public FormENRTLEditor()
        {
            // The grids exist only after InitializeComponent, so their columns are added
            // afterwards; rows are filled later, at Load.
            InitializeComponent();
            SetupColumns();
        }

        private void FormENRTLEditor_Load(object sender, EventArgs e)
        {
            // Data is loaded here rather than in the constructor because PropertyPackage is a
            // settable property and can only be assigned once construction has finished.
            LoadData();
            this.ChangeDefaultFont();
        }

        // ------------------------------------------------------------------ //
        // Column initialisation
        // ------------------------------------------------------------------ //

        private void SetupColumns()
        {
            SetupWEColumns();
            SetupTDColumns();
            SetupEEColumns();
        }

        private void SetupWEColumns()
        {
            // Eleven columns in the order WE_SALT through WE_NOTES; the two G columns are
            // read-only because RefreshGValues derives them from α and the two τ values.
            dgvWaterElectrolyte.Columns.AddRange(new DataGridViewColumn[]
            {
                MakeText("colWESalt",    "Salt",         65),
                MakeText("colWECation",  "Cation",       68),
                MakeText("colWEAnion",   "Anion",        68),
                MakeText("colWEChgType", "Charge\nType", 58),
                MakeDecimal("colWEAlpha", "α",             52),
                MakeDecimal("colWETauWCA","τ(w,ca)",       82),
                MakeDecimal("colWETauCAW","τ(ca,w)",       82),
                MakeRO("colWEGWCA",      "G(w,ca)",        78),
                MakeRO("colWEGCAW",      "G(ca,w)",        78),
                MakeDecimal("colWEMMax", "mₘₐₓ mol/kg",   72),
                MakeFill("colWENotes",   "Notes"),
            });
        }

        private void SetupTDColumns()
        {
            // Tmin and Tmax are separate columns here but become a two-element range when
            // collected; the formula label above the grid shows how the Δg, Δh and Δcp columns
            // combine into τ(T).
            dgvTempDep.Columns.AddRange(new DataGridViewColumn[]
            {
                MakeText("colTDSalt",    "Salt",        65),
                MakeText("colTDLabel",   "Pair Label", 105),
                MakeDecimal("colTDDgWCA", "Δg(w,ca)",  80),
                MakeDecimal("colTDDhWCA", "Δh(w,ca)",  80),
                MakeDecimal("colTDDcpWCA","Δcp(w,ca)", 80),
                MakeDecimal("colTDDgCAW", "Δg(ca,w)",  80),
                MakeDecimal("colTDDhCAW", "Δh(ca,w)",  80),
                MakeDecimal("colTDDcpCAW","Δcp(ca,w)", 80),
                MakeDecimal("colTDTMin",  "Tₘᴵⁿ (K)",  72),
                MakeDecimal("colTDTMax",  "Tₘₐₓ (K)",  72),
                MakeFill("colTDClass",   "Classification"),
            });
        }

        private void SetupEEColumns()
        {
            // Each row pairs two salts, each given by name and its ions, with one τ per direction
            // between them.
            dgvElEl.Columns.AddRange(new DataGridViewColumn[]
            {
                MakeText("colEESalt1", "Salt 1",   65),
                MakeText("colEECat1",  "Cation 1", 72),
                MakeText("colEEAn1",   "Anion 1",  65),
                MakeText("colEESalt2", "Salt 2",   65),
                MakeText("colEECat2",  "Cation 2", 72),
                MakeText("colEEAn2",   "Anion 2",  65),
                MakeDecimal("colEETau12","τ(1→2)", 82),
                MakeDecimal("colEETau21","τ(2→1)", 82),
                MakeFill("colEESystem", "System"),
            });
        }

        // ------------------------------------------------------------------ //
        // Column-factory helpers
        // ------------------------------------------------------------------ //

        private static DataGridViewTextBoxColumn MakeText(string name, string header, int width) =>
            new DataGridViewTextBoxColumn { Name = name, HeaderText = header, Width = width };

        /// <summary>
        /// G6 formatting applies to numeric cell values, so 1.234567891 shows as 1.23457; the value
        /// stored in the cell keeps its full precision.
        /// </summary>
        private static DataGridViewTextBoxColumn MakeDecimal(string name, string header, int width) =>
            new DataGridViewTextBoxColumn
            {
                Name = name, HeaderText = header, Width = width,
                DefaultCellStyle = new DataGridViewCellStyle
                    { Format = "G6", Alignment = DataGridViewContentAlignment.MiddleRight }
            };

        /// <summary>
        /// Read-only, grey-backed cells with navy text, used for the derived G columns that the
        /// user cannot type into.
        /// </summary>
        private static DataGridViewTextBoxColumn MakeRO(string name, string header, int width) =>
            new DataGridViewTextBoxColumn
            {
                Name = name, HeaderText = header, Width = width, ReadOnly = true,
                DefaultCellStyle = new DataGridViewCellStyle
                {
                    Format     = "G6",
                    Alignment  = DataGridViewContentAlignment.MiddleRight,
                    BackColor  = System.Drawing.SystemColors.Control,
                    ForeColor  = System.Drawing.Color.Navy
                }
            };

        /// <summary>
        /// Takes whatever width the fixed columns leave, but never less than 80 pixels.
        /// </summary>
        private static DataGridViewTextBoxColumn MakeFill(string name, string header) =>
            new DataGridViewTextBoxColumn
            {
                Name = name, HeaderText = header,
                AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
                MinimumWidth = 80
            };

        // ------------------------------------------------------------------ //
        // Data loading / saving
        // ------------------------------------------------------------------ //

        private void LoadData()
        {
            // Raised for the whole load so that writing α and τ cells does not fire RefreshGValues
            // and replace the G values read from the data; the finally resets it even if a fill
            // throws.
            _loading = true;
            try
            {
                ENRTLData.ENRTLDatabaseRoot db = null;

                // Custom parameters are used only when a package is attached, has them switched on
                // and holds non-blank JSON; every other case falls through to the default file.
                if (PropertyPackage != null &&
                    PropertyPackage.UseCustomParameters &&
                    !string.IsNullOrWhiteSpace(PropertyPackage.CustomParametersJson))
                {
                    try
                    {
                        // With metadata handling set to Ignore, properties such as $type or $id in
                        // the JSON are not acted on as Json.NET metadata.
                        var settings = new JsonSerializerSettings
                            { MetadataPropertyHandling = MetadataPropertyHandling.Ignore };
                        db = JsonConvert.DeserializeObject<ENRTLData.ENRTLDatabaseRoot>(
                                PropertyPackage.CustomParametersJson, settings);
                    }
                    catch { db = null; }
                }

                // Reached when custom parameters are off, blank, fail to parse or parse to a JSON
                // null.
                if (db == null)
                    db = LoadDefaultDatabase();

                // Sections missing from the JSON come through as null and are replaced by empty
                // lists, so that grid is simply left empty.
                PopulateWEGrid(db?.WaterElectrolytePairs ?? new List<ENRTLData.WaterElectrolytePair>());
                PopulateTDGrid(db?.TemperatureDependence?.Pairs ?? new List<ENRTLData.TemperaturePair>());
                PopulateEEGrid(db?.ElectrolyteElectrolytePairs ?? new List<ENRTLData.ElectrolyteElectrolytePair>());

                // Global scalar model parameters
                if (PropertyPackage != null)
                {
                    // NumericUpDown throws when Value is set outside Minimum..Maximum, so each
                    // stored value is first clamped to the designer's range; ρ's upper bound of
                    // 100 is the control's default Maximum, since the designer sets none. Example:
                    // a stored α of 0 shows as 0.01.
                    numAlpha.Value      = (decimal)Clamp(PropertyPackage.ModelAlpha,              0.01, 1.0);
                    numDielectric.Value = (decimal)Clamp(PropertyPackage.ModelDielectricConstant, 1.0, 500.0);
                    numDensity.Value    = (decimal)Clamp(PropertyPackage.ModelSolventDensity,     1.0, 20000.0);
                    numRho.Value        = (decimal)Clamp(PropertyPackage.ModelDHClosestApproach,  1.0, 100.0);
                }
            }
            finally { _loading = false; }
        }

        /// <summary>
        /// Never returns null: no file found, an unreadable file, bad JSON or a JSON null all yield
        /// an empty database root. Reset Defaults also uses it, and being static it needs no form
        /// instance.
        /// </summary>
        internal static ENRTLData.ENRTLDatabaseRoot LoadDefaultDatabase()
        {
            string path = FindDefaultJsonPath();
            if (path == null) return new ENRTLData.ENRTLDatabaseRoot();
            try
            {
                var settings = new JsonSerializerSettings
                    { MetadataPropertyHandling = MetadataPropertyHandling.Ignore };
                return JsonConvert.DeserializeObject<ENRTLData.ENRTLDatabaseRoot>(
                         File.ReadAllText(path), settings)
                       ?? new ENRTLData.ENRTLDatabaseRoot();
            }
            catch { return new ENRTLData.ENRTLDatabaseRoot(); }
        }

        private static string FindDefaultJsonPath()
        {
            // A null directory is replaced with an empty string so the first two candidates become
            // plain relative names instead of Path.Combine failing on null.
            string dir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) ?? "";
            // Candidates are tried in order and the first existing file wins: beside the assembly,
            // in an eNRTL subfolder there, in the application base directory, then relative to the
            // current working directory; null when none exists.
            return (new[]
            {
                Path.Combine(dir, "enrtl_parameters.json"),
                Path.Combine(dir, "eNRTL", "enrtl_parameters.json"),
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "enrtl_parameters.json"),
                "enrtl_parameters.json",
            }).FirstOrDefault(File.Exists);
        }

        private void PopulateWEGrid(IEnumerable<ENRTLData.WaterElectrolytePair> pairs)
        {
            // Clearing first makes each populate call a full replacement rather than an append.
            dgvWaterElectrolyte.Rows.Clear();
            foreach (var p in pairs)
            {
                // Rows.Add() with no values appends an empty row and returns its index, which is
                // then filled cell by cell; G values are copied as stored, not recomputed, because
                // every caller raises _loading first.
                int idx = dgvWaterElectrolyte.Rows.Add();
                var row = dgvWaterElectrolyte.Rows[idx];
                row.Cells[WE_SALT].Value    = p.Salt;
                row.Cells[WE_CATION].Value  = p.Cation;
                row.Cells[WE_ANION].Value   = p.Anion;
                row.Cells[WE_CHGTYPE].Value = p.ChargeType;
                row.Cells[WE_ALPHA].Value   = p.Alpha;
                row.Cells[WE_TAU_WCA].Value = p.TauWaterCa;
                row.Cells[WE_TAU_CAW].Value = p.TauCaWater;
                row.Cells[WE_G_WCA].Value   = p.G_WaterCa;
                row.Cells[WE_G_CAW].Value   = p.G_CaWater;
                row.Cells[WE_MMAX].Value    = p.MolalityMax;
                row.Cells[WE_NOTES].Value   = p.Notes;
            }
        }

        /// <summary>
        /// Replaces all rows; Tmin and Tmax come from two separate properties of each pair, while
        /// CollectTDPairs writes them back as a range.
        /// </summary>
        private void PopulateTDGrid(IEnumerable<ENRTLData.TemperaturePair> pairs)
        {
            dgvTempDep.Rows.Clear();
            foreach (var p in pairs)
            {
                int idx = dgvTempDep.Rows.Add();
                var row = dgvTempDep.Rows[idx];
                row.Cells[TD_SALT].Value    = p.Salt;
                row.Cells[TD_LABEL].Value   = p.PairLabel;
                row.Cells[TD_DG_WCA].Value  = p.Dg_WCa;
                row.Cells[TD_DH_WCA].Value  = p.Dh_WCa;
                row.Cells[TD_DCP_WCA].Value = p.Dcp_WCa;
                row.Cells[TD_DG_CAW].Value  = p.Dg_CaW;
                row.Cells[TD_DH_CAW].Value  = p.Dh_CaW;
                row.Cells[TD_DCP_CAW].Value = p.Dcp_CaW;
                row.Cells[TD_TMIN].Value    = p.TMin;
                row.Cells[TD_TMAX].Value    = p.TMax;
                row.Cells[TD_CLASS].Value   = p.Classification;
            }
        }

        private void PopulateEEGrid(IEnumerable<ENRTLData.ElectrolyteElectrolytePair> pairs)
        {
            dgvElEl.Rows.Clear();
            foreach (var p in pairs)
            {
                int idx = dgvElEl.Rows.Add();
                var row = dgvElEl.Rows[idx];
                row.Cells[EE_SALT1].Value = p.Salt1;
                row.Cells[EE_CAT1].Value  = p.Cation1;
                row.Cells[EE_AN1].Value   = p.Anion1;
                row.Cells[EE_SALT2].Value = p.Salt2;
                row.Cells[EE_CAT2].Value  = p.Cation2;
                row.Cells[EE_AN2].Value   = p.Anion2;
                row.Cells[EE_TAU12].Value = p.Tau12;
                row.Cells[EE_TAU21].Value = p.Tau21;
                row.Cells[EE_SYSTEM].Value = p.System;
            }
        }

        /// <summary>
        /// Builds only the three grid sections; the four spinner values are not part of this object
        /// and are written separately by ApplyToPropertyPackage. The Expression text records the
        /// same τ(T) form shown in the formula label.
        /// </summary>
        private ENRTLData.ENRTLDatabaseRoot CollectData()
        {
            return new ENRTLData.ENRTLDatabaseRoot
            {
                WaterElectrolytePairs   = CollectWEPairs(),
                TemperatureDependence   = new ENRTLData.TemperatureDependenceSection
                {
                    Expression = "tau_ij(T) = dg + dh*(1/T - 1/Tref) + dcp*((Tref-T)/T + ln(T/Tref)), Tref = 298.15 K",
                    Pairs      = CollectTDPairs()
                },
                ElectrolyteElectrolytePairs = CollectEEPairs()
            };
        }

        /// <summary>
        /// Rows whose Salt cell is blank are skipped, so an added row that was never named is not
        /// kept. The salt also serves as Id, and the G columns are not read back since they follow
        /// from α and τ; an unparsable α falls back to 0.2.
        /// </summary>
        private List<ENRTLData.WaterElectrolytePair> CollectWEPairs()
        {
            var list = new List<ENRTLData.WaterElectrolytePair>();
            foreach (DataGridViewRow row in dgvWaterElectrolyte.Rows)
            {
                if (row.IsNewRow) continue;
                string salt = CellStr(row, WE_SALT);
                if (string.IsNullOrWhiteSpace(salt)) continue;
                list.Add(new ENRTLData.WaterElectrolytePair
                {
                    Id         = salt,
                    Salt       = salt,
                    Cation     = CellStr(row, WE_CATION),
                    Anion      = CellStr(row, WE_ANION),
                    ChargeType = CellStr(row, WE_CHGTYPE),
                    Alpha      = ParseDouble(row.Cells[WE_ALPHA].Value, 0.2),
                    TauWaterCa = ParseDouble(row.Cells[WE_TAU_WCA].Value, 0.0),
                    TauCaWater = ParseDouble(row.Cells[WE_TAU_CAW].Value, 0.0),
                    MolalityMax = ParseDouble(row.Cells[WE_MMAX].Value, 0.0),
                    Notes      = CellStr(row, WE_NOTES),
                    References = new List<string>(),
                });
            }
            return list;
        }

        /// <summary>
        /// Same blank-Salt rule as the water–electrolyte rows. Tmin and Tmax become the two-element
        /// range [min, max]; empty cells default to 273.15 K and 473.15 K, the values btnAddTD puts
        /// in new rows.
        /// </summary>
        private List<ENRTLData.TemperaturePair> CollectTDPairs()
        {
            var list = new List<ENRTLData.TemperaturePair>();
            foreach (DataGridViewRow row in dgvTempDep.Rows)
            {
                if (row.IsNewRow) continue;
                string salt = CellStr(row, TD_SALT);
                if (string.IsNullOrWhiteSpace(salt)) continue;
                list.Add(new ENRTLData.TemperaturePair
                {
                    Salt           = salt,
                    PairLabel      = CellStr(row, TD_LABEL),
                    Dg_WCa         = ParseDouble(row.Cells[TD_DG_WCA].Value,  0.0),
                    Dh_WCa         = ParseDouble(row.Cells[TD_DH_WCA].Value,  0.0),
                    Dcp_WCa        = ParseDouble(row.Cells[TD_DCP_WCA].Value, 0.0),
                    Dg_CaW         = ParseDouble(row.Cells[TD_DG_CAW].Value,  0.0),
                    Dh_CaW         = ParseDouble(row.Cells[TD_DH_CAW].Value,  0.0),
                    Dcp_CaW        = ParseDouble(row.Cells[TD_DCP_CAW].Value, 0.0),
                    TRange         = new List<double>
                        { ParseDouble(row.Cells[TD_TMIN].Value, 273.15),
                          ParseDouble(row.Cells[TD_TMAX].Value, 473.15) },
                    Classification = CellStr(row, TD_CLASS),
                    References     = new List<string>(),
                });
            }
            return list;
        }

        /// <summary>
        /// Only Salt 1 decides whether a row is kept; a row with Salt 1 filled and Salt 2 blank is
        /// collected with an empty Salt2.
        /// </summary>
        private List<ENRTLData.ElectrolyteElectrolytePair> CollectEEPairs()
        {
            var list = new List<ENRTLData.ElectrolyteElectrolytePair>();
            foreach (DataGridViewRow row in dgvElEl.Rows)
            {
                if (row.IsNewRow) continue;
                string salt1 = CellStr(row, EE_SALT1);
                if (string.IsNullOrWhiteSpace(salt1)) continue;
                list.Add(new ENRTLData.ElectrolyteElectrolytePair
                {
                    Salt1   = salt1,
                    Cation1 = CellStr(row, EE_CAT1),
                    Anion1  = CellStr(row, EE_AN1),
                    Salt2   = CellStr(row, EE_SALT2),
                    Cation2 = CellStr(row, EE_CAT2),
                    Anion2  = CellStr(row, EE_AN2),
                    Tau12   = ParseDouble(row.Cells[EE_TAU12].Value, 0.0),
                    Tau21   = ParseDouble(row.Cells[EE_TAU21].Value, 0.0),
                    System  = CellStr(row, EE_SYSTEM),
                    References = new List<string>(),
                });
            }
            return list;
        }

        /// <summary>
        /// Writes the whole table set as indented JSON with null properties omitted, and switches
        /// UseCustomParameters on so the next LoadData reads it back instead of the default file.
        /// </summary>
        private void ApplyToPropertyPackage()
        {
            if (PropertyPackage == null) return;

            var db = CollectData();
            var settings = new JsonSerializerSettings
            {
                NullValueHandling = NullValueHandling.Ignore,
                Formatting        = Formatting.Indented,
            };

            PropertyPackage.CustomParametersJson = JsonConvert.SerializeObject(db, settings);
            PropertyPackage.UseCustomParameters   = true;
            // Spinner values are already held within their ranges by the controls, so they are
            // only converted from decimal to double here.
            PropertyPackage.ModelAlpha             = (double)numAlpha.Value;
            PropertyPackage.ModelDielectricConstant = (double)numDielectric.Value;
            PropertyPackage.ModelSolventDensity    = (double)numDensity.Value;
            PropertyPackage.ModelDHClosestApproach = (double)numRho.Value;
        }

        // ------------------------------------------------------------------ //
        // Grid event handlers
        // ------------------------------------------------------------------ //

        private void dgvWaterElectrolyte_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // Commits the edit as soon as the cell becomes dirty, so CellValueChanged fires during
            // editing instead of only when the user leaves the cell, and the G columns follow the
            // typed α or τ.
            if (dgvWaterElectrolyte.IsCurrentCellDirty)
                dgvWaterElectrolyte.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void dgvWaterElectrolyte_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // RowIndex is -1 for header cells; _loading blocks the recompute during bulk fills and
            // while a new row gets its defaults.
            if (_loading || e.RowIndex < 0) return;
            int col = e.ColumnIndex;
            // Auto-recompute G values when any of Alpha, Tau_wca, Tau_caw changes.
            if (col == WE_ALPHA || col == WE_TAU_WCA || col == WE_TAU_CAW)
                RefreshGValues(e.RowIndex);
        }

        /// <summary>
        /// Computes G = exp(−α·τ) for each direction. Example: α 0.2 and τ(w,ca) 8 give G(w,ca) =
        /// exp(−1.6) ≈ 0.2019, while an empty τ counts as 0 and gives G 1. Writing the G cells
        /// raises CellValueChanged again, but those columns are not in the trigger list, so it
        /// stops there.
        /// </summary>
        private void RefreshGValues(int rowIndex)
        {
            var row   = dgvWaterElectrolyte.Rows[rowIndex];
            double a   = ParseDouble(row.Cells[WE_ALPHA].Value, 0.2);
            double twc = ParseDouble(row.Cells[WE_TAU_WCA].Value, 0.0);
            double tcw = ParseDouble(row.Cells[WE_TAU_CAW].Value, 0.0);
            row.Cells[WE_G_WCA].Value = Math.Exp(-a * twc);
            row.Cells[WE_G_CAW].Value = Math.Exp(-a * tcw);
        }

        // ------------------------------------------------------------------ //
        // Add / Remove button handlers
        // ------------------------------------------------------------------ //

        private void btnAddWE_Click(object sender, EventArgs e)
        {
            // The flag keeps the default α below from triggering a recompute; the G cells are set
            // to 1.0 directly, which is what exp(−0.2·0) gives for the still-empty τ cells.
            _loading = true;
            try
            {
                int idx = dgvWaterElectrolyte.Rows.Add();
                var row = dgvWaterElectrolyte.Rows[idx];
                row.Cells[WE_ALPHA].Value    = 0.2;
                row.Cells[WE_CHGTYPE].Value  = "1-1";
                row.Cells[WE_G_WCA].Value    = 1.0;
                row.Cells[WE_G_CAW].Value    = 1.0;
                dgvWaterElectrolyte.ClearSelection();
                row.Selected = true;
                dgvWaterElectrolyte.CurrentCell = row.Cells[WE_SALT];
            }
            finally { _loading = false; }
        }

        private void btnRemoveWE_Click(object sender, EventArgs e) =>
            RemoveSelected(dgvWaterElectrolyte);

        /// <summary>
        /// No _loading guard is needed here because the temperature grid has no value-changed
        /// handler. The new row is selected and the cursor placed in its Salt cell so the user can
        /// type the name at once.
        /// </summary>
        private void btnAddTD_Click(object sender, EventArgs e)
        {
            int idx = dgvTempDep.Rows.Add();
            var row = dgvTempDep.Rows[idx];
            row.Cells[TD_TMIN].Value = 273.15;
            row.Cells[TD_TMAX].Value = 473.15;
            dgvTempDep.ClearSelection();
            row.Selected = true;
            dgvTempDep.CurrentCell = row.Cells[TD_SALT];
        }

        private void btnRemoveTD_Click(object sender, EventArgs e) =>
            RemoveSelected(dgvTempDep);

        /// <summary>
        /// The new row starts fully empty and is only collected once Salt 1 is filled in.
        /// </summary>
        private void btnAddEE_Click(object sender, EventArgs e)
        {
            int idx = dgvElEl.Rows.Add();
            dgvElEl.ClearSelection();
            dgvElEl.Rows[idx].Selected = true;
            dgvElEl.CurrentCell = dgvElEl.Rows[idx].Cells[EE_SALT1];
        }

        private void btnRemoveEE_Click(object sender, EventArgs e) =>
            RemoveSelected(dgvElEl);

        /// <summary>
        /// Shared by all three grids. The selection is copied to a list first because removing rows
        /// changes SelectedRows while it is being enumerated; with MultiSelect off and full-row
        /// selection, at most one row is removed.
        /// </summary>
        private static void RemoveSelected(DataGridView dgv)
        {
            foreach (var row in dgv.SelectedRows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).ToList())
                dgv.Rows.Remove(row);
        }

        // ------------------------------------------------------------------ //
        // Dialog button handlers
        // ------------------------------------------------------------------ //

        private void btnLoadJson_Click(object sender, EventArgs e)
        {
            using (var dlg = new OpenFileDialog
            {
                Title            = "Load eNRTL Parameter File",
                Filter           = "JSON files (*.json)|*.json|All files (*.*)|*.*",
                FilterIndex      = 1,
            })
            {
                // Cancelling the file dialog leaves the grids untouched.
                if (dlg.ShowDialog(this) != DialogResult.OK) return;
                try
                {
                    var settings = new JsonSerializerSettings
                        { MetadataPropertyHandling = MetadataPropertyHandling.Ignore };
                    // Reading and parsing finish before any grid is cleared, so a missing or
                    // malformed file shows the error box and keeps the current rows. Only the
                    // grids are replaced; the spinners and the package stay as they are.
                    var db = JsonConvert.DeserializeObject<ENRTLData.ENRTLDatabaseRoot>(
                                 File.ReadAllText(dlg.FileName), settings)
                             ?? new ENRTLData.ENRTLDatabaseRoot();

                    _loading = true;
                    try
                    {
                        PopulateWEGrid(db.WaterElectrolytePairs ?? new List<ENRTLData.WaterElectrolytePair>());
                        PopulateTDGrid(db.TemperatureDependence?.Pairs ?? new List<ENRTLData.TemperaturePair>());
                        PopulateEEGrid(db.ElectrolyteElectrolytePairs ?? new List<ENRTLData.ElectrolyteElectrolytePair>());
                    }
                    finally { _loading = false; }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(this, "Failed to load file:\n\n" + ex.Message,
                                    "Load Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        private void btnSaveJson_Click(object sender, EventArgs e)
        {
            using (var dlg = new SaveFileDialog
            {
                Title        = "Save eNRTL Parameter File",
                Filter       = "JSON files (*.json)|*.json|All files (*.*)|*.*",
                FilterIndex  = 1,
                FileName     = "enrtl_parameters.json",
            })
            {
                if (dlg.ShowDialog(this) != DialogResult.OK) return;
                try
                {
                    // The file holds the same three sections Apply writes to the package, without
                    // the spinner values, in the format that Load JSON and LoadDefaultDatabase
                    // read.
                    var db = CollectData();
                    var settings = new JsonSerializerSettings
                        { NullValueHandling = NullValueHandling.Ignore, Formatting = Formatting.Indented };
                    File.WriteAllText(dlg.FileName, JsonConvert.SerializeObject(db, settings));
                    MessageBox.Show(this, "Parameters saved successfully.",
                                    "Save", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(this, "Failed to save file:\n\n" + ex.Message,
                                    "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        /// <summary>
        /// Asks first; on Yes, reloads the default file (or empty tables if none is found) and puts
        /// the spinners back to the designer's starting values. The package changes only after
        /// Apply or OK.
        /// </summary>
        private void btnReset_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(this, "Reset all parameters to the built-in defaults?\nUnsaved edits will be lost.",
                                "Reset to Defaults", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                != DialogResult.Yes) return;

            _loading = true;
            try
            {
                var db = LoadDefaultDatabase();
                PopulateWEGrid(db.WaterElectrolytePairs ?? new List<ENRTLData.WaterElectrolytePair>());
                PopulateTDGrid(db.TemperatureDependence?.Pairs ?? new List<ENRTLData.TemperaturePair>());
                PopulateEEGrid(db.ElectrolyteElectrolytePairs ?? new List<ENRTLData.ElectrolyteElectrolytePair>());
                // Same values the designer gives the spinners, each within its control's range.
                numAlpha.Value      = 0.2000m;
                numDielectric.Value = 78.54m;
                numDensity.Value    = 997.0m;
                numRho.Value        = 14.90m;
            }
            finally { _loading = false; }
        }

        /// <summary>
        /// Applies without closing, so a later Cancel does not undo what was applied.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e) => ApplyToPropertyPackage();

        /// <summary>
        /// The package is updated before the dialog closes, so the caller sees the new values once
        /// the dialog returns OK.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            ApplyToPropertyPackage();
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Closes without applying; edits made since the last Apply are discarded.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        // ------------------------------------------------------------------ //
        // Static helpers
        // ------------------------------------------------------------------ //

        private static string CellStr(DataGridViewRow r, int col) =>
            r.Cells[col].Value?.ToString() ?? "";

        /// <summary>
        /// A double is returned as is; any other value is parsed from its ToString text with the
        /// invariant culture, so "0.35" reads as 0.35 whatever the system locale. Null or text that
        /// does not parse returns the fallback.
        /// </summary>
        private static double ParseDouble(object val, double fallback)
        {
            if (val == null) return fallback;
            if (val is double dv) return dv;
            return double.TryParse(val.ToString(),
                System.Globalization.NumberStyles.Any,
                System.Globalization.CultureInfo.InvariantCulture,
                out double d) ? d : fallback;
        }

        /// <summary>
        /// Math.Min caps at max and Math.Max then lifts to min: Clamp(25000, 1, 20000) gives 20000
        /// and Clamp(0.5, 1, 500) gives 1.
        /// </summary>
        private static double Clamp(double v, double min, double max) =>
            Math.Max(min, Math.Min(max, v));
    }
}
