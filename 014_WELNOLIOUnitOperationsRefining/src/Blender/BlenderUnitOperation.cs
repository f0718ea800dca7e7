/*
 * Models a shortcut product blender that pools up to four material streams into one outlet and
 * carries per-compound contaminant data through the blend. Calculate sums component molar flows
 * over the connected inlets, sets the outlet temperature as a mass-weighted mean and the pressure
 * by the configured mode, then writes flow-weighted contaminant values onto the outlet compounds
 * and aggregates them into a pool summary stored in Results. The property accessors and editor
 * panel read Config and Results, so output values stay zero until Calculate has run. Drawing, icon
 * export and connector layout do not touch the calculation, but CreateConnectors sets up the four
 * inlet ports and the one outlet port that Calculate reads by index.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.GlobalSettings;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using WELNOLIO.UnitOperations.Refining.Blender.Editor;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.UnitOperations.Refining.Blender
{
    public class BlenderUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Caps both the number of inlet slots Calculate scans and the number of input connectors
        /// CreateConnectors keeps.
        /// </summary>
        private const int MaxInlets = 4;

        /// <summary>
        /// Decoded image for draw mode 2, built on the first successful draw and reused afterwards;
        /// excluded from serialization.
        /// </summary>
        [System.NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        SkiaSharp.SKImage _image;

        /// <summary>
        /// The open editor window, if any; DisplayEditForm reuses it as long as it is not disposed.
        /// </summary>
        [System.NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        public FormEditorBlender _editorForm;

        public bool IsRefining { get; } = true;

        public BlenderConfiguration Config { get; set; } = new BlenderConfiguration();

        public override WELNOLIO.Interfaces.Enums.SimulationObjectClass ObjectClass => WELNOLIO.Interfaces.Enums.SimulationObjectClass.MixersSplitters;

        string IExternalUnitOperation.Name => GetDisplayName();
        string IExternalUnitOperation.Description => GetDisplayDescription();
        public string Prefix => "BLD-";

        public override bool MobileCompatible => false;

        public override string GetDisplayName() { return "Product Blender (Shortcut)"; }
        public override string GetDisplayDescription() { return "Shortcut Product Blender"; }

        public override string ComponentDescription { get { return GetDisplayDescription(); } set { } }
        public override double GetPreferredGraphicObjectWidth() => 80;
        public override double GetPreferredGraphicObjectHeight() => 80;

        /// <summary>
        /// Set only by Calculate and cleared by DeCalculate; because XML and JSON serialization
        /// ignore it, it is null after loading or cloning until the next calculation.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore, Newtonsoft.Json.JsonIgnore]
        public BlenderResults Results { get; private set; }
        /// <summary>
        /// Requires an outlet on port 0 and at least one inlet; otherwise it throws
        /// InvalidOperationException before the outlet is changed.
        /// </summary>
        public override void Calculate(object args = null)
        {
            var outlet = this.GetOutletMaterialStream(0);
            if (outlet == null) throw new InvalidOperationException("Outlet stream not connected.");

            List<MaterialStream> inlets = new List<MaterialStream>();
            // Empty slots are skipped, so inlets may sit on any of the four ports, with gaps
            // between them.
            for (int i = 0; i < MaxInlets; i++)
            {
                var inlet = this.GetInletMaterialStream(i);
                if (inlet != null) inlets.Add(inlet);
            }

            if (inlets.Count == 0) throw new InvalidOperationException("At least one inlet must be connected.");

            // The outlet's compound list comes from the first connected inlet's overall phase, and
            // only these compounds are written to the outlet below.
            List<string> compoundNames = inlets[0].Phases[0].Compounds.Keys.ToList();
            Dictionary<string, double> compoundMolarFlows = new Dictionary<string, double>();
            Dictionary<string, ICompound> outletCompounds = new Dictionary<string, ICompound>();
            // Each compound gets one accumulator array covering every contaminant key followed by
            // every PNA key, indexed in the order of keys.
            string[] keys = ContaminantKeys.All.Concat(ContaminantKeys.PNA).ToArray();
            Dictionary<string, double[]> keyFlows = new Dictionary<string, double[]>();

            foreach (string cname in compoundNames)
                compoundMolarFlows[cname] = 0.0;

            double totalMassFlow = 0.0, totalMassT = 0.0;
            // minPressure starts at double.MaxValue so the first inlet always replaces it.
            double minPressure = double.MaxValue, sumPressure = 0.0;

            foreach (var inlet in inlets)
            {
                double inletMolarFlow = inlet.GetMolarFlow();
                double inletMassFlow = inlet.Phases[0].Properties.massflow.GetValueOrDefault(0.0);
                double inletTemp = inlet.GetTemperature();
                double inletPress = inlet.GetPressure();
                // Fractions are paired with compound names by position, so this relies on
                // GetOverallComposition using the same order as the phase's Compounds keys.
                double[] inletComp = inlet.GetOverallComposition();
                var inletCompNames = inlet.Phases[0].Compounds.Keys.ToList();

                for (int i = 0; i < inletCompNames.Count; i++)
                {
                    string cname = inletCompNames[i];
                    // A compound missing from the first inlet still gets an entry here, but the
                    // outlet loops below walk only compoundNames.
                    if (!compoundMolarFlows.ContainsKey(cname)) compoundMolarFlows[cname] = 0.0;
                    compoundMolarFlows[cname] += inletComp[i] * inletMolarFlow;
                    // Each inlet's own contaminant values, weighted by its flow of the compound.
                    if (!keyFlows.ContainsKey(cname)) keyFlows[cname] = new double[keys.Length];
                    // Example: a compound arriving at 1 mol/s with value 0.2 and at 3 mol/s with
                    // value 0.6 accumulates 0.2 + 1.8 = 2.0, which is later divided by 4 mol/s to
                    // give 0.5.
                    for (int k = 0; k < keys.Length; k++)
                        keyFlows[cname][k] += inletComp[i] * inletMolarFlow * ContaminantKeys.Get(inlet.Phases[0].Compounds[cname], keys[k]);
                }

                totalMassFlow += inletMassFlow;
                // Temperature is mixed by mass weighting rather than by enthalpy; for example, 10
                // kg/s at 300 K and 30 kg/s at 340 K give (3000 + 10200) / 40 = 330 K.
                totalMassT += inletMassFlow * inletTemp;
                if (inletPress < minPressure) minPressure = inletPress;
                sumPressure += inletPress;
            }

            // With zero total mass flow the weighted mean is undefined, so the first inlet's
            // temperature is used instead.
            double outletTemp = totalMassFlow > 0 ? totalMassT / totalMassFlow : inlets[0].GetTemperature();
            // Only "Average", in any letter case, selects the unweighted arithmetic mean; any
            // other value, including null, falls back to the lowest inlet pressure. For inlets at
            // 200 and 300 kPa, Average gives 250 and Min gives 200.
            double outletPressure = string.Equals(Config.PressureMode, "Average", StringComparison.OrdinalIgnoreCase)
                ? (sumPressure / inlets.Count)
                : minPressure;

            // Clearing first removes properties left from a previous run before the new
            // temperature, pressure and flows are set.
            outlet.ClearAllProps();
            outlet.SetTemperature(outletTemp);
            outlet.SetPressure(outletPressure);

            double totalOutletMoles = 0.0;
            // The outlet's total molar flow is the sum of the component flows written here, so it
            // counts only compounds in compoundNames.
            foreach (string cname in compoundNames)
            {
                double cmf = compoundMolarFlows.ContainsKey(cname) ? compoundMolarFlows[cname] : 0.0;
                outlet.SetOverallCompoundMolarFlow(cname, cmf);
                totalOutletMoles += cmf;
            }
            outlet.SetMolarFlow(totalOutletMoles);
            // PT makes temperature and pressure the specified pair for the outlet's flash.
            outlet.SetFlashSpec("PT");

            // Contaminant data (each compound's flow-weighted mean over the inlets) is set on every
            // phase of the outlet, not just the overall phase, and pooled from the overall phase.
            // This runs after the flash spec is set.
            for (int p = 0; p < outlet.Phases.Count; p++)
            {
                foreach (string cname in compoundNames)
                {
                    // Compounds absent from this phase, or with zero or NaN blended flow, are
                    // skipped, which also keeps the division below from dividing by zero.
                    if (!outlet.Phases[p].Compounds.ContainsKey(cname) || !(compoundMolarFlows[cname] > 0)) continue;
                    for (int k = 0; k < keys.Length; k++)
                        ContaminantKeys.Set(outlet.Phases[p].Compounds[cname], keys[k], keyFlows[cname][k] / compoundMolarFlows[cname]);
                    // Only the overall phase's compound objects are collected for pooling, keyed
                    // by name.
                    if (p == 0) outletCompounds[cname] = outlet.Phases[0].Compounds[cname];
                }
            }

            // outletCompounds holds only compounds with positive blended flow, while
            // compoundMolarFlows is passed whole, including entries for compounds that are not on
            // the outlet.
            var pool = ContaminantAggregator.Aggregate(compoundMolarFlows, outletCompounds);

            // The snapshot keeps SI values; GetPropertyValue converts them for display.
            Results = new BlenderResults
            {
                InletsConnected = inlets.Count,
                TotalMassFlow = totalMassFlow,
                TotalMolarFlow = totalOutletMoles,
                OutletTemperature = outletTemp,
                OutletPressure = outletPressure,
                Pool = pool
            };
        }

        /// <summary>
        /// Clears the stored results and the outlet's properties; when no outlet is connected, the
        /// null-conditional call leaves the outlet step out.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            var outlet = this.GetOutletMaterialStream(0);
            outlet?.ClearAllProps();
        }

        /// <summary>
        /// Throws when the access level is below 2; otherwise it appends this object's serialized
        /// properties to the base data. CloneXML goes through this method, so the same check
        /// applies to it.
        /// </summary>
        public override System.Collections.Generic.List<System.Xml.Linq.XElement> SaveData()
        {
            if (Support.Initialization.GetAccessLevel() < 2)
            {
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.", ComponentName));
            }

            var data = base.SaveData();
            data.AddRange(XMLSerializer.XMLSerializer.Serialize(this));
            return data;
        }

        /// <summary>
        /// The base loader runs first and its result is discarded; the return value comes from the
        /// property deserializer alone.
        /// </summary>
        public override bool LoadData(System.Collections.Generic.List<System.Xml.Linq.XElement> data)
        {
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data);
        }

        /// <summary>
        /// Returns a new default instance whatever typename is passed.
        /// </summary>
        public object ReturnInstance(string typename) => new BlenderUnitOperation();

        /// <summary>
        /// Writable property names; GetPropertyValue and SetPropertyValue match the same string, so
        /// renaming it means renaming every occurrence.
        /// </summary>
        static readonly string[] _inputProps =
        {
            "Pressure Mode"
        };

        /// <summary>
        /// Read-only result names; GetPropertyValue matches each of them and GetPropertyUnit
        /// matches the flow, temperature and pressure names.
        /// </summary>
        static readonly string[] _outputProps =
        {
            "Total Mass Flow","Total Molar Flow",
            "Outlet Temperature","Outlet Pressure",
            "Pool Sulfur wt%","Pool Nitrogen wt%"
        };

        /// <summary>
        /// RO returns only the results and WR only the pressure mode; any other type returns
        /// inputs, then results, then the base properties.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            var standard = base.GetProperties(proptype);
            if (proptype == PropertyType.RO) return _outputProps;
            if (proptype == PropertyType.WR) return _inputProps;
            return _inputProps.Concat(_outputProps).Concat(standard).ToArray();
        }

        /// <summary>
        /// Flow, temperature and pressure are converted from SI to the caller's unit set, and each
        /// output reads 0 while Results is null. Pool percentages are returned as stored, without
        /// conversion.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            var unit = (Units)su;
            var r = Results;
            switch (prop)
            {
                case "Pressure Mode":
                    return Config.PressureMode ?? "Min";
                case "Total Mass Flow":
                    return r != null ? unit.massflow.ConvertFromSI(r.TotalMassFlow) : 0;
                case "Total Molar Flow":
                    return r != null ? unit.molarflow.ConvertFromSI(r.TotalMolarFlow) : 0;
                case "Outlet Temperature":
                    return r != null ? unit.temperature.ConvertFromSI(r.OutletTemperature) : 0;
                case "Outlet Pressure":
                    return r != null ? unit.pressure.ConvertFromSI(r.OutletPressure) : 0;
                case "Pool Sulfur wt%":
                    return r?.Pool.SulfurWtPct ?? 0;
                case "Pool Nitrogen wt%":
                    return r?.Pool.NitrogenWtPct ?? 0;
                default:
                    return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Pressure Mode and the pool weight percentages have no case here and fall through to the
        /// base class.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var unit = (Units)su;
            switch (prop)
            {
                case "Total Mass Flow": return unit.massflow;
                case "Total Molar Flow": return unit.molarflow;
                case "Outlet Temperature": return unit.temperature;
                case "Outlet Pressure": return unit.pressure;
                default: return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// Any text is accepted and stored, and null stores "Min"; only "Average" changes the
        /// calculation, so every other value behaves as Min.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            if (prop == "Pressure Mode")
            {
                Config.PressureMode = propval?.ToString() ?? "Min";
                return true;
            }
            return base.SetPropertyValue(prop, propval, su);
        }
        /// <summary>
        /// Forces exactly four inlet connectors on the left edge and one Product outlet on the
        /// right edge, reusing existing connectors and trimming extras, then turns off the energy
        /// port.
        /// </summary>
        public void CreateConnectors()
        {
            float w = GraphicObject.Width, h = GraphicObject.Height, x = GraphicObject.X, y = GraphicObject.Y;

            while (GraphicObject.InputConnectors.Count < MaxInlets)
                GraphicObject.InputConnectors.Add(new ConnectionPoint { Type = ConType.ConIn, Direction = ConDir.Right });
            while (GraphicObject.InputConnectors.Count > MaxInlets)
                GraphicObject.InputConnectors.RemoveAt(GraphicObject.InputConnectors.Count - 1);

            for (int i = 0; i < MaxInlets; i++)
            {
                // (i + 0.5) / 4 places the inlets at 12.5%, 37.5%, 62.5% and 87.5% of the height,
                // each centred in one of four equal bands.
                float ty = (i + 0.5f) / MaxInlets;
                GraphicObject.InputConnectors[i].Position = new Point(x, y + ty * h);
                GraphicObject.InputConnectors[i].ConnectorName = $"Inlet {i + 1}";
            }

            // An existing first outlet connector is kept and only repositioned and renamed; a new
            // one is created only when the list is empty.
            if (GraphicObject.OutputConnectors.Count == 0)
                GraphicObject.OutputConnectors.Add(new ConnectionPoint { Position = new Point(x + w, y + 0.5f * h), Type = ConType.ConOut, Direction = ConDir.Right, ConnectorName = "Product" });
            else
            {
                GraphicObject.OutputConnectors[0].Position = new Point(x + w, y + 0.5f * h);
                GraphicObject.OutputConnectors[0].ConnectorName = "Product";
            }
            // Connectors beyond the first are dropped so the unit has exactly one product port.
            while (GraphicObject.OutputConnectors.Count > 1)
                GraphicObject.OutputConnectors.RemoveAt(GraphicObject.OutputConnectors.Count - 1);

            GraphicObject.EnergyConnector.Active = false;
        }

        /// <summary>
        /// Path of the temporary PNG used to pass the embedded bitmap to SkiaSharp; empty until
        /// draw mode 2 first loads it.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// Mode 2 draws a cached raster image, mode 1 draws the vector icon as a silhouette, and
        /// any other mode draws the coloured vector icon.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;

            if (GraphicObject.DrawMode == 2)
            {
                if (_image == null)
                {
                    try
                    {
                        var bmp = WELNOLIO.UnitOperations.Refining.Properties.Resources.blender;
                        if (bmp != null)
                        {
                            // The resource bitmap is written to a temporary PNG and decoded back
                            // with SKBitmap.Decode to obtain an SKImage.
                            _imagePath = Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var fs = new FileStream(_imagePath, FileMode.Open))
                            using (var bitmap = SKBitmap.Decode(fs))
                                _image = SKImage.FromBitmap(bitmap);
                        }
                    }
                    catch { }

                    // A failed load leaves _image null, so this frame falls back to the vector
                    // icon and the next draw tries the load again.
                    if (_image == null)
                    {
                        DrawBlenderIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }
                // Runs on every mode-2 draw; after the first call removes the temporary file,
                // File.Exists turns later calls into no-ops.
                try { if (File.Exists(_imagePath)) File.Delete(_imagePath); } catch { }
                using (SKPaint p = new SKPaint())
                {
                    p.IsAntialias = GlobalSettings.Settings.DrawingAntiAlias;
                    p.FilterQuality = SKFilterQuality.High;
                    canvas.DrawImage(_image, new SKRect(
                        GraphicObject.X, GraphicObject.Y,
                        GraphicObject.X + GraphicObject.Width,
                        GraphicObject.Y + GraphicObject.Height), p);
                }
            }
            else
            {
                if (GraphicObject.DrawMode == 1)
                {
                    // The silhouette flag is shared drawing state; resetting it in finally means
                    // an exception here cannot leave later icons drawn as silhouettes.
                    IconDrawing.SilhouetteMode = true;
                    try
                    {
                        DrawBlenderIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                    }
                    finally
                    {
                        IconDrawing.SilhouetteMode = false;
                    }
                }
                else
                {
                    DrawBlenderIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                }
            }
        }

        /// <summary>
        /// Draws, inside the w by h box, three arrows dropping into a funnel-shaped hopper, a
        /// narrow neck below it and a mixer mark inside the hopper. For w = 64 the hopper spans x +
        /// 9.6 to x + 54.4, and the arrows fall at about x + 17.1, x + 32 and x + 46.9.
        /// </summary>
        private static void DrawBlenderIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            var fill = new SKColor(130, 170, 130);
            var line = new SKColor(60, 100, 60);
            float m = w * 0.05f;

            float hl = x + w * 0.15f, hr = x + w * 0.85f;
            float hy = y + h * 0.32f;

            using (var p = IconDrawing.CreateBorder(line, 2.0f))
            {
                for (int k = 0; k < 3; k++)
                {
                    // (k + 0.5) / 3 centres each arrow in one third of the hopper width.
                    float t = (k + 0.5f) / 3.0f;
                    float hx = hl + (hr - hl) * t;
                    float top = y + m * 0.5f;
                    float bot = hy - 2f;
                    canvas.DrawLine(hx, top, hx, bot, p);
                    // These two short strokes form the arrowhead at the bottom of the shaft,
                    // reaching 3 px to each side and 4 px up.
                    canvas.DrawLine(hx, bot, hx - 3f, bot - 4f, p);
                    canvas.DrawLine(hx, bot, hx + 3f, bot - 4f, p);
                }
            }

            float nl = x + w * 0.42f, nr = x + w * 0.58f;
            float ny = y + h * 0.68f;
            float nBottom = y + h * 0.88f;

            // Trapezoid running from the wide hopper top at 32% of the height down to the neck
            // width at 68%, with the shadow drawn before the filled outline.
            using (var vesselPath = new SKPath())
            {
                vesselPath.MoveTo(hl, hy);
                vesselPath.LineTo(hr, hy);
                vesselPath.LineTo(nr, ny);
                vesselPath.LineTo(nl, ny);
                vesselPath.Close();
                IconDrawing.DrawPathShadow(canvas, vesselPath, line, w, h);
                IconDrawing.DrawVesselPath(canvas, vesselPath, fill, line);
            }

            var neckRect = new SKRect(nl, ny, nr, nBottom);
            IconDrawing.DrawVesselRect(canvas, neckRect, fill, line);

            using (var lw = new SKPaint { Color = line.WithAlpha(220), Style = SKPaintStyle.Stroke, StrokeWidth = 1.6f, StrokeCap = SKStrokeCap.Round, IsAntialias = true })
            using (var path = new SKPath())
            {
                // An 8 px tall box centred on the neck's vertical midpoint; the 140-degree arc
                // starting at 200 degrees draws a shallow curve across it.
                var arcR = new SKRect(nl + 2f, (ny + nBottom) * 0.5f - 4f, nr - 2f, (ny + nBottom) * 0.5f + 4f);
                path.AddArc(arcR, 200f, 140f);
                canvas.DrawPath(path, lw);
            }

            using (var lp = IconDrawing.CreateBorder(line, 1.5f))
            {
                // A small circle with crossing strokes marks the point halfway between the hopper
                // top and the neck.
                float lx = (hl + hr) * 0.5f;
                float ly = (hy + ny) * 0.5f;
                canvas.DrawCircle(lx, ly, 3f, lp);
                canvas.DrawLine(lx - 6f, ly, lx + 6f, ly, lp);
                canvas.DrawLine(lx, ly - 4f, lx, ly + 4f, lp);
            }
        }

        /// <summary>
        /// Renders the vector icon into a transparent 64 px bitmap and converts it with ToBitmap
        /// for callers that expect a System.Drawing image.
        /// </summary>
        public override object GetIconBitmap()
        {
            int sz = 64;
            var bmp = new SKBitmap(new SKImageInfo(sz, sz));
            using (var c = new SKCanvas(bmp))
            {
                c.Clear(SKColors.Transparent);
                DrawBlenderIcon(c, 0, 0, sz, sz);
                return SKImage.FromBitmap(bmp).ToBitmap();
            }
        }

        /// <summary>
        /// The same 64 px icon as GetIconBitmap, returned as PNG-encoded bytes at quality 100;
        /// every Skia object here is disposed before the method returns.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            int sz = 64;
            using (var bmp = new SKBitmap(new SKImageInfo(sz, sz)))
            {
                using (var c = new SKCanvas(bmp))
                {
                    c.Clear(SKColors.Transparent);
                    DrawBlenderIcon(c, 0, 0, sz, sz);
                    using (var img = SKImage.FromBitmap(bmp))
                    using (var data = img.Encode(SKEncodedImageFormat.Png, 100))
                        return data.ToArray();
                }
            }
        }
        /// <summary>
        /// Keeps one editor per unit: a new form is shown only when none exists or the previous one
        /// was disposed; otherwise the existing form is brought forward.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorBlender { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else _editorForm.Activate();
        }

        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // UpdateInfo touches controls, so a call from a worker thread is marshalled onto
                // the form's UI thread.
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
                // Nulling the reference lets DisplayEditForm build a new form next time.
                _editorForm.Close();
                _editorForm = null;
            }
        }

        /// <summary>
        /// Builds the Eto editor panel with header rows and two buttons; each click builds a fresh
        /// layout and window from the current Config or Results.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var container = (Eto.Forms.DynamicLayout)ctner;
            string nf = this.FlowSheet.FlowsheetOptions.NumberFormat;

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Shortcut Product Blender");
            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container, "Up to 4 inlets pool into one outlet; contaminants propagate per compound.");

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Configuration");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Blender Parameters...", null, (btn, e) =>
            {
                var layout = EtoEditorHelpers.BuildConfigLayout(Config, nf, this.FlowSheet, "Blender Parameters");
                var f = WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Blender Parameters", 520, 320, layout);
                f.Show();
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "View Results...", null, (btn, e) =>
            {
                // Results is read when the button is clicked, so it is null before the first
                // calculation or after DeCalculate.
                var layout = EtoEditorHelpers.BuildResultsLayout(Results, nf, "Blender Results");
                var f = WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Blender Results", 560, 520, layout);
                f.Show();
            });
        }
        /// <summary>
        /// Deep copy through a JSON round trip; Results is JSON-ignored, so the copy starts without
        /// results.
        /// </summary>
        public override object CloneJSON()
        {
            return JsonConvert.DeserializeObject<BlenderUnitOperation>(JsonConvert.SerializeObject(this));
        }
        /// <summary>
        /// Copies through SaveData and LoadData, so it carries the same access-level check and
        /// throws wherever SaveData does.
        /// </summary>
        public override object CloneXML()
        {
            var clone = new BlenderUnitOperation();
            clone.LoadData(SaveData());
            return clone;
        }
    }
}
