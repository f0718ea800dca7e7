/*
 * Models a fixed-bed mercury guard bed as a flowsheet unit with one gas feed and one treated
 * outlet. Calculate resolves both streams and validates inputs. It then derives the temperature,
 * actual and standard volumetric flows, gas molar density and inlet Hg concentration from the
 * feed, and passes them with Config to MercuryAdsorptionModel.Calculate, which fills a freshly
 * built Results. An Ergun pressure drop is added, and the outlet is written with the removed Hg
 * molar flow subtracted. Config holds every user input and is shared by the Eto sub-forms, the
 * string-keyed property methods and XML save/load, while Results lives only until DeCalculate or
 * the next Calculate.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Newtonsoft.Json;
using System.Xml.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.Editors;
using WELNOLIO.UI.Shared;
using WELNOLIO.GlobalSettings;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Thermodynamics;
using Eto.Forms;
using System.Reflection;
using System.IO;
using WELNOLIO.ExtensionMethods.Eto;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Support;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.Shared;

namespace WELNOLIO.UnitOperations.CopperBedMercuryAdsorber
{
    /// <summary>
    /// Copper bed mercury adsorber unit operation.
    /// Supports capacity-based and Wheeler-Jonas calculation modes with
    /// Langmuir/Freundlich isotherms for predicting Hg removal and guard-bed lifetime.
    /// </summary>
    public class CopperBedMercuryAdsorberUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Feed stream found on inlet connector 0 by ResolveStreams; it is refreshed on every
        /// Calculate and kept out of every serializer, so it is looked up again after loading.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        [JsonIgnore]
        private MaterialStream FeedInlet;

        /// <summary>
        /// Stream on outlet connector 0; it may be null, in which case SetOutletStream writes
        /// nothing and DeCalculate has nothing to clear.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        [JsonIgnore]
        private MaterialStream TreatedOutlet;

        /// <summary>
        /// Photo bitmap decoded lazily by Draw the first time draw mode 2 succeeds, then reused for
        /// later frames; it is never persisted, so each loaded instance rebuilds it.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        private SKImage _photoImage;

        /// <summary>
        /// The single editor window for this unit; DisplayEditForm reuses it until it is closed or
        /// disposed, and CloseEditForm sets it back to null.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        public FormEditorCopperBedAdsorber _editorForm;

        /// <summary>
        /// Writable property names returned for PropertyType.WR; each string is matched literally
        /// by GetPropertyValue and SetPropertyValue, so renaming an entry here needs the same
        /// change in both switch statements.
        /// </summary>
        private static readonly string[] _inputProps = new[]
        {
            "Operation Mode", "Sorbent Preset", "Isotherm Model",
            "Sorbent Mass", "Bulk Density", "Void Fraction",
            "Vessel Diameter", "Bed Length", "Particle Diameter", "Particle Sphericity",
            "Max Hg Capacity",
            "Langmuir qSat", "Langmuir b0", "Langmuir dH",
            "Freundlich KF", "Freundlich nF",
            "Wheeler-Jonas kv", "Bed Age",
            "Use Inlet Temperature", "Operating Temperature",
            "Use Stream Hg Concentration", "Inlet Hg Concentration (Nm3)", "Breakthrough Concentration (Nm3)",
            "Hg Compound Name"
        };

        /// <summary>
        /// Read-only result names returned for PropertyType.RO; GetPropertyValue returns 0 for each
        /// while Results is null, and SetPropertyValue has no case for them, so setting one returns
        /// false.
        /// </summary>
        private static readonly string[] _outputProps = new[]
        {
            "Inlet Hg Concentration", "Outlet Hg Concentration",
            "Hg Removal Efficiency", "Hg Removed Mass Flow",
            "Bed Lifetime", "Bed Saturation", "Equilibrium Capacity",
            "Total Bed Capacity", "Feed Molar Flow", "Gas Volumetric Flow (Nm3h)",
            "Pressure Drop"
        };

        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Separators;

        /// <summary>
        /// The explicit interface name and description repeat the strings returned by
        /// GetDisplayName and GetDisplayDescription, so the two pairs must be changed together.
        /// </summary>
        string IExternalUnitOperation.Name => "Copper Bed Hg Adsorber";

        string IExternalUnitOperation.Description => "Fixed-Bed Hg removal guard bed (Copper/CuS sorbent)";

        public string Prefix => "HGA-";

        public override bool MobileCompatible => false;

        public override string GetDisplayName()
        {
            return "Copper Bed Hg Adsorber";
        }

        public override string GetDisplayDescription()
        {
            return "Fixed-Bed Hg removal guard bed (Copper/CuS sorbent)";
        }

        /// <summary>
        /// Always reports the fixed display description; the empty setter discards any assigned or
        /// loaded value.
        /// </summary>
        public override string ComponentDescription
        {
            get { return GetDisplayDescription(); }
            set { }
        }

        public bool IsPremium { get; } = true;

        /// <summary>
        /// Starts as a default configuration so editors and property access have values before any
        /// load; Calculate, the forms and the property methods all read and write this same object.
        /// </summary>
        public CopperBedConfiguration Config { get; set; } = new CopperBedConfiguration();

        /// <summary>
        /// Not serialized, so it is null after loading until Calculate runs; ShowResultsForm and
        /// GetPropertyValue both check for null before reading it.
        /// </summary>
        [XmlIgnore]
        [JsonIgnore]
        public CopperBedResults Results { get; private set; }

        private string _photoImagePath = "";

        /// <summary>
        /// 64 by 64 matches the size GetIconBitmap and GetIconBitmapBytes render the icon at.
        /// </summary>
        public override double GetPreferredGraphicObjectWidth()
        {
            return 64;
        }

        public override double GetPreferredGraphicObjectHeight()
        {
            return 64;
        }

        // ── Stream Resolution ──────────────────────────────────────

        private void ResolveStreams()
        {
            // Only connector index 0 on each side is used; ValidateInputs rejects a missing feed,
            // while a missing outlet is tolerated.
            FeedInlet = this.GetInletMaterialStream(0);
            TreatedOutlet = this.GetOutletMaterialStream(0);
        }

        // ── Calculate ──────────────────────────────────────────────

        public override void Calculate(object args = null)
        {
            // Streams are resolved before validation so reconnections since the last run are
            // picked up, and validation comes before any read because the code below dereferences
            // FeedInlet without null checks.
            ResolveStreams();
            ValidateInputs();

            // This T goes to the adsorption model and the Ergun call; the outlet temperature
            // instead comes from the PH flash in SetOutletStream.
            double T = Config.UseInletTemperature ?
                FeedInlet.GetTemperature() :
                Config.OperatingTemperature;
            double P = FeedInlet.GetPressure();
            double n_total = FeedInlet.GetMolarFlow();

            // Mixture density from vapor phase (Phases[2]) or bulk (Phases[0])
            double rho_overall = 0;
            // Vapor-phase density (phase index 2) is tried first; any exception from a missing
            // phase or property is swallowed, and a zero or negative result falls through to the
            // overall phase (index 0).
            try
            {
                rho_overall = FeedInlet.Phases[2].Properties.density.GetValueOrDefault(0);
            }
            catch { }
            if (rho_overall <= 0)
            {
                try
                {
                    rho_overall = FeedInlet.Phases[0].Properties.density.GetValueOrDefault(0);
                }
                catch { }
            }
            // Mass flow is taken from the overall phase regardless of which phase supplied the
            // density.
            double m_dot = FeedInlet.Phases[0].Properties.massflow.GetValueOrDefault(0);
            // Q_actual is in m³/s and is zero when no density was found, which also makes the
            // molar density below zero. The standard flow that follows is ideal-gas n·R·T0/P0
            // times 3600: 1 mol/s gives 8.314462 × 273.15 / 101325 ≈ 0.02241 m³/s, about 80.7
            // Nm³/h, independent of actual T and P. The molar density is n/Q, e.g. 10 mol/s over
            // 0.25 m³/s gives 40 mol/m³.
            double Q_actual = rho_overall > 0 ? m_dot / rho_overall : 0;

            // Standard volumetric flow (Nm³/h) at 0 °C, 1 atm
            double Q_standard_nm3h = n_total * 8.314462 * 273.15 / 101325.0 * 3600;

            // Molar density at actual conditions (mol/m³) for concentration normalization
            double gasMolarDensity = (Q_actual > 0) ? n_total / Q_actual : 0;

            // Identify Hg compound
            var compoundKeys = FeedInlet.Phases[0].Compounds.Keys.ToList();
            // A null key means no stream compound matched; n_Hg_in then stays 0 and the inlet
            // concentration falls back to the configured µg/Nm³ value.
            string hgKey = FindHgCompound(compoundKeys);

            // Total molar flow of Hg in feed (mol/s)
            double X_Hg_feed = 0;
            double n_Hg_in = 0;
            if (hgKey != null)
            {
                // The Hg position in the Compounds key list is used to index the overall
                // composition array, which assumes both follow the same compound order.
                var feedComp = FeedInlet.GetOverallComposition();
                int idx = compoundKeys.IndexOf(hgKey);
                X_Hg_feed = feedComp[idx];
                // Hg molar flow in the feed, e.g. a mole fraction of 1e-9 in 10 mol/s gives 1e-8
                // mol/s.
                n_Hg_in = X_Hg_feed * n_total;
            }

            // Convert inlet Hg concentration to actual (µg/m³)
            double C_in;
            // The stream mole fraction is used only when the option is set and an Hg compound
            // exists; otherwise the configured normal-condition value is converted to actual
            // conditions with the same molar density. Either way Results also stores the value
            // converted back to µg/Nm³.
            if (Config.UseStreamHgConcentration && hgKey != null)
            {
                C_in = MercuryAdsorptionModel.MoleFractionToConcentration(X_Hg_feed, gasMolarDensity);
            }
            else
            {
                C_in = MercuryAdsorptionModel.NormalToActual(Config.InletHgConcentrationNm3, gasMolarDensity);
            }

            // Initialize results
            Results = new CopperBedResults
            {
                Temperature = T,
                Pressure = P,
                FeedMolarFlow = n_total,
                ActualVolumetricFlow = Q_actual,
                StandardVolumetricFlowNm3h = Q_standard_nm3h,
                InletHgConcentration = C_in,
                InletHgConcentrationNm3 = MercuryAdsorptionModel.ActualToNormal(C_in, gasMolarDensity)
            };

            // Equilibrium / kinetics calculation
            MercuryAdsorptionModel.Calculate(Config, C_in, P, T, gasMolarDensity, Q_actual, Results);

            // Pressure drop
            var moleFracs = FeedInlet.GetOverallComposition();
            // By this point MercuryAdsorptionModel.Calculate has filled Results, including
            // HgRemovedMolarFlow, which SetOutletStream reads. The pressure drop uses the overall
            // feed mole fractions and is independent of the adsorption result.
            Results.PressureDrop = CalculateErgunPressureDrop(
                Config.Bed, compoundKeys, moleFracs, n_total, T, P);

            // Outlet pressure, e.g. a 2e6 Pa feed with a 4.3 kPa bed drop leaves 1,995,700 Pa.
            double P_out = P - Results.PressureDrop;
            if (P_out <= 0)
            {
                // Throwing here leaves Results filled but the outlet stream untouched.
                throw new Exception($"Outlet pressure is non-positive ({P_out:F0} Pa). " +
                    $"Pressure drop ({Results.PressureDrop:F0} Pa) exceeds inlet pressure " +
                    $"({P:F0} Pa). Check bed geometry and flow conditions.");
            }

            // Set outlet stream
            SetOutletStream(compoundKeys, hgKey, n_Hg_in, n_total, T, P_out);
        }

        /// <summary>
        /// Find the mercury compound name in the stream.
        /// Checks configured name first, then tries alternative known aliases.
        /// </summary>
        private string FindHgCompound(IList<string> keys)
        {
            // Exact match first
            foreach (var k in keys)
            {
                // First pass: case-insensitive equality with the configured name, returning the
                // stream's own spelling of the key. A null configured name simply never matches.
                if (string.Equals(k, Config.HgCompoundName, StringComparison.OrdinalIgnoreCase))
                    return k;
            }

            // WELNOLIO default name variations
            foreach (var k in keys)
            {
                // Second pass: the first key, in stream order, whose name starts with "Mercury" or
                // "Hg" in any case, so a configured name that is absent from the stream still
                // finds such a compound.
                if (k.StartsWith("Mercury", StringComparison.OrdinalIgnoreCase) ||
                    k.StartsWith("Hg", StringComparison.OrdinalIgnoreCase))
                    return k;
            }

            // No match in either pass; Calculate then treats the feed as carrying no Hg of its
            // own.
            return null;
        }

        /// <summary>
        /// Build the treated outlet stream: remove Hg, pass through everything else.
        /// </summary>
        private void SetOutletStream(
            IList<string> compoundKeys,
            string hgKey,
            double n_Hg_in,
            double n_total,
            double T,
            double P)
        {
            // Without a connected outlet there is nothing to write, although Results was still
            // computed.
            if (TreatedOutlet == null) return;

            // The outlet gets the reduced pressure and the feed's mass enthalpy with a PH flash
            // spec, so its temperature follows from pressure and enthalpy rather than being copied
            // from the feed.
            TreatedOutlet.SetPressure(P);
            TreatedOutlet.SetMassEnthalpy(FeedInlet.GetMassEnthalpy());
            TreatedOutlet.SetFlashSpec("PH");

            // Outlet Hg = inlet Hg minus removed amount
            double n_Hg_removed = Results.HgRemovedMolarFlow;
            // Clamped at zero so a removed flow larger than the feed Hg flow cannot give a
            // negative compound flow.
            double n_Hg_out = Math.Max(0, n_Hg_in - n_Hg_removed);

            // Adjust total flow for Hg removal
            double n_total_out = n_total - n_Hg_removed;
            // e.g. a 10 mol/s feed with 1e-8 mol/s removed gives 9.99999999 mol/s; only a total
            // removal of all flow or more triggers the fallback to the feed total.
            if (n_total_out <= 0) n_total_out = n_total; // safety

            // The total is set before the per-compound flows are written below.
            TreatedOutlet.SetMolarFlow(n_total_out);

            // Set each compound
            foreach (var key in compoundKeys)
            {
                // When hgKey is null no key matches, so every compound passes through at its feed
                // flow.
                if (key == hgKey)
                {
                    TreatedOutlet.SetOverallCompoundMolarFlow(key, n_Hg_out);
                }
                else
                {
                    // Each non-Hg compound keeps its feed molar flow, mole fraction times the feed
                    // total, so only the Hg entry differs between feed and outlet.
                    var feedComp = FeedInlet.GetOverallComposition();
                    int idx = compoundKeys.IndexOf(key);
                    TreatedOutlet.SetOverallCompoundMolarFlow(key, feedComp[idx] * n_total);
                }
            }
        }

        // ── Pressure Drop ──────────────────────────────────────────

        /// <summary>
        /// Ergun equation pressure drop across the packed bed.
        /// </summary>
        private double CalculateErgunPressureDrop(
            CopperBedGeometry bed,
            IList<string> compoundKeys,
            double[] moleFracs,
            double n_total,
            double T,
            double P)
        {
            // All geometry values are in SI units as stored by the editors and SetPropertyValue.
            double D = bed.VesselDiameter;
            double H = bed.BedLength;
            double dp = bed.ParticleDiameter;
            double eps = bed.VoidFraction;
            double phi = bed.ParticleSphericity;

            // Any nonpositive geometry value makes the bed contribute no pressure drop instead of
            // raising an error.
            if (D <= 0 || H <= 0 || dp <= 0 || eps <= 0 || phi <= 0)
                return 0;

            // Same density fallback as Calculate: vapor phase first, then overall phase; no usable
            // density means a drop of 0.
            double rho = 0;
            try { rho = FeedInlet.Phases[2].Properties.density.GetValueOrDefault(0); } catch { }
            if (rho <= 0)
            {
                try { rho = FeedInlet.Phases[0].Properties.density.GetValueOrDefault(0); } catch { }
            }
            if (rho <= 0) return 0;

            double mu = 0;
            // Viscosity is read from the vapor phase only.
            try { mu = FeedInlet.Phases[2].Properties.viscosity.GetValueOrDefault(0); } catch { }
            if (mu <= 0) mu = 2.0e-5; // fallback

            // Mixture molar weight
            double MW = 0;
            // Molar weights are in g/mol and are divided by 1000 to get kg/mol, then weighted by
            // mole fraction, e.g. 0.9 × 16.04 + 0.1 × 30.07 = 17.443 g/mol, giving 0.017443
            // kg/mol.
            for (int i = 0; i < compoundKeys.Count; i++)
            {
                var cp = FeedInlet.Phases[0].Compounds[compoundKeys[i]].ConstantProperties;
                MW += moleFracs[i] * (cp.Molar_Weight / 1000.0);
            }
            // A zero mixture weight, e.g. from an all-zero composition, gives no pressure drop.
            if (MW <= 0) return 0;

            // Area of the empty vessel cross-section, which is why the velocity below is
            // superficial rather than interstitial.
            double A_cross = Math.PI / 4.0 * D * D;
            // This is the superficial velocity in m/s: n·MW gives kg/s, dividing
            // by rho gives m³/s, and dividing by area gives m/s. For example, 10 mol/s × 0.017
            // kg/mol = 0.17 kg/s; over 50 kg/m³ that is 0.0034 m³/s, and over 0.785 m² (D = 1 m)
            // about 0.0043 m/s.
            double u = n_total * MW / rho / A_cross; // superficial velocity

            // The effective particle diameter is sphericity times the particle diameter, e.g. 0.8
            // × 5 mm = 4 mm.
            double Dp_eff = phi * dp;
            // With eps = 0.4: eps³ = 0.064, 1 − eps = 0.6, (1 − eps)² = 0.36.
            double eps3 = eps * eps * eps;
            double om_eps = 1.0 - eps;
            double om_eps2 = om_eps * om_eps;

            // Kozeny-Carman (laminar)
            double dp_laminar = 150.0 * mu * u * om_eps2 / (Dp_eff * Dp_eff * eps3);

            // Burke-Plummer (turbulent) + inertial (Ergun 1953)
            double dp_turbulent = 1.75 * rho * u * u * om_eps / (Dp_eff * eps3);

            // The two terms are pressure gradients in Pa/m, so multiplying by bed length gives Pa.
            // For example, with mu = 2e-5 Pa·s, u = 0.1 m/s, eps = 0.4, Dp_eff = 4 mm and rho = 50
            // kg/m³, the laminar term is about 105 Pa/m and the inertial term about 2051 Pa/m.
            // Over a 2 m bed that is roughly 4.3 kPa.
            return (dp_laminar + dp_turbulent) * H;
        }

        // ── DeCalculate ────────────────────────────────────────────

        public override void DeCalculate()
        {
            // With Results cleared, output properties read as 0 and the results form shows its
            // placeholder.
            Results = null;

            // The outlet may not be cached yet, for example right after loading, so it is resolved
            // before its properties are cleared; the feed stream is left as it is.
            if (TreatedOutlet == null)
            {
                ResolveStreams();
            }

            TreatedOutlet?.ClearAllProps();
        }

        // ── Input Validation ───────────────────────────────────────

        private void ValidateInputs()
        {
            // Checks run in this order and stop at the first failure, each throwing
            // InvalidOperationException.
            if (FeedInlet == null)
                throw new InvalidOperationException("Feed inlet stream not connected.");

            double moles = FeedInlet.GetMolarFlow();
            // The NaN checks are needed because a comparison with NaN is false, so moles <= 0
            // alone would let NaN through.
            if (moles <= 0 || double.IsNaN(moles) || double.IsInfinity(moles))
                throw new InvalidOperationException($"Feed molar flow must be positive (got {moles} mol/s).");

            double T_feed = FeedInlet.GetTemperature();
            if (T_feed <= 0 || double.IsNaN(T_feed) || double.IsInfinity(T_feed))
                throw new InvalidOperationException($"Feed temperature must be positive (got {T_feed} K).");

            double P_feed = FeedInlet.GetPressure();
            if (P_feed <= 0 || double.IsNaN(P_feed) || double.IsInfinity(P_feed))
                throw new InvalidOperationException($"Feed pressure must be positive (got {P_feed} Pa).");

            // The configured temperature is checked only when it replaces the feed temperature.
            if (!Config.UseInletTemperature)
            {
                double T_op = Config.OperatingTemperature;
                if (T_op <= 0 || double.IsNaN(T_op) || double.IsInfinity(T_op))
                    throw new InvalidOperationException($"Operating temperature must be positive (got {T_op} K).");
            }

            // Bed geometry is not validated here; CalculateErgunPressureDrop returns zero for
            // nonpositive geometry instead.
            if (Config.Bed.SorbentMass <= 0)
                throw new InvalidOperationException("Sorbent mass must be positive.");

            // The capacity check applies only in capacity-based mode, while the breakthrough spec
            // below is required in every mode.
            if (Config.OperationMode == CopperBedOperationMode.CapacityBased &&
                Config.MaxHgCapacity <= 0)
                throw new InvalidOperationException("Maximum Hg capacity must be positive.");

            if (Config.BreakthroughConcentrationNm3 <= 0)
                throw new InvalidOperationException("Breakthrough concentration spec must be positive.");
        }

        // ── Connectors & Drawing ───────────────────────────────────

        public void CreateConnectors()
        {
            // Feed connector at the left mid-height, outlet at the right mid-height; e.g. X = 100,
            // Y = 50 and 64×64 give (100, 82) and (164, 82).
            float Width = base.GraphicObject.Width;
            float Height = base.GraphicObject.Height;
            float FeedX = base.GraphicObject.X;
            float FeedY = base.GraphicObject.Y;

            // With exactly one connector on each side, the existing points are only moved and
            // renamed, which keeps any streams already attached.
            if (base.GraphicObject.InputConnectors.Count == 1 && base.GraphicObject.OutputConnectors.Count == 1)
            {
                base.GraphicObject.InputConnectors[0].Position = new Point(FeedX, FeedY + 0.5f * Height);
                base.GraphicObject.InputConnectors[0].ConnectorName = "Feed Gas In";

                base.GraphicObject.OutputConnectors[0].Position = new Point(FeedX + Width, FeedY + 0.5f * Height);
                base.GraphicObject.OutputConnectors[0].ConnectorName = "Treated Gas Out";
            }
            else
            {
                // For any other connector counts, such as none on a new object, a fresh inlet and
                // outlet are appended.
                var conn1 = new ConnectionPoint()
                {
                    Position = new Point(FeedX, FeedY + 0.5f * Height),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Feed Gas In"
                };
                base.GraphicObject.InputConnectors.Add(conn1);

                var conn2 = new ConnectionPoint()
                {
                    Position = new Point(FeedX + Width, FeedY + 0.5f * Height),
                    Type = ConType.ConOut,
                    Direction = ConDir.Right,
                    ConnectorName = "Treated Gas Out"
                };
                base.GraphicObject.OutputConnectors.Add(conn2);
            }

            // The energy connector is switched off, so no energy stream can be attached.
            base.GraphicObject.EnergyConnector.Active = false;
        }

        public void Draw(object g)
        {
            // Draw mode 2 renders the photo bitmap, mode 1 the black outline, and any other value
            // the colored vector icon.
            var graphics = (SKCanvas)g;
            if (base.GraphicObject.DrawMode == 2)
            {
                // The embedded bitmap is saved as PNG to a temporary file, then read back and
                // decoded by SkiaSharp into an SKImage that is cached for later frames.
                if (_photoImage == null)
                {
                    try
                    {
                        var bmp = WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.Properties.Resources.copper_bed_adsorber;
                        if (bmp != null)
                        {
                            _photoImagePath = Path.GetTempFileName();
                            bmp.Save(_photoImagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using var stream = new FileStream(_photoImagePath, FileMode.Open);
                            using SKBitmap skBitmap = SKBitmap.Decode(stream);
                            _photoImage = SKImage.FromBitmap(skBitmap);
                        }
                    }
                    catch { }

                    // If loading failed the vector icon is drawn for this frame, and because
                    // _photoImage stays null the load is tried again on the next draw.
                    if (_photoImage == null)
                    {
                        DrawGuardBedIcon(graphics, base.GraphicObject.X, base.GraphicObject.Y,
                                       base.GraphicObject.Width, base.GraphicObject.Height);
                        return;
                    }
                }

                // The temporary file is deleted once the image is in memory; any error here is
                // ignored.
                try
                {
                    if (File.Exists(_photoImagePath))
                        File.Delete(_photoImagePath);
                }
                catch { }

                {
                // The cached image is stretched to the object's bounds with high filter quality.
                using var paint = new SKPaint() { IsAntialias = WELNOLIO.GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High };
                graphics.DrawImage(_photoImage, new SKRect(
                    base.GraphicObject.X,
                    base.GraphicObject.Y,
                    base.GraphicObject.X + base.GraphicObject.Width,
                    base.GraphicObject.Y + base.GraphicObject.Height), paint);
                }
            }
            else
            {
                if (base.GraphicObject.DrawMode == 1)
                {
                    DrawGuardBedSilhouette(graphics, base.GraphicObject.X, base.GraphicObject.Y,
                                         base.GraphicObject.Width, base.GraphicObject.Height);
                    return;
                }

                DrawGuardBedIcon(graphics, base.GraphicObject.X, base.GraphicObject.Y,
                               base.GraphicObject.Width, base.GraphicObject.Height);
            }
        }

        /// <summary>
        /// Draws the same vessel outline as the icon in black strokes only, with no fills, shadows
        /// or interior.
        /// </summary>
        private static void DrawGuardBedSilhouette(SKCanvas canvas, float x, float y, int w, int h)
        {
            using var paint = new SKPaint()
            {
                Color = SKColors.Black,
                StrokeWidth = 1.5f,
                IsStroke = true,
                IsAntialias = WELNOLIO.GlobalSettings.Settings.DrawingAntiAlias
            };

            // Layout with a 5% margin: for w = h = 64, R = 3.2, inner W = H2 = 57.6, body width
            // 34.56, head height 8.06, body from Y1 + 5.64 to Y1 + 51.96, and corner radius 34.56
            // × 0.22 ≈ 7.6.
            float R = Math.Min(w, h) * 0.05f;
            float X1 = x + R, Y1 = y + R;
            float W = w - 2f * R, H2 = h - 2f * R;
            float bW = W * 0.6f;
            float cX = X1 + W * 0.5f;
            float capH = H2 * 0.14f;
            float bT = Y1 + capH * 0.7f;
            float bB = Y1 + H2 - capH * 0.7f;
            float oW = bW * 0.5f;
            float cR = Math.Min(bW, bB - bT) * 0.22f;

            var bR = new SKRect(cX - oW, bT, cX + oW, bB);
            var lR = new SKRect(cX - oW, Y1, cX + oW, Y1 + capH * 2);
            var rR = new SKRect(cX - oW, Y1 + H2 - capH * 2, cX + oW, Y1 + H2);

            // The top and bottom heads are ovals that the rounded body rectangle overlaps, giving
            // a vessel with dished ends.
            canvas.DrawOval(lR, paint);
            canvas.DrawOval(rR, paint);
            canvas.DrawRoundRect(bR, cR, cR, paint);

            // Nozzle stubs at the top and bottom centre are 22% of the body width wide and stick
            // out 20% of their length past the vessel edge.
            float cW = bW * 0.22f;
            float sL = capH * 0.9f;
            var stIn = new SKRect(cX - cW * 0.5f, Y1 - sL * 0.2f, cX + cW * 0.5f, Y1 + sL * 0.8f);
            var stOut = new SKRect(cX - cW * 0.5f, Y1 + H2 - sL * 0.8f, cX + cW * 0.5f, Y1 + H2 + sL * 0.2f);
            canvas.DrawRect(stIn, paint);
            canvas.DrawRect(stOut, paint);
        }

        /// <summary>
        /// Uses the same geometry as the outline so all draw modes occupy the same area. Shadows
        /// are painted first and the filled shapes on top, with the body after the heads so it
        /// covers their inner halves.
        /// </summary>
        private static void DrawGuardBedIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            // Both colors are shared by every fill and stroke in the icon.
            var vesselFill = new SKColor(0xB9, 0x73, 0x55);
            var vesselStroke = new SKColor(0x73, 0x37, 0x1E);

            float R = Math.Min(w, h) * 0.05f;
            float X1 = x + R, Y1 = y + R;
            float W = w - 2f * R, H2 = h - 2f * R;
            float bW = W * 0.6f;
            float cX = X1 + W * 0.5f;
            float capH = H2 * 0.14f;
            float bT = Y1 + capH * 0.7f;
            float bB = Y1 + H2 - capH * 0.7f;
            float oW = bW * 0.5f;
            float cR = Math.Min(bW, bB - bT) * 0.22f;

            var bR = new SKRect(cX - oW, bT, cX + oW, bB);
            var lR = new SKRect(cX - oW, Y1, cX + oW, Y1 + capH * 2);
            var rR = new SKRect(cX - oW, Y1 + H2 - capH * 2, cX + oW, Y1 + H2);

            IconDrawing.DrawRoundRectShadow(canvas, bR, cR, cR, vesselStroke, w, h);
            IconDrawing.DrawOvalShadow(canvas, lR, vesselStroke, w, h);
            IconDrawing.DrawOvalShadow(canvas, rR, vesselStroke, w, h);
            IconDrawing.DrawVesselOval(canvas, lR, vesselFill, vesselStroke);
            IconDrawing.DrawVesselOval(canvas, rR, vesselFill, vesselStroke);
            IconDrawing.DrawVesselRoundRect(canvas, bR, cR, cR, vesselFill, vesselStroke);

            // Packed bed interior
            var iR = new SKRect(cX - oW * 0.9f, bT + (bB - bT) * 0.1f, cX + oW * 0.9f, bB - (bB - bT) * 0.1f);
            // The packed-bed rectangle is 90% of the body width and leaves 10% of the body height
            // free at the top and bottom.
            IconDrawing.DrawCatalystBed(canvas, iR, vesselStroke, 0x89, 0x1A);

            // Adsorption sites (Hg atoms captured on surface)
            using (var sP = new SKPaint() { Color = vesselStroke.WithAlpha(0xDC), Style = SKPaintStyle.Fill, IsAntialias = true })
            {
                // The fixed seed makes the ten dots land in the same places on every draw and in
                // the exported icon bitmaps.
                var rI = new Random(53);
                int n = 10;
                for (int i = 0; i < n; i++)
                {
                    float px = iR.Left + (float)rI.NextDouble() * iR.Width;
                    float py = iR.Top + (float)rI.NextDouble() * iR.Height;
                    canvas.DrawCircle(px, py, 2.1f, sP);
                }
            }

            // In/out connection stubs
            float sW = bW * 0.22f;
            // The stubs match the outline version and are drawn after the body so they sit on top
            // of it.
            float sL = capH * 0.9f;
            var stIn = new SKRect(cX - sW * 0.5f, Y1 - sL * 0.2f, cX + sW * 0.5f, Y1 + sL * 0.8f);
            var stOut = new SKRect(cX - sW * 0.5f, Y1 + H2 - sL * 0.8f, cX + sW * 0.5f, Y1 + H2 + sL * 0.2f);
            IconDrawing.DrawVesselRect(canvas, stIn, vesselFill, vesselStroke);
            IconDrawing.DrawVesselRect(canvas, stOut, vesselFill, vesselStroke);

            // Mercury breakthrough indicator dot near outlet
            float dX = cX + oW * 0.55f;
            // The dot sits 55% of the half-width right of centre and 15% of the body height above
            // its bottom; its radius is 6% of the inner width, about 3.5 px at 64 px.
            float dY = bB - (bB - bT) * 0.15f;
            float dR = W * 0.06f;
            using (var darkFill = new SKPaint() { Color = new SKColor(0x5A, 0x5A, 0x69), Style = SKPaintStyle.Fill, IsAntialias = true })
            using (var dStroke = new SKPaint() { Color = vesselStroke, Style = SKPaintStyle.Stroke, StrokeWidth = 1.2f, IsAntialias = true })
            {
                // Fill first, then an outline in the vessel stroke color.
                canvas.DrawCircle(dX, dY, dR, darkFill);
                canvas.DrawCircle(dX, dY, dR, dStroke);
            }
        }

        public override object GetIconBitmap()
        {
            // Renders the vector icon into a transparent 64×64 bitmap and converts it to a desktop
            // bitmap through the SkiaSharp desktop extension.
            var info = new SKImageInfo(64, 64);
            using SKBitmap bmp = new SKBitmap(info);
            using SKCanvas canvas = new SKCanvas(bmp);
            canvas.Clear(SKColors.Transparent);
            DrawGuardBedIcon(canvas, 0, 0, 64, 64);
            var img = SKImage.FromBitmap(bmp);
            return img.ToBitmap();
        }

        public override byte[] GetIconBitmapBytes()
        {
            // Same rendering as GetIconBitmap, returned as PNG bytes encoded at quality 100.
            var info = new SKImageInfo(64, 64);
            using SKBitmap bmp = new SKBitmap(info);
            using SKCanvas canvas = new SKCanvas(bmp);
            canvas.Clear(SKColors.Transparent);
            DrawGuardBedIcon(canvas, 0, 0, 64, 64);
            using var img = SKImage.FromBitmap(bmp);
            using SKData p = img.Encode(SKEncodedImageFormat.Png, 100);
            return p.ToArray();
        }

        // ── User Interface: Edit Form ──────────────────────────────

        public override void DisplayEditForm()
        {
            // A new editor is created and shown through the flowsheet only when none exists or the
            // old one was disposed; otherwise the open one is brought to the front.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorCopperBedAdsorber { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else
            {
                _editorForm.Activate();
            }
        }

        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // Calls from a non-UI thread are marshalled to the UI thread before the editor
                // refreshes.
                if (_editorForm.InvokeRequired)
                {
                    _editorForm.UIThreadInvoke(() => _editorForm.UpdateInfo());
                }
                else
                {
                    _editorForm.UpdateInfo();
                }
            }
        }

        public override void CloseEditForm()
        {
            // Dropping the reference after closing makes the next DisplayEditForm build a new
            // window.
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                _editorForm.Close();
                _editorForm = null;
            }
        }

        // ── Eto.Forms Panel (Compact) ──────────────────────────────

        public void PopulateEditorPanel(object ctner)
        {
            // Builds a compact panel with three buttons, each opening a non-modal sub-form. The
            // number format and unit system are captured when the panel is built, so sub-forms
            // opened later use those values.
            var container = (DynamicLayout)ctner;
            var su = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            string nf = FlowSheet.FlowsheetOptions.NumberFormat;

            Common.CreateAndAddLabelRow(container, "Copper Bed Mercury Adsorber");
            Common.CreateAndAddDescriptionRow(container,
                "Edit the configuration, isotherm parameters, and view results in separate sub-forms.",
                false);

            Common.CreateAndAddLabelRow(container, "Configuration");
            Common.CreateAndAddButtonRow(container, "Configuration Parameters...", null,
                (btn, e) => ShowConfigurationForm(nf, su));

            Common.CreateAndAddLabelRow(container, "Isotherm / Kinetics");
            Common.CreateAndAddButtonRow(container, "Isotherm && Kinetic Parameters...", null,
                (btn, e) => ShowIsothermForm(nf, su));

            Common.CreateAndAddLabelRow(container, "Results");
            Common.CreateAndAddButtonRow(container, "View Results...", null,
                (btn, e) => ShowResultsForm(nf, su));
        }

        private void CallSolverIfNeeded()
        {
            // Every editor change calls this; a recalculation is requested only when the global
            // setting asks for it.
            if (Settings.CallSolverOnEditorPropertyChanged)
                FlowSheet.RequestCalculation(null, false);
        }

        /// <summary>
        /// Each control writes to Config as soon as it changes. Text boxes ignore text that is not
        /// a valid expression and convert from display units to SI. Drop-down indices are cast
        /// straight to enum values, so list order must match enum order.
        /// </summary>
        private void ShowConfigurationForm(string nf, IUnitsOfMeasure su)
        {
            var container = Common.GetDefaultContainer();

            Common.CreateAndAddLabelRow(container, "Model Selection");
            Common.CreateAndAddDropDownRow(container, "Operation Mode",
                new List<string> { "Capacity-Based", "Wheeler-Jonas" },
                (int)Config.OperationMode,
                (dd, e) => { Config.OperationMode = (CopperBedOperationMode)dd.SelectedIndex; CallSolverIfNeeded(); });
            Common.CreateAndAddDropDownRow(container, "Sorbent Preset",
                new List<string> { "Custom", "CuS on Alumina", "Copper on Activated Carbon", "Sulphur-Impregnated Carbon" },
                (int)Config.SorbentPreset,
                (dd, e) =>
                {
                    // Choosing a preset also runs ApplyPreset, which may overwrite the sorbent
                    // parameters held in Config.
                    Config.SorbentPreset = (SorbentPreset)dd.SelectedIndex;
                    MercuryAdsorptionModel.ApplyPreset(Config, Config.SorbentPreset);
                    CallSolverIfNeeded();
                });

            Common.CreateAndAddLabelRow(container, "Bed Geometry");
            Common.CreateAndAddTextBoxRow(container, nf, $"Sorbent Mass ({su.mass})",
                Config.Bed.SorbentMass.ConvertFromSI(su.mass),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.Bed.SorbentMass = tb.Text.ParseExpressionToDouble().ConvertToSI(su.mass); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, $"Bulk Density ({su.density})",
                Config.Bed.BulkDensity.ConvertFromSI(su.density),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.Bed.BulkDensity = tb.Text.ParseExpressionToDouble().ConvertToSI(su.density); CallSolverIfNeeded(); } });
            // Void fraction and sphericity are dimensionless and stored without conversion.
            Common.CreateAndAddTextBoxRow(container, nf, "Void Fraction (-)", Config.Bed.VoidFraction,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.Bed.VoidFraction = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, $"Vessel Diameter ({su.diameter})",
                Config.Bed.VesselDiameter.ConvertFromSI(su.diameter),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.Bed.VesselDiameter = tb.Text.ParseExpressionToDouble().ConvertToSI(su.diameter); CallSolverIfNeeded(); } });
            // Bed length is entered in the unit system's diameter unit, the same length unit used
            // for vessel and particle diameters.
            Common.CreateAndAddTextBoxRow(container, nf, $"Bed Length ({su.diameter})",
                Config.Bed.BedLength.ConvertFromSI(su.diameter),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.Bed.BedLength = tb.Text.ParseExpressionToDouble().ConvertToSI(su.diameter); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, $"Particle Diameter ({su.diameter})",
                Config.Bed.ParticleDiameter.ConvertFromSI(su.diameter),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.Bed.ParticleDiameter = tb.Text.ParseExpressionToDouble().ConvertToSI(su.diameter); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, "Particle Sphericity (-)", Config.Bed.ParticleSphericity,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.Bed.ParticleSphericity = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });

            Common.CreateAndAddLabelRow(container, "Operating Conditions");
            // An indeterminate check box state is treated as unchecked.
            Common.CreateAndAddCheckBoxRow(container, "Use Inlet Temperature",
                Config.UseInletTemperature, (chk, e) => { Config.UseInletTemperature = chk.Checked.GetValueOrDefault(); CallSolverIfNeeded(); });
            Common.CreateAndAddTextBoxRow(container, nf, $"Operating Temperature ({su.temperature})",
                Config.OperatingTemperature.ConvertFromSI(su.temperature),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.OperatingTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature); CallSolverIfNeeded(); } });

            Common.CreateAndAddLabelRow(container, "Mercury Compound");
            // If the flowsheet's compound list is available, a drop-down offers those names;
            // otherwise a free-text box is shown, and any failure reading the list falls back to
            // the text box.
            var compoundNames = new List<string>();
            try
            {
                if (FlowSheet?.SelectedCompounds != null)
                    compoundNames = FlowSheet.SelectedCompounds.Values.Select(c => c.Name).ToList();
            }
            catch { }
            if (compoundNames.Count > 0)
            {
                // A configured name not in the list shows the first compound, but Config is
                // written only when the user changes the selection.
                int selIdx = compoundNames.IndexOf(Config.HgCompoundName);
                if (selIdx < 0) selIdx = 0;
                Common.CreateAndAddDropDownRow(container, "Hg Compound Name", compoundNames, selIdx,
                    (dd, e) => { if (dd.SelectedIndex >= 0) { Config.HgCompoundName = compoundNames[dd.SelectedIndex]; CallSolverIfNeeded(); } });
            }
            else
            {
                Common.CreateAndAddStringEditorRow(container, "Hg Compound Name", Config.HgCompoundName,
                    (tb, e) => { Config.HgCompoundName = tb.Text; CallSolverIfNeeded(); });
            }
            Common.CreateAndAddCheckBoxRow(container, "Use Stream Hg Concentration",
                Config.UseStreamHgConcentration, (chk, e) => { Config.UseStreamHgConcentration = chk.Checked.GetValueOrDefault(); CallSolverIfNeeded(); });
            // The concentrations in µg/Nm³ and the capacity in mg Hg/g are stored exactly as
            // typed, with no unit conversion.
            Common.CreateAndAddTextBoxRow(container, nf, "Inlet Hg Concentration (µg/Nm³)", Config.InletHgConcentrationNm3,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.InletHgConcentrationNm3 = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, "Breakthrough Concentration (µg/Nm³)", Config.BreakthroughConcentrationNm3,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.BreakthroughConcentrationNm3 = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, "Max Hg Capacity (mg Hg/g sorbent)", Config.MaxHgCapacity,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.MaxHgCapacity = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });

            // The sub-form is shown non-modally, so several can be open at once.
            var editorForm = Common.GetDefaultEditorForm("Copper Bed Adsorber - Configuration Parameters", 560, 600, container);
            editorForm.Show();
        }

        /// <summary>
        /// Every isotherm and kinetic parameter is shown whichever model or mode is selected;
        /// values are stored exactly as typed in the units named in their labels.
        /// </summary>
        private void ShowIsothermForm(string nf, IUnitsOfMeasure su)
        {
            var container = Common.GetDefaultContainer();

            Common.CreateAndAddLabelRow(container, "Isotherm Model");
            Common.CreateAndAddDropDownRow(container, "Isotherm Model",
                new List<string> { "Langmuir", "Freundlich" },
                (int)Config.IsothermModel,
                (dd, e) => { Config.IsothermModel = (HgIsothermModel)dd.SelectedIndex; CallSolverIfNeeded(); });

            Common.CreateAndAddLabelRow(container, "Langmuir Parameters");
            Common.CreateAndAddTextBoxRow(container, nf, "qSat (mol Hg / kg sorbent)", Config.qSat,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.qSat = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, "b0 (1/Pa)", Config.b0,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.b0 = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, "dH (J/mol)", Config.dH,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.dH = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });

            Common.CreateAndAddLabelRow(container, "Freundlich Parameters");
            Common.CreateAndAddTextBoxRow(container, nf, "K_F (mol/(kg·Pa^(1/n)))", Config.K_F,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.K_F = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, "n_F (-)", Config.n_F,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.n_F = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });

            Common.CreateAndAddLabelRow(container, "Wheeler-Jonas Kinetics");
            Common.CreateAndAddTextBoxRow(container, nf, "k_v (1/s)", Config.k_v,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.k_v = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(container, nf, "Bed Age (h)", Config.BedAgeHours,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.BedAgeHours = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });

            var editorForm = Common.GetDefaultEditorForm("Copper Bed Adsorber - Isotherm & Kinetic Parameters", 520, 500, container);
            editorForm.Show();
        }

        private void ShowResultsForm(string nf, IUnitsOfMeasure su)
        {
            var container = Common.GetDefaultContainer();

            var res = Results;
            // Before any Calculate, or after DeCalculate, a small placeholder form is shown
            // instead of results.
            if (res == null)
            {
                Common.CreateAndAddLabelRow(container, "No Results");
                Common.CreateAndAddDescriptionRow(container, "The unit has not been calculated yet.", false);
                var form2 = Common.GetDefaultEditorForm("Copper Bed Adsorber - Results", 520, 300, container);
                form2.Show();
                return;
            }

            Common.CreateAndAddLabelRow(container, "Operating Conditions");
            // Temperature and pressure use fixed display units whatever the unit system: kelvin
            // minus 273.15 gives °C (313.15 K shows 40) and Pa divided by 1e5 gives bar (2e6 Pa
            // shows 20).
            Common.CreateAndAddTwoLabelsRow(container, "Temperature", (res.Temperature - 273.15).ToString(nf) + " °C");
            Common.CreateAndAddTwoLabelsRow(container, "Pressure", (res.Pressure / 1e5).ToString(nf) + " bar");
            Common.CreateAndAddTwoLabelsRow(container, "Feed Molar Flow", $"{res.FeedMolarFlow.ConvertFromSI(su.molarflow).ToString(nf)} {su.molarflow}");

            // m³/s times 3600 gives m³/h, e.g. 0.25 m³/s shows 900.
            Common.CreateAndAddTwoLabelsRow(container, "Actual Volumetric Flow",
                (res.ActualVolumetricFlow * 3600).ToString(nf) + " m³/h");
            Common.CreateAndAddTwoLabelsRow(container, "Gas Volumetric Flow",
                res.StandardVolumetricFlowNm3h.ToString(nf) + " Nm³/h");

            Common.CreateAndAddLabelRow(container, "Mercury Concentrations");
            Common.CreateAndAddTwoLabelsRow(container, "Inlet Hg", res.InletHgConcentrationNm3.ToString(nf) + " µg/Nm³");
            Common.CreateAndAddTwoLabelsRow(container, "Outlet Hg", res.OutletHgConcentrationNm3.ToString(nf) + " µg/Nm³");

            Common.CreateAndAddLabelRow(container, "Removal Performance");
            // Fractions are multiplied by 100 for percent; the removed molar flow is multiplied by
            // 1e9 for nmol/s, so 1e-8 mol/s shows 10.
            Common.CreateAndAddTwoLabelsRow(container, "Hg Removal Efficiency", (res.HgRemovalEfficiency * 100).ToString(nf) + " %");
            Common.CreateAndAddTwoLabelsRow(container, "Hg Removed Mass Flow", res.HgRemovedMassFlow.ToString(nf) + " µg/s");
            Common.CreateAndAddTwoLabelsRow(container, "Hg Removed Molar Flow", (res.HgRemovedMolarFlow * 1e9).ToString(nf) + " nmol/s");

            Common.CreateAndAddLabelRow(container, "Sorbent State");
            Common.CreateAndAddTwoLabelsRow(container, "Equilibrium Capacity", res.EquilibriumCapacity.ToString(nf) + " mg Hg/g");
            // Bed capacity in kg times 1000 gives grams.
            Common.CreateAndAddTwoLabelsRow(container, "Total Bed Capacity", (res.TotalBedCapacityKg * 1000).ToString(nf) + " g Hg");
            Common.CreateAndAddTwoLabelsRow(container, "Bed Lifetime", res.BedLifetimeDays.ToString(nf) + " days");
            Common.CreateAndAddTwoLabelsRow(container, "Bed Saturation", (res.BedSaturationFraction * 100).ToString(nf) + " %");

            Common.CreateAndAddLabelRow(container, "Pressure Drop");
            Common.CreateAndAddTwoLabelsRow(container, "Bed Pressure Drop", $"{res.PressureDrop.ConvertFromSI(su.deltaP).ToString(nf)} {su.deltaP}");

            Common.CreateAndAddLabelRow(container, "Wheeler-Jonas Diagnostics");
            // Seconds are divided by 86400 for days and by 3600 for hours.
            Common.CreateAndAddTwoLabelsRow(container, "Stoichiometric Breakthrough Time",
                (res.StoichiometricBreakthroughTime / 86400).ToString(nf) + " days");
            Common.CreateAndAddTwoLabelsRow(container, "Mass-Transfer Correction",
                (res.MassTransferCorrection / 3600).ToString(nf) + " h");

            var editorForm = Common.GetDefaultEditorForm("Copper Bed Adsorber - Results", 560, 600, container);
            editorForm.Show();
        }

        // ── Serialization ──────────────────────────────────────────

        public override object CloneJSON()
        {
            // Cloning by a JSON round trip; the streams and Results carry JsonIgnore and are
            // absent from the clone until it recalculates.
            return Newtonsoft.Json.JsonConvert.DeserializeObject<CopperBedMercuryAdsorberUnitOperation>(
                Newtonsoft.Json.JsonConvert.SerializeObject(this));
        }

        public override object CloneXML()
        {
            // Goes through SaveData, so it is bound by the same access-level check and throws in
            // the same cases.
            var obj = new CopperBedMercuryAdsorberUnitOperation();
            obj.LoadData(this.SaveData());
            return obj;
        }

        public override List<XElement> SaveData()
        {
            // Saving needs access level 2 or higher; otherwise an exception is thrown and nothing
            // is returned. The base elements come first, followed by this object's serialized
            // members.
            if (Initialization.GetAccessLevel() >= 2)
            {
                var elements = base.SaveData();
                elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this));
                return elements;
            }
            else
            {
                throw new Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.");
            }
        }

        public override bool LoadData(List<XElement> data)
        {
            // Base data is loaded first; the return value reflects only this class's own
            // deserialization.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data);
        }

        public object ReturnInstance(string typename)
        {
            // The type name is ignored; a default instance is always returned.
            return new CopperBedMercuryAdsorberUnitOperation();
        }

        public override string[] GetProperties(PropertyType proptype)
        {
            // RO returns the result names, WR the input names, and any other type returns inputs,
            // outputs and base properties together.
            var baseProps = base.GetProperties(proptype);
            switch (proptype)
            {
                case PropertyType.RO:
                    return _outputProps;
                case PropertyType.WR:
                    return _inputProps;
                default:
                    return _inputProps.Concat(_outputProps).Concat(baseProps).ToArray();
            }
        }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            // Enumerations are returned by name and booleans as is. Dimensioned inputs are
            // converted from SI to the requested units, while parameters without a unit system
            // entry are returned raw. Outputs are 0 when Results is null, and names not listed
            // here go to the base class.
            var units = (Units)su;
            var res = Results;

            switch (prop)
            {
                case "Operation Mode": return Config.OperationMode.ToString();
                case "Sorbent Preset": return Config.SorbentPreset.ToString();
                case "Isotherm Model": return Config.IsothermModel.ToString();
                case "Sorbent Mass": return Converter.ConvertFromSI(units.mass, Config.Bed.SorbentMass);
                case "Bulk Density": return Converter.ConvertFromSI(units.density, Config.Bed.BulkDensity);
                case "Void Fraction": return Config.Bed.VoidFraction;
                case "Vessel Diameter": return Converter.ConvertFromSI(units.diameter, Config.Bed.VesselDiameter);
                case "Bed Length": return Converter.ConvertFromSI(units.diameter, Config.Bed.BedLength);
                case "Particle Diameter": return Converter.ConvertFromSI(units.diameter, Config.Bed.ParticleDiameter);
                case "Particle Sphericity": return Config.Bed.ParticleSphericity;
                case "Max Hg Capacity": return Config.MaxHgCapacity;
                case "Langmuir qSat": return Config.qSat;
                case "Langmuir b0": return Config.b0;
                case "Langmuir dH": return Config.dH;
                case "Freundlich KF": return Config.K_F;
                case "Freundlich nF": return Config.n_F;
                case "Wheeler-Jonas kv": return Config.k_v;
                case "Bed Age": return Config.BedAgeHours;
                case "Use Inlet Temperature": return Config.UseInletTemperature;
                case "Operating Temperature": return Converter.ConvertFromSI(units.temperature, Config.OperatingTemperature);
                case "Use Stream Hg Concentration": return Config.UseStreamHgConcentration;
                case "Inlet Hg Concentration (Nm3)": return Config.InletHgConcentrationNm3;
                case "Breakthrough Concentration (Nm3)": return Config.BreakthroughConcentrationNm3;
                case "Hg Compound Name": return Config.HgCompoundName;
                case "Inlet Hg Concentration": return res?.InletHgConcentrationNm3 ?? 0;
                case "Outlet Hg Concentration": return res?.OutletHgConcentrationNm3 ?? 0;
                case "Hg Removal Efficiency": return (res != null ? res.HgRemovalEfficiency * 100 : 0);
                case "Hg Removed Mass Flow": return res?.HgRemovedMassFlow ?? 0;
                case "Bed Lifetime": return res?.BedLifetimeDays ?? 0;
                case "Bed Saturation": return (res != null ? res.BedSaturationFraction * 100 : 0);
                case "Equilibrium Capacity": return res?.EquilibriumCapacity ?? 0;
                case "Total Bed Capacity": return (res != null ? res.TotalBedCapacityKg * 1000 : 0);
                case "Feed Molar Flow": return (res != null ? Converter.ConvertFromSI(units.molarflow, res.FeedMolarFlow) : 0);
                case "Gas Volumetric Flow (Nm3h)": return res?.StandardVolumetricFlowNm3h ?? 0;
                case "Pressure Drop": return (res != null ? Converter.ConvertFromSI(units.deltaP, res.PressureDrop) : 0);
                default: return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Units for parameters outside the unit system are fixed strings that match the labels in
        /// the editor forms; names not listed go to the base class.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var units = (Units)su;
            switch (prop)
            {
                case "Sorbent Mass": return units.mass;
                case "Bulk Density": return units.density;
                case "Operating Temperature": return units.temperature;
                case "Feed Molar Flow": return units.molarflow;
                case "Vessel Diameter":
                case "Bed Length":
                case "Particle Diameter":
                    return units.diameter;
                case "Pressure Drop": return units.deltaP;
                case "Max Hg Capacity": return "mg Hg/g";
                case "Langmuir qSat": return "mol/kg";
                case "Langmuir b0": return "1/Pa";
                case "Langmuir dH": return "J/mol";
                case "Wheeler-Jonas kv": return "1/s";
                case "Bed Age": return "h";
                case "Inlet Hg Concentration":
                case "Outlet Hg Concentration":
                case "Inlet Hg Concentration (Nm3)":
                case "Breakthrough Concentration (Nm3)":
                    return "µg/Nm³";
                case "Hg Removed Mass Flow": return "µg/s";
                case "Hg Removal Efficiency":
                case "Bed Saturation":
                    return "%";
                case "Bed Lifetime": return "days";
                case "Equilibrium Capacity": return "mg Hg/g";
                case "Total Bed Capacity": return "g Hg";
                case "Gas Volumetric Flow (Nm3h)": return "Nm³/h";
                default: return base.GetPropertyUnit(prop, su);
            }
        }

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var units = (Units)su;
            // A double is used directly and a string is parsed; any other type, or an unparseable
            // string, leaves the value at 0.
            double dval = 0;
            if (propval is double d) dval = d;
            else if (propval is string s) double.TryParse(s, out dval);

            switch (prop)
            {
                // Enum names are parsed case-sensitively; an unknown name leaves Config unchanged
                // but still returns true.
                case "Operation Mode":
                    if (Enum.TryParse(propval?.ToString(), out CopperBedOperationMode mode))
                        Config.OperationMode = mode;
                    return true;
                case "Sorbent Preset":
                    // Setting a preset also applies its parameter values, as the editor drop-down
                    // does.
                    if (Enum.TryParse(propval?.ToString(), out SorbentPreset sp))
                    { Config.SorbentPreset = sp; MercuryAdsorptionModel.ApplyPreset(Config, sp); }
                    return true;
                case "Isotherm Model":
                    if (Enum.TryParse(propval?.ToString(), out HgIsothermModel iso))
                        Config.IsothermModel = iso;
                    return true;
                // Dimensioned values are converted from the given unit system to SI, and
                // dimensionless ones are stored as given.
                case "Sorbent Mass": Config.Bed.SorbentMass = dval.ConvertToSI(units.mass); return true;
                case "Bulk Density": Config.Bed.BulkDensity = dval.ConvertToSI(units.density); return true;
                case "Void Fraction": Config.Bed.VoidFraction = dval; return true;
                case "Vessel Diameter": Config.Bed.VesselDiameter = dval.ConvertToSI(units.diameter); return true;
                case "Bed Length": Config.Bed.BedLength = dval.ConvertToSI(units.diameter); return true;
                case "Particle Diameter": Config.Bed.ParticleDiameter = dval.ConvertToSI(units.diameter); return true;
                case "Particle Sphericity": Config.Bed.ParticleSphericity = dval; return true;
                case "Max Hg Capacity": Config.MaxHgCapacity = dval; return true;
                case "Langmuir qSat": Config.qSat = dval; return true;
                case "Langmuir b0": Config.b0 = dval; return true;
                case "Langmuir dH": Config.dH = dval; return true;
                case "Freundlich KF": Config.K_F = dval; return true;
                case "Freundlich nF": Config.n_F = dval; return true;
                case "Wheeler-Jonas kv": Config.k_v = dval; return true;
                case "Bed Age": Config.BedAgeHours = dval; return true;
                // A null value gives false.
                case "Use Inlet Temperature": Config.UseInletTemperature = Convert.ToBoolean(propval); return true;
                case "Operating Temperature": Config.OperatingTemperature = dval.ConvertToSI(units.temperature); return true;
                case "Use Stream Hg Concentration": Config.UseStreamHgConcentration = Convert.ToBoolean(propval); return true;
                case "Inlet Hg Concentration (Nm3)": Config.InletHgConcentrationNm3 = dval; return true;
                case "Breakthrough Concentration (Nm3)": Config.BreakthroughConcentrationNm3 = dval; return true;
                // A null value resets the name to "Mercury".
                case "Hg Compound Name": Config.HgCompoundName = propval?.ToString() ?? "Mercury"; return true;
                // Unknown names, including every output property, return false without passing to
                // the base class.
                default: return false;
            }
        }
    }
}
