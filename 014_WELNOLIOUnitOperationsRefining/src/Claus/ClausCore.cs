/*
 * Models a shortcut Claus sulfur-recovery unit in a flowsheet. ClausConfiguration holds the user
 * settings. Calculate reads the single acid-gas inlet, converts a clamped fraction of its H₂S into
 * the sulfur surrogate, writes both outlets and the energy stream through WriteOutlet, and then
 * stores a ClausResults snapshot. The property accessors and the editor panel read and write that
 * same Config object and display Results, which is null until Calculate succeeds and is cleared
 * again by DeCalculate. The remaining members draw the icon, lay out connectors, manage editor
 * windows and serialize or clone the unit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.Refining.Shared;

namespace WELNOLIO.UnitOperations.Refining.Claus
{
    /// <summary>
    /// Shortcut Claus sulfur-recovery unit. Reaction: 2 H₂S + O₂ → 2 S + 2 H₂O.
    ///
    /// A fixed fraction of feed H₂S converts to elemental sulfur, with reaction heat
    /// reported on the energy stream.
    ///
    /// Feed:  acid gas (any composition with H₂S + inerts).
    /// Out A: elemental sulfur.
    /// Out B: tail gas — remaining H₂S, water and all other feed compounds.
    /// </summary>
    public class ClausConfiguration
    {
        /// <summary>Operating temperature (K). Default 1350 K — typical thermal Claus.</summary>
        public double OperatingTemperature { get; set; } = 1350.0;
        /// <summary>Operating pressure (Pa). 1.5 barg typical.</summary>
        public double OperatingPressure { get; set; } = 150000.0;
        /// <summary>Fraction of feed H₂S converted to elemental sulfur. Range 0.0–1.0.</summary>
        public double SulfurRecoveryFraction { get; set; } = 0.97;
        /// <summary>Heat release per mole of H₂S converted (J/mol).</summary>
        public double HeatReleasePerMolH2S { get; set; } = 220000.0;
        /// <summary>H₂S compound key.</summary>
        public string H2SCompound = "Hydrogen sulfide";
        /// <summary>Sulfur product compound key.</summary>
        public string SulfurSurrogate = "Sulfur";
        /// <summary>Water product compound key (co-product; stays in tail gas).</summary>
        public string WaterCompound = "Water";
    }

    /// <summary>
    /// Snapshot of the last successful Calculate. Flows are per second in SI units, and
    /// WasteHeatDuty is in J/s before the divide-by-1000 applied for display and for the energy
    /// stream.
    /// </summary>
    public class ClausResults
    {
        public double FeedMassFlow { get; set; }
        public double FeedMolarFlow { get; set; }
        /// <summary>
        /// Moles of H₂S per second entering, taken from overall composition × total molar flow.
        /// </summary>
        public double H2SFedMolPerS { get; set; }
        public double H2SReactedMolPerS { get; set; }
        public double SulfurMassFlow { get; set; }
        public double TailGasMassFlow { get; set; }
        public double WasteHeatDuty { get; set; }
        /// <summary>
        /// Holds the clamped 0–1 value actually used, which can differ from
        /// Config.SulfurRecoveryFraction when the configured value lies outside that range.
        /// </summary>
        public double RecoveryFraction { get; set; }
        /// <summary>
        /// Aggregated contaminant summary of the feed, built by ContaminantAggregator from the same
        /// per-compound mole flows used in the split.
        /// </summary>
        public CutContaminants Inlet { get; set; } = new CutContaminants();
    }

    /// <summary>
    /// Flowsheet unit with one acid-gas inlet, two material outlets (index 0 sulfur, index 1 tail
    /// gas) and one energy connector. Calculate, DeCalculate and CreateConnectors all depend on
    /// that index order.
    /// </summary>
    public class ClausUnitOperation : WELNOLIO.UnitOperations.UnitOperations.UnitOpBaseClass, Interfaces.IExternalUnitOperation
    {
        public override WELNOLIO.Interfaces.Enums.SimulationObjectClass ObjectClass { get { return WELNOLIO.Interfaces.Enums.SimulationObjectClass.Reactors; } }

        string Interfaces.IExternalUnitOperation.Name => GetDisplayName();
        string Interfaces.IExternalUnitOperation.Description => GetDisplayDescription();
        public string Prefix => "SRU-";
        public bool IsRefining { get; } = true;
        public override bool MobileCompatible => false;

        public override string GetDisplayName() => "Claus SRU (Shortcut)";
        public override string GetDisplayDescription() => "Shortcut Claus Sulfur Recovery Unit";

        /// <summary>
        /// The setter discards assigned values, so the description always reflects
        /// GetDisplayDescription.
        /// </summary>
        public override string ComponentDescription { get => GetDisplayDescription(); set { } }

        public override double GetPreferredGraphicObjectWidth() => 80;
        public override double GetPreferredGraphicObjectHeight() => 80;

        /// <summary>
        /// User settings that Calculate reads and that Get/SetPropertyValue and the editor panel
        /// edit directly. It is serialized with the unit, unlike Results.
        /// </summary>
        public ClausConfiguration Config { get; set; } = new ClausConfiguration();

        /// <summary>
        /// Cached decoded bitmap for DrawMode 2, loaded on first draw and reused afterwards.
        /// </summary>
        [System.NonSerialized, System.Xml.Serialization.XmlIgnore] private SkiaSharp.SKImage _image;
        /// <summary>
        /// Temporary PNG path used only while decoding the embedded resource into _image.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// Excluded from XML and JSON, so a saved, loaded or cloned unit has no results until it is
        /// recalculated.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public ClausResults Results { get; private set; }

        [System.NonSerialized, System.Xml.Serialization.XmlIgnore]
        public WELNOLIO.UnitOperations.Refining.Claus.Editor.FormEditorClaus _editorForm;

        /// <summary>
        /// Steady-state split with no energy balance. Outlet T and P come from Config, H₂S is
        /// reacted by a fixed fraction, and every other compound passes to the tail gas unchanged.
        /// Missing connections, a non-positive feed, or an H₂S or sulfur key that is absent from
        /// the compound list each throw before any outlet is written.
        /// </summary>
        public override void Calculate(object args = null)
        {
            var feed = this.GetInletMaterialStream(0);
            if (feed == null) throw new InvalidOperationException("Acid-gas feed not connected.");

            var sulfurOut = this.GetOutletMaterialStream(0);
            var tailOut = this.GetOutletMaterialStream(1);
            if (sulfurOut == null || tailOut == null)
                throw new InvalidOperationException("Both outlets (Sulfur, Tail Gas) must be connected.");

            double feedMolar = feed.GetMolarFlow();
            // Feed mass flow is only recorded in Results; the split itself works entirely in
            // moles.
            double massFlow = feed.Phases[0].Properties.massflow ?? 0;
            double T = feed.GetTemperature();
            double P = feed.GetPressure();
            if (feedMolar <= 0.0) throw new InvalidOperationException("Feed molar flow must be positive.");

            // The loop pairs overallMolar[i] with keys[i], so it relies on GetOverallComposition
            // returning fractions in the same order as Phases[0].Compounds.Keys.
            var keys = feed.Phases[0].Compounds.Keys.ToList();
            var overallMolar = feed.GetOverallComposition();
            var compounds = new Dictionary<string, Interfaces.ICompound>();
            var feedMols = new Dictionary<string, double>();
            for (int i = 0; i < keys.Count; i++)
            {
                compounds[keys[i]] = feed.Phases[0].Compounds[keys[i]];
                feedMols[keys[i]] = overallMolar[i] * feedMolar;
            }

            // Uses the unmodified feed moles, so Results.Inlet describes the feed, not the
            // outlets.
            var inlet = ContaminantAggregator.Aggregate(feedMols, compounds);

            // Find the key compounds
            var eff = Math.Max(0.0, Math.Min(1.0, Config.SulfurRecoveryFraction));
            // Lookups ignore case but must match the full compound name. Water is optional, while
            // H₂S and sulfur are required just below.
            var h2sKey = keys.FirstOrDefault(k => string.Equals(k, Config.H2SCompound, StringComparison.OrdinalIgnoreCase));
            var sKey = keys.FirstOrDefault(k => string.Equals(k, Config.SulfurSurrogate, StringComparison.OrdinalIgnoreCase));
            var waterKey = keys.FirstOrDefault(k => string.Equals(k, Config.WaterCompound, StringComparison.OrdinalIgnoreCase));

            if (h2sKey == null) throw new InvalidOperationException($"H₂S compound '{Config.H2SCompound}' not found in feed compound list.");
            if (sKey == null) throw new InvalidOperationException($"Sulfur surrogate '{Config.SulfurSurrogate}' not in compound list. Add it to the flowsheet.");

            // Worked example: 9 mol/s H₂S at eff 0.97 gives 8.73 mol/s reacted and 0.27 mol/s left
            // in the tail gas.
            double h2sMol = feedMols[h2sKey];
            double reactedMol = h2sMol * eff;
            double remainingMol = h2sMol - reactedMol;
            // The surrogate is treated as S atoms with 1:1 stoich with H2S.
            double sProduced = reactedMol;
            // With the 1:1 basis, 8.73 mol/s reacted yields 8.73 mol/s of sulfur surrogate and
            // 8.73 mol/s of water.
            double waterProduced = reactedMol; // From 2H2S + O2 → 2S + 2H2O, the H2O derives from reactant H.

            // Mole splits
            var tailMols = new Dictionary<string, double>();
            foreach (var k in keys)
            {
                // Tail gas starts as a full copy of the feed. Any sulfur surrogate already present
                // in the feed therefore stays in the tail gas; only newly produced sulfur goes to
                // outlet A.
                tailMols[k] = feedMols[k];  // unchanged on tail
            }
            tailMols[h2sKey] = remainingMol;        // unreacted H2S → tail
            // When the flowsheet has no water compound, the produced water is not added to any
            // outlet.
            if (waterKey != null)
            {
                tailMols[waterKey] = tailMols[waterKey] + waterProduced;   // tail gets bulk H2O + product H2O
            }
            var sulfurMols = new Dictionary<string, double>();
            foreach (var k in keys)
            {
                // Every key gets an explicit zero so WriteOutlet can index molesPerCompound for
                // all keys without a missing-key exception.
                sulfurMols[k] = 0.0;
            }
            // Sulfur surrogate goes to the sulfur outlet only
            sulfurMols[sKey] = sProduced;

            // A zero or negative setting falls back to the feed's temperature or pressure, so
            // either value can be made to follow the inlet.
            double Tout = Config.OperatingTemperature > 0 ? Config.OperatingTemperature : T;
            double Pout = Config.OperatingPressure > 0 ? Config.OperatingPressure : P;

            // Write both outlets. Outlet A = sulfur, Outlet B = tail gas.
            WriteOutlet(sulfurOut, keys, sulfurMols, Tout, Pout);
            WriteOutlet(tailOut, keys, tailMols, Tout, Pout);

            // Mass totals
            double sulfurMass = 0, tailMass = 0;
            foreach (var k in keys)
            {
                // Dividing Molar_Weight by 1000 converts g/mol to kg/mol. For example, 8.73 mol/s
                // of a 32 g/mol compound contributes about 0.279 kg/s.
                double mw = compounds[k].ConstantProperties.Molar_Weight / 1000.0;
                sulfurMass += sulfurMols[k] * mw;
                tailMass += tailMols[k] * mw;
            }

            // J/mol × mol/s gives J/s. With the defaults, 8.73 mol/s × 220000 J/mol = 1,920,600
            // J/s.
            double heatDuty = reactedMol * Config.HeatReleasePerMolH2S;

            var energy = this.GetEnergyStream();
            if (energy != null)
            {
                // The energy stream receives the duty divided by 1000 (1920.6 in the example
                // above); Results keeps the undivided value.
                energy.EnergyFlow = heatDuty / 1000.0;
                energy.GraphicObject.Calculated = true;
            }

            Results = new ClausResults()
            {
                FeedMassFlow = massFlow,
                FeedMolarFlow = feedMolar,
                Inlet = inlet,
                H2SFedMolPerS = h2sMol,
                H2SReactedMolPerS = reactedMol,
                SulfurMassFlow = sulfurMass,
                TailGasMassFlow = tailMass,
                WasteHeatDuty = heatDuty,
                RecoveryFraction = eff
            };
        }

        /// <summary>
        /// Fully resets an outlet and rebuilds it from per-compound molar flows. The total is the
        /// sum of the entries, so a zero-production outlet ends up with zero total flow. The PT
        /// flash spec lets the stream solve its phases at the fixed T and P.
        /// </summary>
        private static void WriteOutlet(WELNOLIO.Thermodynamics.Streams.MaterialStream outlet, List<string> compoundKeys,
            Dictionary<string, double> molesPerCompound, double T, double P)
        {
            // Clearing first removes properties left over from a previous solve before the new
            // specification is applied.
            outlet.ClearAllProps();
            outlet.SetTemperature(T);
            outlet.SetPressure(P);
            double total = 0;
            foreach (var k in compoundKeys)
            {
                outlet.SetOverallCompoundMolarFlow(k, molesPerCompound[k]);
                total += molesPerCompound[k];
            }
            outlet.SetMolarFlow(total);
            outlet.SetFlashSpec("PT");
        }

        /// <summary>
        /// Resets the unit to an unsolved state. It clears the two outlet streams at indices 0 and
        /// 1 and zeroes the energy flow, leaving Config untouched.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            for (int i = 0; i < 2; i++) this.GetOutletMaterialStream(i)?.ClearAllProps();
            var e = this.GetEnergyStream();
            if (e != null) e.EnergyFlow = 0.0;
        }

        public override List<XElement> SaveData()
        {
            // Saving is refused with an exception when the access level is below 2, so CloneXML,
            // which calls SaveData, fails in the same case.
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.", ComponentName));
            // Base elements come first and the reflected fields of this unit (including Config)
            // are appended after them.
            var elements = base.SaveData();
            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this));
            return elements;
        }

        public override bool LoadData(List<XElement> data)
        {
            // The base result is ignored; only the deserializer's success is returned.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data);
        }

        public object ReturnInstance(string typename) => new ClausUnitOperation();

        /// <summary>Inspector property names.</summary>
        private static readonly string[] _inputProps = new string[]
        {
            "Operating Temperature",
            "Operating Pressure",
            "Sulfur Recovery Fraction"
        };

        private static readonly string[] _outputProps = new string[]
        {
            "Feed Mass Flow",
            "Sulfur Mass Flow",
            "Tail Gas Mass Flow",
            "Waste Heat Duty"
        };

        /// <summary>
        /// RO and WR return only this unit's lists without the base properties, while every other
        /// type returns inputs, outputs and base properties combined.
        /// </summary>
        public override string[] GetProperties(Interfaces.Enums.PropertyType proptype)
        {
            var baseProps = base.GetProperties(proptype);
            switch (proptype)
            {
                case Interfaces.Enums.PropertyType.RO:
                    return _outputProps;
                case Interfaces.Enums.PropertyType.WR:
                    return _inputProps;
                default:
                    return _inputProps.Concat(_outputProps).Concat(baseProps).ToArray();
            }
        }

        public override object GetPropertyValue(string prop, Interfaces.IUnitsOfMeasure su)
        {
            var SU = (WELNOLIO.SharedClasses.SystemsOfUnits.Units)su;
            var r = Results;
            // Unknown names fall through to the base class. Result-backed entries return 0.0
            // before the first solve or after DeCalculate.
            switch (prop)
            {
                case "Operating Temperature": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(SU.temperature, Config.OperatingTemperature);
                case "Operating Pressure": return WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(SU.pressure, Config.OperatingPressure);
                // Returns the configured fraction as stored, before the clamping applied in
                // Calculate.
                case "Sulfur Recovery Fraction": return Config.SulfurRecoveryFraction;
                case "Feed Mass Flow": return r != null ? WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(SU.massflow, r.FeedMassFlow) : 0.0;
                case "Sulfur Mass Flow": return r != null ? WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(SU.massflow, r.SulfurMassFlow) : 0.0;
                case "Tail Gas Mass Flow": return r != null ? WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(SU.massflow, r.TailGasMassFlow) : 0.0;
                // Divides by 1000 before the unit conversion, on the same scale as the value
                // written to the energy stream.
                case "Waste Heat Duty": return r != null ? WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(SU.heatflow, r.WasteHeatDuty / 1000.0) : 0.0;
            }
            return base.GetPropertyValue(prop, su);
        }

        public override string GetPropertyUnit(string prop, Interfaces.IUnitsOfMeasure su)
        {
            var SU = (WELNOLIO.SharedClasses.SystemsOfUnits.Units)su;
            switch (prop)
            {
                case "Operating Temperature": return SU.temperature;
                case "Operating Pressure": return SU.pressure;
                case "Feed Mass Flow":
                case "Sulfur Mass Flow":
                case "Tail Gas Mass Flow": return SU.massflow;
                case "Waste Heat Duty": return SU.heatflow;
            }
            return base.GetPropertyUnit(prop, su);
        }

        /// <summary>
        /// Accepts a double or a numeric string. A string that fails to parse, or any other type,
        /// leaves val at 0.0, which is still assigned to the property.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, Interfaces.IUnitsOfMeasure su)
        {
            var SU = (WELNOLIO.SharedClasses.SystemsOfUnits.Units)su;
            double val = 0.0;
            if (propval is double d) val = d;
            else if (propval is string s) double.TryParse(s, out val);
            switch (prop)
            {
                case "Operating Temperature": Config.OperatingTemperature = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(SU.temperature, val); return true;
                case "Operating Pressure": Config.OperatingPressure = WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(SU.pressure, val); return true;
                // Stored without clamping; Calculate limits the fraction to 0–1 when it runs.
                case "Sulfur Recovery Fraction": Config.SulfurRecoveryFraction = val; return true;
            }
            return base.SetPropertyValue(prop, propval, su);
        }

        // ------- GraphicObject interface -------

        public void CreateConnectors()
        {
            // Keeps exactly one input and two outputs, repositioning existing connectors instead
            // of replacing them so existing connections survive. Input sits at the left middle,
            // sulfur and tail gas at 30% and 70% of the right edge, and the energy connector at
            // the top center.
            float width = GraphicObject.Width, height = GraphicObject.Height;
            float gx = GraphicObject.X, gy = GraphicObject.Y;
            if (GraphicObject.InputConnectors.Count == 0)
                GraphicObject.InputConnectors.Add(
                    new WELNOLIO.Drawing.SkiaSharp.GraphicObjects.ConnectionPoint
                    {
                        Position = new WELNOLIO.DrawingTools.Point.Point(gx, gy + 0.5f * height),
                        Type = ConType.ConIn,
                        Direction = ConDir.Right,
                        ConnectorName = "Acid Gas"
                    });
            else
            {
                GraphicObject.InputConnectors[0].Position = new WELNOLIO.DrawingTools.Point.Point(gx, gy + 0.5f * height);
                GraphicObject.InputConnectors[0].ConnectorName = "Acid Gas";
            }
            // Adds missing connectors and trims surplus ones, so outlet indices 0 and 1 always
            // exist for Calculate.
            while (GraphicObject.OutputConnectors.Count < 2)
                GraphicObject.OutputConnectors.Add(
                    new WELNOLIO.Drawing.SkiaSharp.GraphicObjects.ConnectionPoint
                    {
                        Type = ConType.ConOut,
                        Direction = ConDir.Right
                    });
            while (GraphicObject.OutputConnectors.Count > 2)
                GraphicObject.OutputConnectors.RemoveAt(GraphicObject.OutputConnectors.Count - 1);
            GraphicObject.OutputConnectors[0].Position = new WELNOLIO.DrawingTools.Point.Point(gx + width, gy + 0.3f * height);
            GraphicObject.OutputConnectors[0].ConnectorName = "Sulfur";
            GraphicObject.OutputConnectors[1].Position = new WELNOLIO.DrawingTools.Point.Point(gx + width, gy + 0.7f * height);
            GraphicObject.OutputConnectors[1].ConnectorName = "Tail Gas";
            GraphicObject.EnergyConnector.Position = new WELNOLIO.DrawingTools.Point.Point(gx + 0.5f * width, gy);
            GraphicObject.EnergyConnector.Direction = ConDir.Up;
            GraphicObject.EnergyConnector.ConnectorName = "Waste Heat";
            GraphicObject.EnergyConnector.Active = true;
        }

        /// <summary>
        /// DrawMode 2 uses the embedded bitmap and falls back to the vector icon if loading fails.
        /// Mode 1 draws the vector icon as a silhouette, and any other mode draws it normally.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SkiaSharp.SKCanvas)g;

            if (GraphicObject.DrawMode == 2)
            {
                // Loaded only once. Because _image is not serialized, a deserialized or cloned
                // unit reloads it on its first draw.
                if (_image is null)
                {
                    try
                    {
                        var bmp = global::WELNOLIO.UnitOperations.Refining.Properties.Resources.claus;
                        if (bmp != null)
                        {
                            // The resource bitmap is written to a temporary PNG file and decoded
                            // from there into a SkiaSharp image.
                            _imagePath = System.IO.Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var stream = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open))
                            using (var skbmp = SkiaSharp.SKBitmap.Decode(stream))
                                _image = SkiaSharp.SKImage.FromBitmap(skbmp);
                        }
                    }
                    catch { }
                    if (_image is null)
                    {
                        DrawClausIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }
                // Runs on every mode-2 draw. Failures are ignored and File.Exists skips paths that
                // are already gone.
                try { if (System.IO.File.Exists(_imagePath)) System.IO.File.Delete(_imagePath); } catch { }
                using (var p = new SkiaSharp.SKPaint { IsAntialias = WELNOLIO.GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SkiaSharp.SKFilterQuality.High })
                    canvas.DrawImage(_image,
                        new SkiaSharp.SKRect(GraphicObject.X, GraphicObject.Y,
                                              GraphicObject.X + GraphicObject.Width,
                                              GraphicObject.Y + GraphicObject.Height), p);
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // SilhouetteMode is a static flag shared by the icon helpers; the finally block
                // resets it even if drawing throws, so later icons are not left in silhouette.
                WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.SilhouetteMode = true;
                try { DrawClausIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height); }
                finally { WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.SilhouetteMode = false; }
            }
            else
            {
                DrawClausIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>Claus SRU icon: a furnace vessel with a flame gradient, piped to a
        /// catalytic reactor bed topped by a stack.</summary>
        private static void DrawClausIcon(SkiaSharp.SKCanvas canvas, float x, float y, int w, int h)
        {
            var bodyFill = new SkiaSharp.SKColor(0xC8, 0xA0, 0x50);
            var bodyBorder = new SkiaSharp.SKColor(0x78, 0x50, 0x14);
            var gasAccent = new SkiaSharp.SKColor(0xDC, 0x5A, 0x32);
            var panelLine = new SkiaSharp.SKColor(0x96, 0x32, 0x14);
            float padX = w * 0.05f;

            var rSulfur = new SkiaSharp.SKRect(x + padX, y + h * 0.32f, x + padX + w * 0.38f, y + h * 0.68f);
            var rReactor = new SkiaSharp.SKRect(x + padX + w * 0.46f, y + h * 0.28f, x + w - padX, y + h * 0.72f);
            // The stack is 8% of the width, centered on the reactor, and runs from just below the
            // top edge down to the reactor's top.
            var rTsr = new SkiaSharp.SKRect(rReactor.MidX - w * 0.04f, y + padX * 0.3f, rReactor.MidX + w * 0.04f, rReactor.Top);

            // The stack and the connecting pipe are drawn first, and the shadows before the vessel
            // bodies, so later shapes paint over them.
            IconDrawing.DrawVesselRect(canvas, rTsr, bodyFill, bodyBorder);
            using (var linePaint = IconDrawing.CreateBorder(bodyBorder, 2.2f))
                canvas.DrawLine(rSulfur.Right, rSulfur.MidY, rReactor.Left, rReactor.MidY, linePaint);
            IconDrawing.DrawRoundRectShadow(canvas, rSulfur, 6f, 6f, bodyBorder, w, h);
            IconDrawing.DrawRoundRectShadow(canvas, rReactor, 6f, 6f, bodyBorder, w, h);
            IconDrawing.DrawVesselRoundRect(canvas, rSulfur, 6f, 6f, bodyFill, bodyBorder);

            using (var path = new SkiaSharp.SKPath())
            {
                float fx1 = rSulfur.Left + 4f, fx2 = rSulfur.Right - 4f;
                float fy1 = rSulfur.Bottom - 3f, fy2 = rSulfur.Top + 4f;
                // Builds a symmetric zig-zag flame from the furnace's bottom corners up to a peak
                // at the horizontal midpoint of its inset top.
                path.MoveTo(fx1, fy1);
                path.LineTo(fx1 + (fx2 - fx1) * 0.18f, fy2 + (fy1 - fy2) * 0.25f);
                path.LineTo(fx1 + (fx2 - fx1) * 0.32f, fy1 - (fy1 - fy2) * 0.70f);
                path.LineTo(fx1 + (fx2 - fx1) * 0.50f, fy2);
                path.LineTo(fx1 + (fx2 - fx1) * 0.68f, fy1 - (fy1 - fy2) * 0.70f);
                path.LineTo(fx1 + (fx2 - fx1) * 0.82f, fy2 + (fy1 - fy2) * 0.25f);
                path.LineTo(fx2, fy1);
                path.Close();
                // The gradient runs from the furnace bottom to its top, with the middle color at
                // 55% of the height.
                using (var grad = SkiaSharp.SKShader.CreateLinearGradient(
                    new SkiaSharp.SKPoint(rSulfur.Left, rSulfur.Bottom),
                    new SkiaSharp.SKPoint(rSulfur.Left, rSulfur.Top),
                    new SkiaSharp.SKColor[] { new SkiaSharp.SKColor(0xFF, 0xDC, 0x78), gasAccent, new SkiaSharp.SKColor(0xB4, 0x28, 0x0A) },
                    new float[] { 0f, 0.55f, 1f },
                    SkiaSharp.SKShaderTileMode.Clamp))
                using (var flame = new SkiaSharp.SKPaint { Style = SkiaSharp.SKPaintStyle.Fill, Shader = grad, IsAntialias = true })
                using (var border = IconDrawing.CreateBorder(panelLine, 1.0f))
                {
                    canvas.DrawPath(path, flame);
                    canvas.DrawPath(path, border);
                }
            }

            IconDrawing.DrawVesselRoundRect(canvas, rReactor, 6f, 6f, bodyFill, bodyBorder);
            var bed = new SkiaSharp.SKRect(rReactor.Left + 4f, rReactor.Top + 4f,
                rReactor.Right - 4f, rReactor.Bottom - 4f);
            IconDrawing.DrawCatalystBed(canvas, bed, bodyBorder, 5, 20);
            using (var tube = new SkiaSharp.SKPaint
            {
                Color = bodyBorder.WithAlpha(160),
                Style = SkiaSharp.SKPaintStyle.Stroke,
                StrokeWidth = 1f,
                IsAntialias = true
            })
            {
                int chains = 3;
                for (int k = 1; k <= chains; k++)
                {
                    // The three lines sit at 1/4, 2/4 and 3/4 of the bed height.
                    float yy = bed.Top + bed.Height * k / (chains + 1);
                    canvas.DrawLine(bed.Left + 2f, yy, bed.Right - 2f, yy, tube);
                }
            }
        }

        public override object GetIconBitmap()
        {
            // Renders the vector icon at 64×64 on a transparent background and converts it to a
            // desktop bitmap.
            var bmp = new SkiaSharp.SKBitmap(new SkiaSharp.SKImageInfo(64, 64));
            using (var c = new SkiaSharp.SKCanvas(bmp))
            {
                c.Clear(SkiaSharp.SKColors.Transparent);
                DrawClausIcon(c, 0, 0, 64, 64);
                return SkiaSharp.Views.Desktop.Extensions.ToBitmap(SkiaSharp.SKImage.FromBitmap(bmp));
            }
        }

        public override byte[] GetIconBitmapBytes()
        {
            using (var bmp = new SkiaSharp.SKBitmap(new SkiaSharp.SKImageInfo(64, 64)))
            {
                using (var c = new SkiaSharp.SKCanvas(bmp))
                {
                    c.Clear(SkiaSharp.SKColors.Transparent);
                    DrawClausIcon(c, 0, 0, 64, 64);
                }
                // Encodes the same 64×64 icon as PNG at quality 100 and returns the raw bytes.
                using (var img = SkiaSharp.SKImage.FromBitmap(bmp))
                using (var data = img.Encode(SkiaSharp.SKEncodedImageFormat.Png, 100))
                    return data.ToArray();
            }
        }

        public override void DisplayEditForm()
        {
            // Only one editor window is kept. A disposed or missing form is recreated; otherwise
            // the open one is brought to front.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new Editor.FormEditorClaus { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else _editorForm.Activate();
        }

        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // UpdateEditForm can be called off the UI thread, so the refresh is marshalled
                // onto the form's thread when needed.
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(() => _editorForm.UpdateInfo());
                else
                    _editorForm.UpdateInfo();
            }
        }

        public override void CloseEditForm()
        {
            // Setting the field to null lets the next DisplayEditForm create a fresh form.
            if (_editorForm != null && !_editorForm.IsDisposed) { _editorForm.Close(); _editorForm = null; }
        }

        // ------- Eto editor panel -------
        public void PopulateEditorPanel(object ctner)
        {
            var container = (Eto.Forms.DynamicLayout)ctner;
            var numberFormat = FlowSheet.FlowsheetOptions.NumberFormat;

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Shortcut Claus Sulfur Recovery Unit");
            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container,
                "Acid gas → elemental sulfur + tail gas; exothermic, energy on connector.", false);

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Configuration");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Claus Parameters...", null, (btn, ev) =>
            {
                // Each click builds a new window bound to the current Config, so edits there
                // change the live settings.
                var layout = EtoEditorHelpers.BuildConfigLayout(Config, numberFormat, this.FlowSheet, "Claus Parameters");
                var form = WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Claus Parameters", 560, 480, layout);
                form.Show();
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "View Results...", null, (btn, ev) =>
            {
                // Reads Results at click time; it is null before the first solve or after
                // DeCalculate.
                var layout = EtoEditorHelpers.BuildResultsLayout(Results, numberFormat, "Claus Results");
                var form = WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Claus Results", 560, 520, layout);
                form.Show();
            });
        }

        public override object CloneJSON()
        {
            // Round-trips the unit through JSON. Results is marked JsonIgnore, so the clone starts
            // without results.
            return Newtonsoft.Json.JsonConvert.DeserializeObject<ClausUnitOperation>(
                Newtonsoft.Json.JsonConvert.SerializeObject(this));
        }

        public override object CloneXML()
        {
            // Copies the unit through SaveData and LoadData, so it is subject to the same
            // access-level check as saving.
            var xmlcloned = new ClausUnitOperation();
            ((Interfaces.ICustomXMLSerialization)xmlcloned).LoadData(SaveData());
            return xmlcloned;
        }
    }
}
