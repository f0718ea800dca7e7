using WELNOLIO.Interfaces;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace WELNOLIO.UnitOperations.CopperBedMercuryAdsorber
{
    // =========================================================================
    //  COPPER BED Hg ADSORBER  –  MODEL OBJECTS
    // =========================================================================

    // ── 1. Geometry sub-object ───────────────────────────────────────────────────
    public class CopperBedGeometry : ICustomXMLSerialization
    {
        /// <summary>
        /// SorbentMass is in kg, as the µg arithmetic in MercuryAdsorptionModel assumes. With these
        /// defaults BedVolume = 1000 / 700 = 1.429 m3. BulkDensity must stay above 0, or
        /// BedVolume becomes infinite or negative.
        /// </summary>
        public double SorbentMass { get; set; } = 1000.0;
        public double BulkDensity { get; set; } = 700.0;
        public double VoidFraction { get; set; } = 0.4;
        public double VesselDiameter { get; set; } = 1.0;
        public double BedLength { get; set; } = 3.0;
        public double ParticleDiameter { get; set; } = 0.002;
        public double ParticleSphericity { get; set; } = 1.0;

        /// <summary>Total vessel bed volume derived from mass and bulk density.</summary>
        public double BedVolume => SorbentMass / BulkDensity;

        #region serialization

        public List<XElement> SaveData() { return XMLSerializer.XMLSerializer.Serialize(this); }
        public bool LoadData(List<XElement> data) { return XMLSerializer.XMLSerializer.Deserialize(this, data); }

        #endregion
    }

    // ── 2. Root configuration object ────────────────────────────────────────────
    public class CopperBedConfiguration : ICustomXMLSerialization
    {
        // ---- Bed geometry -----------------------------------------------
        public CopperBedGeometry Bed { get; set; } = new CopperBedGeometry();

        // ---- Mode selector ---------------------------------------------
        public CopperBedOperationMode OperationMode { get; set; }
        /// <summary>
        /// Setting this alone changes no parameter. MercuryAdsorptionModel.ApplyPreset is what
        /// copies preset values into this object and its Bed.
        /// </summary>
        public SorbentPreset SorbentPreset { get; set; }

        // ---- Stoichiometric-only parameters ----------------------------
        /// <summary>Maximum Hg uptake per mass of sorbent (mg Hg / g sorbent).</summary>
        public double MaxHgCapacity { get; set; } = 100.0;

        // ---- Kinetic-model parameters ----------------------------------
        public HgIsothermModel IsothermModel { get; set; }

        /// <summary>Langmuir saturation capacity (mol Hg / kg sorbent).</summary>
        public double qSat { get; set; } = 0.5;

        /// <summary>Langmuir pre-exponential adsorption constant (1/Pa).</summary>
        public double b0 { get; set; } = 2.0e-6;

        /// <summary>Isosteric heat of adsorption magnitude (J/mol, positive).</summary>
        public double dH { get; set; } = 6.0e4;

        /// <summary>Freundlich capacity factor (mol Hg / kg / Pa^(1/n)).</summary>
        public double K_F { get; set; } = 10.0;

        /// <summary>Freundlich exponent (n >= 1). Higher = flatter isotherm.</summary>
        public double n_F { get; set; } = 3.0;

        /// <summary>Mass-transfer coefficient k_v in Wheeler-Jonas eq. (1/s).</summary>
        public double k_v { get; set; } = 0.002;

        // ---- Bulk operating conditions ---------------------------------
        public bool UseInletTemperature { get; set; } = true;
        public double OperatingTemperature { get; set; } = 313.15;

        /// <summary>Name of the mercury compound in the inlet stream.</summary>
        public string HgCompoundName { get; set; } = "Mercury";

        /// <summary>
        /// When true, the inlet Hg concentration is taken from the stream state.
        /// When false, use InletHgConcentrationNm3.
        /// </summary>
        public bool UseStreamHgConcentration { get; set; } = true;

        /// <summary>Inlet Hg concentration (microgram Hg / Nm3 gas, NTP). Fallback input.</summary>
        public double InletHgConcentrationNm3 { get; set; } = 100.0;

        /// <summary>Outlet breakthrough concentration target (microgram Hg / Nm3).</summary>
        public double BreakthroughConcentrationNm3 { get; set; } = 1.0;

        /// <summary>Accumulated operating time for Wheeler-Jonas (hours).</summary>
        public double BedAgeHours { get; set; } = 0.0;

        #region serialization

        public List<XElement> SaveData() { return XMLSerializer.XMLSerializer.Serialize(this); }
        public bool LoadData(List<XElement> data) { return XMLSerializer.XMLSerializer.Deserialize(this, data); }

        #endregion
    }

    // ── 3. Results object ────────────────────────────────────────────────────────
    public class CopperBedResults
    {
        // ---- Stream conditions -----------------------------------------
        public double Temperature { get; set; }
        /// <summary>
        /// GenerateReport reads Temperature in K, Pressure in Pa and FeedMolarFlow in mol/s.
        /// </summary>
        public double Pressure { get; set; }
        public double FeedMolarFlow { get; set; }
        public double ActualVolumetricFlow { get; set; }
        /// <summary>Normal volumetric flow (Nm3/h).</summary>
        public double StandardVolumetricFlowNm3h { get; set; }

        // ---- Hg concentrations -----------------------------------------
        public double InletHgConcentration { get; set; }
        /// <summary>
        /// The Nm3 fields are per normal cubic metre at 273.15 K and 101325 Pa. The others are per
        /// actual m3 at stream conditions.
        /// </summary>
        public double InletHgConcentrationNm3 { get; set; }
        public double OutletHgConcentration { get; set; }
        public double OutletHgConcentrationNm3 { get; set; }
        /// <summary>
        /// This is a fraction from 0 to 1. The report multiplies it by 100.
        /// </summary>
        public double HgRemovalEfficiency { get; set; }
        /// <summary>
        /// HgRemovedMassFlow is in µg/s and HgRemovedMolarFlow in mol/s.
        /// </summary>
        public double HgRemovedMassFlow { get; set; }
        public double HgRemovedMolarFlow { get; set; }

        // ---- Bed lifecycle ---------------------------------------------
        /// <summary>Current equilibrium Hg capacity (mg Hg / g sorbent).</summary>
        public double EquilibriumCapacity { get; set; }
        /// <summary>Total Hg the bed can hold (kg Hg).</summary>
        public double TotalBedCapacityKg { get; set; }
        /// <summary>Wheeler-Jonas breakthrough time t_b (seconds).</summary>
        public double BedLifetimeSeconds { get; set; }
        /// <summary>Remaining bed life in days.</summary>
        public double BedLifetimeDays => BedLifetimeSeconds / 86400.0;
        /// <summary>Fraction of bed consumed: t_age / t_b.</summary>
        public double BedSaturationFraction { get; set; }

        // ---- Pressure drop ---------------------------------------------
        public double PressureDrop { get; set; }

        // ---- Wheeler-Jonas diagnostics ---------------------------------
        public double StoichiometricBreakthroughTime { get; set; }
        /// <summary>
        /// This is in seconds and is subtracted from the stoichiometric time. It is negative when
        /// the breakthrough target is more than half the inlet concentration.
        /// </summary>
        public double MassTransferCorrection { get; set; }

        // ---- Report ----------------------------------------------------
        public string GenerateReport()
        {
            // The saturation, pressure drop and Wheeler-Jonas lines appear only when their value
            // is positive, so zero results are omitted rather than printed as 0.
            var sb = new System.Text.StringBuilder();
            sb.AppendLine("══════════════════════════════════════════════════════");
            sb.AppendLine("   COPPER BED Hg ADSORBER – CALCULATION REPORT");
            sb.AppendLine("══════════════════════════════════════════════════════");
            sb.AppendLine();
            sb.AppendLine($"  T = {Temperature - 273.15:F1} °C    P = {Pressure / 100000.0:F2} bar");
            sb.AppendLine($"  Feed flow  = {FeedMolarFlow * 1000.0:F2} mmol/s" +
                $"  ({StandardVolumetricFlowNm3h:F1} Nm³/h)");
            sb.AppendLine();
            sb.AppendLine("── Mercury Concentrations ─────────────────────────────");
            sb.AppendLine($"  Inlet  Hg : {InletHgConcentrationNm3:F2} µg/Nm³" +
                $"  ({InletHgConcentration:F2} µg/m³ actual)");
            sb.AppendLine($"  Outlet Hg : {OutletHgConcentrationNm3:F2} µg/Nm³" +
                $"  ({OutletHgConcentration:F2} µg/m³ actual)");
            sb.AppendLine($"  Removal   : {HgRemovalEfficiency * 100:F2} %");
            sb.AppendLine($"  Hg removed: {HgRemovedMassFlow:F2} µg/s" +
                $"  ({HgRemovedMolarFlow * 1e9:F2} nmol/s)");
            sb.AppendLine();
            sb.AppendLine("── Sorbent State ──────────────────────────────────────");
            sb.AppendLine($"  Equilibrium capacity : {EquilibriumCapacity:F2} mg Hg/g sorbent");
            sb.AppendLine($"  Total bed capacity   : {TotalBedCapacityKg * 1e3:F2} g Hg");
            // With no flow or no inlet Hg the lifetime is infinite and prints as the culture's
            // infinity symbol.
            sb.AppendLine($"  Bed lifetime         : {BedLifetimeDays:F1} days");
            // Only the kinetic path in Calculate sets this above zero, so stoichiometric runs omit
            // this line.
            if (BedSaturationFraction > 0)
                sb.AppendLine($"  Bed saturation       : {BedSaturationFraction * 100.0:F1} %");
            if (PressureDrop > 0)
                sb.AppendLine($"  Bed pressure drop    : {PressureDrop / 1000.0:F3} kPa  (Ergun eq.)");
            // The stoichiometric path also sets this value, so the breakdown appears there too,
            // with a zero correction.
            if (StoichiometricBreakthroughTime > 0)
            {
                sb.AppendLine();
                sb.AppendLine("── Wheeler-Jonas Breakdown ────────────────────────────");
                sb.AppendLine($"  Stoichiometric t_b   : {StoichiometricBreakthroughTime / 86400.0:F2} days");
                // Example: k_v = 0.002 with 100 vs 1 µg/m3 gives 2298 s, shown as 0.64 h.
                sb.AppendLine($"  MTC correction       : {MassTransferCorrection / 3600.0:F2} h");
            }
            sb.AppendLine();
            sb.AppendLine("══════════════════════════════════════════════════════");
            return sb.ToString();
        }
    }
}
