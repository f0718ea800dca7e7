/*
 * Models a mixing neutralization reactor in the flowsheet. Calculate collects every connected feed
 * and sums its molar, mass, enthalpy and component flows. It then sets the outlet's pressure,
 * flow, composition and temperature or enthalpy spec, estimates pH from the net ionic charge and,
 * in isothermal mode, a heat duty, and stores these in Results. Config holds the user settings
 * shared by the parameter form, the property get/set methods and CreateConnectors, which sizes the
 * inlet ports to Config.NumberOfInlets. The drawing methods render a stirred-tank icon with
 * SkiaSharp, as vector shapes or from a cached bitmap resource, and the results form and property
 * getters read Results after a solve.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UI.Shared;
using WELNOLIO.UnitOperations.ElectrolyteOps.Editors;
using WELNOLIO.UnitOperations.ElectrolyteOps.Shared;
using WELNOLIO.UnitOperations.UnitOperations;
using Eto.Forms;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using XMLSerializer;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    /// <summary>
    /// Unit operation with a variable number of feed ports and one product port; GraphicObject must
    /// be set before CreateConnectors, Calculate or Draw run, since all three read its connectors
    /// or geometry.
    /// </summary>
    public class NeutralizationReactorUnitOperation : UnitOpBaseClass, WELNOLIO.Interfaces.IExternalUnitOperation
    {
        /// <summary>
        /// Open editor window, kept so DisplayEditForm reuses it and UpdateEditForm and
        /// CloseEditForm can reach it; excluded from binary, XML and JSON serialization.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public FormEditorNeutralizationReactor _editorForm;

        /// <summary>
        /// Image decoded from the embedded resource on the first image-only draw and reused on
        /// later draws.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        private SKImage _image;

        public bool IsPremium { get; } = true;

        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Reactors;
        string IExternalUnitOperation.Name => "Neutralization Reactor";
        string IExternalUnitOperation.Description => "Mixes acid/base streams; estimates outlet pH via charge balance";

        public string Prefix => "NR-";
        public override bool MobileCompatible => false;
        public override string GetDisplayName() => "Neutralization Reactor";
        public override string GetDisplayDescription() => "Mixes acid/base streams; estimates outlet pH via charge balance";
        public override string ComponentDescription { get => GetDisplayDescription(); set { } }
        public override double GetPreferredGraphicObjectWidth() => 64;
        public override double GetPreferredGraphicObjectHeight() => 64;

        /// <summary>
        /// Set only by Calculate and cleared by DeCalculate; null means no solve has run, which the
        /// results form and the property getters check for.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore] [JsonIgnore]
        public NeutralizationReactorResults Results { get; private set; }

        /// <summary>
        /// User settings edited through the parameter form and SetPropertyValue and read by
        /// Calculate, CreateConnectors and the property getters.
        /// </summary>
        public NeutralizationReactorConfig Config { get; set; } = new NeutralizationReactorConfig();

        /// <summary>
        /// Temporary file that Draw writes the resource to before decoding it; Draw deletes it once
        /// the image exists.
        /// </summary>
        private string _imagePath = "";

        public NeutralizationReactorUnitOperation() { }

        public override void Calculate(object args = null)
        {
            // Only connected inlets count; a port with no stream is skipped, so
            // Results.ActiveInlets can be smaller than the number of ports.
            var feeds = new List<MaterialStream>();
            for (int i = 0; i < GraphicObject.InputConnectors.Count; i++)
            {
                var f = this.GetInletMaterialStream(i);
                if (f != null) feeds.Add(f);
            }
            // Checked before any outlet changes, so a missing feed or product stream leaves the
            // outlet untouched.
            if (feeds.Count == 0) throw new InvalidOperationException("No inlet streams connected.");

            var outlet = this.GetOutletMaterialStream(0);
            if (outlet == null) throw new InvalidOperationException("Outlet stream not connected.");

            // Compound names and their order come from the first feed; every feed's overall
            // composition is indexed by this order, so all feeds must list the same compounds in
            // the same order.
            var compNames = feeds[0].Phases[0].Compounds.Keys.ToList();
            int nc = compNames.Count;
            var outMoles = new double[nc];

            double totalMolarFlow = 0, totalMassFlow = 0, totalEnthalpy = 0;
            double minPressure = double.MaxValue;
            double weightedTemp = 0;

            foreach (var f in feeds)
            {
                double n = f.GetMolarFlow();
                // Molecular weight falls back to 18 when the phase has none; mass is n·mw/1000, so
                // a molar flow of 10 with mw 36.5 gives 0.365.
                double mw = f.Phases[0].Properties.molecularWeight ?? 18.0;
                double mass = n * mw / 1000.0;
                // Enthalpy is summed as mass times mass enthalpy here and becomes a mass-weighted
                // mean after the loop.
                double h = f.GetMassEnthalpy();
                totalEnthalpy += mass * h;
                totalMolarFlow += n;
                totalMassFlow += mass;
                // Tracks the lowest inlet pressure, used as outlet pressure when
                // Config.UseInletPressure is set.
                minPressure = Math.Min(minPressure, f.GetPressure());
                // Molar-weighted temperature: flows of 1 at 300 K and 3 at 320 K give (300 + 960)
                // / 4 = 315 K.
                weightedTemp += f.GetTemperature() * n;

                var comp = f.GetOverallComposition();
                // Component flow is mole fraction times stream molar flow, added across all feeds.
                for (int i = 0; i < nc; i++)
                    outMoles[i] += comp[i] * n;
            }

            // Guards the division by totalMolarFlow below, which would otherwise give NaN or
            // infinite temperature.
            if (totalMolarFlow <= 0) throw new InvalidOperationException("Sum of inlet molar flows is zero or negative.");
            // Turns the mass-weighted enthalpy sum into the mixture's mass enthalpy; with zero
            // mass the division is skipped.
            if (totalMassFlow > 0) totalEnthalpy /= totalMassFlow;
            double Tin0 = weightedTemp / totalMolarFlow;

            double usedP = Config.UseInletPressure ? minPressure : Config.FixedPressure;

            // Total molar flow is set before the per-compound flows so the compound flows are the
            // values left on the outlet.
            outlet.SetPressure(usedP);
            outlet.SetMolarFlow(totalMolarFlow);
            for (int i = 0; i < nc; i++)
                outlet.SetOverallCompoundMolarFlow(compNames[i], outMoles[i]);

            double outT;
            // The outlet is specified by T and P, but in adiabatic mode by P and H.
            outlet.SetFlashSpec("PT");
            switch (Config.ThermalMode)
            {
                case NeutralizationThermalMode.Isothermal:
                    outT = Config.OutletTemperature;
                    outlet.SetTemperature(outT);
                    break;
                case NeutralizationThermalMode.Adiabatic:
                    outlet.SetMassEnthalpy(totalEnthalpy);
                    outlet.SetFlashSpec("PH");
                    // The PH flash fixes the real outlet temperature; Results reports the
                    // molar-average inlet temperature Tin0 instead of a flashed value.
                    outT = Tin0;
                    break;
                // Any mode other than Isothermal and Adiabatic places the outlet at the
                // molar-average inlet temperature.
                default:
                    outT = Tin0;
                    outlet.SetTemperature(outT);
                    break;
            }

            double estPH = double.NaN;
            double chargeExcess = double.NaN;
            // Evaluates to totalMassFlow, so the charge below is expressed per unit of mixture
            // mass flow and then treated as a per-litre concentration.
            double molarityEq = totalMassFlow / 1000.0 * 1000.0;
            if (molarityEq > 0)
            {
                double sumCharge = 0;
                bool hasCharged = false;
                double nH = 0, nOH = 0;
                for (int i = 0; i < nc; i++)
                {
                    var cc = feeds[0].Phases[0].Compounds[compNames[i]].ConstantProperties;
                    double z = cc.Charge;
                    // Compounds with an absolute charge under 0.5 count as neutral and do not
                    // enter the balance.
                    if (Math.Abs(z) < 0.5) continue;
                    hasCharged = true;
                    double molePerKg = outMoles[i];
                    // Hydrogen ion is recognized as a cation with molar weight under 2 and
                    // hydroxide as an anion with molar weight between 16 and 18; both stay out of
                    // sumCharge, so only the other ions set the net charge.
                    bool isH = z > 0.5 && cc.Molar_Weight < 2.0;
                    bool isOH = z < -0.5 && cc.Molar_Weight > 16 && cc.Molar_Weight < 18;
                    if (isH) nH += molePerKg;
                    else if (isOH) nOH += molePerKg;
                    else sumCharge += z * molePerKg * 1000.0;
                }

                // With no charged compound at all, pH and charge excess stay NaN.
                if (hasCharged)
                {
                    // Equals 1000·Σ z·n divided by mass flow; a net cation flow of 0.01 eq in a
                    // mass flow of 1 gives 10 meq/L.
                    double charge_meqL = sumCharge / molarityEq;
                    chargeExcess = charge_meqL;
                    double Kw = ComputeKw(outT);
                    double z = charge_meqL / 1000.0;
                    // Positive root of H² + zH − Kw = 0, the charge balance H + z = Kw/H; z = 0
                    // with Kw = 1e-14 gives 1e-7 (pH 7), z = 0.01 gives about 1e-12 (pH 12) and z
                    // = −0.01 gives about 0.01 (pH 2).
                    double hroot = (-z + Math.Sqrt(z * z + 4.0 * Kw)) / 2.0;
                    // For a large positive z the difference can round to zero, in which case pH
                    // stays NaN.
                    if (hroot > 0) estPH = -Math.Log10(hroot);
                }
            }

            double heatDuty = double.NaN;
            // Heat duty is only computed in isothermal mode; in every other mode it stays NaN.
            if (Config.ThermalMode == NeutralizationThermalMode.Isothermal)
            {
                // The outlet is flashed at its T and P first, so its enthalpy is this solve's.
                outlet.Calculate();
                double outH = outlet.GetMassEnthalpy();
                double inH = totalMassFlow > 0 ? totalEnthalpy : 0;
                if (!double.IsNaN(outH) && totalMassFlow > 0)
                    heatDuty = (outH - inH) * totalMassFlow * 1000.0;
            }

            Results = new NeutralizationReactorResults
            {
                OutletTemperature = outT,
                OutletPressure = usedP,
                OutletMolarFlow = totalMolarFlow,
                OutletMassFlow = totalMassFlow,
                EstimatedPH = estPH,
                NetChargeExcess = chargeExcess,
                HeatDuty = heatDuty,
                ActiveInlets = feeds.Count
            };
        }

        /// <summary>
        /// Temperature correlation for water's ionization: at 298.15 K the exponent is about
        /// 13.996, so Kw is about 1.01e-14; a non-positive or NaN temperature is replaced by 298.15
        /// K.
        /// </summary>
        private static double ComputeKw(double T)
        {
            if (T <= 0 || double.IsNaN(T)) T = 298.15;
            double logKw = 4471.0 / T - 6.0846 + 0.017053 * T;
            return Math.Pow(10, -logKw);
        }

        /// <summary>
        /// Drops Results and clears the product stream's properties so no stale values remain after
        /// an invalidated solve.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            this.GetOutletMaterialStream(0)?.ClearAllProps();
        }

        /// <summary>
        /// When the port counts already match, ports are only moved and renamed so existing stream
        /// attachments survive; otherwise all ports are rebuilt unattached and the energy port is
        /// recreated.
        /// </summary>
        public void CreateConnectors()
        {
            float gw = GraphicObject.Width, gh = GraphicObject.Height, gx = GraphicObject.X, gy = GraphicObject.Y;
            int n = Config.NumberOfInlets;
            if (GraphicObject.InputConnectors.Count == n && GraphicObject.OutputConnectors.Count == 1)
            {
                for (int i = 0; i < n; i++)
                {
                    // Inlets are spread evenly down the left edge: with n = 2 and height 64 they
                    // sit at 21.3 and 42.7 below the top.
                    float cy = gy + gh * (i + 1f) / ((float)n + 1f);
                    GraphicObject.InputConnectors[i].Position = new WELNOLIO.DrawingTools.Point.Point(gx, cy);
                    GraphicObject.InputConnectors[i].ConnectorName = "Feed " + (i + 1).ToString();
                }
                GraphicObject.OutputConnectors[0].Position = new WELNOLIO.DrawingTools.Point.Point(gx + gw, gy + 0.5f * gh);
                GraphicObject.OutputConnectors[0].ConnectorName = "Product";
                return;
            }

            // Rebuilding discards the old port objects along with whatever streams were attached
            // to them.
            GraphicObject.InputConnectors.Clear();
            for (int i = 0; i < n; i++)
            {
                float cy = gy + gh * (i + 1f) / ((float)n + 1f);
                GraphicObject.InputConnectors.Add(new ConnectionPoint { ConnectorName = "Feed " + (i + 1).ToString(), Type = ConType.ConIn, Position = new WELNOLIO.DrawingTools.Point.Point(gx, cy), IsAttached = false });
            }
            GraphicObject.OutputConnectors.Clear();
            GraphicObject.OutputConnectors.Add(new ConnectionPoint { ConnectorName = "Product", Type = ConType.ConOut, Position = new WELNOLIO.DrawingTools.Point.Point(gx + gw, gy + 0.5f * gh), IsAttached = false });
            // The energy port sits at the bottom centre and is only recreated on this rebuild
            // path.
            GraphicObject.EnergyConnector = new ConnectionPoint { ConnectorName = "Energy", Type = ConType.ConEn, Position = new WELNOLIO.DrawingTools.Point.Point(gx + 0.5f * gw, gy + gh), IsAttached = false };
        }

        public override object GetIconBitmap()
        {
            return DrawIcon(64, 64).ToBitmap();
        }

        public override byte[] GetIconBitmapBytes()
        {
            // Encodes the 64×64 icon as PNG at quality 100; surface and encoded data are disposed
            // once the bytes are copied out.
            using (var surface = DrawIcon(64, 64))
            using (var data = surface.Encode(SKEncodedImageFormat.Png, 100))
                return data.ToArray();
        }

        private static SKImage DrawIcon(int w, int h)
        {
            using (var bmp = new SKBitmap(w, h, false))
            using (var canvas = new SKCanvas(bmp))
            {
                // Transparent background so only the vessel is visible when the icon is placed on
                // other content.
                canvas.Clear(SKColors.Transparent);
                DrawNeutralizationIcon(canvas, 0, 0, w, h);
                return SKImage.FromBitmap(bmp);
            }
        }

        private static void DrawNeutralizationIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            // This unit always draws the vessel without the settling zone, using a tan fill and a
            // dark brown accent.
            DrawCstr(canvas, x, y, w, h, new SKColor(180, 160, 125), new SKColor(100, 80, 45), false);
        }

        /// <summary>
        /// Draws a vessel with domed head, agitator and nozzles fitted into the w×h box at (x, y);
        /// showSettlingZone adds a shaded lower band and a side nozzle.
        /// </summary>
        internal static void DrawCstr(SKCanvas canvas, float x, float y, int w, int h,
            SKColor fill, SKColor accent, bool showSettlingZone)
        {
            // Padding is 5% of the smaller side: for 64×64 it is 3.2, leaving a 57.6 × 57.6
            // drawing area.
            float pw = Math.Min(w, h) * 0.05f;
            float gx = x + pw, gy = y + pw;
            float tw = w - 2 * pw, th = h - 2 * pw;

            float vw = tw * 0.72f;
            float vh = vw * 1.3f;
            // The vessel is 1.3 times as tall as it is wide but capped at 88% of the area height;
            // for 64×64 the height 53.9 is capped to 50.7 and the width becomes 39.0.
            if (vh > th * 0.88f) { vh = th * 0.88f; vw = vh / 1.3f; }

            float cx = gx + tw * 0.5f;
            // Centres the vessel vertically, then moves it down 8% of its height to leave room for
            // the head and nozzles above.
            float cy = gy + (th - vh) * 0.5f + vh * 0.08f;
            float cy2 = cy + vh * 0.88f;
            float head = vw * 0.5f;
            float rx = Math.Min(vw, cy2 - cy) * 0.22f;

            float headH = vh * 0.16f;

            var headTop = new SKRect(cx - head, cy - headH, cx + head, cy + headH);
            var body = new SKRect(cx - head, cy, cx + head, cy2);
            // Shadows are drawn first so the head and body fills paint over them.
            IconDrawing.DrawRoundRectShadow(canvas, body, rx, rx, accent, w, h);
            IconDrawing.DrawOvalShadow(canvas, headTop, accent, w, h);

            IconDrawing.DrawVesselOval(canvas, headTop, fill, accent);
            IconDrawing.DrawVesselRoundRect(canvas, body, rx, rx, fill, accent);

            if (showSettlingZone)
            {
                // The settling zone covers the lowest 30% of the body, inset by 2 on each side.
                var zone = new SKRect(body.Left + 2, body.Top + body.Height * 0.7f, body.Right - 2, body.Bottom - 2);
                IconDrawing.DrawCatalystBed(canvas, zone, accent, 0x5B, 18);
                using (var zonePaint = new SKPaint { Color = accent.WithAlpha(55), Style = SKPaintStyle.Fill, IsAntialias = true })
                    canvas.DrawRect(zone, zonePaint);
            }

            using (var agitPaint = IconDrawing.CreateBorder(accent, 2f))
            {
                // The shaft runs from a quarter of the way into the head down to 55% of the body
                // height, ending in an impeller bar half the vessel width with short vertical
                // ticks at each end.
                float shaftTopY = headTop.Top + headTop.Height * 0.25f;
                float shaftBotY = cy + (cy2 - cy) * 0.55f;
                canvas.DrawLine(cx, shaftTopY, cx, shaftBotY, agitPaint);
                float impGap = vw * 0.5f;
                canvas.DrawLine(cx - impGap * 0.5f, shaftBotY, cx + impGap * 0.5f, shaftBotY, agitPaint);
                canvas.DrawLine(cx - impGap * 0.5f, shaftBotY - 3, cx - impGap * 0.5f, shaftBotY + 3, agitPaint);
                canvas.DrawLine(cx + impGap * 0.5f, shaftBotY - 3, cx + impGap * 0.5f, shaftBotY + 3, agitPaint);
            }

            float nW = vw * 0.18f;
            float nH = headH * 0.9f;
            float nTop = headTop.Top - nH * 0.2f;
            // Two nozzles sit on the head at ±25% of the vessel width and a third at the bottom of
            // the body.
            var n1 = new SKRect(cx - vw * 0.25f - nW * 0.5f, nTop, cx - vw * 0.25f + nW * 0.5f, nTop + nH);
            var n2 = new SKRect(cx + vw * 0.25f - nW * 0.5f, nTop, cx + vw * 0.25f + nW * 0.5f, nTop + nH);
            IconDrawing.DrawVesselRect(canvas, n1, fill, accent);
            IconDrawing.DrawVesselRect(canvas, n2, fill, accent);

            var n3 = new SKRect(cx - nW * 0.6f, cy2 - 1, cx + nW * 0.6f, cy2 + nH * 1.1f);
            IconDrawing.DrawVesselRect(canvas, n3, fill, accent);

            if (showSettlingZone)
            {
                // Side nozzle on the right wall, a quarter of the way down the body.
                float szY = cy + (cy2 - cy) * 0.25f;
                var n4 = new SKRect(cx + head - 1, szY - nW * 0.45f, cx + head + nH * 1.2f, szY + nW * 0.45f);
                IconDrawing.DrawVesselRect(canvas, n4, fill, accent);
            }
        }

        public override void DisplayEditForm()
        {
            // Reuses the open editor window if there is one; a new one is created only when none
            // exists or the old one was disposed.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorNeutralizationReactor { SimObject = this };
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
                // Form updates are marshalled to the UI thread when called from another thread,
                // such as after a background solve.
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(() => _editorForm.UpdateInfo());
                else
                    _editorForm.UpdateInfo();
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                _editorForm.Close();
                // Cleared so the next DisplayEditForm builds a fresh window.
                _editorForm = null;
            }
        }

        public void PopulateEditorPanel(object ctner)
        {
            // The unit system and number format are read once here; the two buttons keep those
            // values for the forms they open.
            var layout = (DynamicLayout)ctner;
            var su = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            string nf = FlowSheet.FlowsheetOptions.NumberFormat;

            Common.CreateAndAddLabelRow(layout, "Neutralization Reactor");
            Common.CreateAndAddDescriptionRow(layout, "Mixes up to 6 electrolyte streams and estimates outlet pH via charge balance.");

            Common.CreateAndAddLabelRow(layout, "Parameters");
            Common.CreateAndAddButtonRow(layout, "Edit Parameters...", null, (btn, ev) => ShowNRParametersForm(nf, su));

            Common.CreateAndAddLabelRow(layout, "Results");
            Common.CreateAndAddButtonRow(layout, "View Results...", null, (btn, ev) => ShowNRResultsForm(nf, su));
        }

        private void CallSolverIfNeededNR()
        {
            // Edits trigger a new solve only when the global setting asks for it.
            if (Settings.CallSolverOnEditorPropertyChanged) FlowSheet.RequestCalculation();
        }

        private void ShowNRParametersForm(string nf, IUnitsOfMeasure su)
        {
            // Handlers write through cfg, the object Config referred to when the form opened.
            var cfg = Config;
            var container = Common.GetDefaultContainer();

            Common.CreateAndAddLabelRow(container, "Inlets");
            Common.CreateAndAddTextBoxRow(container, "N0", "Number of Inlets (2-6)", cfg.NumberOfInlets, (tb, ev) =>
            {
                if (tb.Text.IsValidDoubleExpression())
                {
                    // Truncated to an integer and clamped to 2–6: entering 7.9 gives 6 and
                    // entering 1 gives 2; the ports are then rebuilt to match.
                    cfg.NumberOfInlets = Math.Max(2, Math.Min(6, (int)tb.Text.ParseExpressionToDouble()));
                    CreateConnectors();
                    CallSolverIfNeededNR();
                }
            });

            Common.CreateAndAddLabelRow(container, "Thermal");
            // The dropdown index is cast straight to the thermal-mode enum, so the list order must
            // match the enum's values.
            Common.CreateAndAddDropDownRow(container, "Thermal Mode", new List<string> { "Use Inlet Temperature", "Isothermal (Fixed T)", "Adiabatic" }, (int)cfg.ThermalMode, (dd, ev) => { cfg.ThermalMode = (NeutralizationThermalMode)dd.SelectedIndex; CallSolverIfNeededNR(); });
            // Shown in the user's temperature unit and stored back in SI.
            Common.CreateAndAddTextBoxRow(container, nf, "Outlet Temperature (" + su.temperature + ")", cfg.OutletTemperature.ConvertFromSI(su.temperature), (tb, ev) => { if (tb.Text.IsValidDoubleExpression()) { cfg.OutletTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature); CallSolverIfNeededNR(); } });

            Common.CreateAndAddLabelRow(container, "Pressure");
            // An indeterminate check state is stored as false.
            Common.CreateAndAddCheckBoxRow(container, "Use Lowest Inlet Pressure", cfg.UseInletPressure, (chk, ev) => { cfg.UseInletPressure = chk.Checked.GetValueOrDefault(); CallSolverIfNeededNR(); });
            Common.CreateAndAddTextBoxRow(container, nf, "Fixed Outlet Pressure (" + su.pressure + ")", cfg.FixedPressure.ConvertFromSI(su.pressure), (tb, ev) => { if (tb.Text.IsValidDoubleExpression()) { cfg.FixedPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure); CallSolverIfNeededNR(); } });

            var form = Common.GetDefaultEditorForm("Neutralization Reactor — Parameters", 560, 460, container);
            form.Show();
        }

        private void ShowNRResultsForm(string nf, IUnitsOfMeasure su)
        {
            var container = Common.GetDefaultContainer();

            // Before any solve, a short message form is shown instead of the results.
            if (Results == null)
            {
                Common.CreateAndAddDescriptionRow(container, "No results available. Run the simulation first.");
                var form0 = Common.GetDefaultEditorForm("Neutralization Reactor — Results", 520, 200, container);
                form0.Show();
                return;
            }

            Common.CreateAndAddLabelRow(container, "Outlet Conditions");
            Common.CreateAndAddTwoLabelsRow(container, "Outlet T", Results.OutletTemperature.ConvertFromSI(su.temperature).ToString(nf) + " " + su.temperature);
            Common.CreateAndAddTwoLabelsRow(container, "Outlet P", Results.OutletPressure.ConvertFromSI(su.pressure).ToString(nf) + " " + su.pressure);
            Common.CreateAndAddTwoLabelsRow(container, "Outlet Molar Flow", Results.OutletMolarFlow.ConvertFromSI(su.molarflow).ToString(nf) + " " + su.molarflow);
            Common.CreateAndAddTwoLabelsRow(container, "Outlet Mass Flow", Results.OutletMassFlow.ConvertFromSI(su.massflow).ToString(nf) + " " + su.massflow);

            Common.CreateAndAddLabelRow(container, "Chemistry");
            Common.CreateAndAddTwoLabelsRow(container, "Estimated pH", Results.EstimatedPH.ToString(nf));
            Common.CreateAndAddTwoLabelsRow(container, "Net Charge Excess (meq/L)", Results.NetChargeExcess.ToString(nf));
            // Heat duty is divided by 1000 before conversion to the display unit, matching
            // GetPropertyValue.
            Common.CreateAndAddTwoLabelsRow(container, "Heat Duty", (Results.HeatDuty / 1000.0).ConvertFromSI(su.heatflow).ToString(nf) + " " + su.heatflow);
            Common.CreateAndAddTwoLabelsRow(container, "Active Inlets", Results.ActiveInlets.ToString());

            var form = Common.GetDefaultEditorForm("Neutralization Reactor — Results", 560, 420, container);
            form.Show();
        }

        /// <summary>
        /// Copies through JSON; Results and the editor form are ignored, so the clone has the
        /// settings but no results.
        /// </summary>
        public override object CloneJSON() => JsonConvert.DeserializeObject<NeutralizationReactorUnitOperation>(JsonConvert.SerializeObject(this));
        /// <summary>
        /// Goes through SaveData, so cloning this way fails wherever saving is refused.
        /// </summary>
        public override object CloneXML() { var newObj = new NeutralizationReactorUnitOperation(); newObj.LoadData(this.SaveData()); return newObj; }
        public override List<System.Xml.Linq.XElement> SaveData()
        {
            // Saving throws when the access level reported by initialization is below 3, before
            // any base data is written.
            if (Support.Initialization.GetAccessLevel() < 3) throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://subscriptions.example/upgrade to upgrade your membership and try again.", ComponentName));
            var elements = base.SaveData();
            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this));
            return elements;
        }
        /// <summary>
        /// Base data is loaded first; the return value reports only whether this object's own
        /// fields were deserialized.
        /// </summary>
        public override bool LoadData(List<System.Xml.Linq.XElement> data) { base.LoadData(data); return XMLSerializer.XMLSerializer.Deserialize(this, data); }
        /// <summary>
        /// Returns a new default instance whatever typename is passed.
        /// </summary>
        public object ReturnInstance(string typename) => new NeutralizationReactorUnitOperation();

        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            // Mode 2 draws the cached bitmap, mode 1 the icon in silhouette style, and any other
            // mode the normal vector icon.
            if (GraphicObject.DrawMode == 2) // DrawMode.ImageOnly
            {
                if (_image == null)
                {
                    try
                    {
                        var res = Properties.Resources.neutralization_reactor;
                        if (res != null)
                        {
                            // The resource is saved to a temporary PNG file and decoded from it
                            // with SkiaSharp.
                            _imagePath = Path.GetTempFileName();
                            res.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var fs = new FileStream(_imagePath, FileMode.Open))
                            using (var skBitmap = SKBitmap.Decode(fs))
                                _image = SKImage.FromBitmap(skBitmap);
                        }
                    }
                    catch { }
                    // Any loading failure leaves _image null, so this draw uses the vector icon
                    // and the next image-only draw tries loading again.
                    if (_image == null)
                    {
                        DrawNeutralizationIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }
                // Removes the temporary file on every image draw where it still exists; a failed
                // delete is ignored.
                try { if (File.Exists(_imagePath)) File.Delete(_imagePath); } catch { }
                using (var paint = new SKPaint { IsAntialias = Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High })
                    canvas.DrawImage(_image, new SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), paint);
            }
            else if (GraphicObject.DrawMode == 1) // DrawMode.Silhouette
            {
                // SilhouetteMode is a static flag shared by all drawing; finally resets it even if
                // drawing throws, so other objects are not drawn as silhouettes.
                IconDrawing.SilhouetteMode = true;
                try { DrawNeutralizationIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height); }
                finally { IconDrawing.SilhouetteMode = false; }
            }
            else
            {
                DrawNeutralizationIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>
        /// These names must match the case labels in GetPropertyValue, SetPropertyValue and
        /// GetPropertyUnit.
        /// </summary>
        private static readonly string[] _inputProps = { "Thermal Mode", "Outlet Temperature", "Use Inlet Pressure", "Fixed Pressure", "Number of Inlets" };
        private static readonly string[] _outputProps = { "Outlet Temperature", "Outlet Pressure", "Outlet Molar Flow", "Outlet Mass Flow", "Estimated pH", "Heat Duty" };
        private static readonly Converter conv = new Converter();

        public override string[] GetProperties(PropertyType proptype)
        {
            switch (proptype)
            {
                case PropertyType.ALL:
                // ALL and WR return the same list, the writable settings; RO returns the
                // calculated outputs.
                case PropertyType.WR: return _inputProps;
                case PropertyType.RO: return _outputProps;
                default: return Array.Empty<string>();
            }
        }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            // The unit system is cast to the concrete Units class, so any other implementation
            // throws InvalidCastException.
            var u = (SharedClasses.SystemsOfUnits.Units)su;
            switch (prop)
            {
                case "Thermal Mode": return (int)Config.ThermalMode;
                // Outside isothermal mode the outlet is not at the set value: the calculated one is read.
                case "Outlet Temperature": return Converter.ConvertFromSI(u.temperature, Config.ThermalMode != NeutralizationThermalMode.Isothermal && Results != null ? Results.OutletTemperature : Config.OutletTemperature);
                case "Use Inlet Pressure": return Config.UseInletPressure;
                case "Fixed Pressure": return Converter.ConvertFromSI(u.pressure, Config.FixedPressure);
                case "Number of Inlets": return Config.NumberOfInlets;
                // Calculated outputs read as NaN until a solve has set Results.
                case "Outlet Pressure": return Converter.ConvertFromSI(u.pressure, Results?.OutletPressure ?? double.NaN);
                case "Outlet Molar Flow": return Converter.ConvertFromSI(u.molarflow, Results?.OutletMolarFlow ?? double.NaN);
                case "Outlet Mass Flow": return Converter.ConvertFromSI(u.massflow, Results?.OutletMassFlow ?? double.NaN);
                case "Estimated pH": return Results?.EstimatedPH ?? double.NaN;
                // Same divide-by-1000 as the results form before converting to the heat-flow unit.
                case "Heat Duty": return Converter.ConvertFromSI(u.heatflow, (Results?.HeatDuty ?? double.NaN) / 1000.0);
                default: return base.GetPropertyValue(prop, su);
            }
        }

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var u = (SharedClasses.SystemsOfUnits.Units)su;
            // Only the numeric properties convert propval, so "Use Inlet Pressure" takes "false" as text.
            double val() => propval is double d ? d : Convert.ToDouble(propval);
            switch (prop)
            {
                // The number is truncated to an integer before being cast to the enum.
                case "Thermal Mode": Config.ThermalMode = (NeutralizationThermalMode)(int)val(); return true;
                case "Outlet Temperature": Config.OutletTemperature = Converter.ConvertToSI(u.temperature, val()); return true;
                case "Use Inlet Pressure": Config.UseInletPressure = Convert.ToBoolean(propval); return true;
                case "Fixed Pressure": Config.FixedPressure = Converter.ConvertToSI(u.pressure, val()); return true;
                // Here the value is only truncated to an integer, without the 2–6 clamp applied by
                // the parameter form, and the ports are then rebuilt.
                case "Number of Inlets": Config.NumberOfInlets = (int)val(); CreateConnectors(); return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var u = (SharedClasses.SystemsOfUnits.Units)su;
            // Unitless properties, such as thermal mode and inlet count, fall through to the base
            // class.
            switch (prop)
            {
                case "Outlet Temperature": return u.temperature;
                case "Fixed Pressure":
                case "Outlet Pressure": return u.pressure;
                case "Outlet Molar Flow": return u.molarflow;
                case "Outlet Mass Flow": return u.massflow;
                case "Heat Duty": return u.heatflow;
                default: return base.GetPropertyUnit(prop, su);
            }
        }
    }
}
