/*
 * Models a membrane unit that splits one feed material stream into a permeate outlet (index 0) and
 * a brine outlet (index 1). Calculate reads the feed, derives osmotic pressures and a water flow
 * from the net driving pressure, and writes both outlet streams by a per-compound molar balance.
 * It then stores a ReverseOsmosisResults object. Config holds every input and is shared by the
 * editor windows, the property grid setters and Calculate. Results feeds the results window and
 * the property grid getters and is cleared by DeCalculate. The rest draws the icon, places
 * connectors and saves or clones the unit.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.ExtensionMethods.Eto;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.ElectrolyteOps.Editors;
using WELNOLIO.UI.Shared;
using Eto.Forms;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    /// <summary>
    /// Reverse Osmosis (RO) membrane separation unit.
    /// Uses osmotic pressure (van't Hoff) and an empirical water flux model:
    ///   Water flux J_w = Lp * ΔP_net
    ///   Permeate concentration: rejected fraction R_i limits ion transport
    /// Includes concentration polarization and membrane property parameters.
    /// </summary>
    public class ReverseOsmosisUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Puts the unit in the separator class of simulation objects.
        /// </summary>
        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Separators;

        #region IExternalUnitOperation

        /// <summary>
        /// Explicit interface members, so these strings are seen only through
        /// IExternalUnitOperation and do not hide GetDisplayName or GetDisplayDescription.
        /// </summary>
        string IExternalUnitOperation.Name => "Reverse Osmosis Unit";
        string IExternalUnitOperation.Description => "Membrane separation with osmotic pressure model";

        #endregion

        /// <summary>
        /// Prefix for the tags of new units of this type.
        /// </summary>
        public string Prefix => "RO-";

        public bool IsPremium { get; } = true;

        public override bool MobileCompatible { get => false; }

        /// <summary>
        /// Cached decoded picture for DrawMode 2. It stays null until the first successful decode
        /// and is never written to XML.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        private SKImage _image;

        /// <summary>
        /// Editor window for this unit. It is reused while open and left out of JSON and XML, so
        /// clones start with none.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public FormEditorReverseOsmosis _editorForm;

        /// <summary>
        /// All user inputs read by Calculate. The editor windows and SetPropertyValue change this
        /// same instance, and it is saved through the XML serializer.
        /// </summary>
        public ReverseOsmosisConfig Config { get; set; } = new ReverseOsmosisConfig();

        public override string GetDisplayName() { return "Reverse Osmosis Unit"; }

        public override string GetDisplayDescription() { return "Membrane separation with osmotic pressure model"; }

        /// <summary>
        /// The setter drops any value, so the description always comes from GetDisplayDescription.
        /// </summary>
        public override string ComponentDescription
        {
            get => GetDisplayDescription();
            set { }
        }

        /// <summary>
        /// Preferred flowsheet size is 64 × 64. DrawROIcon scales its geometry to whatever size the
        /// graphic object actually has.
        /// </summary>
        public override double GetPreferredGraphicObjectWidth() { return 64.0; }

        public override double GetPreferredGraphicObjectHeight() { return 64.0; }

        /// <summary>
        /// Results from the last RO unit calculation.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public ReverseOsmosisResults Results { get; private set; }

        #region Calculation

        /// <summary>
        /// Performs the membrane separation calculation.
        /// 1. Computes feed osmotic pressure
        /// 2. Computes permeate water flux using Lp and TMP
        /// 3. Computes per-component retention based on rejection coefficients
        /// 4. Applies concentration polarization correction
        /// 5. Splits feed into permeate and brine streams
        /// </summary>
        public override void Calculate(object args = null)
        {
            // The feed must be on inlet 0. Outlet 0 receives the permeate and outlet 1 the brine,
            // and the connector names in CreateConnectors match this order. A missing stream stops
            // the calculation before any outlet is changed.
            var inletStream = GetInletMaterialStream(0);
            if (inletStream == null)
                throw new InvalidOperationException("Feed inlet stream not connected.");

            var permStream = GetOutletMaterialStream(0);
            var brineStream = GetOutletMaterialStream(1);

            if (permStream == null)
                throw new InvalidOperationException("Permeate outlet stream not connected.");
            if (brineStream == null)
                throw new InvalidOperationException("Brine outlet stream not connected.");

            // Every per-compound array below (c_all, permMolar, brineMolar) is indexed by position
            // in this key list. soluteIndices refers to the same positions.
            var compNames = inletStream.Phases[0].Compounds.Keys.ToList();
            int nc = compNames.Count;

            double F = inletStream.GetMolarFlow();
            double T = inletStream.GetTemperature();
            double P_feed = inletStream.GetPressure();

            var feedComp = inletStream.GetOverallComposition();

            // A zero or negative feed flow throws instead of producing empty outlets, so upstream
            // units must deliver flow first.
            if (F <= 0)
                throw new InvalidOperationException("Feed molar flow is zero or negative.");

            // Volumetric flow rate (m³/s)
            double Vdot = OsmoticPressureModel.GetVolumetricFlow_m3s(inletStream);
            // The tiny fallback keeps every later division by Vdot finite when the volumetric flow
            // comes back as zero or negative.
            if (Vdot <= 0) Vdot = 1e-6; // trace fallback

            // Get molar concentrations (mol/m³) for all compounds
            double[] c_all = OsmoticPressureModel.GetConcentrations_molPerM3(inletStream);
            // Positions that appear in soluteIndices are the only ones sent to the osmotic model
            // and the only ones given a rejection. Any other compound, such as the solvent, passes
            // with R = 0.
            var soluteIndices = OsmoticPressureModel.GetSoluteIndices(inletStream);

            // Feed osmotic pressure
            double pi_feed = OsmoticPressureModel.Compute(BuildSoluteArray(c_all, soluteIndices, nc), T);

            // ── Pressure mode ──
            double TMP, P_perm_internal;
            // FixedTransmembrane takes TMP directly, and P_perm_internal becomes the implied
            // feed-side pressure TMP + PermeatePressure. The other mode takes the feed-side
            // pressure and derives TMP. For example, FeedPressure 6e6 Pa and PermeatePressure 1e5
            // Pa give TMP = 5.9e6 Pa.
            if (Config.PressureSpec == ROPressureSpec.FixedTransmembrane)
            {
                TMP = Config.TransmembranePressure;
                P_perm_internal = TMP + Config.PermeatePressure;
            }
            else
            {
                P_perm_internal = Config.FeedPressure;
                TMP = Config.FeedPressure - Config.PermeatePressure;
            }

            // The permeate outlet pressure is always the configured PermeatePressure, whichever
            // pressure mode is active.
            double P_perm = Config.PermeatePressure;

            // Concentration polarization factor
            double cpFactor = Config.ConcentrationPolarizationFactor;

            // Initial guess: polarized feed concentrations
            double[] feedC_polarized = new double[nc];
            // Concentration polarization multiplies every feed concentration by the same factor.
            // For example, 600 mol/m³ at factor 1.1 becomes 660 mol/m³ at the membrane surface.
            // Only the solute entries reach the osmotic model.
            for (int i = 0; i < nc; i++)
                feedC_polarized[i] = c_all[i] * cpFactor;

            // Brine osmotic pressure (polarized) for net driving pressure on permeate side
            double[] brineC_guess = BuildSoluteArray(feedC_polarized, soluteIndices, nc);
            // Permeate osmotic pressure starts at zero, so the first NDP counts only the polarized
            // feed-side osmotic pressure against TMP.
            double pi_perm = 0;
            double pi_brine_surface = OsmoticPressureModel.Compute(brineC_guess, T);

            // Net driving pressure at surface: TMP - (π_brine_surface - π_perm)
            // π_perm = 0 (permeate side assumed pure water)
            double NDP_surface = Math.Max(TMP - (pi_brine_surface - pi_perm), 0.0);

            // Permeate molar flow (mol/s) per compound
            double[] permMolar = new double[nc];
            // These start values are overwritten in the loop and again after it, before any outlet
            // is written.
            double waterPermFlux = 0;
            double Vdot_perm = Vdot;
            double Vdot_brine = Vdot;

            // A fixed three passes with no convergence test. Each pass recomputes permeate
            // concentrations and π_perm, then updates NDP_surface, which the next pass and the
            // final flux use.
            for (int iter = 0; iter < 3; iter++)
            {
                // Units: Lp in m/(s·Pa) × NDP in Pa × area in m² gives a volumetric permeate flow
                // in m³/s.
                waterPermFlux = Config.WaterPermeability * NDP_surface * Config.MembraneArea;
                // Permeate is capped at 99% of the feed volume, so brine flow keeps at least 1%.
                // Example: Lp 1e-11, NDP 2e6 Pa and area 40 m² give 8e-4 m³/s. With Vdot = 1e-3
                // this stays at 8e-4, but with Vdot = 5e-4 it becomes 0.99 × 5e-4 = 4.95e-4.
                waterPermFlux = Math.Min(waterPermFlux / Vdot, 0.99) * Vdot; // keep flux finite and < Vdot

                Vdot_perm = waterPermFlux;
                Vdot_brine = Vdot - Vdot_perm;

                // Compute permeate concentration using rejection
                for (int i = 0; i < nc; i++)
                {
                    string name = compNames[i];
                    // Rejection applies only at solute positions and comes from
                    // Config.GetRejection by compound name. Every other position gets R = 0.
                    double R = soluteIndices.Contains(i) ? Config.GetRejection(name) : 0.0;
                    // Permeate concentration is the unpolarized feed concentration times (1 − R).
                    // The solvent is not rejected: it permeates at its feed concentration.
                    permMolar[i] = c_all[i] * (1.0 - R);
                }

                // Recompute permeate osmotic pressure
                double[] permC = BuildSoluteArray(permMolar, soluteIndices, nc);
                // π_perm computed here is subtracted from the feed-side osmotic pressure in the
                // NDP below, which raises the driving pressure when permeate carries salt.
                pi_perm = OsmoticPressureModel.Compute(permC, T);

                // Recompute NDP
                double[] feedPolarized = new double[nc];
                // The polarized surface concentrations are rebuilt from the unchanged feed data
                // and factor, so π_brine_surface equals its value before the loop.
                for (int i = 0; i < nc; i++)
                    feedPolarized[i] = c_all[i] * cpFactor;
                pi_brine_surface = OsmoticPressureModel.Compute(BuildSoluteArray(feedPolarized, soluteIndices, nc), T);
                // NDP is floored at zero. When osmotic pressure exceeds TMP, water flow becomes
                // zero instead of reversing.
                NDP_surface = Math.Max(TMP - (pi_brine_surface - pi_perm), 0.0);
            }

            // Final water permeate flux
            waterPermFlux = Config.WaterPermeability * NDP_surface * Config.MembraneArea;
            // Final flux from the NDP left by the loop, with the same 99% cap as inside it.
            waterPermFlux = Math.Min(waterPermFlux / Vdot, 0.99) * Vdot;
            Vdot_perm = waterPermFlux;
            Vdot_brine = Vdot - Vdot_perm;

            // Final brine concentrations and osmotic pressure
            double[] brineMolar = new double[nc];
            // Brine concentrations come from a per-compound molar balance over the volumetric
            // split. If this block is skipped, brineMolar stays all zeros.
            if (Vdot_brine > 0)
            {
                for (int i = 0; i < nc; i++)
                {
                    // Example: 600 mol/m³ solute at R = 0.99 with Vdot 1e-3 and Vdot_perm 8e-4
                    // m³/s gives 0.6 mol/s in and 6 × 8e-4 = 0.0048 mol/s to permeate. The
                    // remaining 0.5952 mol/s in 2e-4 m³/s gives 2976 mol/m³ brine.
                    double totalMolar = c_all[i] * Vdot;
                    double permMolarAmt = permMolar[i] * Vdot_perm;
                    double brineMolarAmt = totalMolar - permMolarAmt;
                    // Negative leftovers are clipped to zero, so brine never receives a negative
                    // concentration.
                    brineMolar[i] = Math.Max(brineMolarAmt / Vdot_brine, 0.0);
                }
            }

            // Brine osmotic pressure
            double pi_brine_final = OsmoticPressureModel.Compute(BuildSoluteArray(brineMolar, soluteIndices, nc), T);

            // ── Build output streams ──

            // Permeate stream
            double perm_F = 0;
            double brine_F = 0;
            // Total outlet molar flows are sums of concentration × volumetric flow for each
            // compound. They use the same products later written as compound flows, so each total
            // matches its compound flows.
            for (int i = 0; i < nc; i++)
            {
                double perm_mol = permMolar[i] * Vdot_perm;
                double brine_mol = brineMolar[i] * Vdot_brine;
                perm_F += perm_mol;
                brine_F += brine_mol;
            }

            // A zero total is replaced by 1e-30 so the outlets never get an exactly zero molar
            // flow.
            if (perm_F <= 0) perm_F = 1e-30;
            if (brine_F <= 0) brine_F = 1e-30;

            // Temperature passes through unchanged. Total molar flow is set before the
            // per-compound flows, which then fix the outlet composition.
            permStream.SetTemperature(T);
            permStream.SetPressure(P_perm);
            permStream.SetMolarFlow(perm_F);
            for (int i = 0; i < nc; i++)
            {
                double perm_mol = permMolar[i] * Vdot_perm;
                permStream.SetOverallCompoundMolarFlow(compNames[i], perm_mol);
            }

            // Brine stream
            double P_brine_out = Config.PressureSpec == ROPressureSpec.FixedFeedPressure ? Config.FeedPressure : P_perm_internal - (TMP / 2.0);
            // FixedFeedPressure sends brine out at FeedPressure. Otherwise it leaves at
            // P_perm_internal − TMP/2 = PermeatePressure + TMP/2, for example 1e5 + 5e6/2 = 2.6e6
            // Pa. In both cases it is raised to at least PermeatePressure.
            P_brine_out = Math.Max(P_brine_out, P_perm);

            // Brine gets the feed temperature, the pressure above and the balanced compound flows.
            brineStream.SetTemperature(T);
            brineStream.SetPressure(P_brine_out);
            brineStream.SetMolarFlow(brine_F);
            for (int i = 0; i < nc; i++)
            {
                double brine_mol = brineMolar[i] * Vdot_brine;
                brineStream.SetOverallCompoundMolarFlow(compNames[i], brine_mol);
            }

            // Results
            double permWaterFlux = Config.WaterPermeability * NDP_surface;
            // WaterFlux in the results is Lp × NDP per unit area, in m/s and without the 99% cap.
            // Recovery is the capped permeate volume over the feed volume, so it never exceeds
            // 0.99 for positive flux.
            double recovery = waterPermFlux / Vdot;
            double rejFraction = 0;
            double passFraction = 0;
            for (int i = 0; i < nc; i++)
            {
                // Only solutes with positive feed concentration enter the salt-passage average.
                // Solvent and absent compounds are left out.
                if (c_all[i] > 0 && soluteIndices.Contains(i))
                {
                    double R = Config.GetRejection(compNames[i]);
                    rejFraction += c_all[i];
                    passFraction += c_all[i] * (1.0 - R);
                }
            }
            // Concentration-weighted mean of (1 − R) over every compound with positive feed
            // concentration, solvent left out. For example, 500 mol/m³ at R = 0.99 and 100 mol/m³
            // at R = 0.9 give (5 + 10) / 600 = 0.025.
            double avgSaltPassage = rejFraction > 0 ? passFraction / rejFraction : 0;

            // Vdot in m³/s × TMP in Pa gives watts. For example, 1e-3 m³/s at 5e6 Pa is 5000 W,
            // shown as 5 kW in the results window.
            double totalEnergy = Vdot * TMP; // energy = Vdot * TMP

            // A new results object replaces the previous one only when the whole calculation
            // succeeds. An exception above leaves the old Results in place.
            Results = new ReverseOsmosisResults
            {
                FeedOsmoticPressure = pi_feed,
                BrineOsmoticPressure = pi_brine_final,
                PermeateOsmoticPressure = pi_perm,
                NetDrivingPressure = NDP_surface,
                WaterFlux = permWaterFlux,
                PermeateFlow = waterPermFlux,
                BrineFlow = Vdot_brine,
                PermeateMolarFlow = perm_F,
                BrineMolarFlow = brine_F,
                Recovery = recovery,
                SaltPassage = avgSaltPassage,
                EnergyConsumption = totalEnergy
            };
        }

        /// <summary>
        /// Copies the values at the listed positions, in list order, into a compact array for the
        /// osmotic model. The result length equals the solute count, so an empty solute list gives
        /// an empty array.
        /// </summary>
        private static double[] BuildSoluteArray(double[] c_all, List<int> soluteIdx, int nc)
        {
            var arr = new double[soluteIdx.Count];
            for (int k = 0; k < soluteIdx.Count; k++)
                arr[k] = c_all[soluteIdx[k]];
            return arr;
        }

        /// <summary>
        /// Clears stored results and both outlet streams. The null-conditional calls let this run
        /// even when an outlet is not connected.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            GetOutletMaterialStream(0)?.ClearAllProps();
            GetOutletMaterialStream(1)?.ClearAllProps();
        }

        /// <summary>
        /// When the graphic object already has exactly one input and two outputs, this only moves
        /// and renames them, so existing connections stay attached. Any other layout is rebuilt
        /// from scratch, which drops all links and also adds an energy connector.
        /// </summary>
        public void CreateConnectors()
        {
            float w = GraphicObject.Width;
            float h = GraphicObject.Height;
            float x = GraphicObject.X;
            float y = GraphicObject.Y;

            if (GraphicObject.InputConnectors.Count == 1 && GraphicObject.OutputConnectors.Count == 2)
            {
                // Feed enters at mid-height on the left. Permeate leaves at one third and brine at
                // two thirds of the height on the right, matching outlet indices 0 and 1 in
                // Calculate.
                GraphicObject.InputConnectors[0].Position
                    = new DrawingTools.Point.Point(x, y + (h * 0.5f));
                GraphicObject.InputConnectors[0].ConnectorName = "Feed";

                GraphicObject.OutputConnectors[0].Position
                    = new DrawingTools.Point.Point(x + w, y + (h * 0.33f));
                GraphicObject.OutputConnectors[0].ConnectorName = "Permeate";

                GraphicObject.OutputConnectors[1].Position
                    = new DrawingTools.Point.Point(x + w, y + (h * 0.67f));
                GraphicObject.OutputConnectors[1].ConnectorName = "Brine";
            }
            else
            {
                GraphicObject.InputConnectors.Clear();
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    ConnectorName = "Feed",
                    Type = ConType.ConIn,
                    Position = new DrawingTools.Point.Point(x, y + (h * 0.5f)),
                    IsAttached = false
                });
                GraphicObject.OutputConnectors.Clear();
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    ConnectorName = "Permeate",
                    Type = ConType.ConOut,
                    Position = new DrawingTools.Point.Point(x + w, y + (h * 0.33f)),
                    IsAttached = false
                });
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    ConnectorName = "Brine",
                    Type = ConType.ConOut,
                    Position = new DrawingTools.Point.Point(x + w, y + (h * 0.67f)),
                    IsAttached = false
                });
                // The energy connector sits at bottom centre and is created only in this rebuild
                // branch.
                GraphicObject.EnergyConnector = new ConnectionPoint
                {
                    ConnectorName = "Energy",
                    Type = ConType.ConEn,
                    Position = new DrawingTools.Point.Point(x + (0.5f * w), y + h),
                    IsAttached = false
                };
            }
        }

        #endregion

        #region Icon

        /// <summary>
        /// Renders the vector icon at 64 × 64 and converts it to a platform bitmap.
        /// </summary>
        public override object GetIconBitmap()
        {
            return DrawIcon(64, 64).ToBitmap();
        }

        /// <summary>
        /// The same 64 × 64 icon encoded as PNG bytes at quality 100. The image and encoded data
        /// are disposed after the bytes are copied out.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using (var img = DrawIcon(64, 64))
            using (var ms = img.Encode(SKEncodedImageFormat.Png, 100))
                return ms.ToArray();
        }

        /// <summary>
        /// Mode 2 draws the embedded picture, mode 1 the flat silhouette, and any other mode the
        /// coloured vector icon. The canvas argument must be an SKCanvas, or the cast throws.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            if (GraphicObject.DrawMode == 2)
            {
                // The resource is written to a temporary PNG file and decoded from there into an
                // SKImage. This happens only while no image is cached, so later draws reuse
                // _image.
                if (_image == null)
                {
                    try
                    {
                        var img = WELNOLIO.UnitOperations.ElectrolyteOps.Properties.Resources.reverse_osmosis;
                        if (img != null)
                        {
                            _imagePath = System.IO.Path.GetTempFileName();
                            img.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var fs = new FileStream(_imagePath, FileMode.Open))
                            using (var bmp = SKBitmap.Decode(fs))
                                _image = SKImage.FromBitmap(bmp);
                        }
                    }
                    catch { }

                    // If the resource is missing or decoding failed, the vector icon is drawn for
                    // this call. The decode is tried again on the next call.
                    if (_image == null)
                    {
                        DrawROIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }

                // Removes the temporary file left by the decode. It runs on every mode-2 draw, but
                // the Exists check makes later calls no-ops, and errors are ignored.
                try { if (File.Exists(_imagePath)) File.Delete(_imagePath); } catch { }

                // The cached image is stretched to the graphic object's current rectangle.
                using (var paint = new SKPaint { IsAntialias = Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High })
                {
                    canvas.DrawImage(_image, new SKRect(
                        GraphicObject.X, GraphicObject.Y,
                        GraphicObject.X + GraphicObject.Width,
                        GraphicObject.Y + GraphicObject.Height), paint);
                }
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // Flat silhouette mode
                Shared.IconDrawing.SilhouetteMode = true;
                // SilhouetteMode is a shared static flag. The finally block resets it even when
                // drawing throws, so other icons drawn later are not left in silhouette style.
                try
                {
                    DrawROIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                }
                finally
                {
                    Shared.IconDrawing.SilhouetteMode = false;
                }
            }
            else
            {
                DrawROIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>
        /// Draws the vector icon on a transparent, non-opaque bitmap at the origin and returns it
        /// as an image. The caller owns and disposes the result.
        /// </summary>
        private static SKImage DrawIcon(int w, int h)
        {
            using (var bmp = new SKBitmap(w, h, isOpaque: false))
            using (var cnv = new SKCanvas(bmp))
            {
                cnv.Clear(SKColors.Transparent);
                DrawROIcon(cnv, 0, 0, w, h);
                return SKImage.FromBitmap(bmp);
            }
        }

        /// <summary>
        /// Layout is relative to the given box. Example for 64 × 64: margin 3.2, inner 57.6, vessel
        /// height 17.28, gap 6.912, vessel width 48.96 starting at x 7.52, and vessel tops at 11.84
        /// and 36.032.
        /// </summary>
        private static void DrawROIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            // Two stacked teal-silver elongated membrane vessels with dashed internal flow
            var teal = new SKColor(135, 185, 195);
            var navy = new SKColor(40, 105, 120);

            // The margin is 5% of the shorter side, so non-square boxes keep an even border.
            float m = Math.Min(w, h) * 0.05f;
            float ox = x + m, oy = y + m;
            float total = w - 2 * m;
            float total_h = h - 2 * m;

            // Two vessel rows
            float vesselH = total_h * 0.30f;
            float gap = total_h * 0.12f;
            float cR = vesselH * 0.15f;
            float vesselW = total * 0.85f;
            float vx = ox + (total - vesselW) * 0.5f;

            for (int tier = 0; tier < 2; tier++)
            {
                // The first vessel starts 15% down the inner height. Each following tier is
                // shifted by one vessel height plus the gap.
                float ty = oy + total_h * 0.15f + tier * (vesselH + gap);
                var vesselRect = new SKRect(vx, ty, vx + vesselW, ty + vesselH);

                // Outer vessel shell (teal silver with dark navy border) + drop shadow
                Shared.IconDrawing.DrawRoundRectShadow(canvas, vesselRect, cR, cR, navy, w, h);
                Shared.IconDrawing.DrawVesselRoundRect(canvas, vesselRect, cR, cR, teal, navy);

                // Flange fittings at left and right of each vessel
                float fW = vesselW * 0.06f;
                // Flanges are 6% of vessel width and 120% of vessel height, centred vertically on
                // the vessel. They overhang its ends by 30% of their width.
                float fH = vesselH * 1.2f;
                var leftFit = new SKRect(vx - fW * 0.3f, ty - (fH - vesselH) * 0.5f,
                                         vx + fW * 0.7f, ty + vesselH + (fH - vesselH) * 0.5f);
                var rightFit = new SKRect(vx + vesselW - fW * 0.7f, ty - (fH - vesselH) * 0.5f,
                                          vx + vesselW + fW * 0.3f, ty + vesselH + (fH - vesselH) * 0.5f);
                Shared.IconDrawing.DrawVesselRect(canvas, leftFit, teal, navy);
                Shared.IconDrawing.DrawVesselRect(canvas, rightFit, teal, navy);

                // Internal dashed flow lines horizontal (navy semi-transparent)
                using (var dash = SKPathEffect.CreateDash(new float[] { 4, 3 }, 0))
                using (var p = new SKPaint { Color = navy.WithAlpha(150), Style = SKPaintStyle.Stroke,
                                             StrokeWidth = 1.2f, IsAntialias = true, PathEffect = dash })
                {
                    canvas.DrawLine(vx + fW, ty + vesselH * 0.5f, vx + vesselW - fW, ty + vesselH * 0.5f, p);
                }
            }

            // Feed input pipe at left (connecting the vessel inlets)
            using (var border = Shared.IconDrawing.CreateBorder(navy, 2.2f))
            {
                // The vertical pipe sits just left of the vessels and joins their mid-heights, for
                // example y 20.48 to 44.672 at 64 × 64. The horizontal feed line runs from the
                // left margin to it at the box's mid-height, y 32.
                float segX = vx - total * 0.02f;
                float y1 = oy + total_h * 0.15f;
                float y2 = y1 + vesselH;
                float y3 = y2 + gap;
                canvas.DrawLine(segX, y1 + vesselH * 0.5f,         segX, y3 + vesselH * 0.5f, border); // input pipe vertical
                canvas.DrawLine(ox, oy + total_h * 0.5f,           segX, oy + total_h * 0.5f, border); // feed pipe
            }
        }

        #endregion

        #region Edit Form

        /// <summary>
        /// Opens one editor window per unit. A second request brings the existing window forward,
        /// and a disposed window is replaced.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new Editors.FormEditorReverseOsmosis { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else _editorForm.Activate();
        }

        /// <summary>
        /// Refreshes the open editor. Calls from a non-UI thread are marshalled to the UI thread
        /// first.
        /// </summary>
        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(() => { _editorForm.UpdateInfo(); });
                else _editorForm.UpdateInfo();
            }
        }

        /// <summary>
        /// Closing clears the reference, so the next DisplayEditForm builds a new window.
        /// </summary>
        public override void CloseEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                _editorForm.Close();
                _editorForm = null;
            }
        }

        /// <summary>
        /// Populates the property panel for this unit op.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            // The cast throws unless the caller passes a DynamicLayout. The unit system and number
            // format read here are captured by the button handlers, so the windows they open use
            // the values from when the panel was built.
            var container = (DynamicLayout)ctner;
            var su = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            var nf = FlowSheet.FlowsheetOptions.NumberFormat;

            // ── Header ──
            Common.CreateAndAddLabelRow(container, "Reverse Osmosis Unit");
            Common.CreateAndAddDescriptionRow(container, "Membrane separation driven by transmembrane pressure (van't Hoff osmotic model).");

            // ── Parameters ──
            Common.CreateAndAddLabelRow(container, "Parameters");
            Common.CreateAndAddButtonRow(container, "Membrane & Pressure...", null, (s, e) =>
            {
                ShowROParametersForm(nf, su);
            });
            Common.CreateAndAddButtonRow(container, "Rejection Coefficients...", null, (s, e) =>
            {
                ShowRORejectionForm(nf);
            });

            // ── Results ──
            Common.CreateAndAddLabelRow(container, "Results");
            Common.CreateAndAddButtonRow(container, "View Results...", null, (s, e) =>
            {
                ShowROResultsForm(nf, su);
            });
        }

        /// <summary>
        /// Edits change Config immediately. A flowsheet recalculation is requested only when the
        /// global setting asks for it.
        /// </summary>
        private void CallSolverIfNeededRO()
        {
            if (Settings.CallSolverOnEditorPropertyChanged)
                FlowSheet.RequestCalculation();
        }

        /// <summary>
        /// Each field writes straight into Config. Text that is not a valid numeric expression is
        /// ignored, and the previous value is kept.
        /// </summary>
        private void ShowROParametersForm(string nf, IUnitsOfMeasure su)
        {
            var c = Config;
            var container = Common.GetDefaultContainer();
            Common.CreateAndAddLabelRow(container, "Membrane");

            // The selected index is cast to ROMembraneType, so the list order must match that
            // enum's values.
            Common.CreateAndAddDropDownRow(container, "Membrane Type",
                new List<string>()
                {
                    "Reverse Osmosis (RO)",
                    "Nanofiltration (NF)",
                    "Ultrafiltration (UF)"
                },
                (int)c.MembraneType, (sender2, e2) =>
                {
                    c.MembraneType = (ROMembraneType)sender2.SelectedIndex;
                    CallSolverIfNeededRO();
                });

            Common.CreateAndAddTextBoxRow(container, nf, "Membrane Area (m²)",
                c.MembraneArea, (sender2, e2) =>
                {
                    if (sender2.Text.IsValidDoubleExpression())
                    {
                        c.MembraneArea = sender2.Text.ParseExpressionToDouble();
                        CallSolverIfNeededRO();
                    }
                });

            Common.CreateAndAddTextBoxRow(container, nf, "Water Permeability Lp (m/(s·Pa))",
                c.WaterPermeability, (sender2, e2) =>
                {
                    if (sender2.Text.IsValidDoubleExpression())
                    {
                        c.WaterPermeability = sender2.Text.ParseExpressionToDouble();
                        CallSolverIfNeededRO();
                    }
                });

            Common.CreateAndAddLabelRow(container, "Pressure");

            // Index 0 or 1 is cast to ROPressureSpec. Calculate uses TransmembranePressure only in
            // FixedTransmembrane mode and FeedPressure otherwise, though both fields stay
            // editable.
            Common.CreateAndAddDropDownRow(container, "Pressure Specification",
                new List<string>()
                {
                    "Fixed Transmembrane Pressure",
                    "Fixed Feed Pressure"
                },
                (int)c.PressureSpec, (sender2, e2) =>
                {
                    c.PressureSpec = (ROPressureSpec)sender2.SelectedIndex;
                    CallSolverIfNeededRO();
                });

            // Pressures are shown in the flowsheet's pressure unit and stored in SI. A value typed
            // as 50 in bar, for example, is saved as 5e6 Pa.
            Common.CreateAndAddTextBoxRow(container, nf, "Transmembrane Pressure (" + su.pressure + ")",
                c.TransmembranePressure.ConvertFromSI(su.pressure),
                (sender2, e2) =>
                {
                    if (sender2.Text.IsValidDoubleExpression())
                    {
                        c.TransmembranePressure = sender2.Text.ParseExpressionToDouble().ConvertToSI(su.pressure);
                        CallSolverIfNeededRO();
                    }
                });

            Common.CreateAndAddTextBoxRow(container, nf, "Feed Pressure (" + su.pressure + ")",
                c.FeedPressure.ConvertFromSI(su.pressure),
                (sender2, e2) =>
                {
                    if (sender2.Text.IsValidDoubleExpression())
                    {
                        c.FeedPressure = sender2.Text.ParseExpressionToDouble().ConvertToSI(su.pressure);
                        CallSolverIfNeededRO();
                    }
                });

            Common.CreateAndAddTextBoxRow(container, nf, "Permeate Pressure (" + su.pressure + ")",
                c.PermeatePressure.ConvertFromSI(su.pressure),
                (sender2, e2) =>
                {
                    if (sender2.Text.IsValidDoubleExpression())
                    {
                        c.PermeatePressure = sender2.Text.ParseExpressionToDouble().ConvertToSI(su.pressure);
                        CallSolverIfNeededRO();
                    }
                });

            Common.CreateAndAddLabelRow(container, "Concentration Polarization");

            // The factor multiplies feed concentrations at the membrane surface in Calculate. Any
            // parseable number is accepted here.
            Common.CreateAndAddTextBoxRow(container, nf, "Polarization Factor (1.05-1.20)",
                c.ConcentrationPolarizationFactor,
                (sender2, e2) =>
                {
                    if (sender2.Text.IsValidDoubleExpression())
                    {
                        c.ConcentrationPolarizationFactor = sender2.Text.ParseExpressionToDouble();
                        CallSolverIfNeededRO();
                    }
                });

            var editorForm = Common.GetDefaultEditorForm("Reverse Osmosis — Parameters", 580, 580, container);
            editorForm.Show();
        }

        /// <summary>
        /// Edits the default rejection and the existing per-compound overrides, which are listed
        /// alphabetically.
        /// </summary>
        private void ShowRORejectionForm(string nf)
        {
            var c = Config;
            var container = Common.GetDefaultContainer();

            Common.CreateAndAddLabelRow(container, "Default Rejection");
            Common.CreateAndAddTextBoxRow(container, nf, "Default Rejection (0-1)",
                c.DefaultRejection,
                (sender2, e2) =>
                {
                    if (sender2.Text.IsValidDoubleExpression())
                    {
                        c.DefaultRejection = sender2.Text.ParseExpressionToDouble();
                        CallSolverIfNeededRO();
                    }
                });

            Common.CreateAndAddLabelRow(container, "Per-Compound Rejection Overrides");
            Common.CreateAndAddDescriptionRow(container, "One row per compound name. Value = rejection fraction (0-1). Leave blank to use default.");

            // A null override map, as after loading old data, is replaced by an empty one so the
            // loop below can run.
            if (c.SpecificRejections == null) c.SpecificRejections = new Dictionary<string, double>();

            var sortedKeys = c.SpecificRejections.Keys.OrderBy(k => k).ToList();
            // Only compounds already in the map get a row, so this window changes existing
            // overrides but cannot add new ones.
            foreach (var key in sortedKeys)
            {
                // A per-iteration copy of the key for the handler closure, so each text box
                // updates its own compound.
                var k = key;
                Common.CreateAndAddTextBoxRow(container, nf, k,
                    c.SpecificRejections[k],
                    (sender2, e2) =>
                    {
                        if (sender2.Text.IsValidDoubleExpression())
                        {
                            c.SpecificRejections[k] = sender2.Text.ParseExpressionToDouble();
                            CallSolverIfNeededRO();
                        }
                    });
            }

            var editorForm = Common.GetDefaultEditorForm("Reverse Osmosis — Rejection Coefficients", 520, 480, container);
            editorForm.Show();
        }

        /// <summary>
        /// Shows the last stored results. Without a calculation it opens a short notice window
        /// instead.
        /// </summary>
        private void ShowROResultsForm(string nf, IUnitsOfMeasure su)
        {
            var container = Common.GetDefaultContainer();
            if (Results == null)
            {
                Common.CreateAndAddDescriptionRow(container, "No results available. Run the simulation first.");
                var f0 = Common.GetDefaultEditorForm("Reverse Osmosis — Results", 520, 200, container);
                f0.Show();
                return;
            }

            Common.CreateAndAddLabelRow(container, "Osmotic Pressures");
            Common.CreateAndAddTwoLabelsRow(container, "Feed Osmotic Pressure",
                Results.FeedOsmoticPressure.ConvertFromSI(su.pressure).ToString(nf) + " " + su.pressure);
            Common.CreateAndAddTwoLabelsRow(container, "Brine Osmotic Pressure",
                Results.BrineOsmoticPressure.ConvertFromSI(su.pressure).ToString(nf) + " " + su.pressure);
            Common.CreateAndAddTwoLabelsRow(container, "Permeate Osmotic Pressure",
                Results.PermeateOsmoticPressure.ConvertFromSI(su.pressure).ToString(nf) + " " + su.pressure);
            Common.CreateAndAddTwoLabelsRow(container, "Net Driving Pressure",
                Results.NetDrivingPressure.ConvertFromSI(su.pressure).ToString(nf) + " " + su.pressure);

            Common.CreateAndAddLabelRow(container, "Fluxes & Flows");
            // WaterFlux is in m/s. Multiplying by 1000 L/m³ and 3600 s/h gives L/(m²·h), so 1e-5
            // m/s shows as 36.
            Common.CreateAndAddTwoLabelsRow(container, "Water Flux (L/(m²·h))",
                (Results.WaterFlux * 3.6e6).ToString(nf));
            // Volumetric flows are stored in m³/s and shown in L/s by multiplying by 1000.
            Common.CreateAndAddTwoLabelsRow(container, "Permeate Flow (L/s)",
                (Results.PermeateFlow * 1000).ToString(nf));
            Common.CreateAndAddTwoLabelsRow(container, "Brine Flow (L/s)",
                (Results.BrineFlow * 1000).ToString(nf));
            Common.CreateAndAddTwoLabelsRow(container, "Permeate Molar Flow (mol/s)",
                Results.PermeateMolarFlow.ToString(nf));
            Common.CreateAndAddTwoLabelsRow(container, "Brine Molar Flow (mol/s)",
                Results.BrineMolarFlow.ToString(nf));

            Common.CreateAndAddLabelRow(container, "Performance");
            Common.CreateAndAddTwoLabelsRow(container, "Recovery (%)",
                (Results.Recovery * 100).ToString(nf));
            Common.CreateAndAddTwoLabelsRow(container, "Salt Passage (%)",
                (Results.SaltPassage * 100).ToString(nf));
            // Energy is stored in watts and shown in kW.
            Common.CreateAndAddTwoLabelsRow(container, "Energy Consumption (kW)",
                (Results.EnergyConsumption / 1000).ToString(nf));

            var editorForm = Common.GetDefaultEditorForm("Reverse Osmosis — Results", 600, 600, container);
            editorForm.Show();
        }

        #endregion

        /// <summary>
        /// Temporary file path shared between calls to Draw. It is empty until the first decode
        /// attempt.
        /// </summary>
        private string _imagePath = "";

        #region Clone & Serialization

        /// <summary>
        /// Deep copy by a JSON round trip. Members marked JsonIgnore, such as Results and the
        /// editor window, are not carried over.
        /// </summary>
        public override object CloneJSON()
        {
            return JsonConvert.DeserializeObject<ReverseOsmosisUnitOperation>(JsonConvert.SerializeObject(this));
        }

        /// <summary>
        /// Clones through SaveData, so it throws under the same access-level check as saving.
        /// </summary>
        public override object CloneXML()
        {
            var obj = new ReverseOsmosisUnitOperation();
            obj.LoadData(SaveData());
            return obj;
        }

        /// <summary>
        /// Saving throws for access levels below 3. Otherwise the base data is followed by this
        /// object's serialized members, including Config.
        /// </summary>
        public override List<XElement> SaveData()
        {
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 3)
            {
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.", ComponentName));
            }
            var data = base.SaveData();
            data.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return data;
        }

        /// <summary>
        /// Loads the base data, then this object's members from the same elements. The return value
        /// reflects only the second step.
        /// </summary>
        public override bool LoadData(List<XElement> data)
        {
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        /// <summary>
        /// The type name is ignored. It always returns a fresh unit with default Config.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new ReverseOsmosisUnitOperation();
        }

        #endregion

        #region Property Grid

        /// <summary>
        /// Names accepted by the property grid switches below. Each entry must match a case string
        /// exactly.
        /// </summary>
        private static readonly string[] _inputProps =
        {
            "Membrane Type", "Membrane Area", "Water Permeability", "Pressure Spec",
            "TMP", "Feed Pressure", "Permeate Pressure", "Default Rejection",
            "Concentration Polarization Factor"
        };

        private static readonly string[] _outputProps =
        {
            "Feed Osmotic Pressure", "Brine Osmotic Pressure", "Net Driving Pressure",
            "Water Flux", "Recovery", "Permeate Flow", "Brine Flow", "Energy Consumption"
        };

        /// <summary>
        /// Writable and ALL requests both return only the inputs, and read-only requests return
        /// only the results. Any other type gets an empty list.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            switch (proptype)
            {
                case PropertyType.WR:
                case PropertyType.ALL:
                    return _inputProps;
                case PropertyType.RO:
                    return _outputProps;
                default:
                    return Array.Empty<string>();
            }
        }

        /// <summary>
        /// The cast to Units throws if another IUnitsOfMeasure implementation is passed. Result
        /// values become NaN when Results is null.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            var us = (Units)su;
            switch (prop)
            {
                case "Membrane Type": return (int)Config.MembraneType;
                case "Membrane Area": return Config.MembraneArea;
                // The factor converts m/(s·Pa) to L/(m²·h·bar): 1000 L/m³ × 3600 s/h × 1e5 Pa/bar
                // = 3.6e11.
                case "Water Permeability": return Config.WaterPermeability * 3.6e11; // L/(m²·h·bar) approx
                case "Pressure Spec": return (int)Config.PressureSpec;
                case "TMP": return Converter.ConvertFromSI(us.pressure, Config.TransmembranePressure);
                case "Feed Pressure": return Converter.ConvertFromSI(us.pressure, Config.FeedPressure);
                case "Permeate Pressure": return Converter.ConvertFromSI(us.pressure, Config.PermeatePressure);
                case "Default Rejection": return Config.DefaultRejection;
                case "Concentration Polarization Factor": return Config.ConcentrationPolarizationFactor;
                case "Feed Osmotic Pressure": return Converter.ConvertFromSI(us.pressure, Results?.FeedOsmoticPressure ?? double.NaN);
                case "Brine Osmotic Pressure": return Converter.ConvertFromSI(us.pressure, Results?.BrineOsmoticPressure ?? double.NaN);
                case "Net Driving Pressure": return Converter.ConvertFromSI(us.pressure, Results?.NetDrivingPressure ?? double.NaN);
                // Water flux and the volumetric flows are returned in SI, m/s and m³/s, as
                // GetPropertyUnit reports.
                case "Water Flux": return Results?.WaterFlux ?? double.NaN;
                case "Recovery": return Results?.Recovery ?? double.NaN;
                case "Permeate Flow": return Results?.PermeateFlow ?? double.NaN;
                case "Brine Flow": return Results?.BrineFlow ?? double.NaN;
                // EnergyConsumption is in W; the SI heat flow is kW.
                case "Energy Consumption": return Converter.ConvertFromSI(us.heatflow, (Results?.EnergyConsumption ?? double.NaN) / 1000.0);
                default: return base.GetPropertyValue(prop, su);
            }
        }

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var us = (Units)su;
            var v = Convert.ToDouble(propval);
            switch (prop)
            {
                case "Membrane Type": Config.MembraneType = (ROMembraneType)(int)v; return true;
                case "Membrane Area": Config.MembraneArea = v; return true;
                // Divides by the same 3.6e11 factor the getter multiplies by, so a value read and
                // written back is unchanged.
                case "Water Permeability": Config.WaterPermeability = v / 3.6e11; return true;
                case "Pressure Spec": Config.PressureSpec = (ROPressureSpec)(int)v; return true;
                case "TMP": Config.TransmembranePressure = Converter.ConvertToSI(us.pressure, v); return true;
                case "Feed Pressure": Config.FeedPressure = Converter.ConvertToSI(us.pressure, v); return true;
                case "Permeate Pressure": Config.PermeatePressure = Converter.ConvertToSI(us.pressure, v); return true;
                case "Default Rejection": Config.DefaultRejection = v; return true;
                case "Concentration Polarization Factor": Config.ConcentrationPolarizationFactor = v; return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        /// <summary>
        /// Gives units only for the named properties. Pressures and energy follow the chosen unit
        /// system, and the rest use fixed SI or display units.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var us = (Units)su;
            switch (prop)
            {
                case "Membrane Area": return "m²";
                case "Water Permeability": return "L/(m²·h·bar)";
                case "Feed Pressure":
                case "TMP":
                case "Permeate Pressure":
                case "Feed Osmotic Pressure":
                case "Brine Osmotic Pressure":
                case "Net Driving Pressure": return us.pressure;
                case "Water Flux": return "m/s";
                case "Permeate Flow":
                case "Brine Flow": return "m³/s";
                case "Energy Consumption": return us.heatflow;
                default: return base.GetPropertyUnit(prop, su);
            }
        }

        private static readonly Converter conv = new Converter();

        #endregion
    }
}
