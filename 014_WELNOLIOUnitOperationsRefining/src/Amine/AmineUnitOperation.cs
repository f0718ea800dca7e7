/*
 * Shortcut amine treater that splits one sour feed into sweet gas and acid gas outlets using fixed
 * per-compound removal fractions from Config. Calculate reads the feed, aggregates its
 * contaminants, clamps the fractions, turns bulk sulfur wt% not covered by explicit H2S into extra
 * acid gas H2S, writes both outlets through WriteOutlet and finally replaces Results. The property
 * getters and the results window read Results, while DeCalculate clears it and both outlets. The
 * remaining members handle named property access, connector layout, icon drawing, the editor
 * windows and persistence; CloneXML goes through SaveData and so shares its access-level check.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using Eto.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.ExtensionMethods;
using XMLSerializer;

namespace WELNOLIO.UnitOperations.Refining.Amine
{
    /// <summary>
    /// Outlet 0 is sweet gas and outlet 1 is acid gas; CreateConnectors names them in that order
    /// and Calculate requires both to be connected.
    /// </summary>
    public class AmineUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        public override SimulationObjectClass ObjectClass { get { return SimulationObjectClass.Columns; } }

        /// <summary>
        /// Caches the bitmap used in DrawMode 2; it is built once from the embedded resource and is
        /// marked to be skipped by serialization, so a reloaded object rebuilds it on its first
        /// draw.
        /// </summary>
        [NonSerialized, XmlIgnore] private SKImage _image;
        /// <summary>
        /// Temporary PNG path used only while the resource is decoded into _image; Draw deletes the
        /// file once the image is cached.
        /// </summary>
        private string _imagePath = "";

        string IExternalUnitOperation.Name { get { return GetDisplayName(); } }
        string IExternalUnitOperation.Description { get { return GetDisplayDescription(); } }

        public bool IsRefining { get; } = true;
        public string Prefix { get { return "AMT-"; } }
        public override bool MobileCompatible { get { return false; } }

        public override string GetDisplayName() { return "Amine Treater (Shortcut)"; }
        public override string GetDisplayDescription() { return "Shortcut Amine Treater"; }
        public override string ComponentDescription { get { return GetDisplayDescription(); } set { } }

        public override double GetPreferredGraphicObjectWidth() { return 60; }
        public override double GetPreferredGraphicObjectHeight() { return 100; }

        /// <summary>
        /// Holds the raw user inputs; Calculate reads it on every run and clamps the fractions only
        /// locally, and the same object is passed to the parameter window's layout builder.
        /// </summary>
        public AmineConfiguration Config { get; set; } = new AmineConfiguration();

        /// <summary>
        /// Set only at the end of Calculate and reset to null by DeCalculate; because it is
        /// JsonIgnore, a JSON clone starts without results and the getters report 0 until the next
        /// calculation.
        /// </summary>
        [XmlIgnore, Newtonsoft.Json.JsonIgnore]
        public AmineResults Results { get; private set; }

        // ------------------------------------------------------------------
        //  COMPUTATION
        // ------------------------------------------------------------------

        private const double MW_S = 0.032065;   // kg/mol sulfur (atomic)
        /// <summary>
        /// MW_S converts sulfur mass to moles of sulfur and MW_H2S converts those moles to H2S
        /// mass, so bulk sulfur is carried as one H2S molecule per sulfur atom.
        /// </summary>
        private const double MW_H2S = 0.034081; // kg/mol H₂S

        /// <summary>
        /// Every validation throw happens before either outlet is written and Results is assigned
        /// last, so a rejected feed leaves the outlets and the previous Results unchanged.
        /// </summary>
        public override void Calculate(object args = null)
        {
            MaterialStream feed = this.GetInletMaterialStream(0);
            if (feed == null) throw new InvalidOperationException("Feed inlet stream not connected.");

            MaterialStream sweet = this.GetOutletMaterialStream(0);
            MaterialStream acid = this.GetOutletMaterialStream(1);

            if (sweet == null || acid == null) throw new InvalidOperationException("Both outlets (Sweet Gas, Acid Gas) must be connected.");

            // F is the total feed flow in mol/s and must be positive; mass_in falls back to 0 when
            // phase 0 has no mass flow, which also zeroes the bulk-sulfur term.
            double F = feed.GetMolarFlow();
            double mass_in = feed.Phases[0].Properties.massflow ?? 0.0;
            double T = feed.GetTemperature();
            double P = feed.GetPressure();

            if (F <= 0) throw new InvalidOperationException("Feed molar flow must be positive.");

            // Per-compound moles in feed
            List<string> compoundKeys = feed.Phases[0].Compounds.Keys.ToList();
            // z[i] is paired with compoundKeys[i] by position, so the composition array must
            // follow the key order of phase 0's compound dictionary; each feed flow is mole
            // fraction times F, e.g. z = 0.02 at F = 50 mol/s gives 1 mol/s.
            double[] z = feed.GetOverallComposition();
            var compLookup = new Dictionary<string, ICompound>();
            var molesPerCompound = new Dictionary<string, double>();
            for (int i = 0; i < compoundKeys.Count; i++)
            {
                compLookup[compoundKeys[i]] = feed.Phases[0].Compounds[compoundKeys[i]];
                molesPerCompound[compoundKeys[i]] = z[i] * F;
            }

            // Only SulfurWtPct from this aggregate enters the balance below; the whole object is
            // kept as Results.Inlet.
            CutContaminants inlet = ContaminantAggregator.Aggregate(molesPerCompound, compLookup);

            // Clamped copies are used without writing them back, so Config and the property
            // getters still show the entries as typed; e.g. an H2S fraction of 1.2 acts as 1 and a
            // slip of 0.5 acts as 0.2.
            double pH2S = Math.Max(0, Math.Min(1, Config.H2SRemovalFraction));
            double pCO2 = Math.Max(0, Math.Min(1, Config.CO2RemovalFraction));
            double pHC = Math.Max(0, Math.Min(0.2, Config.HydrocarbonSlipFraction));

            // Removal fractions per compound key
            var removal = new Dictionary<string, double>();
            // Keys are matched case-insensitively against the configured names; any other compound
            // goes to the acid gas at the slip fraction, and if both names match one key the H2S
            // fraction wins.
            foreach (var key in compoundKeys)
            {
                if (string.Equals(key, Config.H2SCompound, StringComparison.OrdinalIgnoreCase))
                    removal[key] = pH2S;
                else if (string.Equals(key, Config.CO2Compound, StringComparison.OrdinalIgnoreCase))
                    removal[key] = pCO2;
                else
                    removal[key] = pHC;
            }

            // Bulk sulfur from the feed characterization, expressed as the equivalent H₂S mass.
            double syntheticSulfurIn_kgs = mass_in * inlet.SulfurWtPct / 100.0 / MW_S * MW_H2S;

            // Explicit H₂S in the feed
            double H2S_molar_in = molesPerCompound.Any(kv => string.Equals(kv.Key, Config.H2SCompound, StringComparison.OrdinalIgnoreCase))
                ? molesPerCompound.First(kv => string.Equals(kv.Key, Config.H2SCompound, StringComparison.OrdinalIgnoreCase)).Value : 0;
            // Worked example of the bulk-sulfur conversion above: 10 kg/s at 0.5 wt% sulfur is
            // 0.05 kg/s S, 1.5593 mol/s, 0.05314 kg/s as H2S; with 0.5 mol/s explicit H2S (0.01704
            // kg/s) the excess is 0.03610 kg/s.
            double H2S_mass_in = H2S_molar_in * MW_H2S;

            // Bulk sulfur not carried by the explicit H₂S is sent to the acid gas as extra H₂S.
            double syntheticSulfurExceedsExplicit = Math.Max(0, syntheticSulfurIn_kgs - H2S_mass_in);
            // If the explicit H2S compound isn't there but the feed has WtPctSulfur, that's a
            // configuration error — flag it rather than silently miscounting sulfur.
            bool h2sCompoundPresent = molesPerCompound.Any(kv => string.Equals(kv.Key, Config.H2SCompound, StringComparison.OrdinalIgnoreCase));
            // Without the H2S compound the explicit mass is 0, so the excess equals the whole
            // bulk-sulfur term and any positive sulfur wt% throws here; a sulfur-free feed still
            // runs without the compound.
            if (!h2sCompoundPresent && syntheticSulfurExceedsExplicit > 0.0)
                throw new InvalidOperationException("Feed carries WtPctSulfur but the H₂S compound '" + Config.H2SCompound + "' is not in the compound list. Add it to the flowsheet.");

            // acidMol holds the acid gas flows and sweetMol the sweet gas flows, both in
            // mol/s per compound key.
            var acidMol = new Dictionary<string, double>();
            var sweetMol = new Dictionary<string, double>();
            double outMass_kgs = 0, acidMass_kgs = 0;
            // Per compound the acid gas takes mIn × frac and the sweet gas keeps the rest, so both
            // add up to the feed flow for every compound except H2S; e.g. 10 mol/s CO2 at 0.30
            // gives 3 mol/s acid and 7 mol/s sweet.
            foreach (string k in compoundKeys)
            {
                // Molar_Weight is divided by 1000 to get kg/mol, so the mass sums below are in
                // kg/s.
                double mw = compLookup[k].ConstantProperties.Molar_Weight / 1000.0;        // kg/mol
                double frac = removal[k];
                double mIn = molesPerCompound[k];
                double mInto_amine_nonSulfur = mIn * frac;       // transferred to acid gas
                double mSlipped_nonSulfur = mIn - mInto_amine_nonSulfur;   // stays in sweet gas
                // The excess bulk sulfur is added to acid gas H2S only and is not taken from the
                // sweet gas; in the example 0.03610 kg/s becomes 1.0593 mol/s of extra acid H2S.
                if (string.Equals(k, Config.H2SCompound, StringComparison.OrdinalIgnoreCase))
                {
                    // Each H₂S contributes its molecule; add the BULK sulfur portion that doesn't match an H₂S.
                    mInto_amine_nonSulfur += syntheticSulfurExceedsExplicit / MW_H2S;
                }
                acidMol[k] = mInto_amine_nonSulfur;
                sweetMol[k] = mSlipped_nonSulfur;
                // These sums become SweetGasMassFlow and AcidGasMassFlow; they come from compound
                // molar weights rather than the feed mass flow, so their total need not equal
                // mass_in.
                outMass_kgs += mSlipped_nonSulfur * mw;
                acidMass_kgs += mInto_amine_nonSulfur * mw;
            }

            // Outlets
            WriteOutlet(sweet, compoundKeys, sweetMol, T, P, compLookup, true, 0.0);
            // Both outlets take the feed temperature; the sweet gas keeps the feed pressure, while
            // the acid gas uses Config.OperatingPressure when positive and the feed pressure
            // otherwise. Only the sweet gas gets contaminant keys, with WtPctSulfur set to 0.
            WriteOutlet(acid, compoundKeys, acidMol, T, Config.OperatingPressure > 0 ? Config.OperatingPressure : P, compLookup, false, 0.0);

            // Amine circulation + removal accounting
            double H2S_removed_kgs = syntheticSulfurExceedsExplicit + (h2sCompoundPresent ? H2S_molar_in * pH2S * MW_H2S : 0);
            double CO2_mol = molesPerCompound.Any(kv => string.Equals(kv.Key, Config.CO2Compound, StringComparison.OrdinalIgnoreCase))
                ? molesPerCompound.First(kv => string.Equals(kv.Key, Config.CO2Compound, StringComparison.OrdinalIgnoreCase)).Value : 0;
            // 0.04401 kg/mol is the molar mass of CO2; e.g. 2 mol/s at 0.30 removes 0.6 mol/s,
            // about 0.0264 kg/s.
            double CO2_removed_kgs = CO2_mol * pCO2 * 0.04401;

            // Circulation is for reporting only: removed H2S moles times the configured litres per
            // mole, e.g. 0.05306 kg/s is about 1.557 mol/s, which at 15 gives about 23.4 L/s.
            double amine_L_per_s = H2S_removed_kgs / MW_H2S * Config.AmineCirculationLmolPerMolH2S;

            // Sweet gas sulfur wt%: weight ratio of leftover sulfur bearers to sweet gas mass.
            double sweetSulfurWt = 0;
            // Stays 0 when the sweet gas has no mass or the H2S compound is absent; only H2S left
            // in the sweet gas counts, as sulfur mass via MW_S, e.g. 0.01 mol/s in 10 kg/s of
            // sweet gas gives about 0.0032 wt%.
            if (outMass_kgs > 0)
            {
                string h2sK = compoundKeys.FirstOrDefault(k => string.Equals(k, Config.H2SCompound, StringComparison.OrdinalIgnoreCase));
                if (h2sK != null && sweetMol.TryGetValue(h2sK, out double left))
                    sweetSulfurWt = 100.0 * (left * MW_S) / outMass_kgs;
            }

            // Results is replaced as a whole, so readers never see a partly filled object from
            // this run.
            Results = new AmineResults
            {
                FeedMassFlow = mass_in,
                FeedMolarFlow = F,
                Inlet = inlet,
                SweetGasMassFlow = outMass_kgs,
                AcidGasMassFlow = acidMass_kgs,
                H2SRemovedKgPerS = H2S_removed_kgs,
                CO2RemovedKgPerS = CO2_removed_kgs,
                SweetGasSulfurWtPct = sweetSulfurWt,
                AmineCirculationLPerS = amine_L_per_s,
            };
        }

        /// <summary>
        /// Rewrites one outlet from per-compound flows in mol/s; every key must exist in
        /// molesPerCompound and compLookup, which Calculate ensures by filling both from the same
        /// key list.
        /// </summary>
        private static void WriteOutlet(MaterialStream outlet, List<string> compoundKeys, Dictionary<string, double> molesPerCompound,
            double T, double P, Dictionary<string, ICompound> compLookup, bool keepPseudoContaminants, double sulfurWtPct)
        {
            // Clearing first drops values left from an earlier run before the new state is set.
            outlet.ClearAllProps();
            outlet.SetTemperature(T);
            outlet.SetPressure(P);
            // The total flow is the sum of the compound flows, keeping total and composition
            // consistent; PT then marks temperature and pressure as the flash specification.
            double F = 0;
            foreach (string k in compoundKeys)
            {
                outlet.SetOverallCompoundMolarFlow(k, molesPerCompound[k]);
                F += molesPerCompound[k];
            }
            outlet.SetMolarFlow(F);
            outlet.SetFlashSpec("PT");

            // Contaminant keys are copied from each feed compound to the matching compound in
            // every outlet phase, then WtPctSulfur is overwritten with sulfurWtPct; compounds
            // missing from a phase are skipped.
            if (keepPseudoContaminants)
            {
                for (int i = 0; i < outlet.Phases.Count; i++)
                {
                    foreach (string k in compoundKeys)
                    {
                        if (outlet.Phases[i].Compounds.ContainsKey(k))
                        {
                            var feedCmp = compLookup[k];
                            var outCmp = outlet.Phases[i].Compounds[k];
                            ContaminantKeys.Propagate(feedCmp, outCmp);
                            ContaminantKeys.Set(outCmp, "WtPctSulfur", sulfurWtPct);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The null-conditional call skips outlets that are not connected, so this is usable on a
        /// partly wired unit.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            for (int i = 0; i < 2; i++)
                this.GetOutletMaterialStream(i)?.ClearAllProps();
        }

        /// <summary>
        /// Throws when the access level is below 2, before anything is built; otherwise returns the
        /// base data followed by this object's serialized members.
        /// </summary>
        public override List<XElement> SaveData()
        {
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
                throw new Exception(String.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.", ComponentName));
            List<XElement> data = base.SaveData();
            data.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return data;
        }

        /// <summary>
        /// Base data is loaded first, then this object's members; the return value reflects only
        /// the second step.
        /// </summary>
        public override bool LoadData(List<XElement> data)
        {
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        /// <summary>
        /// Ignores typename and returns a new default instance.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new AmineUnitOperation();
        }

        // ------------------------------------------------------------------
        //  PROPERTIES
        // ------------------------------------------------------------------
        private static readonly string[] _inputProps = new[]
        {
            "Operating Temperature", "Operating Pressure",
            "H2S Removal Fraction", "CO2 Removal Fraction"
        };
        /// <summary>
        /// GetPropertyValue, GetPropertyUnit and SetPropertyValue switch on these exact strings, so
        /// renaming one needs matching edits there.
        /// </summary>
        private static readonly string[] _outputProps = new[]
        {
            "Feed Mass Flow", "Sweet Gas Mass Flow", "Acid Gas Mass Flow",
            "H2S Removed", "CO2 Removed"
        };

        /// <summary>
        /// Read-only and writable requests return only this unit's own names; any other type
        /// returns inputs, outputs, then the base class names.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            string[] baseProps = base.GetProperties(proptype);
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

        /// <summary>
        /// Temperature and pressure are converted from SI to the caller's units; fractions are
        /// returned as stored, unclamped and unitless. Result properties return 0.0 while Results
        /// is null.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            Units su2 = (Units)su;
            AmineResults r = Results;
            switch (prop)
            {
                case "Operating Temperature": return Converter.ConvertFromSI(su2.temperature, Config.OperatingTemperature);
                case "Operating Pressure": return Converter.ConvertFromSI(su2.pressure, Config.OperatingPressure);
                case "H2S Removal Fraction": return Config.H2SRemovalFraction;
                case "CO2 Removal Fraction": return Config.CO2RemovalFraction;
                case "Feed Mass Flow": return r != null ? Converter.ConvertFromSI(su2.massflow, r.FeedMassFlow) : 0.0;
                case "Sweet Gas Mass Flow": return r != null ? Converter.ConvertFromSI(su2.massflow, r.SweetGasMassFlow) : 0.0;
                case "Acid Gas Mass Flow": return r != null ? Converter.ConvertFromSI(su2.massflow, r.AcidGasMassFlow) : 0.0;
                case "H2S Removed": return r != null ? Converter.ConvertFromSI(su2.massflow, r.H2SRemovedKgPerS) : 0.0;
                case "CO2 Removed": return r != null ? Converter.ConvertFromSI(su2.massflow, r.CO2RemovedKgPerS) : 0.0;
                default: return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// The fractions are not listed here, so their unit comes from the base class.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            Units su2 = (Units)su;
            switch (prop)
            {
                case "Operating Temperature": return su2.temperature;
                case "Operating Pressure": return su2.pressure;
                case "Feed Mass Flow":
                case "Sweet Gas Mass Flow":
                case "Acid Gas Mass Flow":
                case "H2S Removed":
                case "CO2 Removed":
                    return su2.massflow;
                default:
                    return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// A non-double, non-string value, or a string TryParse cannot read, leaves v at 0, which
        /// is still stored with true returned. Temperature and pressure are converted to SI;
        /// fractions are stored raw and clamped only in Calculate.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            Units su2 = (Units)su;
            double v = 0;
            if (propval is double) v = (double)propval;
            else if (propval is string) Double.TryParse((string)propval, out v);
            switch (prop)
            {
                case "Operating Temperature": Config.OperatingTemperature = Converter.ConvertToSI(su2.temperature, v); return true;
                case "Operating Pressure": Config.OperatingPressure = Converter.ConvertToSI(su2.pressure, v); return true;
                case "H2S Removal Fraction": Config.H2SRemovalFraction = v; return true;
                case "CO2 Removal Fraction": Config.CO2RemovalFraction = v; return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        // ------------------------------------------------------------------
        //  CONNECTORS / DRAW
        // ------------------------------------------------------------------
        public void CreateConnectors()
        {
            // The input sits on the left edge 80% down; an existing connector is repositioned and
            // renamed in place rather than replaced.
            float w = GraphicObject.Width, h = GraphicObject.Height, x0 = GraphicObject.X, y0 = GraphicObject.Y;
            if (GraphicObject.InputConnectors.Count == 0)
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position = new Point(x0, y0 + 0.8f * h),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Sour Gas"
                });
            else
            {
                GraphicObject.InputConnectors[0].Position = new Point(x0, y0 + 0.8f * h);
                GraphicObject.InputConnectors[0].ConnectorName = "Sour Gas";
            }

            // Outputs are padded or trimmed to exactly two; index 0 (sweet, right edge 20% down)
            // and index 1 (acid, 80% down) match the outlets Calculate reads, and the energy
            // connector is disabled because no energy stream is used.
            while (GraphicObject.OutputConnectors.Count < 2)
                GraphicObject.OutputConnectors.Add(new ConnectionPoint { Type = ConType.ConOut, Direction = ConDir.Right });
            while (GraphicObject.OutputConnectors.Count > 2)
                GraphicObject.OutputConnectors.RemoveAt(GraphicObject.OutputConnectors.Count - 1);
            GraphicObject.OutputConnectors[0].Position = new Point(x0 + w, y0 + 0.2f * h);
            GraphicObject.OutputConnectors[0].ConnectorName = "Sweet Gas";
            GraphicObject.OutputConnectors[1].Position = new Point(x0 + w, y0 + 0.8f * h);
            GraphicObject.OutputConnectors[1].ConnectorName = "Acid Gas";
            GraphicObject.EnergyConnector.Active = false;
        }

        /// <summary>
        /// DrawMode 2 draws the embedded bitmap, 1 draws the vector icon in silhouette, and any
        /// other mode draws the plain vector icon.
        /// </summary>
        public void Draw(object g)
        {
            SKCanvas canvas = (SKCanvas)g;
            if (GraphicObject.DrawMode == 2)
            {
                // The resource is saved as a temporary PNG and decoded with SkiaSharp into _image;
                // any failure is swallowed, the vector icon is drawn instead and _image stays
                // null, so the next draw tries again.
                if (_image == null)
                {
                    try
                    {
                        System.Drawing.Bitmap bitmap = Properties.Resources.amine;
                        if (bitmap != null)
                        {
                            _imagePath = System.IO.Path.GetTempFileName();
                            bitmap.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var fs = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open))
                            using (var skBmp = SKBitmap.Decode(fs))
                                _image = SKImage.FromBitmap(skBmp);
                        }
                    }
                    catch
                    {
                    }

                    if (_image == null)
                    {
                        DrawAmineIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }
                // Deletes the temporary file once the image is cached; on later draws the file is
                // gone and this does nothing.
                try { if (System.IO.File.Exists(_imagePath)) System.IO.File.Delete(_imagePath); } catch { }
                using (var paint = new SKPaint())
                {
                    paint.IsAntialias = WELNOLIO.GlobalSettings.Settings.DrawingAntiAlias;
                    paint.FilterQuality = SKFilterQuality.High;
                    canvas.DrawImage(_image, new SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), paint);
                }
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // The flag is reset in finally so an exception while drawing cannot leave it set
                // for later drawings.
                IconDrawing.SilhouetteMode = true;
                try { DrawAmineIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height); }
                finally { IconDrawing.SilhouetteMode = false; }
            }
            else
            {
                DrawAmineIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>Icon: teal vertical column with a packed-bed band, a liquid distributor at the
        ///  top and trays above and below the packing.</summary>
        private static void DrawAmineIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            // In the default 60×100 frame: pad 3, span y+6 to y+94, caps 10 tall (ellH 5), tower
            // body y+11 to y+89 and 21.6 wide around centre x+30.
            var fill = new SKColor(120, 170, 180);
            var stroke = new SKColor(40, 90, 100);

            float pad = w * 0.05f;
            float cx = x + w * 0.5f;
            float colW = w * 0.18f;
            float top = y + pad + h * 0.03f;
            float bot = y + h - pad - h * 0.03f;
            float ellH = h * 0.05f;

            // The small rectangles are the top nozzle at the centre, a right-hand nozzle in the
            // upper part and a left-hand nozzle in the lower part.
            var feedRect = new SKRect(cx - w * 0.04f, y + pad * 0.3f, cx + w * 0.04f, top);
            IconDrawing.DrawVesselRect(canvas, feedRect, fill, stroke);
            var lrRect = new SKRect(cx + colW, top + ellH + h * 0.08f, cx + colW + w * 0.08f, top + ellH + h * 0.14f);
            IconDrawing.DrawVesselRect(canvas, lrRect, fill, stroke);
            var rrRect = new SKRect(cx - colW - w * 0.08f, bot - ellH - h * 0.14f, cx - colW, bot - ellH - h * 0.08f);
            IconDrawing.DrawVesselRect(canvas, rrRect, fill, stroke);

            // Shadow first, then the end ovals, then the body rectangle, which covers the inner
            // halves of the ovals.
            var tower = new SKRect(cx - colW, top + ellH, cx + colW, bot - ellH);
            IconDrawing.DrawRoundRectShadow(canvas, tower, 2, 2, stroke, w, h);
            IconDrawing.DrawVesselOval(canvas, new SKRect(cx - colW, top, cx + colW, top + 2 * ellH), fill, stroke);
            IconDrawing.DrawVesselOval(canvas, new SKRect(cx - colW, bot - 2 * ellH, cx + colW, bot), fill, stroke);
            IconDrawing.DrawVesselRect(canvas, tower, fill, stroke);

            // The packed band spans ±12% of the height around the tower's middle, inset 2 px from
            // the walls.
            var packArea = new SKRect(tower.Left + 2, tower.MidY - h * 0.12f, tower.Right - 2, tower.MidY + h * 0.12f);
            IconDrawing.DrawCatalystBed(canvas, packArea, stroke, 17, 18);

            // The distributor is five pairs of crossing lines over the top 8% of height, stepping
            // inward from the edges in quarters.
            var jetArea = new SKRect(tower.Left + 2, tower.Top + 2, tower.Right - 2, tower.Top + h * 0.08f);
            using (var jet = new SKPaint { Color = stroke.WithAlpha(170), Style = SKPaintStyle.Stroke, StrokeWidth = 1, IsAntialias = true })
            for (int k = 0; k <= 4; k++)
            {
                float f = (float)k / 4f;
                canvas.DrawLine(jetArea.Left + jetArea.Width * f, jetArea.Top, jetArea.Right - jetArea.Width * f, jetArea.Bottom, jet);
                canvas.DrawLine(jetArea.Right - jetArea.Width * f, jetArea.Top, jetArea.Left + jetArea.Width * f, jetArea.Bottom, jet);
            }

            using (var packDots = new SKPaint { Color = stroke.WithAlpha(200), Style = SKPaintStyle.Stroke, StrokeWidth = 1, IsAntialias = true })
            {
                // Four trays above and four below the packing, each centred in one quarter of its
                // span ((i + 0.5)/4), so none touch the band or the tower ends.
                float upperFrom = jetArea.Bottom + 2, upperTo = packArea.Top - 2;
                for (int i = 0; i < 4; i++)
                {
                    float yy = upperFrom + (upperTo - upperFrom) * (i + 0.5f) / 4;
                    canvas.DrawLine(tower.Left + 3, yy, tower.Right - 3, yy, packDots);
                }
                float lowerFrom = packArea.Bottom + 2, lowerTo = tower.Bottom - 3;
                for (int i = 0; i < 4; i++)
                {
                    float yy = lowerFrom + (lowerTo - lowerFrom) * (i + 0.5f) / 4;
                    canvas.DrawLine(tower.Left + 3, yy, tower.Right - 3, yy, packDots);
                }
            }
        }

        /// <summary>
        /// Draws the icon at 64×64 on a transparent background and converts it to a desktop bitmap
        /// through SkiaSharp.Views.Desktop.
        /// </summary>
        public override object GetIconBitmap()
        {
            var bmp = new SKBitmap(new SKImageInfo(64, 64));
            using (var canvas = new SKCanvas(bmp))
            {
                canvas.Clear(SKColors.Transparent);
                DrawAmineIcon(canvas, 0, 0, 64, 64);
                return SKImage.FromBitmap(bmp).ToBitmap();
            }
        }

        /// <summary>
        /// The same icon encoded as PNG; the bitmap, canvas, image and encoded data are disposed
        /// after copying to the array.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using (var bmp = new SKBitmap(new SKImageInfo(64, 64)))
            using (var canvas = new SKCanvas(bmp))
            {
                canvas.Clear(SKColors.Transparent);
                DrawAmineIcon(canvas, 0, 0, 64, 64);
                using (var img = SKImage.FromBitmap(bmp))
                using (var data = img.Encode(SKEncodedImageFormat.Png, 100))
                    return data.ToArray();
            }
        }

        // ------------------------------------------------------------------
        //  EDIT FORM / PERSISTENCE
        // ------------------------------------------------------------------
        [NonSerialized, XmlIgnore]
        public Amine.Editor.FormEditorAmine _editorForm;

        /// <summary>
        /// Keeps one editor window: a new one is made only when none exists or the last was
        /// disposed, otherwise the open one is activated.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new Amine.Editor.FormEditorAmine { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else _editorForm.Activate();
        }

        /// <summary>
        /// Marshals onto the UI thread when called from another thread.
        /// </summary>
        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(() => _editorForm.UpdateInfo());
                else
                    _editorForm.UpdateInfo();
            }
        }

        /// <summary>
        /// Clearing the reference after closing makes the next DisplayEditForm build a fresh
        /// window.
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
        /// Each button builds a new window on every click; the results layout reads Results at
        /// click time, so it shows the latest calculation rather than the state when the panel was
        /// filled.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var container = (DynamicLayout)ctner;
            var nf = FlowSheet.FlowsheetOptions.NumberFormat;
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Shortcut Amine Treater");
            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container, "Sour gas → sweet gas + acid gas; H2S/CO2 removal by fraction.", false);
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Configuration");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Amine Parameters...", null, (btn, e) =>
            {
                var layout = EtoEditorHelpers.BuildConfigLayout(Config, nf, FlowSheet, "Amine Parameters");
                WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Amine Parameters", 560, 520, layout).Show();
            });
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "View Results...", null, (btn, e) =>
            {
                var layout = EtoEditorHelpers.BuildResultsLayout(Results, nf, "Amine Results");
                WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Amine Results", 560, 520, layout).Show();
            });
        }

        /// <summary>
        /// Deep copy via a JSON round trip; Results is JsonIgnore, so the clone has no results
        /// until it is calculated.
        /// </summary>
        public override object CloneJSON()
        {
            return Newtonsoft.Json.JsonConvert.DeserializeObject<AmineUnitOperation>(Newtonsoft.Json.JsonConvert.SerializeObject(this));
        }

        /// <summary>
        /// Copies through SaveData and LoadData, so it throws under the same access-level check as
        /// saving.
        /// </summary>
        public override object CloneXML()
        {
            var obj = new AmineUnitOperation();
            obj.LoadData(SaveData());
            return obj;
        }
    }
}
