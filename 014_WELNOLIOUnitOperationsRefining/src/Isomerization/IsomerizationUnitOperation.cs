/*
 * Models a shortcut C5/C6 isomerization unit as a mass balance. Calculate reads one feed stream
 * and splits its mass between an isomerate outlet and a light-ends outlet, using configured base
 * yields that can be corrected for the feed's aromatic content. It shares feed sulfur and nitrogen
 * between the outlets by normalised fractions and represents each outlet by a single surrogate
 * compound taken from the feed's compound list. It also writes a heater duty to the energy stream
 * and stores a Results snapshot, which the property accessors and the results window read and
 * DeCalculate clears. The Config object is the shared state behind Calculate, the property get/set
 * methods and every editor sub-form, whose edits can request a new flowsheet calculation.
 */
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UI.Shared;
using WELNOLIO.UnitOperations.Refining.Isomerization.Editor;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.UnitOperations.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using Eto.Forms;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Support;

namespace WELNOLIO.UnitOperations.Refining.Isomerization
{

    /// <summary>
    /// Flowsheet block with one feed inlet, exactly two material outlets (index 0 isomerate, index
    /// 1 light ends) and one energy connector; outlet indices must match the order of _outletNames,
    /// the yields and the surrogates used in Calculate.
    /// </summary>
    public class IsomerizationUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Reactors;

        /// <summary>
        /// Explicit interface members route the external-operation name and description to the same
        /// display strings the flowsheet uses.
        /// </summary>
        string IExternalUnitOperation.Name => GetDisplayName();
        string IExternalUnitOperation.Description => GetDisplayDescription();

        public string Prefix => "ISO-";

        public override bool MobileCompatible => false;

        public override string GetDisplayName() => "Isomerization (Shortcut)";

        public override string GetDisplayDescription() => "Shortcut C5/C6 Isomerization Unit";

        /// <summary>
        /// The description always mirrors the display description; the empty setter discards any
        /// assigned value, so stored descriptions do not persist.
        /// </summary>
        public override string ComponentDescription
        {
            get => GetDisplayDescription();
            set { }
        }

        public override double GetPreferredGraphicObjectWidth() => 70.0;
        public override double GetPreferredGraphicObjectHeight() => 90.0;

        public bool IsRefining { get; } = true;

        /// <summary>
        /// All user inputs live here, and Calculate, the property accessors and the editor forms
        /// read and write this one instance; persistence goes through the XML serializer in
        /// SaveData/LoadData.
        /// </summary>
        public IsomerizationConfiguration Config { get; set; } = new IsomerizationConfiguration();

        /// <summary>
        /// Cached decoded picture for draw mode 2, built lazily on first draw and excluded from
        /// serialization.
        /// </summary>
        [System.NonSerialized]
        [XmlIgnore]
        private SKImage _image;
        /// <summary>
        /// Temporary PNG file that Draw writes the embedded bitmap to before decoding it; Draw
        /// deletes it on later calls once the image exists.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// Snapshot of the last successful Calculate; null before the first run and after
        /// DeCalculate, and excluded from XML and JSON so clones and loaded copies start without
        /// results.
        /// </summary>
        [XmlIgnore]
        [JsonIgnore]
        public IsomerizationResults Results { get; private set; }

        /// <summary>
        /// Single editor window reused by DisplayEditForm while it is still open.
        /// </summary>
        [System.NonSerialized]
        [XmlIgnore]
        public FormEditorIsomerization _editorForm;

        /// <summary>
        /// Outlet display names by outlet index; they are used in error messages, product results
        /// and connector labels, so their order must follow the outlet indices.
        /// </summary>
        private static readonly string[] _outletNames = new string[] { "Isomerate", "Light Ends" };

        /// <summary>
        /// Writable property names; each must have a matching case in GetPropertyValue and
        /// SetPropertyValue.
        /// </summary>
        private static readonly string[] _inputProps = new string[]
        {
            "Reactor Temperature", "Reactor Pressure", "LHSV",
            "Isomerate Yield", "Isomerate RON", "Heater Duty Per Kg Feed"
        };

        /// <summary>
        /// Read-only result property names, answered from Results by GetPropertyValue and reported
        /// as 0 while no results exist.
        /// </summary>
        private static readonly string[] _outputProps = new string[]
        {
            "Feed Mass Flow", "Isomerate Mass Flow", "Light Ends Mass Flow",
            "Isomerate RON Out", "Heater Duty", "Feed xP", "Feed xN", "Feed xA"
        };

        public IsomerizationUnitOperation() { }

        //////////////////////////////////////////////////////////////
        // Calculate
        //////////////////////////////////////////////////////////////

        public override void Calculate(object args = null)
        {
            // Both outlets must be connected before anything is computed; a missing feed or outlet
            // throws, so a failed call leaves earlier outlet values and Results untouched.
            var inlet = GetInletMaterialStream(0);
            if (inlet == null)
                throw new InvalidOperationException("Feed inlet stream not connected.");

            MaterialStream[] outs = new MaterialStream[2];
            for (int i = 0; i < 2; i++)
            {
                outs[i] = GetOutletMaterialStream(i);
                if (outs[i] == null)
                    throw new InvalidOperationException($"Outlet {i} ({_outletNames[i]}) not connected.");
            }

            double feedMolar = inlet.GetMolarFlow();
            // A missing mass-flow value becomes 0, and because only the molar flow is checked
            // below, a zero mass flow yields zero outlet flows and zero duty without raising an
            // error.
            double feedMass = inlet.Phases[0].Properties.massflow.GetValueOrDefault(0);
            double feedT = inlet.GetTemperature();
            double feedP = inlet.GetPressure();

            if (feedMolar <= 0.0)
                throw new InvalidOperationException("Feed molar flow must be positive.");

            // ---- Build feed compound registry -------------------------
            var compNames = inlet.Phases[0].Compounds.Keys.ToList();
            // Builds per-compound feed molar flows; this relies on the overall composition array
            // having the same order as the compound keys of the first phase.
            var overall = inlet.GetOverallComposition();

            var compoundMap = new Dictionary<string, WELNOLIO.Interfaces.ICompound>();
            var feedFlows = new Dictionary<string, double>();
            for (int i = 0; i < compNames.Count; i++)
            {
                compoundMap[compNames[i]] = inlet.Phases[0].Compounds[compNames[i]];
                feedFlows[compNames[i]] = overall[i] * feedMolar;
            }

            // The feed contaminant totals (sulfur and nitrogen wt%) and the feed PNA fractions are
            // both derived from the same per-compound molar flows and compound data.
            var feedCont = ContaminantAggregator.Aggregate(feedFlows, compoundMap);

            // ---- Feed PNA ---------------------------------------------
            var feedPNA = FeedPNAAggregator.Aggregate(feedFlows, compoundMap);

            // Base yields are relative weights, not fractions: Base Isomerate 97 and Base Light
            // Ends 3 give a sum of 100 and an isomerate share of 0.97. If both weights are zero,
            // the share falls back to 0.97.
            double baseYield = Config.BaseIsomerate + Config.BaseLightEnds;
            double isoFrac = baseYield > 0 ? Config.BaseIsomerate / baseYield : 0.97;
            double lightFrac = 1.0 - isoFrac;

            // The aromatic correction scales the isomerate share by the feed's aromatic excess
            // over the reference. Example: share 0.97, penalty 2, feed xA 0.05, reference 0.02
            // gives dA 0.03 and a factor of 0.94, so the isomerate share is 0.9118 and the
            // light-ends share is 0.0882.
            if (Config.UseFeedPNA && feedPNA.Available)
            {
                double dA = feedPNA.xA - Config.RefAromaticMassFrac;
                // Clamped to [0, 1]: a feed leaner in aromatics than the reference would otherwise
                // push the share past 1 and the light ends negative.
                isoFrac = Math.Max(0.0, Math.Min(1.0, isoFrac * (1.0 - Config.IsomerateAromaticPenalty * dA)));
                lightFrac = 1.0 - isoFrac;
            }

            double[] yields = { isoFrac, lightFrac };

            // Outlet mass flows are plain shares of the feed mass, so their sum always equals the
            // feed mass.
            double[] flows = { feedMass * isoFrac, feedMass * lightFrac };

            // Feed sulfur and nitrogen mass flows come from the feed wt% values; for example, 100
            // mass units at 0.5 wt% S hold 0.5 units of sulfur.
            double feedSulfur = feedMass * feedCont.SulfurWtPct / 100.0;
            double feedNitrogen = feedMass * feedCont.NitrogenWtPct / 100.0;

            double[] sFracs = { Config.SFracIsomerate, Config.SFracLightEnds };
            double[] nFracs = { Config.NFracIsomerate, Config.NFracLightEnds };
            // The partition fractions are rescaled to sum to 1 before use, so entries of 1 and 3
            // act as 0.25 and 0.75. If all entries are zero they stay zero and no sulfur or
            // nitrogen reaches either outlet.
            Normalise(sFracs);
            Normalise(nFracs);

            var products = new IsomerizationProductResult[2];
            for (int i = 0; i < 2; i++)
            {
                // Each outlet's wt% is its share of the contaminant mass over its own mass flow.
                // Example: 0.5 units of sulfur with an isomerate fraction of 0.2 over an isomerate
                // flow of 97 gives 100 × 0.1 / 97 ≈ 0.103 wt%. A zero-flow outlet reports 0
                // instead of dividing by zero.
                double sMass = feedSulfur * sFracs[i];
                double nMass = feedNitrogen * nFracs[i];
                products[i] = new IsomerizationProductResult
                {
                    Name = _outletNames[i],
                    MassFlow = flows[i],
                    MassYield = yields[i],
                    SulfurWtPct = flows[i] > 0 ? 100.0 * sMass / flows[i] : 0.0,
                    NitrogenWtPct = flows[i] > 0 ? 100.0 * nMass / flows[i] : 0.0
                };
            }

            // Each outlet is represented by one compound, indexed like the outlets; the name must
            // match a feed compound key exactly, because the lookup uses the dictionary's default
            // case-sensitive comparer.
            string[] surrogates =
            {
                Config.IsomerateSurrogate,
                Config.LightEndsSurrogate
            };

            // All surrogate checks run before any outlet stream is modified, so a bad surrogate
            // configuration throws while the outlets still hold their previous state.
            double[] surrogateMolecularWeights = new double[2];
            for (int i = 0; i < 2; i++)
            {
                if (string.IsNullOrWhiteSpace(surrogates[i]))
                    throw new InvalidOperationException(
                        $"Surrogate compound for outlet '{_outletNames[i]}' is not configured.");

                if (!compoundMap.TryGetValue(surrogates[i], out var compound) || compound?.ConstantProperties == null)
                    throw new InvalidOperationException(
                        $"Surrogate compound '{surrogates[i]}' (for {_outletNames[i]}) was not found in the feed compound list.");

                surrogateMolecularWeights[i] = compound.ConstantProperties.Molar_Weight;
                if (surrogateMolecularWeights[i] <= 0.0)
                    throw new InvalidOperationException(
                        $"Surrogate compound '{surrogates[i]}' has a non-positive molecular weight.");
            }

            // ---- Set outlet streams -----------------------------------
            double outletT = Config.ReactorTemperature > 0 ? Config.ReactorTemperature : feedT;
            // Zero or negative reactor conditions mean "use feed conditions", so the default zero
            // settings pass the feed temperature and pressure through to both outlets.
            double outletP = Config.ReactorPressure > 0 ? Config.ReactorPressure : feedP;

            for (int s = 0; s < 2; s++)
            {
                var o = outs[s];
                // Outlets are cleared, every feed compound is set to zero flow, and then only the
                // surrogate receives flow, so each outlet stream contains just its surrogate
                // compound.
                o.ClearAllProps();
                o.SetTemperature(outletT);
                o.SetPressure(outletP);

                foreach (var cn in compNames)
                    o.SetOverallCompoundMolarFlow(cn, 0.0);

                // Converts the outlet mass flow to surrogate moles through its molecular weight,
                // with a factor of 1000 between the mass and molar-weight units; for example, 10
                // mass units with a weight of 86 give about 116.3.
                double surrogateMoles = flows[s] * 1000.0 / surrogateMolecularWeights[s];
                o.SetOverallCompoundMolarFlow(surrogates[s], surrogateMoles);
                o.SetMolarFlow(surrogateMoles);
                // Temperature and pressure were set above, so the flash specification names those
                // two as the fixed pair for the stream.
                o.SetFlashSpec("PT");

                // Contaminant values are written on every phase that carries the surrogate. Sulfur
                // and nitrogen come from the product results, while mercaptan sulfur, metals,
                // carbon residue and asphaltenes are forced to zero.
                for (int ph = 0; ph < o.Phases.Count; ph++)
                {
                    if (o.Phases[ph].Compounds.ContainsKey(surrogates[s]))
                    {
                        var surr = o.Phases[ph].Compounds[surrogates[s]];
                        ContaminantKeys.Set(surr, "WtPctSulfur", products[s].SulfurWtPct);
                        ContaminantKeys.Set(surr, "WtPctNitrogen", products[s].NitrogenWtPct);
                        ContaminantKeys.Set(surr, "MercaptanSulfurWtPct", 0.0);
                        ContaminantKeys.Set(surr, "Ni_ppm_wt", 0.0);
                        ContaminantKeys.Set(surr, "V_ppm_wt", 0.0);
                        ContaminantKeys.Set(surr, "Fe_ppm_wt", 0.0);
                        ContaminantKeys.Set(surr, "Na_ppm_wt", 0.0);
                        ContaminantKeys.Set(surr, "CCR_wt_pct", 0.0);
                        ContaminantKeys.Set(surr, "AsphaltenesWtPct", 0.0);
                    }
                }
            }

            // ---- Heater duty ------------------------------------------
            double heatDuty = feedMass * Config.HeaterDutyPerKgFeed;

            // The duty is feed mass times the specific duty; the energy stream receives it divided
            // by 1000, the same scaling GetPropertyValue and the results window apply. Without an
            // energy stream the duty is still recorded in Results.
            var eo = GetEnergyStream();
            if (eo != null)
            {
                eo.EnergyFlow = heatDuty / 1000.0;
                // Marks the energy stream's graphic as calculated, since its value is set here
                // rather than by its own calculation.
                eo.GraphicObject.Calculated = true;
            }

            // ---- Results ----------------------------------------------
            Results = new IsomerizationResults
            {
                FeedMassFlow = feedMass,
                FeedMolarFlow = feedMolar,
                FeedTemperature = feedT,
                FeedPressure = feedP,
                Inlet = feedCont,
                FeedPNA = feedPNA,
                Isomerate = products[0],
                LightEnds = products[1],
                FeedRON = Config.FeedRON,
                IsomerateRON = Config.IsomerateRON,
                HeaterDuty = heatDuty
            };
        }

        /// <summary>
        /// Rescales the array in place so its entries sum to 1; a zero or negative sum leaves it
        /// unchanged to avoid division by zero.
        /// </summary>
        private static void Normalise(double[] fracs)
        {
            double s = fracs.Sum();
            if (s <= 0) return;
            for (int i = 0; i < fracs.Length; i++) fracs[i] /= s;
        }

        //////////////////////////////////////////////////////////////
        // DeCalculate
        //////////////////////////////////////////////////////////////

        public override void DeCalculate()
        {
            // Clears results, both outlet streams (skipping unconnected ones) and the energy flow,
            // returning the block to an uncalculated state.
            Results = null;
            for (int i = 0; i < 2; i++)
                GetOutletMaterialStream(i)?.ClearAllProps();

            var eo = GetEnergyStream();
            if (eo != null) eo.EnergyFlow = 0.0;
        }

        //////////////////////////////////////////////////////////////
        // Persistence
        //////////////////////////////////////////////////////////////

        public override List<XElement> SaveData()
        {
            // Saving is refused with an exception when the access level is below 2; CloneXML goes
            // through this method, so it fails under the same condition.
            if (Initialization.GetAccessLevel() < 2)
                throw new Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://patreon.com/welnolio to upgrade your membership and try again.");

            // Base class data is written first and this object's serialized fields are appended
            // after it, which is the layout LoadData expects.
            var elements = base.SaveData();
            elements.AddRange(WELNOLIO.XMLSerializer.XMLSerializer.Serialize(this));
            return elements;
        }

        /// <summary>
        /// The base class restores its own data first; the return value reports only whether this
        /// object's fields were deserialized.
        /// </summary>
        public override bool LoadData(List<XElement> data)
        {
            base.LoadData(data);
            return WELNOLIO.XMLSerializer.XMLSerializer.Deserialize(this, data);
        }

        /// <summary>
        /// The type name argument is ignored; every call returns a fresh instance with default
        /// configuration.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new IsomerizationUnitOperation();
        }

        //////////////////////////////////////////////////////////////
        // Reporting: properties, units
        //////////////////////////////////////////////////////////////

        public override string[] GetProperties(PropertyType proptype)
        {
            // Read-only requests return the result names and writable requests return the input
            // names; any other property type returns both lists plus the base class properties.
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

        /// <summary>
        /// The units argument must be a Units instance, because it is cast directly. Temperature,
        /// pressure, mass flow and heat flow are converted from SI to the chosen units, while the
        /// other values are returned as stored.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            var r = Results;

            switch (prop)
            {
                case "Reactor Temperature":
                    return Converter.ConvertFromSI(u.temperature, Config.ReactorTemperature);
                case "Reactor Pressure":
                    return Converter.ConvertFromSI(u.pressure, Config.ReactorPressure);
                case "LHSV":
                    return Config.LHSV;
                case "Isomerate Yield":
                    // "Isomerate Yield" reports the base isomerate weight, not the computed yield,
                    // which can differ after normalisation and the aromatic correction.
                    return Config.BaseIsomerate;
                case "Isomerate RON":
                    return Config.IsomerateRON;
                case "Heater Duty Per Kg Feed":
                    return Config.HeaterDutyPerKgFeed;
                case "Feed Mass Flow":
                    return r != null ? Converter.ConvertFromSI(u.massflow, r.FeedMassFlow) : 0.0;
                case "Isomerate Mass Flow":
                    return r != null ? Converter.ConvertFromSI(u.massflow, r.Isomerate.MassFlow) : 0.0;
                case "Light Ends Mass Flow":
                    return r != null ? Converter.ConvertFromSI(u.massflow, r.LightEnds.MassFlow) : 0.0;
                case "Isomerate RON Out":
                    return r?.IsomerateRON ?? 0.0;
                case "Heater Duty":
                    // Uses the same 1/1000 scaling of the stored duty as the energy stream before
                    // converting to the chosen heat-flow unit.
                    return r != null ? Converter.ConvertFromSI(u.heatflow, r.HeaterDuty / 1000.0) : 0.0;
                case "Feed xP":
                    // PNA fractions are reported only when the feed PNA was available at
                    // calculation time; otherwise they read 0.
                    return r?.FeedPNA?.Available == true ? r.FeedPNA.xP : 0.0;
                case "Feed xN":
                    return r?.FeedPNA?.Available == true ? r.FeedPNA.xN : 0.0;
                case "Feed xA":
                    return r?.FeedPNA?.Available == true ? r.FeedPNA.xA : 0.0;
                default:
                    return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Only properties with a physical unit are mapped here; yields, RON and the PNA fractions
        /// fall through to the base class.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            switch (prop)
            {
                case "Reactor Temperature":
                    return u.temperature;
                case "Reactor Pressure":
                    return u.pressure;
                case "LHSV":
                    return "1/h";
                case "Heater Duty Per Kg Feed":
                    return "J/kg";
                case "Isomerate Mass Flow":
                case "Feed Mass Flow":
                case "Light Ends Mass Flow":
                    return u.massflow;
                case "Heater Duty":
                    return u.heatflow;
                default:
                    return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// Accepts a double or a numeric string; any other type, or a string that fails to parse,
        /// leaves the value at 0.0, and that 0.0 is then stored. Only input properties are handled
        /// here, and all other names go to the base class.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            double val = 0.0;
            if (propval is double d) val = d;
            else if (propval is string s) double.TryParse(s, out val);

            switch (prop)
            {
                case "Reactor Temperature":
                    // Temperature and pressure are converted to SI before storing, so Config
                    // always holds SI values regardless of the unit system in use.
                    Config.ReactorTemperature = Converter.ConvertToSI(u.temperature, val);
                    return true;
                case "Reactor Pressure":
                    Config.ReactorPressure = Converter.ConvertToSI(u.pressure, val);
                    return true;
                case "LHSV":
                    Config.LHSV = val;
                    return true;
                case "Isomerate Yield":
                    Config.BaseIsomerate = val;
                    return true;
                case "Isomerate RON":
                    Config.IsomerateRON = val;
                    return true;
                case "Heater Duty Per Kg Feed":
                    Config.HeaterDutyPerKgFeed = val;
                    return true;
                default:
                    return base.SetPropertyValue(prop, propval, su);
            }
        }

        //////////////////////////////////////////////////////////////
        // Flowsheet ports
        //////////////////////////////////////////////////////////////

        public void CreateConnectors()
        {
            // Lays out ports on the graphic: the feed on the left edge at mid-height, the
            // isomerate on the right at 30% of the height, light ends on the right at 70%, and the
            // energy port at the bottom centre. An existing feed connector object is kept and only
            // moved and renamed, so its connection is preserved.
            float w = GraphicObject.Width;
            float h = GraphicObject.Height;
            float x = GraphicObject.X;
            float y = GraphicObject.Y;

            if (GraphicObject.InputConnectors.Count == 0)
            {
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position = new Point(x, y + 0.5f * h),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Light Naphtha"
                });
            }
            else
            {
                GraphicObject.InputConnectors[0].Position = new Point(x, y + 0.5f * h);
                GraphicObject.InputConnectors[0].ConnectorName = "Light Naphtha";
            }

            // Pads or trims the output connector list to exactly two, matching the two outlets
            // Calculate requires.
            while (GraphicObject.OutputConnectors.Count < 2)
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    Type = ConType.ConOut,
                    Direction = ConDir.Right
                });
            while (GraphicObject.OutputConnectors.Count > 2)
                GraphicObject.OutputConnectors.RemoveAt(GraphicObject.OutputConnectors.Count - 1);

            GraphicObject.OutputConnectors[0].Position = new Point(x + w, y + 0.3f * h);
            GraphicObject.OutputConnectors[0].ConnectorName = _outletNames[0];
            GraphicObject.OutputConnectors[1].Position = new Point(x + w, y + 0.7f * h);
            GraphicObject.OutputConnectors[1].ConnectorName = _outletNames[1];

            GraphicObject.EnergyConnector.Position = new Point(x + 0.5f * w, y + h);
            GraphicObject.EnergyConnector.Direction = ConDir.Down;
            GraphicObject.EnergyConnector.ConnectorName = "Heater Duty";
            GraphicObject.EnergyConnector.Active = true;
        }

        //////////////////////////////////////////////////////////////
        // Drawing
        //////////////////////////////////////////////////////////////

        public void Draw(object g)
        {
            // Draw mode 2 renders an embedded picture, mode 1 renders the vector icon as a
            // silhouette, and any other mode renders the normal vector icon.
            var canvas = (SKCanvas)g;

            if (GraphicObject.DrawMode == 2)
            {
                if (_image == null)
                {
                    // The resource bitmap is saved to a temporary PNG and decoded back through
                    // SkiaSharp; any failure is swallowed and leaves the cached image null.
                    try
                    {
                        var bm = Properties.Resources.isomerization;
                        if (bm != null)
                        {
                            _imagePath = System.IO.Path.GetTempFileName();
                            bm.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var stream = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open))
                            using (var sKBitmap = SKBitmap.Decode(stream))
                                _image = SKImage.FromBitmap(sKBitmap);
                        }
                    }
                    catch { }
                    // Without a decoded image the vector icon is drawn instead; because the cache
                    // stays null, the next draw tries the resource again.
                    if (_image == null)
                    {
                        DrawIsomerizationIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }
                // Runs on every draw in mode 2 but only removes the temporary file if it still
                // exists; errors are ignored.
                try { if (System.IO.File.Exists(_imagePath)) System.IO.File.Delete(_imagePath); } catch { }

                using (var p = new SKPaint
                {
                    IsAntialias = GlobalSettings.Settings.DrawingAntiAlias,
                    FilterQuality = SKFilterQuality.High
                })
                    canvas.DrawImage(_image, new SKRect(GraphicObject.X, GraphicObject.Y,
                        GraphicObject.X + GraphicObject.Width,
                        GraphicObject.Y + GraphicObject.Height), p);
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // The silhouette flag is static and shared by all refining icons, so it is reset
                // in finally to keep an exception from leaving other icons in silhouette mode.
                WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.SilhouetteMode = true;
                try
                {
                    DrawIsomerizationIcon(canvas, GraphicObject.X, GraphicObject.Y,
                        GraphicObject.Width, GraphicObject.Height);
                }
                finally
                {
                    WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.SilhouetteMode = false;
                }
            }
            else
            {
                DrawIsomerizationIcon(canvas, GraphicObject.X, GraphicObject.Y,
                    GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>
        /// Draws a horizontal rounded reactor body centred vertically with inlet and outlet stubs,
        /// plus two parallel strokes inside with arrowheads pointing in opposite directions. Sizes
        /// are fractions of w and h: the body height is 44% of h, the corner radius is 35% of the
        /// body height, and the body is widened by a quarter of the body height on each side.
        /// </summary>
        private static void DrawIsomerizationIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            var fill = new SKColor(0x8C, 0xB4, 0xA0);
            var outline = new SKColor(0x3C, 0x6E, 0x5A);

            float sideW = w * 0.05f;
            float bodyH = h * 0.44f;
            float midY = y + h * 0.5f;

            float bodyX = x + sideW;
            float bodyX2 = x + w - sideW;
            var reactorRect = new SKRect(bodyX + w * 0.08f - bodyH * 0.25f, midY - bodyH * 0.5f,
                                         bodyX2 - w * 0.08f + bodyH * 0.25f, midY + bodyH * 0.5f);
            float capR = bodyH * 0.35f;
            // The shadow is drawn before the vessel shapes so those shapes paint over it.
            WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.DrawRoundRectShadow(canvas, reactorRect, capR, capR, outline, w, h);

            var inRect = new SKRect(x + sideW, midY - h * 0.04f, reactorRect.Left, midY + h * 0.04f);
            var outRect = new SKRect(reactorRect.Right, midY - h * 0.04f, x + w - sideW, midY + h * 0.04f);

            WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.DrawVesselRect(canvas, inRect, fill, outline);
            WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.DrawVesselRect(canvas, outRect, fill, outline);
            WELNOLIO.UnitOperations.Refining.Shared.IconDrawing.DrawVesselRoundRect(canvas, reactorRect, capR, capR, fill, outline);

            using (var lp = new SKPaint
            {
                Color = outline,
                Style = SKPaintStyle.Stroke,
                StrokeWidth = 2f,
                StrokeCap = SKStrokeCap.Round,
                IsAntialias = true
            })
            {
                float lineY1 = midY - h * 0.05f;
                float lineY2 = midY + h * 0.05f;
                float startX = reactorRect.Left + bodyH * 0.45f;
                float endX = reactorRect.Right - bodyH * 0.45f;

                // The upper stroke gets an arrowhead at its right end and the lower stroke one at
                // its left end; each arrowhead is two 5-by-4 strokes back from the tip.
                canvas.DrawLine(startX, lineY1, endX, lineY1, lp);
                canvas.DrawLine(endX, lineY1, endX - 5f, lineY1 - 4f, lp);
                canvas.DrawLine(endX, lineY1, endX - 5f, lineY1 + 4f, lp);

                canvas.DrawLine(startX, lineY2, endX, lineY2, lp);
                canvas.DrawLine(startX, lineY2, startX + 5f, lineY2 - 4f, lp);
                canvas.DrawLine(startX, lineY2, startX + 5f, lineY2 + 4f, lp);
            }
        }

        /// <summary>
        /// Renders the icon on a transparent 64×64 bitmap and converts it to a desktop bitmap
        /// object for callers that need one.
        /// </summary>
        public override object GetIconBitmap()
        {
            int sz = 64;
            var bitmap = new SKBitmap(new SKImageInfo(sz, sz));
            using (var canvas = new SKCanvas(bitmap))
            {
                canvas.Clear(SKColors.Transparent);
                DrawIsomerizationIcon(canvas, 0, 0, sz, sz);
                return SKImage.FromBitmap(bitmap).ToBitmap();
            }
        }

        /// <summary>
        /// Produces the same 64×64 icon encoded as PNG bytes at quality 100, disposing the bitmap,
        /// canvas, image and encoded data.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            int sz = 64;
            using (var bitmap = new SKBitmap(new SKImageInfo(sz, sz)))
            {
                using (var canvas = new SKCanvas(bitmap))
                {
                    canvas.Clear(SKColors.Transparent);
                    DrawIsomerizationIcon(canvas, 0, 0, sz, sz);
                    using (var image = SKImage.FromBitmap(bitmap))
                    using (var data = image.Encode(SKEncodedImageFormat.Png, 100))
                        return data.ToArray();
                }
            }
        }

        //////////////////////////////////////////////////////////////
        // Eto UI: editor panel + forms
        //////////////////////////////////////////////////////////////

        public override void DisplayEditForm()
        {
            // Only one editor window exists per block; a closed or disposed window is replaced,
            // and an open one is just brought to the front.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorIsomerization
                {
                    SimObject = this,
                    Tag = "ObjectEditor"
                };
                FlowSheet.DisplayForm(_editorForm);
            }
            else
            {
                _editorForm.Activate();
            }
        }

        /// <summary>
        /// The editor refresh is marshalled to the UI thread when the caller is on another thread;
        /// nothing happens when no editor is open.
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
        /// Closes the editor and drops the reference so the next DisplayEditForm builds a new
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
        /// The container must be a DynamicLayout. The unit system and number format are captured
        /// when the panel is built and passed to the sub-forms opened by its buttons.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var layout = (DynamicLayout)ctner;
            var su = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            var nf = FlowSheet.FlowsheetOptions.NumberFormat;

            Common.CreateAndAddLabelRow(layout, "Isomerization Configuration");

            Common.CreateAndAddButtonRow(layout, "Operating Conditions...", null,
                (Button btn, EventArgs e) => ShowOperatingForm(nf, su));

            Common.CreateAndAddButtonRow(layout, "Yields & Octane...", null,
                (Button btn, EventArgs e) => ShowYieldsForm(nf));

            Common.CreateAndAddButtonRow(layout, "S/N Distribution & Surrogates...", null,
                (Button btn, EventArgs e) => ShowSNForm(nf));

            Common.CreateAndAddLabelRow(layout, "Results");

            Common.CreateAndAddButtonRow(layout, "View Results...", null,
                (Button btn, EventArgs e) => ShowResultsForm(nf, su));
        }

        /// <summary>
        /// Editor changes trigger a flowsheet calculation only when the global setting asks for it;
        /// otherwise Config changes take effect on the next run.
        /// </summary>
        private void CallSolverIfNeeded()
        {
            if (Settings.CallSolverOnEditorPropertyChanged)
                FlowSheet.RequestCalculation();
        }

        //////////////////////////////////////////////////////////////
        // Sub-forms
        //////////////////////////////////////////////////////////////

        private void ShowOperatingForm(string nf, IUnitsOfMeasure su)
        {
            // Each call builds a new non-modal window whose boxes show the current Config values
            // converted from SI. A box edit is stored only when its text is a valid numeric
            // expression; invalid text leaves Config unchanged.
            var c = Common.GetDefaultContainer();
            Common.CreateAndAddLabelRow(c, "Reactor Operating Conditions");
            Common.CreateAndAddTextBoxRow(c, nf, $"Reactor Temperature ({su.temperature})",
                Config.ReactorTemperature.ConvertFromSI(su.temperature),
                (TextBox tb, EventArgs e) => {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.ReactorTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature);
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(c, nf, $"Reactor Pressure ({su.pressure})",
                Config.ReactorPressure.ConvertFromSI(su.pressure),
                (TextBox tb, EventArgs e) => {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.ReactorPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure);
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(c, nf, "LHSV (1/h)", Config.LHSV,
                (TextBox tb, EventArgs e) => {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.LHSV = tb.Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(c, nf, "Heater Duty per kg Feed (J/kg)", Config.HeaterDutyPerKgFeed,
                (TextBox tb, EventArgs e) => {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.HeaterDutyPerKgFeed = tb.Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                });
            Common.GetDefaultEditorForm("Operating Conditions", 520, 320, c).Show();
        }

        /// <summary>
        /// Edits the base yield weights, the aromatic correction and the RON values. The yield
        /// weights need not sum to 1, because Calculate divides by their sum.
        /// </summary>
        private void ShowYieldsForm(string nf)
        {
            var c = Common.GetDefaultContainer();
            Common.CreateAndAddLabelRow(c, "Base Yield Slate (mass basis)");
            Common.CreateAndAddTextBoxRow(c, nf, "Base Isomerate", Config.BaseIsomerate,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.BaseIsomerate = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(c, nf, "Base Light Ends", Config.BaseLightEnds,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.BaseLightEnds = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddLabelRow(c, "Feed PNA");
            Common.CreateAndAddCheckBoxRow(c, "Use Feed PNA", Config.UseFeedPNA,
                (CheckBox chk, EventArgs e) => { Config.UseFeedPNA = chk.Checked.GetValueOrDefault(); CallSolverIfNeeded(); });
            Common.CreateAndAddTextBoxRow(c, nf, "Reference Aromatic mass frac", Config.RefAromaticMassFrac,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.RefAromaticMassFrac = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(c, nf, "Isomerate Aromatic Penalty", Config.IsomerateAromaticPenalty,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.IsomerateAromaticPenalty = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddLabelRow(c, "Octane (RON)");
            Common.CreateAndAddTextBoxRow(c, nf, "Feed RON", Config.FeedRON,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.FeedRON = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(c, nf, "Isomerate RON", Config.IsomerateRON,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.IsomerateRON = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.GetDefaultEditorForm("Yields & Octane", 520, 440, c).Show();
        }

        /// <summary>
        /// Edits the sulfur and nitrogen partition fractions and the surrogate names. Calculate
        /// normalises the fractions, so entries that do not sum to 1 are still valid, and each
        /// surrogate name is stored as typed without validation until the next calculation.
        /// </summary>
        private void ShowSNForm(string nf)
        {
            var c = Common.GetDefaultContainer();
            Common.CreateAndAddLabelRow(c, "S/N Partitioning (fractions, sum=1)");
            Common.CreateAndAddTextBoxRow(c, nf, "S frac Isomerate", Config.SFracIsomerate,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.SFracIsomerate = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(c, nf, "S frac Light Ends", Config.SFracLightEnds,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.SFracLightEnds = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(c, nf, "N frac Isomerate", Config.NFracIsomerate,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.NFracIsomerate = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddTextBoxRow(c, nf, "N frac Light Ends", Config.NFracLightEnds,
                (TextBox tb, EventArgs e) => { if (tb.Text.IsValidDoubleExpression()) { Config.NFracLightEnds = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            Common.CreateAndAddLabelRow(c, "Surrogate Compounds");
            Common.CreateAndAddStringEditorRow(c, "Isomerate Surrogate", Config.IsomerateSurrogate,
                (TextBox tb, EventArgs e) => { Config.IsomerateSurrogate = tb.Text; CallSolverIfNeeded(); });
            Common.CreateAndAddStringEditorRow(c, "Light Ends Surrogate", Config.LightEndsSurrogate,
                (TextBox tb, EventArgs e) => { Config.LightEndsSurrogate = tb.Text; CallSolverIfNeeded(); });
            Common.GetDefaultEditorForm("S/N & Surrogates", 520, 400, c).Show();
        }

        /// <summary>
        /// Shows a snapshot of Results taken when the window opens; it does not refresh after later
        /// calculations and only reports that no results exist when Results is null.
        /// </summary>
        private void ShowResultsForm(string nf, IUnitsOfMeasure su)
        {
            var c = Common.GetDefaultContainer();
            if (Results == null)
            {
                Common.CreateAndAddDescriptionRow(c, "No results available. Run the flowsheet first.");
            }
            else
            {
                Common.CreateAndAddLabelRow(c, "Feed");
                Common.CreateAndAddTwoLabelsRow(c, "Mass flow:", string.Format("{0:F4} {1}", Results.FeedMassFlow.ConvertFromSI(su.massflow), su.massflow));
                Common.CreateAndAddTwoLabelsRow(c, "Temperature:", string.Format("{0:F2} {1}", Results.FeedTemperature.ConvertFromSI(su.temperature), su.temperature));
                Common.CreateAndAddTwoLabelsRow(c, "Pressure:", string.Format("{0:F2} {1}", Results.FeedPressure.ConvertFromSI(su.pressure), su.pressure));
                Common.CreateAndAddTwoLabelsRow(c, "Feed S (wt%):", string.Format("{0:F4}", Results.Inlet.SulfurWtPct));
                Common.CreateAndAddTwoLabelsRow(c, "Feed N (wt%):", string.Format("{0:F4}", Results.Inlet.NitrogenWtPct));
                if (Results.FeedPNA != null && Results.FeedPNA.Available)
                    Common.CreateAndAddTwoLabelsRow(c, "Feed PNA (P/N/A):", string.Format("{0:F3} / {1:F3} / {2:F3}",
                        Results.FeedPNA.xP, Results.FeedPNA.xN, Results.FeedPNA.xA));

                Common.CreateAndAddLabelRow(c, "Overall");
                Common.CreateAndAddTwoLabelsRow(c, "Feed RON:", string.Format("{0:F2}", Results.FeedRON));
                Common.CreateAndAddTwoLabelsRow(c, "Isomerate RON:", string.Format("{0:F2}", Results.IsomerateRON));
                // The duty uses the same 1/1000 scaling before unit conversion as
                // GetPropertyValue, so both views report the same number.
                Common.CreateAndAddTwoLabelsRow(c, "Heater duty:", string.Format("{0:F2} {1}", (Results.HeaterDuty / 1000.0).ConvertFromSI(su.heatflow), su.heatflow));

                foreach (var p in new[] { Results.Isomerate, Results.LightEnds })
                {
                    if (p == null) continue;
                    Common.CreateAndAddLabelRow(c, p.Name);
                    Common.CreateAndAddTwoLabelsRow(c, "Mass flow:", string.Format("{0:F4} {1}", p.MassFlow.ConvertFromSI(su.massflow), su.massflow));
                    Common.CreateAndAddTwoLabelsRow(c, "Mass yield:", string.Format("{0:F4}", p.MassYield));
                    Common.CreateAndAddTwoLabelsRow(c, "S (wt%):", string.Format("{0:F4}", p.SulfurWtPct));
                    Common.CreateAndAddTwoLabelsRow(c, "N (wt%):", string.Format("{0:F4}", p.NitrogenWtPct));
                }
            }
            Common.GetDefaultEditorForm("Isomerization Results", 520, 560, c).Show();
        }

        //////////////////////////////////////////////////////////////
        // Cloning
        //////////////////////////////////////////////////////////////

        public override object CloneJSON()
            => JsonConvert.DeserializeObject<IsomerizationUnitOperation>(JsonConvert.SerializeObject(this));

        /// <summary>
        /// Cloning round-trips through SaveData and LoadData, so it fails under the same
        /// access-level check as saving, and the clone starts with no Results.
        /// </summary>
        public override object CloneXML()
        {
            var clone = new IsomerizationUnitOperation();
            clone.LoadData(SaveData());
            return clone;
        }
    }
}
