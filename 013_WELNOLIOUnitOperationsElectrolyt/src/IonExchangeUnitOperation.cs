/*
 * Models an ion exchange column as a flowsheet unit. Calculate reads the feed on inlet 0 and turns
 * each charged compound's molar flow into meq per litre of feed. IonExchangeModel then gives
 * effluent concentrations and resin equivalent fractions, which are written as treated effluent to
 * outlet 0 and, when connected, as spent regenerant to outlet 1, before a summary is stored in
 * Results. DeCalculate clears Results and both outlets. Config is the shared state that the editor
 * forms, the property get/set methods and Calculate all read or change, so an edit only reaches
 * the outputs on the next calculation. Connector layout, drawing, icon export and XML or JSON
 * cloning sit around this core.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

using Newtonsoft.Json;
using Eto.Forms;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.Extras;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UI.Shared;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.ElectrolyteOps.Editors;
using WELNOLIO.UnitOperations.ElectrolyteOps.Shared;
using WELNOLIO.XMLSerializer;
using WELNOLIO.Support;


namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    /// <summary>
    /// CreateConnectors lays out two material inlets (feed, regenerant) and two outlets (treated
    /// effluent, spent regenerant). Calculate throws if the feed or treated effluent is missing,
    /// while the regenerant pair is optional.
    /// </summary>
    public class IonExchangeUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Separators;
        string IExternalUnitOperation.Name => "Ion Exchange Unit";
        string IExternalUnitOperation.Description => "Removes target ions via resin selectivity equilibrium";
        public string Prefix => "IX-";
        public override bool MobileCompatible => false;

        /// <summary>
        /// Held only while the editor window is open. It is marked to be skipped by all three
        /// serializers, so clones and saved data never carry a window.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public Editors.FormEditorIonExchange _editorForm;

        /// <summary>
        /// Picture for draw mode 2, loaded once by Draw from the embedded resource and then reused
        /// on every later draw.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        SKImage _image;

        /// <summary>
        /// Temporary PNG that Draw writes the resource bitmap to before decoding it. Draw tries to
        /// delete it on each mode-2 call once the image is cached.
        /// </summary>
        private string _imagePath = "";

        public override string GetDisplayName() => "Ion Exchange Unit";
        public override string GetDisplayDescription() => "Removes target ions via resin selectivity equilibrium";
        /// <summary>
        /// The setter discards any value, so the description always comes from
        /// GetDisplayDescription.
        /// </summary>
        public override string ComponentDescription { get => GetDisplayDescription(); set { } }

        public override double GetPreferredGraphicObjectWidth() => 64.0;
        public override double GetPreferredGraphicObjectHeight() => 64.0;

        /// <summary>
        /// Edited in place by the editor forms and by SetPropertyValue. Calculate reads it afresh
        /// on every run.
        /// </summary>
        public IonExchangeConfig Config { get; set; } = new IonExchangeConfig();

        /// <summary>
        /// Null until a Calculate run finishes, and null again after DeCalculate. It is marked to
        /// be skipped by XML and JSON serialization, so a JSON clone starts without results.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public IonExchangeResults Results { get; private set; }

        public bool IsPremium { get; } = true;

        /// <summary>
        /// Throws before any outlet is written if the feed or effluent stream is missing or the
        /// feed molar flow is not positive. Otherwise it rewrites the outlets and replaces Results
        /// in one pass.
        /// </summary>
        public override void Calculate(object args = null)
        {
            // 1. Get feed stream (inlet 0).
            var feedStr = this.GetInletMaterialStream(0);
            if (feedStr == null)
                throw new InvalidOperationException("Feed stream (inlet 0) not connected.");

            // 2. Get effluent (outlet 0).
            var effluentStr = this.GetOutletMaterialStream(0);
            if (effluentStr == null)
                throw new InvalidOperationException("Treated Effluent stream (outlet 0) not connected.");

            // 3. Get regenerant (inlet 1) and spent regenerant (outlet 1) streams.
            var regenStr = this.GetInletMaterialStream(1);
            // A missing spent outlet skips step 7. A missing regenerant inlet makes step 7 start
            // from a share of the feed instead.
            var spentOut = this.GetOutletMaterialStream(1);

            // 4. Extract compound indices.
            var compounds = feedStr.Phases[0].Compounds.Keys.ToList();
            int nComp = compounds.Count;

            // Identify charged species from ConstantProperties.Charge.
            var chargedIdx = new List<int>();
            var chargedZ = new List<int>();
            for (int i = 0; i < nComp; i++)
            {
                double z = feedStr.Phases[0].Compounds[compounds[i]].ConstantProperties.Charge;
                // Charges within 0.5 of zero count as neutral. Others are rounded, so 1.9 becomes
                // 2 and -0.6 becomes -1.
                if (Math.Abs(z) > 0.5)
                {
                    chargedIdx.Add(i);
                    chargedZ.Add((int)Math.Round(z));
                }
            }
            int nIons = chargedIdx.Count;

            // 5. Feed molar flow and composition.
            double T = feedStr.GetTemperature();
            double P = feedStr.GetPressure();
            double feedMolarFlow = feedStr.GetMolarFlow();
            // Checked here because the flow later divides into volumes. A feed with only neutral
            // compounds still passes and simply leaves nIons at zero.
            if (feedMolarFlow <= 0)
                throw new InvalidOperationException("Feed molar flow is zero or negative.");

            double[] z_feed = feedStr.GetOverallComposition();
            double[] n_feed_compound = new double[nComp];
            double molarWeight = 0.0;
            for (int i = 0; i < nComp; i++)
            {
                n_feed_compound[i] = z_feed[i] * feedMolarFlow; // mol/s
                // The mean molar weight built here is divided by 1000 below to give kg/s, treating
                // Molar_Weight as grams per mole.
                molarWeight += z_feed[i] * feedStr.Phases[0].Compounds[compounds[i]].ConstantProperties.Molar_Weight;
            }

            // Volumetric flow: feed mass flow / density (assume aqueous ~1000 kg/m3).
            double massFlowKgS = feedMolarFlow * molarWeight / 1000.0;      // kg/s
            // Falls back to 1000 kg/m³ when the phase reports no density or a non-positive one.
            double rho = feedStr.Phases[0].Properties.density.GetValueOrDefault(1000.0);
            if (rho <= 0.0) rho = 1000.0;
            // Worked example: 55.5 mol/s of water at 18.015 gives about 1.0 kg/s. At 1000 kg/m³
            // that is 0.001 m³/s, or 1.0 L/s.
            double volFlowL_s = massFlowKgS / rho * 1000.0;                 // m³/s → L/s

            // Total resin capacity in L_eff/s (bed volume in m³→L, capacity eq/L).
            double bedVolumeL = Config.BedVolume * 1000.0;                  // m³ → effective L
            // These scaled values go unchanged into the equilibrium, Kremser and breakthrough
            // calls, together with volFlowL_s.
            double capacityMeqL = Config.ResinCapacity * 1000.0;              // eq/L → eq/m³

            // Feed ion concentrations in meq/effective-L.
            var feedConcMeqL = new double[nIons];
            var selectivity = new double[nIons];
            var ionNames = new string[nIons];
            var ionFormulas = new string[nIons];   // formula with charge, e.g. "Ca+2"
            for (int k = 0; k < nIons; k++)
            {
                int i = chargedIdx[k];
                double z = Math.Abs(chargedZ[k]);
                double molPerSec = n_feed_compound[i];
                // A zero volume flow gives zero concentration instead of a division by zero.
                // Example: 0.001 mol/s of Ca+2 in 1 L/s is 0.001 mol/L, and times charge 2 and
                // 1000 that is 2 meq/L.
                double molPerL = volFlowL_s > 0.0 ? molPerSec / volFlowL_s : 0.0;  // mol / effective-L
                feedConcMeqL[k] = molPerL * z * 1000.0;                            // meq / effective-L
                ionNames[k] = compounds[i];
                ionFormulas[k] = feedStr.Phases[0].Compounds[compounds[i]].ConstantProperties.Formula;
                // The selectivity lookup uses the formula with charge, not the compound name.
                selectivity[k] = Config.GetSelectivity(ionFormulas[k]);
            }

            // Hardness-related ions: Ca and Mg.
            double feedCaMeq = 0.0, feedMgMeq = 0.0;
            for (int k = 0; k < nIons; k++)
            {
                // Calcium and magnesium are known by their formulas with charge, which name each
                // alone; if several match, the last one in compound order is kept.
                var name = ionFormulas[k];
                if (name == "Ca+2") feedCaMeq = feedConcMeqL[k];
                if (name == "Mg+2") feedMgMeq = feedConcMeqL[k];
            }
            // Hardness is 50 times the Ca plus Mg meq/L, reported as mg/L CaCO3. For 2 meq/L Ca
            // and 1 meq/L Mg it is 150. Ions with any other formula add nothing.
            double feedHardness = 50.0 * (feedCaMeq + feedMgMeq);

            // Equivalent fractions in solution.
            double totalFeedMeq = 0.0;
            for (int k = 0; k < nIons; k++) totalFeedMeq += feedConcMeqL[k];
            // These fractions sum to 1 when any ion has a positive concentration. With no ions, or
            // all-zero concentrations, they stay zero and the breakthrough call receives that zero
            // array.
            var solFractions = new double[nIons];
            if (totalFeedMeq > 0.0)
            {
                for (int k = 0; k < nIons; k++)
                    solFractions[k] = feedConcMeqL[k] / totalFeedMeq;
            }

            // Equilibrium solve.
            double[] Ce, Cs;
            // Staging is used only when counter-current mode is selected and the stage count
            // exceeds 1. A one-stage setting falls back to the plain equilibrium solve. Both paths
            // fill Ce and Cs per ion slot k.
            if (Config.OperationMode == IXOperationMode.StagedCountercurrent && Config.NumberOfStages > 1)
            {
                Ce = IonExchangeModel.ComputeKremser(feedConcMeqL, selectivity,
                                                     Config.NumberOfStages, capacityMeqL,
                                                     bedVolumeL, volFlowL_s, out Cs);
            }
            else
            {
                IonExchangeModel.ComputeEquilibrium(feedConcMeqL, selectivity, capacityMeqL,
                                                    bedVolumeL, volFlowL_s, out Cs, out Ce);
            }

            // 6. Write effluent stream.
            // Effluent ion molar flows: ion removed from solution = exchanged amount.
            var effIonFlow = new double[nComp];
            // Neutral compounds pass to the effluent unchanged. Only the ion slots are replaced in
            // the loop below.
            for (int i = 0; i < nComp; i++) effIonFlow[i] = n_feed_compound[i]; // default: unchanged

            for (int k = 0; k < nIons; k++)
            {
                int i = chargedIdx[k];
                int z = Math.Abs(chargedZ[k]);
                // Converts back with the same volume flow used on the way in, so an ion whose
                // concentration the model leaves unchanged keeps exactly its feed molar flow.
                // Example: 0.2 meq/L of Ca+2 at 1 L/s is 0.0001 mol/s.
                double molPerL_eff = Ce[k] / (z * 1000.0);  // meq/L → mol/L (divide by z / 1000)
                double molPerSec_eff = molPerL_eff * volFlowL_s;
                effIonFlow[i] = molPerSec_eff;
            }

            // The outlet total is the sum of the compound flows, so any ion removed lowers the
            // effluent molar flow by the same amount.
            double totalEffFlow = effIonFlow.Sum();

            // The column adds no heat and no pressure drop: the effluent takes the feed
            // temperature and pressure.
            effluentStr.SetTemperature(T);
            effluentStr.SetPressure(P);
            effluentStr.SetMolarFlow(totalEffFlow);
            for (int i = 0; i < nComp; i++)
                effluentStr.SetOverallCompoundMolarFlow(compounds[i], effIonFlow[i]);

            // 7. Update spent regenerant stream (outlet 1): regenerant share of the feed + removed ions.
            if (spentOut != null)
            {
                double regenRatio = 0.1;  // regenerant volume as 10% of the feed volume
                double spentTotal = 0.0;
                var spentIonFlow = new double[nComp];
                // Because volFlowL_s cancels, this evaluates to regenRatio (0.1) whenever
                // volFlowL_s is above 1e-15; the floor only keeps a zero flow from dividing by
                // zero.
                double regenFraction = volFlowL_s * regenRatio / Math.Max(volFlowL_s, 1e-15);
                // The spent stream starts as the regenerant inlet (inlet 1) where one is connected;
                // without one, every compound, charged or not, starts at 10% of its feed molar flow.
                double[] regen = regenStr?.GetOverallComposition();
                // The regenerant composition is read by position with the feed's compound list, so
                // both streams must list compounds in the same order.
                for (int i = 0; i < nComp; i++) spentIonFlow[i] = regen != null ? regen[i] * regenStr.GetMolarFlow() : n_feed_compound[i] * regenFraction;

                // Ions removed from the feed leave with the spent regenerant.
                for (int k = 0; k < nIons; k++)
                {
                    int i = chargedIdx[k];
                    // Removed flow is feed minus effluent. If the model returns more than the
                    // feed, the value is clamped to zero, so the spent stream never loses ion
                    // flow. Example: 0.001 mol/s in and 0.0001 mol/s out adds 0.0009 mol/s.
                    double removed = n_feed_compound[i] - effIonFlow[i];
                    spentIonFlow[i] += Math.Max(0.0, removed);
                }

                spentTotal = spentIonFlow.Sum();
                // Spent regenerant leaves at the feed's temperature and pressure, not the
                // regenerant inlet's.
                spentOut.SetTemperature(T);
                spentOut.SetPressure(P);
                spentOut.SetMolarFlow(spentTotal);
                for (int i = 0; i < nComp; i++)
                    spentOut.SetOverallCompoundMolarFlow(compounds[i], spentIonFlow[i]);
            }

            // 8. Store results.
            double esf = 0.0;
            for (int k = 0; k < nIons; k++)
                esf += Cs[k] * (feedConcMeqL[k] / Math.Max(totalFeedMeq, 1e-15));
            esf = Math.Max(0.0, Math.Min(1.0, esf));

            // Breakthrough depends only on capacity, bed volume, total feed meq/L, selectivity and
            // the solution fractions. It does not use Ce or Cs, so the operation mode does not
            // change it.
            double bedVolumes = IonExchangeModel.BedVolumesToBreakthrough(capacityMeqL, bedVolumeL,
                                                                       totalFeedMeq, selectivity,
                                                                       solFractions);

            // Uses the same formula matching as the feed hardness, so effluent and feed hardness
            // pick the same ions.
            double effCa = 0.0, effMg = 0.0;
            for (int k = 0; k < nIons; k++)
            {
                var name = ionFormulas[k];
                if (name == "Ca+2") effCa = Ce[k];
                if (name == "Mg+2") effMg = Ce[k];
            }
            double effHardness = 50.0 * (effCa + effMg);

            var resultsList = new List<IonExchangeResult>();
            for (int k = 0; k < nIons; k++)
            {
                // Percent removal: a feed of 2 meq/L and an effluent of 0.2 gives 90. An ion
                // absent from the feed reports 0, and an effluent above the feed gives a negative
                // value that is clamped to 0 below.
                double rem = feedConcMeqL[k] > 0
                    ? 100.0 * (1.0 - Ce[k] / feedConcMeqL[k])
                    : 0.0;
                resultsList.Add(new IonExchangeResult
                {
                    IonName = ionNames[k],
                    Charge = chargedZ[k],
                    FeedConcentration = feedConcMeqL[k],
                    EffluentConcentration = Ce[k],
                    ResinEquivFraction = Cs[k],
                    SolutionEquivFraction = solFractions[k],
                    RemovalEfficiency = Math.Max(0.0, rem)
                });
            }

            // Results is replaced only at the end. A throw earlier in the run keeps the previous
            // Results, even though the outlets may already have been rewritten.
            Results = new IonExchangeResults
            {
                EffluentMolarFlow = totalEffFlow,
                FeedTotalHardness = feedHardness,
                EffluentTotalHardness = effHardness,
                ResinSaturationFraction = esf,
                BedVolumesToBreakthrough = bedVolumes,
                IonResults = resultsList
            };
        }

        /// <summary>
        /// Null checks make an unconnected outlet a no-op, so this never throws for missing
        /// streams.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            var outl0 = this.GetOutletMaterialStream(0);
            var outl1 = this.GetOutletMaterialStream(1);
            outl0?.ClearAllProps();
            if (outl1 != null) outl1.ClearAllProps();
        }

        /// <summary>
        /// When there are not exactly two inlets and two outlets, it rebuilds all connectors
        /// unattached. Otherwise it only moves and renames the existing ones, so their attachments
        /// survive. Feed and effluent sit at 25% of the height, spent regenerant at 75%, and the
        /// regenerant inlet at bottom centre.
        /// </summary>
        public void CreateConnectors()
        {
            var W = GraphicObject.Width;
            var H = GraphicObject.Height;
            var X = GraphicObject.X;
            var Y = GraphicObject.Y;
            if (GraphicObject.InputConnectors.Count != 2 || GraphicObject.OutputConnectors.Count != 2)
            {
                GraphicObject.InputConnectors.Clear();
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    ConnectorName = "Feed",
                    Type = ConType.ConIn,
                    Position = new Point(X, Y + H * 0.25f),
                    IsAttached = false
                });
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    ConnectorName = "Regenerant",
                    Type = ConType.ConIn,
                    Position = new Point(X + W * 0.5f, Y + H),
                    IsAttached = false
                });
                GraphicObject.OutputConnectors.Clear();
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    ConnectorName = "Treated Effluent",
                    Type = ConType.ConOut,
                    Position = new Point(X + W, Y + H * 0.25f),
                    IsAttached = false
                });
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    ConnectorName = "Spent Regenerant",
                    Type = ConType.ConOut,
                    Position = new Point(X + W, Y + H * 0.75f),
                    IsAttached = false
                });
                // Created only in the rebuild path, at the same bottom-centre point as the
                // regenerant inlet.
                GraphicObject.EnergyConnector = new ConnectionPoint
                {
                    ConnectorName = "Energy",
                    Type = ConType.ConEn,
                    Position = new Point(X + 0.5f * W, Y + H),
                    IsAttached = false
                };
            }
            else
            {
                GraphicObject.InputConnectors[0].Position = new Point(X, Y + H * 0.25f);
                GraphicObject.InputConnectors[0].ConnectorName = "Feed";
                GraphicObject.InputConnectors[1].Position = new Point(X + W * 0.5f, Y + H);
                GraphicObject.InputConnectors[1].ConnectorName = "Regenerant";
                GraphicObject.OutputConnectors[0].Position = new Point(X + W, Y + H * 0.25f);
                GraphicObject.OutputConnectors[0].ConnectorName = "Treated Effluent";
                GraphicObject.OutputConnectors[1].Position = new Point(X + W, Y + H * 0.75f);
                GraphicObject.OutputConnectors[1].ConnectorName = "Spent Regenerant";
            }
        }

        public override object GetIconBitmap()
        {
            // Both icon exports render the vector drawing at 64 by 64, which matches the preferred
            // object size.
            return DrawIcon(64, 64).ToBitmap();
        }

        public override byte[] GetIconBitmapBytes()
        {
            // The image and the encoded data are disposed once ToArray has copied the PNG bytes
            // into a managed array.
            using var bmp = DrawIcon(64, 64);
            using var data = bmp.Encode(SKEncodedImageFormat.Png, 100);
            return data.ToArray();
        }

        /// <summary>
        /// Draws the ion exchange vessel icon (the same code used to paint the flowsheet
        /// object) into a transparent bitmap of the given pixel size.
        /// </summary>
        private static SKImage DrawIcon(int w, int h)
        {
            using var bitmap = new SKBitmap(w, h);
            using var canvas = new SKCanvas(bitmap);
            canvas.Clear(SKColors.Transparent);
            // Drawn at the origin with the full bitmap size, so the vessel fills the whole icon.
            DrawIonExchangeIcon(canvas, 0f, 0f, w, h);
            return SKImage.FromBitmap(bitmap);
        }

        /// <summary>
        /// Draws an ion exchange column into a rectangle (x, y, w, h):
        /// a vertical vessel with a resin bed fill, heads at top and bottom,
        /// distributor lines and nozzles.
        /// </summary>
        private static void DrawIonExchangeIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            // Vessel body colors (purple)
            SKColor vesselFill = new SKColor(160, 140, 190);
            SKColor vesselStroke = new SKColor(90, 70, 130);

            // Every size scales from an inset of 5% of the smaller side. At 64 by 64 the inset is
            // 3.2, which leaves a 57.6 square, a body about 27.6 wide and head ellipses with a
            // half-height of about 6.3.
            float inset = Math.Min(w, h) * 0.05f;
            float bx = x + inset;
            float by = y + inset;
            float bw = w - 2f * inset;
            float bh = h - 2f * inset;

            // Main column body
            float mainW = bw * 0.48f;               // body width
            float cx = bx + bw * 0.5f;              // center x
            float headRy = bh * 0.11f;              // head ellipse half-height
            // The body ends sit 60% of a head half-height inside the box, so the oval heads drawn
            // there cover the body's ends.
            float headTop = by + headRy * 0.6f;     // top of body
            float headBottom = by + bh - headRy * 0.6f;  // bottom of body
            float headRx = mainW * 0.5f;            // head half-width
            float cornerR = Math.Min(mainW, headBottom - headTop) * 0.22f;

            // Body (rounded rect representing the cylindrical shell)
            var bodyRect = new SKRect(cx - headRx, headTop, cx + headRx, headBottom);
            // All shadows are drawn before any fill, so no shadow is painted over a filled part.
            IconDrawing.DrawRoundRectShadow(canvas, bodyRect, cornerR, cornerR, vesselStroke, w, h);

            // Head (convex ellipses, top & bottom ends)
            var topHead = new SKRect(cx - headRx, by, cx + headRx, by + headRy * 2f);
            var bottomHead = new SKRect(cx - headRx, by + bh - headRy * 2f, cx + headRx, by + bh);
            IconDrawing.DrawOvalShadow(canvas, topHead, vesselStroke, w, h);
            IconDrawing.DrawOvalShadow(canvas, bottomHead, vesselStroke, w, h);

            // Body & heads fills
            IconDrawing.DrawVesselOval(canvas, topHead, vesselFill, vesselStroke);
            IconDrawing.DrawVesselOval(canvas, bottomHead, vesselFill, vesselStroke);
            IconDrawing.DrawVesselRoundRect(canvas, bodyRect, cornerR, cornerR, vesselFill, vesselStroke);

            // Resin bed pattern inside
            float bedTop = headTop + (headBottom - headTop) * 0.17f;
            // The resin bed spans 17% to 82% of the body height and 92% of its width.
            float bedBottom = headTop + (headBottom - headTop) * 0.82f;
            var bedRect = new SKRect(cx - headRx * 0.92f, bedTop, cx + headRx * 0.92f, bedBottom);
            IconDrawing.DrawCatalystBed(canvas, bedRect, vesselStroke, 211, 52);

            // Distributor lines above and below the bed
            using (var lp = IconDrawing.CreateBorder(vesselStroke, 1.4f))
            {
                // Each distributor is a bar reaching 70% of the head half-width either side of
                // centre. It has three short stubs at -0.45, 0 and +0.45 of that half-width, and
                // the stubs point toward the bed.
                float lineY = bedTop - (bedTop - headTop) * 0.35f;
                canvas.DrawLine(cx - headRx * 0.7f, lineY, cx + headRx * 0.7f, lineY, lp);
                for (int dot = -1; dot <= 1; dot++)
                {
                    float px = cx + dot * headRx * 0.45f;
                    canvas.DrawLine(px, lineY, px, lineY + headRy * 0.5f, lp);
                }

                float lineY2 = bedBottom + (headBottom - bedBottom) * 0.35f;
                canvas.DrawLine(cx - headRx * 0.7f, lineY2, cx + headRx * 0.7f, lineY2, lp);
                for (int dot = -1; dot <= 1; dot++)
                {
                    float px = cx + dot * headRx * 0.45f;
                    canvas.DrawLine(px, lineY2, px, lineY2 - headRy * 0.5f, lp);
                }
            }

            // Nozzles at top and bottom of the column
            float pipeW = mainW * 0.24f;
            float pipeH = headRy * 0.9f;
            // The nozzles stick out past the top and bottom of the drawing box by 20% of their own
            // height.
            var pipeTop = new SKRect(cx - pipeW * 0.5f, by - pipeH * 0.2f, cx + pipeW * 0.5f, by + pipeH * 0.8f);
            var pipeBottom = new SKRect(cx - pipeW * 0.5f, by + bh - pipeH * 0.8f, cx + pipeW * 0.5f, by + bh + pipeH * 0.2f);
            IconDrawing.DrawVesselRect(canvas, pipeTop, vesselFill, vesselStroke);
            IconDrawing.DrawVesselRect(canvas, pipeBottom, vesselFill, vesselStroke);

            // Regenerant flange line on right side
            var flange = new SKRect(cx + headRx, headTop + (headBottom - headTop) * 0.3f,
                cx + headRx + mainW * 0.28f, headTop + (headBottom - headTop) * 0.3f + pipeH * 0.7f);
            IconDrawing.DrawVesselRect(canvas, flange, vesselFill, vesselStroke);
        }

        /// <summary>
        /// Draw mode 2 shows the cached resource picture. Mode 1 draws the vector icon as a
        /// silhouette, and any other mode draws the plain vector icon.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            if (GraphicObject.DrawMode == 2)
            {
                if (_image is null)
                {
                    try
                    {
                        // The resource bitmap is saved to a temporary PNG and decoded from that
                        // file. Any failure is swallowed and leaves _image null.
                        var bmp = Properties.Resources.ion_exchange;
                        if (bmp != null)
                        {
                            _imagePath = Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var fs = new FileStream(_imagePath, FileMode.Open))
                            using (var skBitmap = SKBitmap.Decode(fs))
                            {
                                _image = SKImage.FromBitmap(skBitmap);
                            }
                        }
                    }
                    catch
                    {
                    }
                    // With no image the vector icon is drawn instead, and loading is tried again
                    // on the next draw.
                    if (_image is null)
                    {
                        DrawIonExchangeIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }
                try
                {
                    // Runs on every mode-2 draw. After the first successful delete, File.Exists is
                    // false and the call does nothing. Errors are ignored.
                    if (File.Exists(_imagePath)) File.Delete(_imagePath);
                }
                catch
                {
                }
                using (var paint = new SKPaint { IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High })
                {
                    canvas.DrawImage(_image, new SKRect(GraphicObject.X, GraphicObject.Y,
                        GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), paint);
                }
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // SilhouetteMode is a static switch on IconDrawing, so it is reset in finally. If
                // it stayed on, every later icon drawing would come out as a silhouette.
                IconDrawing.SilhouetteMode = true;
                try
                {
                    DrawIonExchangeIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                }
                finally
                {
                    IconDrawing.SilhouetteMode = false;
                }
            }
            else
            {
                DrawIonExchangeIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>
        /// Creates and shows a new editor only when there is none or the old one was disposed.
        /// Otherwise it brings the open window forward.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (_editorForm is null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorIonExchange { SimObject = this };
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
            if (_editorForm is not null && !_editorForm.IsDisposed)
            {
                // Calls from a thread other than the UI thread are passed through UIThreadInvoke
                // before the form refreshes.
                if (_editorForm.InvokeRequired)
                {
                    _editorForm.UIThreadInvoke(() => { _editorForm.UpdateInfo(); });
                }
                else
                {
                    _editorForm.UpdateInfo();
                }
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm is not null && !_editorForm.IsDisposed)
            {
                _editorForm.Close();
                // Clearing the reference makes the next DisplayEditForm build a fresh window.
                _editorForm = null;
            }
        }

        public void PopulateEditorPanel(object ctner)
        {
            var container = (DynamicLayout)ctner;

            // The number format is read once here. Forms opened from these buttons keep this value
            // even if the flowsheet option changes later.
            string nf = FlowSheet.FlowsheetOptions.NumberFormat;

            container.CreateAndAddLabelRow("Ion Exchange Unit");
            container.CreateAndAddDescriptionRow("Removes target ions from a feed stream via resin selectivity equilibrium.");

            container.CreateAndAddLabelRow("Parameters");

            container.CreateAndAddButtonRow("Resin & Operation...", null, (btn, e) => ShowIXParametersForm(nf));
            container.CreateAndAddButtonRow("Selectivity Coefficients...", null, (btn, e) => ShowIXSelectivityForm(nf));

            container.CreateAndAddLabelRow("Results");
            container.CreateAndAddButtonRow("View Results...", null, (btn, e) => ShowIXResultsForm(nf));
        }

        /// <summary>
        /// Re-solves the flowsheet after an edit only when the global setting asks for it.
        /// Otherwise the new values take effect on the next run.
        /// </summary>
        void CallSolverIfNeededIX()
        {
            if (GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
            {
                FlowSheet.RequestCalculation(null, false);
            }
        }

        void ShowIXParametersForm(string nf)
        {
            // cfg is the same Config object, so each handler writes straight into the live
            // configuration. There is no apply or cancel step.
            var cfg = Config;
            var layout = Common.GetDefaultContainer();

            layout.CreateAndAddLabelRow("Resin");
            // The selected position is cast straight to the enum, so each drop-down list must stay
            // in the enum's value order. The same holds for the other drop-downs here.
            layout.CreateAndAddDropDownRow("Resin Type",
                new List<string> { "Strong Acid Cation", "Weak Acid Cation", "Strong Base Anion", "Weak Base Anion" },
                (int)cfg.ResinType,
                (dd, e) => { cfg.ResinType = (IXResinType)dd.SelectedIndex; CallSolverIfNeededIX(); });
            layout.CreateAndAddTextBoxRow(nf, "Resin Capacity (eq/L wet resin)", cfg.ResinCapacity,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.ResinCapacity = tb.Text.ParseExpressionToDouble(); CallSolverIfNeededIX(); } });
            layout.CreateAndAddTextBoxRow(nf, "Bed Volume (m³)", cfg.BedVolume,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.BedVolume = tb.Text.ParseExpressionToDouble(); CallSolverIfNeededIX(); } });

            layout.CreateAndAddLabelRow("Operation");
            layout.CreateAndAddDropDownRow("Operation Mode",
                new List<string> { "Equilibrium", "Staged Counter-current" },
                (int)cfg.OperationMode,
                (dd, e) => { cfg.OperationMode = (IXOperationMode)dd.SelectedIndex; CallSolverIfNeededIX(); });
            // The int cast truncates, so 2.9 becomes 2 stages. Calculate only uses staging when
            // the count exceeds 1.
            layout.CreateAndAddTextBoxRow("N0", "Number of Stages", (double)cfg.NumberOfStages,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.NumberOfStages = (int)tb.Text.ParseExpressionToDouble(); CallSolverIfNeededIX(); } });
            layout.CreateAndAddDropDownRow("Regenerant Ion",
                new List<string> { "H⁺", "Na⁺", "OH⁻", "Cl⁻" },
                (int)cfg.RegenerantIon,
                (dd, e) => { cfg.RegenerantIon = (IXRegenerantIon)dd.SelectedIndex; CallSolverIfNeededIX(); });

            layout.CreateAndAddLabelRow("Design");
            layout.CreateAndAddTextBoxRow(nf, "Design Flow Rate (m³/s)", cfg.DesignFlowRate,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.DesignFlowRate = tb.Text.ParseExpressionToDouble(); CallSolverIfNeededIX(); } });

            var form = Common.GetDefaultEditorForm("Ion Exchange — Parameters", 560, 520, layout);
            form.Show();
        }

        void ShowIXSelectivityForm(string nf)
        {
            var cfg = Config;
            var layout = Common.GetDefaultContainer();

            layout.CreateAndAddLabelRow("Selectivity Coefficients (relative to regenerant)");
            layout.CreateAndAddDescriptionRow("Key = ion name (case-insensitive substring); Value = selectivity coefficient K_i (regenerant = 1.0).");
            // A null dictionary is replaced with an empty one. Only keys already present get rows,
            // so this form edits values but cannot add new ions.
            if (cfg.SelectivityCoefficients == null)
                cfg.SelectivityCoefficients = new Dictionary<string, double>();

            var keys = cfg.SelectivityCoefficients.Keys.OrderBy(k => k).ToList();
            foreach (var key in keys)
            {
                // Each text box handler writes back to the key its row was built for.
                var k = key;
                layout.CreateAndAddTextBoxRow(nf, k, cfg.SelectivityCoefficients[k],
                    (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { cfg.SelectivityCoefficients[k] = tb.Text.ParseExpressionToDouble(); CallSolverIfNeededIX(); } });
            }

            var form = Common.GetDefaultEditorForm("Ion Exchange — Selectivity", 520, 560, layout);
            form.Show();
        }

        void ShowIXResultsForm(string nf)
        {
            var layout = Common.GetDefaultContainer();
            // Before a run, or after DeCalculate, only a small notice window is shown.
            if (Results == null)
            {
                layout.CreateAndAddDescriptionRow("No results available. Run the simulation first.");
                var f0 = Common.GetDefaultEditorForm("Ion Exchange — Results", 520, 200, layout);
                f0.Show();
                return;
            }

            layout.CreateAndAddLabelRow("Summary");
            layout.CreateAndAddTwoLabelsRow("Effluent Molar Flow (mol/s)", Results.EffluentMolarFlow.ToString(nf));
            layout.CreateAndAddTwoLabelsRow("Feed Total Hardness (mg/L CaCO₃)", Results.FeedTotalHardness.ToString(nf));
            layout.CreateAndAddTwoLabelsRow("Effluent Total Hardness (mg/L CaCO₃)", Results.EffluentTotalHardness.ToString(nf));
            layout.CreateAndAddTwoLabelsRow("Resin Saturation (%)", (Results.ResinSaturationFraction * 100.0).ToString(nf));
            layout.CreateAndAddTwoLabelsRow("Bed Volumes to Breakthrough", Results.BedVolumesToBreakthrough.ToString(nf));

            if (Results.IonResults != null && Results.IonResults.Count > 0)
            {
                layout.CreateAndAddLabelRow("Per-Ion Results");
                foreach (var ri in Results.IonResults)
                {
                    // The charge is printed with an explicit sign, such as +2 or -1.
                    // Concentrations and removal use fixed decimals regardless of nf.
                    layout.CreateAndAddTwoLabelsRow($"{ri.IonName} (charge {ri.Charge:+0;-0})",
                        $"Feed {ri.FeedConcentration:F3} / Eff {ri.EffluentConcentration:F3} meq/L — {ri.RemovalEfficiency:F1}% removal");
                }
            }

            var form = Common.GetDefaultEditorForm("Ion Exchange — Results", 620, 560, layout);
            form.Show();
        }

        /// <summary>
        /// A JSON round trip. Members marked JsonIgnore, namely the editor window and Results, do
        /// not reach the clone.
        /// </summary>
        public override object CloneJSON()
            => JsonConvert.DeserializeObject<IonExchangeUnitOperation>(JsonConvert.SerializeObject(this));

        public override object CloneXML()
        {
            // Goes through SaveData, so cloning throws under the same access-level check as
            // saving.
            var clone = new IonExchangeUnitOperation();
            clone.LoadData(SaveData());
            return clone;
        }

        public override List<XElement> SaveData()
        {
            // Saving throws when the access level is below 3. LoadData has no such check.
            if (Initialization.GetAccessLevel() < 3)
                throw new Exception("[" + ComponentName + "] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://patreon.com/welnolio to upgrade your membership and try again.");
            var xel = base.SaveData();
            // The base data comes first, followed by this object's own serialized members.
            // LoadData reads both back in the same split.
            xel.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return xel;
        }

        public override bool LoadData(List<XElement> data)
        {
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        public object ReturnInstance(string typename)
            => new IonExchangeUnitOperation();

        private static readonly string[] _inputProps =
        {
            "Resin Type", "Resin Capacity", "Bed Volume", "Operation Mode",
            "Number of Stages", "Regenerant Ion", "Design Flow Rate"
        };

        private static readonly string[] _outputProps =
        {
            "Effluent Molar Flow", "Feed Total Hardness", "Effluent Total Hardness",
            "Resin Saturation Fraction", "Bed Volumes to Breakthrough"
        };

        /// <summary>
        /// WR and ALL both return only the writable inputs. The results are listed only under RO.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            return proptype switch
            {
                PropertyType.WR or PropertyType.ALL => _inputProps,
                PropertyType.RO => _outputProps,
                _ => Array.Empty<string>()
            };
        }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            // Units are used only to convert the effluent molar flow from SI. Inputs and the other
            // outputs come back as stored, with enums as their int values.
            var u = (Units)su;
            switch (prop)
            {
                case "Resin Type": return (int)Config.ResinType;
                case "Resin Capacity": return Config.ResinCapacity;
                case "Bed Volume": return Config.BedVolume;
                case "Operation Mode": return (int)Config.OperationMode;
                case "Number of Stages": return Config.NumberOfStages;
                case "Regenerant Ion": return (int)Config.RegenerantIon;
                case "Design Flow Rate": return Config.DesignFlowRate;
                case "Effluent Molar Flow":
                    // Before a calculation, or after DeCalculate, these outputs return NaN rather
                    // than zero.
                    return Converter.ConvertFromSI(u.molarflow, Results?.EffluentMolarFlow ?? double.NaN);
                case "Feed Total Hardness":
                    return Results?.FeedTotalHardness ?? double.NaN;
                case "Effluent Total Hardness":
                    return Results?.EffluentTotalHardness ?? double.NaN;
                case "Resin Saturation Fraction":
                    return Results?.ResinSaturationFraction ?? double.NaN;
                case "Bed Volumes to Breakthrough":
                    return Results?.BedVolumesToBreakthrough ?? double.NaN;
                default:
                    return base.GetPropertyValue(prop, su);
            }
        }

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            double val = propval is double d ? d : Convert.ToDouble(propval);
            switch (prop)
            {
                case "Resin Type": Config.ResinType = (IXResinType)(int)val; return true;
                case "Resin Capacity": Config.ResinCapacity = val; return true;
                case "Bed Volume": Config.BedVolume = val; return true;
                case "Operation Mode": Config.OperationMode = (IXOperationMode)(int)val; return true;
                case "Number of Stages": Config.NumberOfStages = (int)val; return true;
                case "Regenerant Ion": Config.RegenerantIon = (IXRegenerantIon)(int)val; return true;
                case "Design Flow Rate": Config.DesignFlowRate = val; return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            // Resin Type, Operation Mode, Number of Stages, Regenerant Ion, Resin Saturation
            // Fraction and Bed Volumes to Breakthrough fall through to the base unit lookup.
            var u = (Units)su;
            switch (prop)
            {
                case "Resin Capacity": return "eq/L";
                case "Bed Volume": return "m³";
                case "Design Flow Rate": return "m³/s";
                case "Effluent Molar Flow": return u.molarflow;
                case "Feed Total Hardness":
                case "Effluent Total Hardness": return "mg/L CaCO3";
                default: return base.GetPropertyUnit(prop, su);
            }
        }

        static readonly Converter conv = new Converter();

        // Required ctor for JSON deserialize and cloning
        public IonExchangeUnitOperation()
        {
        }
    }
}
