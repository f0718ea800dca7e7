using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    // ── Configuration ─────────────────────────────────────────────────────────

    /// <summary>
    /// Holds all configuration for a Reverse Osmosis operation.
    /// </summary>
    public class ReverseOsmosisConfig
    {
        // ── Physical parameters ────────────────────────────────────────────────
        /// <summary>Total membrane area (m²).</summary>
        public double MembraneArea { get; set; } = 100.0;

        /// <summary>
        /// Water permeability coefficient A (m³ · m⁻² · s⁻¹ · Pa⁻¹).
        /// Typical RO: 2–5 × 10⁻¹² | Typical NF: 5–20 × 10⁻¹²
        /// </summary>
        public double WaterPermeability { get; set; } = 3.5e-12;

        /// <summary>
        /// User-specified transmembrane pressure ΔP_TM = P_feed − P_permeate (Pa).
        /// </summary>
        public double TransmembranePressure { get; set; } = 1.5e6;  // 15 bar

        /// <summary>Absolute feed pressure (Pa).</summary>
        public double FeedPressure { get; set; } = 1.6e6;

        /// <summary>Absolute permeate pressure (Pa).</summary>
        public double PermeatePressure { get; set; } = 101325.0;

        /// <summary>Default rejection (0–1), used when no specific rejection
        /// is set for a compound.</summary>
        public double DefaultRejection { get; set; } = 0.99;

        /// <summary>
        /// Compound-specific rejection overrides (compound name → rejection 0–1).
        /// If a compound is absent, <see cref="DefaultRejection"/> is used.
        /// </summary>
        public Dictionary<string, double> SpecificRejections { get; set; } = new Dictionary<string, double>();

        /// <summary>Membrane type (RO or NF).</summary>
        public ROMembraneType MembraneType { get; set; }

        /// <summary>Pressure specification mode.</summary>
        public ROPressureSpec PressureSpec { get; set; }

        /// <summary>
        /// Concentration polarisation enhancement factor.
        /// Typical: 1.1–1.5. Default: 1.1.
        /// </summary>
        public double ConcentrationPolarizationFactor { get; set; } = 1.10;

        // ── Serialisation ──────────────────────────────────────────────────────

        public List<XElement> SaveData() => XMLSerializer.XMLSerializer.Serialize(this);

        public bool LoadData(List<XElement> data) => XMLSerializer.XMLSerializer.Deserialize(this, data);

        public ReverseOsmosisConfig Clone()
        {
            var c = new ReverseOsmosisConfig();
            // The copy is made by a save/load round trip, so the clone holds exactly what SaveData
            // writes and LoadData reads back, and nothing else.
            c.LoadData(SaveData());
            return c;
        }

        /// <summary>
        /// Returns the rejection for a given compound.
        /// Falls back to <see cref="DefaultRejection"/> if no specific value is defined.
        /// </summary>
        public double GetRejection(string compoundName)
        {
            double r;
            // A null dictionary or a missing name falls back to DefaultRejection. Lookup uses the
            // dictionary's own key comparer, so names must match it exactly, and a null
            // compoundName throws.
            return SpecificRejections != null && SpecificRejections.TryGetValue(compoundName, out r)
                ? r
                : DefaultRejection;
        }
    }

    // ── Results ───────────────────────────────────────────────────────────────

    /// <summary>Stores all computed outputs of a Reverse Osmosis run.</summary>
    public class ReverseOsmosisResults
    {
        // ── Osmotic pressures ──────────────────────────────────────────────────
        public double FeedOsmoticPressure { get; set; } = double.NaN;
        /// <summary>
        /// NaN marks a value not yet computed, and the report prints it as a dash.
        /// </summary>
        public double BrineOsmoticPressure { get; set; } = double.NaN;
        public double PermeateOsmoticPressure { get; set; } = double.NaN;

        // ── Net driving pressure ───────────────────────────────────────────────
        public double NetDrivingPressure { get; set; } = double.NaN;

        // ── Permeate / brine ───────────────────────────────────────────────────
        public double WaterFlux { get; set; } = double.NaN;       // m³ · m⁻² · s⁻¹
        public double PermeateFlow { get; set; } = double.NaN;    // m³/s
        public double BrineFlow { get; set; } = double.NaN;       // m³/s
        public double PermeateMolarFlow { get; set; } = double.NaN; // mol/s
        public double BrineMolarFlow { get; set; } = double.NaN;    // mol/s

        // ── Performance ───────────────────────────────────────────────────────
        public double Recovery { get; set; } = double.NaN;           // 0–1
        public double SaltPassage { get; set; } = double.NaN;        // overall (0–1)
        public double EnergyConsumption { get; set; } = double.NaN;  // W

        // ── Report ────────────────────────────────────────────────────────────
        public string GenerateReport()
        {
            var s = new System.Text.StringBuilder();
            s.AppendLine("=== Reverse Osmosis Results ===");
            s.AppendLine();
            // Pascals are divided by 1e5 to give bar.
            s.AppendLine("  Feed osmotic pressure   : " + FormatOrDash(FeedOsmoticPressure / 1e5, "F3") + " bar");
            s.AppendLine("  Brine osmotic pressure  : " + FormatOrDash(BrineOsmoticPressure / 1e5, "F3") + " bar");
            s.AppendLine("  Permeate osmotic press. : " + FormatOrDash(PermeateOsmoticPressure / 1e5, "F3") + " bar");
            s.AppendLine("  Net driving pressure    : " + FormatOrDash(NetDrivingPressure / 1e5, "F3") + " bar");
            s.AppendLine();
            // The factor 3.6e6 is 1000 L/m³ × 3600 s/h. For example, a flux of 1e-5 m³·m⁻²·s⁻¹
            // prints as 36 L/(m²·h).
            s.AppendLine("  Water flux              : " + FormatOrDash(WaterFlux * 3.6e6, "G4") + " L/(m²·h)");
            s.AppendLine("  Permeate flow           : " + FormatOrDash(PermeateFlow * 1e3, "G4") + " L/s");
            s.AppendLine("  Brine flow              : " + FormatOrDash(BrineFlow * 1e3, "G4") + " L/s");
            s.AppendLine("  Permeate molar flow     : " + FormatOrDash(PermeateMolarFlow, "G4") + " mol/s");
            s.AppendLine("  Brine molar flow        : " + FormatOrDash(BrineMolarFlow, "G4") + " mol/s");
            s.AppendLine();
            s.AppendLine("  Recovery                : " + FormatOrDash(Recovery * 100, "F1") + " %");
            s.AppendLine("  Salt passage            : " + FormatOrDash(SaltPassage * 100, "F2") + " %");
            s.AppendLine("  Energy consumption      : " + FormatOrDash(EnergyConsumption / 1e3, "F2") + " kW");
            return s.ToString();
        }

        /// <summary>
        /// Only NaN becomes a dash, while infinities print as numbers. Formatting follows the
        /// current culture.
        /// </summary>
        internal static string FormatOrDash(double v, string fmt = "G4") =>
            double.IsNaN(v) ? "—" : v.ToString(fmt);
    }

    // ── OsmoticPressureModel ──────────────────────────────────────────────────

    /// <summary>
    /// Van't Hoff osmotic pressure model for salt and desalination applications.
    /// </summary>
    public static class OsmoticPressureModel
    {
        private const double R = 8.314; // J·mol⁻¹·K⁻¹

        /// <summary>
        /// Van't Hoff osmotic pressure for given solute concentrations.
        /// π = Σ(c_i · R · T)  for c_i &gt; 0 (mol·m⁻³)
        /// </summary>
        public static double Compute(double[] c_molPerM3, double T)
        {
            // Null or empty input gives 0 Pa rather than NaN.
            if (c_molPerM3 == null || c_molPerM3.Length == 0) return 0.0;
            double π = 0.0;
            for (int i = 0; i < c_molPerM3.Length; i++)
                if (c_molPerM3[i] > 0.0) π += c_molPerM3[i];   // Van't Hoff: π = Σ(c·R·T)
            return π * R * T;                                    // R = 8.314 J/(mol·K)
        }

        /// <summary>
        /// Converts the overall mole fractions of a stream to molar concentrations
        /// (mol/m³) using the stream's volumetric flow.
        /// </summary>
        public static double[] GetConcentrations_molPerM3(MaterialStream stream)
        {
            // Indices follow the order of Compounds.Keys, and GetOverallComposition is read in
            // that same order.
            int nc = stream.Phases[0].Compounds.Keys.ToList().Count;
            double[] c = new double[nc];

            double molarFlow = stream.GetMolarFlow();
            // Zero or negative flow returns an all-zero array of full length, so callers can still
            // index it, and Compute then gives 0.
            if (molarFlow <= 0.0) return c;

            double volFlow_m3s = GetVolumetricFlow_m3s(stream);
            if (volFlow_m3s <= 0.0) return c;

            double[] x = stream.GetOverallComposition();
            for (int i = 0; i < nc; i++)
                c[i] = x[i] * molarFlow / volFlow_m3s;   // mol m⁻³

            return c;
        }

        /// <summary>
        /// Volumetric flow in m³/s.
        /// Uses the stream's mass flow and density when available;
        /// otherwise estimates it from the molar flow assuming 1000 kg/m³.
        /// </summary>
        public static double GetVolumetricFlow_m3s(MaterialStream stream)
        {
            double? rhoObj = stream.Phases[0].Properties.density;
            double? massFlow = stream.Phases[0].Properties.massflow;

            // The measured density is used only when it exceeds 1 kg/m³ and the mass flow is
            // positive. Otherwise the 1000 kg/m³ estimate below applies.
            if (rhoObj.HasValue && rhoObj.Value > 1.0 &&
                massFlow.HasValue && massFlow.Value > 0.0)
                return massFlow.Value / rhoObj.Value;

            // Fallback: mass flow from molar fractions × molecular weights
            double molarFlow = stream.GetMolarFlow();
            if (molarFlow <= 0.0) return 0.0;

            double[] x = stream.GetOverallComposition();
            var compounds = stream.Phases[0].Compounds.Keys.ToList();
            // This is the mole-fraction-weighted mean molar weight of the mixture.
            double Mw = 0.0;
            for (int i = 0; i < compounds.Count; i++)
                Mw += x[i] * stream.Phases[0].Compounds[compounds[i]].ConstantProperties.Molar_Weight;
            // Mw is in g/mol, so the first division gives kg/s and the second divides by 1000
            // kg/m³. For example, 10 mol/s at Mw 18 gives 0.18 kg/s, or 1.8e-4 m³/s.
            return molarFlow * Mw / 1000.0 / 1000.0;   // kg/s ÷ 1000 kg/m³ → m³/s
        }

        /// <summary>Indices of non-water components in the stream.</summary>
        public static List<int> GetSoluteIndices(MaterialStream stream)
        {
            var comps = stream.Phases[0].Compounds.Keys.ToList();
            var solute = new List<int>(comps.Count);
            for (int i = 0; i < comps.Count; i++)
            {
                double Mw = stream.Phases[0].Compounds[comps[i]].ConstantProperties.Molar_Weight;
                // Water is recognised by molar weight alone. Any compound between 17.5 and 18.5
                // g/mol is left out of the solute list, whatever its name.
                if (!(Mw >= 17.5 && Mw <= 18.5))   // not water
                    solute.Add(i);
            }
            return solute;
        }
    }
}
