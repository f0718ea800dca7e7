/*
 * Models a shortcut alkylation reactor on a process flowsheet. Calculate reads the mass flows of
 * two inlets and applies a clamped olefin conversion and a yield factor from Config. It then
 * writes each of the two outlets as one configured surrogate compound at a single temperature and
 * pressure, and sends the rest of the feed mass to the second outlet. The derived flows and a
 * cooler duty proportional to the reacted olefin go into Results and the energy stream, and
 * DeCalculate clears them again. The property accessors map display names to Config fields and
 * Results values with unit conversion. The drawing, icon and editor methods share a cached image
 * and a single editor form between calls.
 */
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Support;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UI.Shared;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using Eto.Forms;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using Converter = WELNOLIO.SharedClasses.SystemsOfUnits.Converter;

namespace WELNOLIO.UnitOperations.Refining.Alkylation
{
    /// <summary>
    /// The two inlets and two outlets are addressed by index throughout. Inlet 0 is treated as
    /// iso-butane and inlet 1 as olefin, while outlet 0 is alkylate and outlet 1 is purge, matching
    /// the connector names set in CreateConnectors.
    /// </summary>
    public class AlkylationUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Cached picture for DrawMode 2, decoded once and reused on later draws. It is excluded
        /// from serialization so it is rebuilt after loading or cloning.
        /// </summary>
        [System.NonSerialized]
        [XmlIgnore]
        private SKImage _image;

        /// <summary>
        /// Single live editor window for this unit. DisplayEditForm reuses it while it is not
        /// disposed, and CloseEditForm nulls it so the next display creates a fresh one.
        /// </summary>
        [System.NonSerialized]
        [XmlIgnore]
        public WELNOLIO.UnitOperations.Refining.Alkylation.Editor.FormEditorAlkylation _editorForm;

        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Reactors;
        string IExternalUnitOperation.Name => GetDisplayName();
        string IExternalUnitOperation.Description => GetDisplayDescription();
        public string Prefix => "ALK-";
        public override bool MobileCompatible => false;

        public override string GetDisplayName() { return "Alkylation (Shortcut)"; }
        public override string GetDisplayDescription() { return "Shortcut Alkylation Unit"; }
        /// <summary>
        /// The setter discards any value, so the description always reads back as the display
        /// description.
        /// </summary>
        public override string ComponentDescription { get => GetDisplayDescription(); set { } }
        public override double GetPreferredGraphicObjectWidth() => 80.0;
        public override double GetPreferredGraphicObjectHeight() => 100.0;


        /// <summary>
        /// Holds the last successful Calculate output, or null before the first run and after
        /// DeCalculate. Output properties read as 0.0 while it is null.
        /// </summary>
        [XmlIgnore]
        [JsonIgnore]
        public AlkylationResults Results { get; private set; }

        /// <summary>
        /// Every precondition is checked with an InvalidOperationException before any outlet is
        /// touched, so a failed check leaves the previous outlet values in place.
        /// </summary>
        public override void Calculate(object args = null)
        {
            var feedIso = this.GetInletMaterialStream(0);
            var feedOlef = this.GetInletMaterialStream(1);
            if (feedIso == null) throw new InvalidOperationException("iso-Butane feed (inlet 0) not connected.");
            if (feedOlef == null) throw new InvalidOperationException("Olefin feed (inlet 1) not connected.");
            var alkylate = this.GetOutletMaterialStream(0);
            var purge = this.GetOutletMaterialStream(1);
            if (alkylate == null || purge == null) throw new InvalidOperationException("Both outlets (Alkylate, Purge) must be connected.");

            // A missing mass flow counts as 0 and is then rejected by the positivity check below.
            double mIso = feedIso.Phases[0].Properties.massflow.GetValueOrDefault();
            double mOlef = feedOlef.Phases[0].Properties.massflow.GetValueOrDefault();
            if (mIso <= 0 || mOlef <= 0) throw new InvalidOperationException("Both iso-butane and olefin feeds must have positive mass flow.");

            var isoContam = InletContaminants(feedIso);
            var olefContam = InletContaminants(feedOlef);

            // Conversion is clamped to [0, 1] and the yield is floored at 0. Example: mIso = 10
            // and mOlef = 2 with conversion 0.95 give 1.9 reacted; a yield of 1.8 gives 3.42
            // alkylate and a purge of 12 − 3.42 = 8.58.
            double conv = Math.Max(0, Math.Min(1, Config.OlefinConversion));
            double mOlefinReacted = mOlef * conv;
            double mAlkylate = mOlefinReacted * Math.Max(0, Config.AlkylateYieldPerKgOlefin);
            double mTotalIn = mIso + mOlef;
            // The purge takes the mass balance remainder, so alkylate plus purge equals the total
            // feed unless the yield makes alkylate exceed the feed. In that case the purge is
            // floored at 0 and the outlets carry more mass than entered.
            double mPurge = Math.Max(0, mTotalIn - mAlkylate);

            // Surrogate compounds for each outlet
            var alkCompounds = alkylate.Phases[0].Compounds.Keys.ToList();
            // The key lists are captured before the outlets are cleared and are reused to zero
            // every compound in WriteSingleSurrogateOutlet.
            var purgeCompounds = purge.Phases[0].Compounds.Keys.ToList();
            var alkDict = alkCompounds.ToDictionary(k => k, k => alkylate.Phases[0].Compounds[k]);
            var purgeDict = purgeCompounds.ToDictionary(k => k, k => purge.Phases[0].Compounds[k]);
            if (string.IsNullOrWhiteSpace(Config.AlkylateSurrogate)) throw new InvalidOperationException("Alkylate surrogate compound is not configured.");
            if (string.IsNullOrWhiteSpace(Config.PurgeSurrogate)) throw new InvalidOperationException("Purge surrogate compound is not configured.");
            // The surrogate must exist in the outlet's own compound list and have constant
            // properties, because its molar weight is needed to turn mass into moles.
            if (!alkDict.TryGetValue(Config.AlkylateSurrogate, out var alkComp) || alkComp?.ConstantProperties == null)
                throw new InvalidOperationException($"Alkylate surrogate '{Config.AlkylateSurrogate}' not found in compound list.");
            if (!purgeDict.TryGetValue(Config.PurgeSurrogate, out var purgeComp) || purgeComp?.ConstantProperties == null)
                throw new InvalidOperationException($"Purge surrogate '{Config.PurgeSurrogate}' not found in compound list.");
            // A non-positive molar weight is rejected, which keeps the divisions on the following
            // lines from producing infinities or negative moles.
            double mwAlk = alkComp.ConstantProperties.Molar_Weight;
            double mwPurge = purgeComp.ConstantProperties.Molar_Weight;
            if (mwAlk <= 0 || mwPurge <= 0) throw new InvalidOperationException("Surrogate compound has non-positive molecular weight.");

            // A configured value of zero or less means the iso-butane feed's own temperature or
            // pressure is used. Both outlets always get the same T and P.
            double T = Config.OperatingTemperature > 0 ? Config.OperatingTemperature : feedIso.GetTemperature();
            double P = Config.OperatingPressure > 0 ? Config.OperatingPressure : feedIso.GetPressure();

            // Mass is converted to moles as mass × 1000 / molar weight. For example, 3.42 with a
            // molar weight of 114 gives 3420 / 114 = 30.0.
            WriteSingleSurrogateOutlet(alkylate, alkCompounds, Config.AlkylateSurrogate, mAlkylate * 1000.0 / mwAlk, T, P);
            WriteSingleSurrogateOutlet(purge,    purgeCompounds, Config.PurgeSurrogate,    mPurge     * 1000.0 / mwPurge, T, P);

            // Ratio + heat release metrics
            // This is a mass ratio of the two feeds, and it is 0 when the olefin flow is 0.
            double ratio = mOlef > 0 ? mIso / mOlef : 0;
            // The duty scales only with the reacted olefin mass. For example, 1.9 reacted times a
            // heat release of 1,000,000 per unit mass gives 1.9e6.
            double dutyW = mOlefinReacted * Config.HeatReleasePerKgOlefin;

            var qNode = this.GetEnergyStream();
            if (qNode != null)
            {
                // The same divide-by-1000 is applied when reporting "Cooler Duty", so the energy
                // stream and the property show the same number.
                qNode.EnergyFlow = dutyW / 1000.0;
                qNode.GraphicObject.Calculated = true;
            }

            // The result object also copies AlkylateRON straight from Config; that value is not
            // computed from the feeds.
            Results = new AlkylationResults
            {
                IsoButaneFeedMass = mIso,
                OlefinFeedMass = mOlef,
                TotalFeedMass = mTotalIn,
                IsoButaneInlet = isoContam,
                OlefinInlet = olefContam,
                OlefinReactedMass = mOlefinReacted,
                AlkylateMassFlow = mAlkylate,
                PurgeMassFlow = mPurge,
                AlkylateRON = Config.AlkylateRON,
                CoolerDuty = dutyW,
                IsoButaneOlefinRatio = ratio
            };
        }

        /// <summary>
        /// Builds per-compound molar flows for the shared contaminant aggregator. It assumes that
        /// GetOverallComposition returns fractions in the same order as the phase 0 compound keys.
        /// </summary>
        private static Shared.CutContaminants InletContaminants(MaterialStream s)
        {
            double moles = s.GetMolarFlow();
            var keys = s.Phases[0].Compounds.Keys.ToList();
            double[] overall = s.GetOverallComposition();
            var compounds = new Dictionary<string, ICompound>();
            var composition = new Dictionary<string, double>();
            for (int i = 0; i < keys.Count; i++)
            {
                compounds[keys[i]] = s.Phases[0].Compounds[keys[i]];
                // The overall mole fraction is turned into a molar flow. For example, a fraction
                // of 0.2 in a stream of 100 gives 20.
                composition[keys[i]] = overall[i] * moles;
            }
            return Shared.ContaminantAggregator.Aggregate(composition, compounds);
        }

        // Writes the surrogate's molar flow to the outlet and zeroes its contaminant keys in every phase.
        private static void WriteSingleSurrogateOutlet(MaterialStream outlet, List<string> compoundKeys, string surrogate,
                                                       double molesSurrogate, double T, double P)
        {
            // Clearing first removes stale phase results. Zeroing every listed compound then
            // leaves the surrogate as the only non-zero entry, so the stream is pure surrogate.
            outlet.ClearAllProps();
            outlet.SetTemperature(T);
            outlet.SetPressure(P);
            foreach (var k in compoundKeys) outlet.SetOverallCompoundMolarFlow(k, 0.0);
            outlet.SetOverallCompoundMolarFlow(surrogate, molesSurrogate);
            // The total molar flow equals the surrogate flow, which keeps the totals consistent
            // with the single-component composition.
            outlet.SetMolarFlow(molesSurrogate);
            // Only the PT specification is set here and no flash is run in this method, so phase
            // properties depend on the stream being calculated later.
            outlet.SetFlashSpec("PT");
            for (int pi = 0; pi < outlet.Phases.Count; pi++)
            {
                // Phases that do not list the surrogate are skipped, so the contaminant keys are
                // written only where the compound object exists.
                if (outlet.Phases[pi].Compounds.ContainsKey(surrogate))
                {
                    var pc = outlet.Phases[pi].Compounds[surrogate];
                    Shared.ContaminantKeys.Set(pc, "WtPctSulfur",        0.0);
                    Shared.ContaminantKeys.Set(pc, "WtPctNitrogen",      0.0);
                    Shared.ContaminantKeys.Set(pc, "MercaptanSulfurWtPct", 0.0);
                    Shared.ContaminantKeys.Set(pc, "Ni_ppm_wt",          0.0);
                    Shared.ContaminantKeys.Set(pc, "V_ppm_wt",           0.0);
                    Shared.ContaminantKeys.Set(pc, "Fe_ppm_wt",          0.0);
                    Shared.ContaminantKeys.Set(pc, "Na_ppm_wt",          0.0);
                    Shared.ContaminantKeys.Set(pc, "CCR_wt_pct",         0.0);
                    Shared.ContaminantKeys.Set(pc, "AsphaltenesWtPct",   0.0);
                }
            }
        }

        /// <summary>
        /// Resets what Calculate produces: the results, both outlets (skipping any unconnected one)
        /// and the energy flow, which is set to zero.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            for (int i = 0; i < 2; i++) this.GetOutletMaterialStream(i)?.ClearAllProps();
            var q = this.GetEnergyStream();
            if (q != null) q.EnergyFlow = 0.0;
        }

        public override List<XElement> SaveData()
        {
            // Saving is refused with an exception when the access level is below 2. CloneXML goes
            // through this method, so it is refused too.
            if (Initialization.GetAccessLevel() < 2)
            {
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. " +
                              "Go to https://membership.example/upgrade to upgrade your membership and try again.", this.ComponentName));
            }

            List<XElement> xel = new List<XElement>();
            // Base data comes first and this object's serialized properties, including Config, are
            // appended after it.
            xel = base.SaveData();
            xel.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return xel;
        }
        public override bool LoadData(List<XElement> data)
        {
            // The base load result is ignored; success is reported only from the deserialization
            // of this class's own properties.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        /// <summary>
        /// The type name argument is not used, so a new default instance is always returned.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new AlkylationUnitOperation();
        }

        /// <summary>
        /// Temporary file path used while loading the DrawMode 2 picture; Draw deletes the file
        /// once the image is decoded.
        /// </summary>
        string _imagePath = "";
        public bool IsRefining { get; } = true;
        /// <summary>
        /// Holds every user input that Calculate reads. It is persisted through SaveData and edited
        /// through the property methods and the parameters dialog.
        /// </summary>
        public AlkylationConfiguration Config { get; set; } = new AlkylationConfiguration();

        private static readonly string[] _outletNames = new string[] { "Alkylate", "Purge" };
        private static readonly string[] _inputProps = new string[] {
            "Operating Temperature", "Operating Pressure",
            "Olefin Conversion", "IsoButane/Olefin Ratio",
            "Alkylate Yield Per Kg Olefin", "Alkylate RON"
        };
        private static readonly string[] _outputProps = new string[] {
            "Total Feed Mass", "Alkylate Mass Flow",
            "Purge Mass Flow", "Cooler Duty"
        };

        /// <summary>
        /// Read-only queries get only the result names and writable queries get only the input
        /// names. Any other type returns the inputs, then the outputs, then the base class
        /// properties.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            var props = base.GetProperties(proptype);
            switch (proptype)
            {
                case PropertyType.RO: return _outputProps;
                case PropertyType.WR: return _inputProps;
                default: return _inputProps.Concat(_outputProps).Concat(props).ToArray();
            }
        }

        /// <summary>
        /// Temperature and pressure are stored in SI and converted to the caller's units.
        /// Fractions, ratios, yield and RON are returned unconverted.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            Units units = (Units)su;
            var r = Results;
            switch (prop)
            {
                // The stored setting is shown as is, even when it is zero or less and Calculate
                // therefore falls back to the feed conditions.
                case "Operating Temperature":      return Converter.ConvertFromSI(units.temperature, Config.OperatingTemperature);
                case "Operating Pressure":         return Converter.ConvertFromSI(units.pressure, Config.OperatingPressure);
                case "Olefin Conversion":          return Config.OlefinConversion;
                case "IsoButane/Olefin Ratio":     return Config.IsoButaneToOlefinMolRatio;
                case "Alkylate Yield Per Kg Olefin": return Config.AlkylateYieldPerKgOlefin;
                case "Alkylate RON":               return Config.AlkylateRON;

                case "Total Feed Mass":    return r != null ? Converter.ConvertFromSI(units.massflow, r.TotalFeedMass) : 0.0;
                case "Alkylate Mass Flow": return r != null ? Converter.ConvertFromSI(units.massflow, r.AlkylateMassFlow) : 0.0;
                case "Purge Mass Flow":    return r != null ? Converter.ConvertFromSI(units.massflow, r.PurgeMassFlow) : 0.0;
                // Dividing by 1000 matches the value written to the energy stream in Calculate
                // before unit conversion.
                case "Cooler Duty":        return r != null ? Converter.ConvertFromSI(units.heatflow, r.CoolerDuty / 1000.0) : 0.0;
                default: return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Dimensionless inputs are not matched here and fall through to the base class.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            Units units = (Units)su;
            switch (prop)
            {
                case "Operating Temperature": return units.temperature;
                case "Operating Pressure":    return units.pressure;
                case "Total Feed Mass":
                case "Alkylate Mass Flow":
                case "Purge Mass Flow":       return units.massflow;
                case "Cooler Duty":           return units.heatflow;
                default: return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// Only doubles and strings are read. A string that fails to parse, or any other value
        /// type, leaves raw at 0, and that 0 is then stored for the chosen property.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            Units units = (Units)su;
            double raw = 0;
            // Whatever is stored here is clamped by Calculate only for conversion and yield; the
            // other inputs are used as given.
            if (propval is double d) raw = d;
            else if (propval is string s) double.TryParse(s, out raw);
            switch (prop)
            {
                case "Operating Temperature":
                    // Input is converted to SI before storing, so GetPropertyValue can convert it
                    // back into any unit system.
                    Config.OperatingTemperature = Converter.ConvertToSI(units.temperature, raw); return true;
                case "Operating Pressure":
                    Config.OperatingPressure = Converter.ConvertToSI(units.pressure, raw); return true;
                case "Olefin Conversion":
                    Config.OlefinConversion = raw; return true;
                case "IsoButane/Olefin Ratio":
                    Config.IsoButaneToOlefinMolRatio = raw; return true;
                case "Alkylate Yield Per Kg Olefin":
                    Config.AlkylateYieldPerKgOlefin = raw; return true;
                case "Alkylate RON":
                    Config.AlkylateRON = raw; return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        /// <summary>
        /// Makes the input and output lists exactly two entries long by adding or trimming at the
        /// end, then repositions every connector from the current bounds, so it can be called again
        /// after a move or resize.
        /// </summary>
        public void CreateConnectors()
        {
            float w = GraphicObject.Width;
            float h = GraphicObject.Height;
            float x = GraphicObject.X;
            float y = GraphicObject.Y;

            while (GraphicObject.InputConnectors.Count < 2)
                GraphicObject.InputConnectors.Add(new ConnectionPoint() { Type = ConType.ConIn, Direction = ConDir.Right });
            while (GraphicObject.InputConnectors.Count > 2)
                GraphicObject.InputConnectors.RemoveAt(GraphicObject.InputConnectors.Count - 1);
            // Inlets sit on the left edge at 30% and 70% of the height; for a 100-high object at y
            // = 0 that is y = 30 and y = 70. The outlets mirror this on the right edge.
            GraphicObject.InputConnectors[0].Position = new Point(x, y + 0.30f * h);
            GraphicObject.InputConnectors[0].ConnectorName = "iso-Butane";
            GraphicObject.InputConnectors[1].Position = new Point(x, y + 0.70f * h);
            GraphicObject.InputConnectors[1].ConnectorName = "Olefin Feed";

            while (GraphicObject.OutputConnectors.Count < 2)
                GraphicObject.OutputConnectors.Add(new ConnectionPoint() { Type = ConType.ConOut, Direction = ConDir.Right });
            while (GraphicObject.OutputConnectors.Count > 2)
                GraphicObject.OutputConnectors.RemoveAt(GraphicObject.OutputConnectors.Count - 1);
            GraphicObject.OutputConnectors[0].Position = new Point(x + w, y + 0.30f * h);
            GraphicObject.OutputConnectors[0].ConnectorName = "Alkylate";
            GraphicObject.OutputConnectors[1].Position = new Point(x + w, y + 0.70f * h);
            GraphicObject.OutputConnectors[1].ConnectorName = "Purge";

            // The energy connector sits at the top centre and is activated so a cooler duty stream
            // can attach.
            GraphicObject.EnergyConnector.Position = new Point(x + 0.50f * w, y);
            GraphicObject.EnergyConnector.Direction = ConDir.Up;
            GraphicObject.EnergyConnector.ConnectorName = "Cooler Duty";
            GraphicObject.EnergyConnector.Active = true;
        }

        /// <summary>
        /// DrawMode 2 draws a stored picture, DrawMode 1 draws the vector icon in silhouette, and
        /// any other mode draws the plain vector icon.
        /// </summary>
        public void Draw(Object g)
        {
            var gobj = GraphicObject;
            var canvas = (SKCanvas)g;

            if (gobj.DrawMode == 2)
            {
                // The resource bitmap is saved to a temporary PNG and decoded by SkiaSharp into
                // the cached image. Any exception is swallowed so that drawing can continue.
                if (_image is null)
                {
                    try
                    {
                        var bmp = WELNOLIO.UnitOperations.Refining.Properties.Resources.alkylation;
                        if (bmp != null)
                        {
                            _imagePath = System.IO.Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var stream = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open))
                            using (var bitmap = SKBitmap.Decode(stream))
                                _image = SKImage.FromBitmap(bitmap);
                        }
                    }
                    catch { }
                    // When loading fails, the vector icon is drawn instead and the cache stays
                    // empty, so the next draw tries the load again.
                    if (_image is null)
                    {
                        DrawAlkylationIcon(canvas, gobj.X, gobj.Y, gobj.Width, gobj.Height);
                        return;
                    }
                }
                // This cleanup runs on every DrawMode 2 draw, but it only finds a file on the
                // first draw after a successful load.
                try { if (System.IO.File.Exists(_imagePath)) System.IO.File.Delete(_imagePath); } catch { }

                using (SKPaint paint_bg = new SKPaint() { IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High })
                    canvas.DrawImage(_image, new SKRect(gobj.X, gobj.Y, gobj.X + gobj.Width, gobj.Y + gobj.Height), paint_bg);
            }
            else if (gobj.DrawMode == 1)
            {
                // The silhouette flag is shared drawing state. The finally block turns it off even
                // if drawing throws, so later icons are not left in silhouette mode.
                WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.SilhouetteMode = true;
                try { DrawAlkylationIcon(canvas, gobj.X, gobj.Y, gobj.Width, gobj.Height); }
                finally { WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.SilhouetteMode = false; }
            }
            else
            {
                DrawAlkylationIcon(canvas, gobj.X, gobj.Y, gobj.Width, gobj.Height);
            }
        }

        // Alkylation: two horizontal vessels side by side joined by a pipe, feed nozzles
        // on top of the left vessel and the alkylate outlet below the right vessel.
        static void DrawAlkylationIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            // At 64 × 64 the padding is 3.2, the vessel height is 24.32 and the centre line is at
            // 35.2. The left vessel then spans x 3.2–35.2 and y 23.04–47.36, and the right vessel
            // spans x 40.96–60.8.
            var vessel = new SKColor(160, 140, 180);
            var border = new SKColor(90, 70, 120);

            float pad = w * 0.05f;
            float vh = h * 0.38f;
            float midY = y + h * 0.55f;
            float corner = vh * 0.25f;

            // Left vessel and a slightly taller right vessel
            var left = new SKRect(x + pad, midY - vh * 0.5f, x + w * 0.55f, midY + vh * 0.5f);
            float vh2 = vh * 1.15f;
            var right = new SKRect(x + w * 0.64f, midY - vh2 * 0.5f, x + w - pad, midY + vh2 * 0.5f);

            // Connecting pipe from left vessel to right vessel
            using (var pipe = Shared.IconDrawing.CreateBorder(border, 2.5f))
                canvas.DrawLine(left.Right, midY, right.Left, midY, pipe);

            // The two shadows are drawn before either vessel body so that neither shadow covers a
            // vessel. The pipe is drawn earlier still, so its ends disappear under the vessels.
            Shared.IconDrawing.DrawRoundRectShadow(canvas, left, corner, corner, border, w, h);
            Shared.IconDrawing.DrawRoundRectShadow(canvas, right, corner, corner, border, w, h);
            Shared.IconDrawing.DrawVesselRoundRect(canvas, left, corner, corner, vessel, border);
            Shared.IconDrawing.DrawVesselRoundRect(canvas, right, corner, corner, vessel, border);

            // Feed nozzles on top of the left vessel
            for (int k = 0; k < 2; k++)
            {
                // The two nozzles are centred at 28% and 72% of the left vessel's width, and each
                // runs from half the padding below the top edge down to the vessel top.
                float cx = left.Left + left.Width * (0.28f + k * 0.44f);
                var feed = new SKRect(cx - w * 0.030f, y + pad * 0.5f, cx + w * 0.030f, left.Top);
                Shared.IconDrawing.DrawVesselRect(canvas, feed, vessel, border);
            }

            // Alkylate outlet
            var alkOut = new SKRect(right.MidX - w * 0.030f, right.Bottom, right.MidX + w * 0.030f, y + h - pad * 0.5f);
            Shared.IconDrawing.DrawVesselRect(canvas, alkOut, vessel, border);

            // Dashed line across the right vessel
            using (var dashLine = SKPathEffect.CreateDash(new float[] { 3, 2 }, 0))
            using (var dashPaint = new SKPaint { Color = border.WithAlpha(170), Style = SKPaintStyle.Stroke, StrokeWidth = 1.4f, IsAntialias = true, PathEffect = dashLine })
            {
                canvas.DrawLine(right.Left + 4, midY + vh2 * 0.10f, right.Right - 4, midY + vh2 * 0.10f, dashPaint);
            }

            // Alternating internal baffles in the left vessel
            using (var line = new SKPaint { Color = border, Style = SKPaintStyle.Stroke, StrokeWidth = 1.6f, StrokeCap = SKStrokeCap.Round, IsAntialias = true })
            {
                int lines = 3;
                for (int li = 0; li < lines; li++)
                {
                    // The baffles sit at 1/4, 2/4 and 3/4 of the width. Even-indexed ones hang
                    // from the top to 60% of the height and odd-indexed ones rise from the bottom
                    // to 40%, which gives the alternating pattern.
                    float lx = left.Left + left.Width * (li + 1) / (lines + 1);
                    if (li % 2 == 0)
                        canvas.DrawLine(lx, left.Top + 2, lx, left.Bottom - left.Height * 0.4f, line);
                    else
                        canvas.DrawLine(lx, left.Top + left.Height * 0.4f, lx, left.Bottom - 2, line);
                }
            }
        }

        /// <summary>
        /// Renders the vector icon at a fixed 64 × 64 on a transparent background and returns it
        /// converted to a platform bitmap.
        /// </summary>
        public override object GetIconBitmap()
        {
            var bmp = new SKBitmap(new SKImageInfo(64, 64));
            using (var canvas = new SKCanvas(bmp))
            {
                canvas.Clear(SKColors.Transparent);
                DrawAlkylationIcon(canvas, 0f, 0f, 64, 64);
                return SKImage.FromBitmap(bmp).ToBitmap();
            }
        }

        /// <summary>
        /// Produces the same 64 × 64 icon as GetIconBitmap but encoded as PNG bytes; all of the
        /// Skia objects are disposed before returning.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using (var bmp = new SKBitmap(new SKImageInfo(64, 64)))
            using (var canvas = new SKCanvas(bmp))
            {
                canvas.Clear(SKColors.Transparent);
                DrawAlkylationIcon(canvas, 0f, 0f, 64, 64);
                using (var image = SKImage.FromBitmap(bmp))
                using (var encoded = image.Encode(SKEncodedImageFormat.Png, 100))
                    return encoded.ToArray();
            }
        }

        public override void DisplayEditForm()
        {
            // A closed or disposed form is replaced with a new one; otherwise the existing window
            // is brought to the front instead of opening a second one.
            if (_editorForm is null || _editorForm.IsDisposed)
            {
                _editorForm = new WELNOLIO.UnitOperations.Refining.Alkylation.Editor.FormEditorAlkylation
                {
                    SimObject = this
                };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else
                _editorForm.Activate();
        }

        public override void UpdateEditForm()
        {
            if (_editorForm is not null && !_editorForm.IsDisposed)
            {
                // The refresh is marshalled to the UI thread when called from another thread, for
                // example after a calculation.
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(() => _editorForm.UpdateInfo());
                else
                    _editorForm.UpdateInfo();
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm is not null && !_editorForm.IsDisposed)
            {
                _editorForm.Close();
                _editorForm = null;
            }
        }

        /// <summary>
        /// Both dialogs are built when their button is clicked, so each one reflects the Config and
        /// Results values at that moment. The number format is captured once when the panel is
        /// populated.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var layout = (DynamicLayout)ctner;
            string nf = FlowSheet.FlowsheetOptions.NumberFormat;

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Shortcut Alkylation Unit");
            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(layout, "Iso-butane + olefin feed → alkylate (high-RON) + LPG purge.");

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Configuration");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(layout, "Alkylation Parameters...", null, (btn, e) =>
            {
                var cfgLayout = WELNOLIO.UnitOperations.Refining.Shared.EtoEditorHelpers.BuildConfigLayout(Config, nf, FlowSheet, "Alkylation Parameters");
                WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Alkylation Parameters", 560, 560, cfgLayout).Show();
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(layout, "View Results...", null, (btn, e) =>
            {
                var resLayout = WELNOLIO.UnitOperations.Refining.Shared.EtoEditorHelpers.BuildResultsLayout(Results, nf, "Alkylation Results");
                WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Alkylation Results", 560, 520, resLayout).Show();
            });
        }

        public override object CloneJSON()
        {
            // The copy is made by a JSON round trip. Results is marked JsonIgnore, so the clone
            // starts without results until it is calculated.
            return JsonConvert.DeserializeObject<AlkylationUnitOperation>(JsonConvert.SerializeObject(this));
        }

        public override object CloneXML()
        {
            // The copy goes through SaveData and LoadData, so it carries the base data and Config,
            // and it is subject to the same access-level check as saving.
            var elems = this.SaveData();
            var copy = new AlkylationUnitOperation();
            copy.LoadData(elems);
            return copy;
        }
    }
}
