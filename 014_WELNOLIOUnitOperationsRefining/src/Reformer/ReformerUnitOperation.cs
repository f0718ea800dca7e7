/*
 * Turns one feed stream into three product streams (hydrogen, light ends and reformate) with a
 * shortcut yield model of a catalytic reformer, and adds the editor, drawing and persistence hooks
 * a flowsheet object needs. Calculate is the core. It reads the feed's flows, composition and
 * contaminant content. It sets mass yields from the severity settings in Config and, optionally,
 * the feed's paraffin fraction. It writes each product as a single surrogate compound at reactor
 * conditions, tagged with sulfur and nitrogen contents, and stores a ReformerResults snapshot. The
 * property accessors, the editor forms and the results view all read that snapshot or write
 * Config, so a run of Calculate must come before any results are shown.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.Methods;
using WELNOLIO.SharedClasses.Streams;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.Refining.Reformer.Editor;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.UnitOperations.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using Eto.Forms;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using Converter = WELNOLIO.SharedClasses.SystemsOfUnits.Converter;

namespace WELNOLIO.UnitOperations.Refining.Reformer
{
    /// <summary>
    /// Flowsheet unit operation with one feed inlet, three material outlets and one energy
    /// connection; every model input lives in Config and every model output lives in Results.
    /// </summary>
    public class ReformerUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Holds every tunable input: severities, sensitivities, PNA factors, S/N splits, surrogate
        /// names and operating conditions. The editor forms and SetPropertyValue write it directly,
        /// and Calculate only reads it.
        /// </summary>
        public ReformerConfiguration Config { get; set; } = new ReformerConfiguration();

        /// <summary>
        /// Decoded bitmap used in image draw mode; it is built once on first draw and then reused,
        /// and it is kept out of serialization.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        private SKImage _image;

        /// <summary>
        /// Path of the temporary PNG written while decoding the embedded image; Draw deletes the
        /// file afterwards.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// The open editor window, if any; DisplayEditForm reuses it while it is not disposed, and
        /// CloseEditForm clears it.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        public FormEditorReformer _editorForm;

        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Reactors;

        /// <summary>
        /// The explicit interface members route the external-unit name and description through the
        /// same display strings the base class overrides return.
        /// </summary>
        string IExternalUnitOperation.Name => GetDisplayName();
        string IExternalUnitOperation.Description => GetDisplayDescription();
        /// <summary>
        /// Prefix used for this object's tag on the flowsheet.
        /// </summary>
        public string Prefix => "REF-";
        public override bool MobileCompatible => false;
        /// <summary>
        /// Read-only flag fixed to true when the instance is created.
        /// </summary>
        public bool IsRefining { get; } = true;

        public override string GetDisplayName()
        {
            return "Catalytic Reformer (Shortcut)";
        }

        public override string GetDisplayDescription()
        {
            return "Shortcut Catalytic Reformer";
        }

        /// <summary>
        /// The description always reflects GetDisplayDescription; assigned values are discarded by
        /// the empty setter.
        /// </summary>
        public override string ComponentDescription
        {
            get { return GetDisplayDescription(); }
            set { }
        }

        /// <summary>
        /// Preferred size of the graphic object; CreateConnectors and the icon drawing scale from
        /// the actual width and height, so these are only defaults.
        /// </summary>
        public override double GetPreferredGraphicObjectWidth() => 80.0;
        public override double GetPreferredGraphicObjectHeight() => 100.0;

        #region Results

        /// <summary>
        /// Set by Calculate, cleared by DeCalculate, and excluded from XML and JSON, so a loaded or
        /// JSON-cloned object has no results until it is solved again.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public ReformerResults Results { get; private set; }

        /// <summary>
        /// Index order used throughout: 0 is H2, 1 is Light Ends, 2 is Reformate. Outlet port
        /// numbers, yield arrays, S/N fraction arrays, surrogate arrays and connector labels all
        /// follow this order.
        /// </summary>
        private static readonly string[] _outletNames = new[] { "H2", "Light Ends", "Reformate" };

        #endregion

        #region Solution

        /// <summary>
        /// Solves the unit in a fixed sequence: validate connections, aggregate feed data, compute
        /// the yield slate, partition sulfur and nitrogen, check the surrogates, write the outlets,
        /// set the energy stream, and finally publish Results. Any exception leaves Results at its
        /// previous value.
        /// </summary>
        public override void Calculate(object args = null)
        {
            // Inlet port 0 is the only feed the model uses.
            var feed = this.GetInletMaterialStream(0);
            if (feed == null) throw new InvalidOperationException("Feed inlet stream not connected.");

            // All three outlets must be connected before any calculation is done, so a missing
            // outlet fails the run before any outlet is written.
            var outlets = new MaterialStream[3];
            for (int i = 0; i < 3; i++)
            {
                outlets[i] = this.GetOutletMaterialStream(i);
                if (outlets[i] == null) throw new InvalidOperationException($"Outlet {i} ({_outletNames[i]}) not connected.");
            }

            // Mass flow comes from phase 0, the overall phase. A null value becomes 0, which gives
            // zero product flows rather than an error.
            double moles = feed.GetMolarFlow();
            double massflow = feed.Phases[0].Properties.massflow.GetValueOrDefault();
            double T = feed.GetTemperature();
            double P = feed.GetPressure();
            // Only the molar flow is checked. A positive molar flow with zero mass flow still
            // solves and gives zero products.
            if (moles <= 0) throw new InvalidOperationException("Feed molar flow must be positive.");

            // Compound names come from the phase-0 dictionary keys, and each key is paired with
            // the overall-composition entry at the same index, so the code relies on both having
            // the same order.
            var names = feed.Phases[0].Compounds.Keys.ToList();
            var zv = feed.GetOverallComposition();
            var compDict = new Dictionary<string, ICompound>();
            var molarFlowDict = new Dictionary<string, double>();
            // Builds per-compound molar flows as mole fraction times total flow; for example, z =
            // 0.25 at 400 mol units of total flow gives 100 for that compound.
            for (int i = 0; i < names.Count; i++)
            {
                compDict[names[i]] = feed.Phases[0].Compounds[names[i]];
                molarFlowDict[names[i]] = zv[i] * moles;
            }

            // Both aggregators take the same flow and compound maps. The first supplies the feed
            // sulfur and nitrogen wt% used below, and the second supplies the
            // paraffin/naphthene/aromatic fractions and whether they could be determined.
            var inlet = ContaminantAggregator.Aggregate(molarFlowDict, compDict);
            var pna = FeedPNAAggregator.Aggregate(molarFlowDict, compDict);

            // Yields move linearly with severity above the base RON. For example, base 95 and
            // target 100 give dRON = 5. With BaseH2 0.03 and sensitivity 0.002, H2 becomes 0.04.
            // With BaseLightEnds 0.10 and sensitivity 0.01, light ends become 0.15. A target below
            // base lowers both.
            double dRON = Config.TargetSeverityRON - Config.BaseSeverityRON;
            double h2Frac = Config.BaseH2 + Config.H2SensitivityPerRON * dRON;
            double leFrac = Config.BaseLightEnds + Config.LightEndsSensitivityPerRON * dRON;

            // The PNA correction is applied only when enabled and when the aggregator reports PNA
            // data. The correction scales the severity-adjusted yields by the paraffin excess: xP
            // 0.6 against a reference of 0.5 with H2PNAFactor 0.5 multiplies H2 by 1.05, so 0.04
            // becomes 0.042.
            if (Config.UseFeedPNA && pna.Available)
            {
                double shift = pna.xP - Config.RefParaffinMassFrac;
                h2Frac *= 1.0 + Config.H2PNAFactor * shift;
                leFrac *= 1.0 + Config.LightEndsPNAFactor * shift;
            }
            // Reformate is whatever mass remains, so the three yields sum to 1. With 0.042 and
            // 0.15 this gives 0.808. It is recomputed after clamping.
            double refFrac = 1.0 - h2Frac - leFrac;

            // H2 is clamped to [0, 0.1] and light ends to [0, 0.5]. Reformate is then taken as the
            // remainder, floored at 0. For example, an H2 yield of 0.12 becomes 0.1, and reformate
            // absorbs the difference.
            h2Frac = Math.Max(0.0, Math.Min(0.1, h2Frac));
            leFrac = Math.Max(0.0, Math.Min(0.5, leFrac));
            refFrac = Math.Max(0.0, 1.0 - h2Frac - leFrac);
            double[] yieldFracs = { h2Frac, leFrac, refFrac };

            // Product mass flows are the feed mass flow split by yield, so total product mass
            // equals feed mass whenever reformate is not floored at zero.
            var productFlow = new double[3];
            for (int i = 0; i < 3; i++) productFlow[i] = massflow * yieldFracs[i];

            // Converts feed wt% into absolute mass flows of sulfur and nitrogen. For example, 100
            // units of feed at 0.5 wt% S carry 0.5 units of sulfur.
            double feedSmass = massflow * inlet.SulfurWtPct / 100.0;
            double feedNmass = massflow * inlet.NitrogenWtPct / 100.0;

            // Splits of feed S and N across the three products, in outlet order.
            var sFracs = new[] { Config.SFracH2, Config.SFracLightEnds, Config.SFracReformate };
            var nFracs = new[] { Config.NFracH2, Config.NFracLightEnds, Config.NFracReformate };
            // The splits are normalised so the configured values need not sum to 1. A split of
            // 2/1/1 acts as 0.5/0.25/0.25.
            Normalise(sFracs);
            Normalise(nFracs);

            // Each product's contaminant wt% is its share of feed S or N divided by its own mass
            // flow. For example, 0.5 S with a 0.8 reformate split gives 0.4 over 80.8 reformate,
            // about 0.495 wt%. A product with zero flow reports 0 wt% instead of dividing by zero.
            var products = new ReformerProductResult[3];
            for (int i = 0; i < 3; i++)
            {
                double sTarget = feedSmass * sFracs[i];
                double nTarget = feedNmass * nFracs[i];
                products[i] = new ReformerProductResult
                {
                    Name = _outletNames[i],
                    MassFlow = productFlow[i],
                    MassYield = yieldFracs[i],
                    SulfurWtPct = productFlow[i] > 0 ? 100.0 * sTarget / productFlow[i] : 0.0,
                    NitrogenWtPct = productFlow[i] > 0 ? 100.0 * nTarget / productFlow[i] : 0.0
                };
            }

            // Each product is represented by one configured compound; its molecular weight turns
            // product mass flow into the outlet molar flow.
            var surrogates = new[] { Config.H2Surrogate, Config.LightEndsSurrogate, Config.ReformateSurrogate };
            var mws = new double[3];
            for (int i = 0; i < 3; i++)
            {
                // A blank name, a name missing from the feed's compound list, a compound without
                // constant properties, or a non-positive molecular weight each stops the run with
                // a message naming the outlet.
                if (string.IsNullOrWhiteSpace(surrogates[i]))
                    throw new InvalidOperationException("Surrogate compound for outlet '" + _outletNames[i] + "' is not configured.");
                ICompound c = null;
                if (!compDict.TryGetValue(surrogates[i], out c) || c == null || c.ConstantProperties == null)
                    throw new InvalidOperationException("Surrogate compound '" + surrogates[i] + "' (for " + _outletNames[i] + ") was not found in the feed compound list. Add it to the flowsheet's compound set.");
                // Molar weight taken from the compound's constant properties; the outlet molar
                // flow below treats it as mass per mole on a gram scale.
                mws[i] = c.ConstantProperties.Molar_Weight;
                if (mws[i] <= 0) throw new InvalidOperationException("Surrogate compound '" + surrogates[i] + "' has a non-positive molecular weight.");
            }

            // A reactor temperature or pressure of zero or less means "not set", so the products
            // leave at feed conditions.
            double Tprod = Config.ReactorTemperature > 0 ? Config.ReactorTemperature : T;
            double Pprod = Config.ReactorPressure > 0 ? Config.ReactorPressure : P;

            for (int i = 0; i < 3; i++)
            {
                var s = outlets[i];
                // Clearing first discards previously calculated properties, so that none survive
                // from an earlier solution.
                s.ClearAllProps();
                s.SetTemperature(Tprod);
                s.SetPressure(Pprod);

                // Every feed compound is zeroed so the outlet holds only its surrogate.
                foreach (var nm in names) s.SetOverallCompoundMolarFlow(nm, 0.0);

                // Mass flow is multiplied by 1000 (kg to g) and divided by g/mol to give moles.
                // For example, 4.2 kg of H2 product with a surrogate MW of 2.016 gives about 2083
                // mol.
                double surrMoleFlow = mws[i] > 0 ? productFlow[i] * 1000.0 / mws[i] : 0.0;
                s.SetOverallCompoundMolarFlow(surrogates[i], surrMoleFlow);
                // The total molar flow equals the surrogate flow, since the surrogate is the only
                // non-zero compound.
                s.SetMolarFlow(surrMoleFlow);
                // Requests a pressure-temperature flash, matching the T and P just set.
                s.SetFlashSpec("PT");

                // Contaminant tags go on the surrogate's entry in every phase that lists it, so
                // whichever phase downstream code reads carries the same values.
                for (int p = 0; p < s.Phases.Count; p++)
                {
                    if (s.Phases[p].Compounds.ContainsKey(surrogates[i]))
                    {
                        var comp = s.Phases[p].Compounds[surrogates[i]];
                        // Sulfur and nitrogen come from the partition above; mercaptan sulfur, the
                        // metals, carbon residue and asphaltenes are all set to zero for every
                        // product.
                        ContaminantKeys.Set(comp, "WtPctSulfur", products[i].SulfurWtPct);
                        ContaminantKeys.Set(comp, "WtPctNitrogen", products[i].NitrogenWtPct);
                        ContaminantKeys.Set(comp, "MercaptanSulfurWtPct", 0.0);
                        ContaminantKeys.Set(comp, "Ni_ppm_wt", 0.0);
                        ContaminantKeys.Set(comp, "V_ppm_wt", 0.0);
                        ContaminantKeys.Set(comp, "Fe_ppm_wt", 0.0);
                        ContaminantKeys.Set(comp, "Na_ppm_wt", 0.0);
                        ContaminantKeys.Set(comp, "CCR_wt_pct", 0.0);
                        ContaminantKeys.Set(comp, "AsphaltenesWtPct", 0.0);
                    }
                }
            }

            // Heater duty is feed mass flow times a specific duty in J/kg, so it scales linearly
            // with throughput; a zero setting gives zero duty.
            double duty = massflow * Config.HeaterDutyPerKgFeed;

            // The energy connection is optional, and when none is attached the duty is still
            // recorded in Results.
            var energy = this.GetEnergyStream();
            if (energy != null)
            {
                // The duty is divided by 1000 before assignment, which is the same scaling
                // GetPropertyValue and the results form apply when displaying HeaterDuty.
                energy.EnergyFlow = duty / 1000.0;
                energy.GraphicObject.Calculated = true;
            }

            // Results is replaced only after every outlet is written. Reformate RON is reported as
            // the target severity and is not calculated separately. Feed values are stored in the
            // units the stream returned them in.
            Results = new ReformerResults
            {
                FeedMassFlow = massflow,
                FeedMolarFlow = moles,
                FeedTemperature = T,
                FeedPressure = P,
                Inlet = inlet,
                FeedPNA = pna,
                SeverityRON = Config.TargetSeverityRON,
                ReformateRON = Config.TargetSeverityRON,
                H2 = products[0],
                LightEnds = products[1],
                Reformate = products[2],
                HeaterDuty = duty
            };
        }

        /// <summary>
        /// Scales the array in place so its entries sum to 1. If the sum is zero or negative, the
        /// array is left unchanged, so all-zero splits send no S or N to any product.
        /// </summary>
        private static void Normalise(double[] fracs)
        {
            double s = fracs.Sum();
            if (s <= 0) return;
            for (int i = 0; i < fracs.Length; i++) fracs[i] /= s;
        }

        /// <summary>
        /// Undoes a solution: clears Results, the properties of every connected outlet, and the
        /// energy stream's flow. Unconnected ports are skipped, not treated as errors.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            for (int i = 0; i < 3; i++)
            {
                var os = this.GetOutletMaterialStream(i);
                if (os != null) os.ClearAllProps();
            }
            var energy = this.GetEnergyStream();
            if (energy != null) energy.EnergyFlow = 0.0;
        }

        #endregion

        #region Persistence

        public override List<XElement> SaveData()
        {
            // Saving is refused with an exception unless the access level is at least 2. CloneXML
            // goes through this method, so it is refused too.
            if (Support.Initialization.GetAccessLevel() < 2)
            {
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.", ComponentName));
            }
            // Base data comes first and this object's serialized members are appended to it, which
            // is what LoadData expects to read back.
            var data = base.SaveData();
            data.AddRange(XMLSerializer.XMLSerializer.Serialize(this));
            return data;
        }

        /// <summary>
        /// The base class restores common data first; the return value comes from the
        /// reflection-based deserializer alone.
        /// </summary>
        public override bool LoadData(List<XElement> data)
        {
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data);
        }

        /// <summary>
        /// Factory used to create a blank instance; the requested type name is not consulted.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new ReformerUnitOperation();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Names of the writable properties. Each one is handled in GetPropertyValue,
        /// GetPropertyUnit (where units apply) and SetPropertyValue, and any new name must be added
        /// to all of them.
        /// </summary>
        private static readonly string[] _inputProps = new string[]
        {
            "Reactor Temperature", "Reactor Pressure", "LHSV", "Target Severity RON", "Heater Duty Per Kg Feed"
        };

        /// <summary>
        /// Names of the read-only outputs, all read from Results.
        /// </summary>
        private static readonly string[] _outputProps = new string[]
        {
            "Feed Mass Flow", "Severity RON", "H2 Yield", "Light Ends Yield", "Reformate Yield",
            "H2 Mass Flow", "Reformate Mass Flow", "Heater Duty", "Feed xP", "Feed xN", "Feed xA"
        };

        /// <summary>
        /// Read-only requests get only the outputs and writable requests only the inputs. Any other
        /// type gets inputs, outputs and the base list together.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            var baseProps = base.GetProperties(proptype);
            switch (proptype)
            {
                case PropertyType.RO: return _outputProps;
                case PropertyType.WR: return _inputProps;
                default:
                    return _inputProps.Concat(_outputProps).Concat(baseProps).ToArray();
            }
        }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            // The unit system is cast to the concrete Units class, so a different IUnitsOfMeasure
            // implementation would fail here.
            var units = (SharedClasses.SystemsOfUnits.Units)su;
            var r = Results;
            switch (prop)
            {
                case "Reactor Temperature": return Converter.ConvertFromSI(units.temperature, Config.ReactorTemperature);
                case "Reactor Pressure": return Converter.ConvertFromSI(units.pressure, Config.ReactorPressure);
                case "LHSV": return Config.LHSV;
                case "Target Severity RON": return Config.TargetSeverityRON;
                case "Heater Duty Per Kg Feed": return Config.HeaterDutyPerKgFeed;
                // Every output returns 0.0 until Calculate has run, so callers cannot tell "not
                // solved" from a true zero.
                case "Feed Mass Flow": return r != null ? Converter.ConvertFromSI(units.massflow, r.FeedMassFlow) : 0.0;
                case "Severity RON": return r?.SeverityRON ?? 0.0;
                case "H2 Yield": return r?.H2.MassYield ?? 0.0;
                case "Light Ends Yield": return r?.LightEnds.MassYield ?? 0.0;
                case "Reformate Yield": return r?.Reformate.MassYield ?? 0.0;
                case "H2 Mass Flow": return r != null ? Converter.ConvertFromSI(units.massflow, r.H2.MassFlow) : 0.0;
                case "Reformate Mass Flow": return r != null ? Converter.ConvertFromSI(units.massflow, r.Reformate.MassFlow) : 0.0;
                // Heater duty is scaled by 1/1000 before conversion, the same scaling the energy
                // stream receives.
                case "Heater Duty": return r != null ? Converter.ConvertFromSI(units.heatflow, r.HeaterDuty / 1000.0) : 0.0;
                // PNA fractions are reported only when the aggregator could determine them;
                // otherwise they read 0.
                case "Feed xP": return (r?.FeedPNA != null && r.FeedPNA.Available) ? r.FeedPNA.xP : 0.0;
                case "Feed xN": return (r?.FeedPNA != null && r.FeedPNA.Available) ? r.FeedPNA.xN : 0.0;
                case "Feed xA": return (r?.FeedPNA != null && r.FeedPNA.Available) ? r.FeedPNA.xA : 0.0;
                default: return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Yields, RON values and PNA fractions have no case here and fall through to the base
        /// class.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var units = (SharedClasses.SystemsOfUnits.Units)su;
            switch (prop)
            {
                case "Reactor Temperature": return units.temperature;
                case "Reactor Pressure": return units.pressure;
                case "LHSV": return "1/h";
                case "Heater Duty Per Kg Feed": return "J/kg";
                case "Reformate Mass Flow":
                case "Feed Mass Flow":
                case "H2 Mass Flow": return units.massflow;
                case "Heater Duty": return units.heatflow;
                default: return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// Accepts either a double or a numeric string, with values in the caller's unit system.
        /// Converts temperature and pressure to SI. Returns true for the five writable names.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var units = (SharedClasses.SystemsOfUnits.Units)su;
            double val = 0d;
            // Any other value type, or a string that fails to parse, leaves val at 0, and that 0
            // is still stored.
            if (propval is double) val = (double)propval;
            else if (propval is string) double.TryParse((string)propval, out val);

            switch (prop)
            {
                case "Reactor Temperature":
                    Config.ReactorTemperature = Converter.ConvertToSI(units.temperature, val);
                    return true;
                case "Reactor Pressure":
                    Config.ReactorPressure = Converter.ConvertToSI(units.pressure, val);
                    return true;
                case "LHSV":
                    Config.LHSV = val;
                    return true;
                case "Target Severity RON":
                    Config.TargetSeverityRON = val;
                    return true;
                case "Heater Duty Per Kg Feed":
                    Config.HeaterDutyPerKgFeed = val;
                    return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        #endregion

        #region Graphics

        /// <summary>
        /// Lays out the connectors on the graphic box. The feed goes mid-height on the left edge,
        /// the three products are spaced down the right edge, and the energy port sits at the
        /// bottom centre. It can run repeatedly, because existing connectors are reused.
        /// </summary>
        public void CreateConnectors()
        {
            float w = base.GraphicObject.Width;
            float h = base.GraphicObject.Height;
            float x0 = base.GraphicObject.X;
            float y0 = base.GraphicObject.Y;

            // An existing first input connector is repositioned and renamed instead of added
            // again, so repeated calls do not add extra inputs.
            if (base.GraphicObject.InputConnectors.Count > 0)
            {
                base.GraphicObject.InputConnectors[0].Position = new WELNOLIO.DrawingTools.Point.Point(x0, y0 + 0.5f * h);
                base.GraphicObject.InputConnectors[0].ConnectorName = "Feed";
            }
            else
                base.GraphicObject.InputConnectors.Add(new ConnectionPoint() { Position = new WELNOLIO.DrawingTools.Point.Point(x0, y0 + 0.5f * h), Type = ConType.ConIn, Direction = ConDir.Right, ConnectorName = "Feed" });

            // Forces exactly three output connectors, adding or trimming from the end as needed.
            while (base.GraphicObject.OutputConnectors.Count < 3)
                base.GraphicObject.OutputConnectors.Add(new ConnectionPoint() { Type = ConType.ConOut, Direction = ConDir.Right });
            while (base.GraphicObject.OutputConnectors.Count > 3)
                base.GraphicObject.OutputConnectors.RemoveAt(base.GraphicObject.OutputConnectors.Count - 1);
            for (int i = 0; i < 3; i++)
            {
                // Outlets sit at the centres of three equal height bands: for a height of 100 that
                // is 16.7, 50 and 83.3 below the top.
                float fy = (i + 0.5f) / 3f;
                base.GraphicObject.OutputConnectors[i].Position = new WELNOLIO.DrawingTools.Point.Point(x0 + w, y0 + fy * h);
                base.GraphicObject.OutputConnectors[i].ConnectorName = _outletNames[i];
            }

            // Marks the bottom-centre energy port as active, named for heater duty and pointing
            // down.
            base.GraphicObject.EnergyConnector.Position = new WELNOLIO.DrawingTools.Point.Point(x0 + 0.5f * w, y0 + h);
            base.GraphicObject.EnergyConnector.Direction = ConDir.Down;
            base.GraphicObject.EnergyConnector.ConnectorName = "Heater Duty";
            base.GraphicObject.EnergyConnector.Active = true;
        }

        /// <summary>
        /// Draw mode 2 paints the embedded bitmap, mode 1 draws the vector icon in silhouette, and
        /// any other mode draws the normal vector icon.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            if (base.GraphicObject.DrawMode == 2)
            {
                // The embedded image is decoded only when nothing is cached. It is saved as a PNG
                // in a temporary file and decoded from there. Any failure is swallowed.
                if (_image is null)
                {
                    try
                    {
                        var bmp = Properties.Resources.reformer;
                        if (bmp != null)
                        {
                            // A fresh temporary file name is created on each decode attempt; the
                            // path is kept so the file can be removed after drawing.
                            _imagePath = Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var fs = new FileStream(_imagePath, FileMode.Open))
                            using (var bitmap = SKBitmap.Decode(fs))
                            {
                                _image = SKImage.FromBitmap(bitmap);
                            }
                        }
                    }
                    catch
                    {
                    }
                    // If the bitmap could not be produced, this draw falls back to the vector
                    // icon; decoding is tried again on the next call.
                    if (_image is null)
                    {
                        DrawReformerIcon(canvas, base.GraphicObject.X, base.GraphicObject.Y, base.GraphicObject.Width, base.GraphicObject.Height);
                        return;
                    }
                }
                // Deletes the temporary PNG after each mode-2 draw. Once the file is gone, later
                // calls find nothing to delete. Errors during deletion are ignored.
                try { if (File.Exists(_imagePath)) File.Delete(_imagePath); } catch { }

                using (var paint = new SKPaint() { IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High })
                {
                    canvas.DrawImage(_image, new SKRect(base.GraphicObject.X, base.GraphicObject.Y, base.GraphicObject.X + base.GraphicObject.Width, base.GraphicObject.Y + base.GraphicObject.Height), paint);
                }
            }
            else if (base.GraphicObject.DrawMode == 1)
            {
                // Silhouette mode is a shared static flag, so it is reset in finally to keep other
                // icons from being drawn as silhouettes after an exception.
                IconDrawing.SilhouetteMode = true;
                try
                {
                    DrawReformerIcon(canvas, base.GraphicObject.X, base.GraphicObject.Y, base.GraphicObject.Width, base.GraphicObject.Height);
                }
                finally
                {
                    IconDrawing.SilhouetteMode = false;
                }
            }
            else
            {
                DrawReformerIcon(canvas, base.GraphicObject.X, base.GraphicObject.Y, base.GraphicObject.Width, base.GraphicObject.Height);
            }
        }

        /// <summary>
        /// Draws the vector icon as three reactor vessels in a row, with heads, a catalyst band, a
        /// header line across the top and feed and product lines at mid-height; every dimension is
        /// a fraction of w and h.
        /// </summary>
        private static void DrawReformerIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            var fill = new SKColor(150, 120, 160);
            var border = new SKColor(80, 50, 90);

            // The three beds at 20% width and two gaps at 5% take 70% of the width, centred. For w
            // = 80 that gives beds of 16, gaps of 4, a total of 56, and a start at x + 12.
            float bedW = w * 0.2f;
            float gap = w * 0.05f;
            float totalW = 3 * bedW + 2 * gap;
            float startX = x + (w - totalW) * 0.5f;

            using (var outPaint = IconDrawing.CreateBorder(border, 2.2f))
            {
                // The header line at 20% of the height runs between the centres of the first and
                // last beds; the two horizontal lines run from 5% inside the box edges to the
                // outer beds.
                float yTop = y + h * 0.2f;
                canvas.DrawLine(startX + bedW * 0.5f, yTop, startX + totalW - bedW * 0.5f, yTop, outPaint);
                canvas.DrawLine(x + w * 0.05f, y + h * 0.5f, startX, y + h * 0.5f, outPaint);
                canvas.DrawLine(startX + totalW, y + h * 0.5f, x + w - w * 0.05f, y + h * 0.5f, outPaint);
            }

            // Each bed gets its own drop line from the header and its own seed value for the
            // catalyst band: 31, 38 and 45.
            for (int i = 0; i < 3; i++)
            {
                float bx = startX + i * (bedW + gap);
                var bedRect = new SKRect(bx, y + h * 0.28f, bx + bedW, y + h * 0.78f);
                IconDrawing.DrawRoundRectShadow(canvas, bedRect, 2f, 2f, border, w, h);
                using (var inPaint = IconDrawing.CreateBorder(border, 2f))
                {
                    canvas.DrawLine(bx + bedW * 0.5f, y + h * 0.2f, bx + bedW * 0.5f, bedRect.Top, inPaint);
                }
                var topHead = new SKRect(bx, y + h * 0.22f, bx + bedW, y + h * 0.34f);
                IconDrawing.DrawVesselOval(canvas, topHead, fill, border);
                var botHead = new SKRect(bx, y + h * 0.72f, bx + bedW, y + h * 0.84f);
                IconDrawing.DrawVesselOval(canvas, botHead, fill, border);
                IconDrawing.DrawVesselRect(canvas, bedRect, fill, border);

                // The catalyst band is inset 2 px from the bed walls and spans 10% of the total
                // height around the bed's midline.
                var catRect = new SKRect(bedRect.Left + 2f, bedRect.MidY - h * 0.05f, bedRect.Right - 2f, bedRect.MidY + h * 0.05f);
                IconDrawing.DrawCatalystBed(canvas, catRect, border, seed: 31 + i * 7);
            }
        }

        /// <summary>
        /// Renders the vector icon on a transparent 64×64 bitmap and returns it converted to a
        /// desktop bitmap.
        /// </summary>
        public override object GetIconBitmap()
        {
            var surface = new SKBitmap(new SKImageInfo(64, 64));
            using (var canvas = new SKCanvas(surface))
            {
                canvas.Clear(SKColors.Transparent);
                DrawReformerIcon(canvas, 0, 0, 64, 64);
                return SKImage.FromBitmap(surface).ToBitmap();
            }
        }

        /// <summary>
        /// Same 64×64 rendering, returned as PNG bytes; the surface, canvas, image and encoded data
        /// are disposed.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using (var surface = new SKBitmap(new SKImageInfo(64, 64)))
            using (var canvas = new SKCanvas(surface))
            {
                canvas.Clear(SKColors.Transparent);
                DrawReformerIcon(canvas, 0, 0, 64, 64);
                using (var image = SKImage.FromBitmap(surface))
                using (var encoded = image.Encode(SKEncodedImageFormat.Png, 100))
                {
                    return encoded.ToArray();
                }
            }
        }

        #endregion

        #region Editor

        /// <summary>
        /// Only one editor per object: a new form is created when there is none or it was disposed,
        /// otherwise the open one is brought to front.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (_editorForm is null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorReformer { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else
            {
                _editorForm.Activate();
            }
        }

        /// <summary>
        /// Refreshes an open editor, marshalling to the UI thread when called from another thread;
        /// it does nothing when no editor is open.
        /// </summary>
        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                if (_editorForm.InvokeRequired)
                {
                    _editorForm.UIThreadInvoke(new Action(() => _editorForm.UpdateInfo()));
                }
                else
                {
                    _editorForm.UpdateInfo();
                }
            }
        }

        /// <summary>
        /// Closes the editor and drops the reference, so the next DisplayEditForm builds a new one.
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
        /// Fills the property panel with buttons that each open a small form. The unit system and
        /// number format are captured here, so a later change of units applies only after the panel
        /// is rebuilt.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var container = (DynamicLayout)ctner;
            var units = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            string nf = FlowSheet.FlowsheetOptions.NumberFormat;

            UI.Shared.Common.CreateAndAddLabelRow(container, "Reformer Configuration");
            UI.Shared.Common.CreateAndAddButtonRow(container, "Operating Conditions...", null,
                (btn, e) => ShowOperatingForm(nf, units));
            UI.Shared.Common.CreateAndAddButtonRow(container, "Severity & Sensitivities...", null,
                (btn, e) => ShowSeverityForm(nf));
            UI.Shared.Common.CreateAndAddButtonRow(container, "Base Yield Slate & PNA...", null,
                (btn, e) => ShowYieldForm(nf));
            UI.Shared.Common.CreateAndAddButtonRow(container, "S/N Distribution...", null,
                (btn, e) => ShowSNForm(nf));
            UI.Shared.Common.CreateAndAddButtonRow(container, "Surrogate Compounds...", null,
                (btn, e) => ShowSurrogatesForm());
            UI.Shared.Common.CreateAndAddLabelRow(container, "Results");
            UI.Shared.Common.CreateAndAddButtonRow(container, "View Results...", null,
                (btn, e) => ShowResultsForm(nf, units));
        }

        /// <summary>
        /// Edits trigger a flowsheet recalculation only when the global setting asks for it;
        /// otherwise changes wait for the next solve.
        /// </summary>
        private void CallSolverIfNeeded()
        {
            if (GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
                this.FlowSheet.RequestCalculation(null, false);
        }

        /// <summary>
        /// Fields show values in the user's units and store them in SI. Each handler writes Config
        /// only when the text is a valid numeric expression, so invalid input leaves the old value
        /// in place.
        /// </summary>
        private void ShowOperatingForm(string nf, IUnitsOfMeasure su)
        {
            var c = UI.Shared.Common.GetDefaultContainer();
            UI.Shared.Common.CreateAndAddLabelRow(c, "Reactor Operating Conditions");
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Reactor Temperature (" + su.temperature + ")",
                Config.ReactorTemperature.ConvertFromSI(su.temperature),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.ReactorTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Reactor Pressure (" + su.pressure + ")",
                Config.ReactorPressure.ConvertFromSI(su.pressure),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.ReactorPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "LHSV (1/h)",
                Config.LHSV, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.LHSV = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Heater Duty per kg Feed (J/kg)",
                Config.HeaterDutyPerKgFeed, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.HeaterDutyPerKgFeed = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.GetDefaultEditorForm("Operating Conditions", 520, 320, c).Show();
        }

        /// <summary>
        /// The severity form sets the base and target RON and the per-RON slopes that Calculate
        /// applies to the H2 and light-ends yields.
        /// </summary>
        private void ShowSeverityForm(string nf)
        {
            var c = UI.Shared.Common.GetDefaultContainer();
            UI.Shared.Common.CreateAndAddLabelRow(c, "Severity Control (RON)");
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Base Severity RON",
                Config.BaseSeverityRON, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.BaseSeverityRON = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Target Severity RON",
                Config.TargetSeverityRON, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.TargetSeverityRON = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddLabelRow(c, "Sensitivities per RON above base");
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "H2 sensitivity per RON",
                Config.H2SensitivityPerRON, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.H2SensitivityPerRON = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Light Ends sensitivity per RON",
                Config.LightEndsSensitivityPerRON, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.LightEndsSensitivityPerRON = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.GetDefaultEditorForm("Severity & Sensitivities", 520, 320, c).Show();
        }

        /// <summary>
        /// Base H2 and light-ends values feed the yield formula in Calculate; the base reformate
        /// value is stored but Calculate takes reformate as the remainder instead of reading it.
        /// </summary>
        private void ShowYieldForm(string nf)
        {
            var c = UI.Shared.Common.GetDefaultContainer();
            UI.Shared.Common.CreateAndAddLabelRow(c, "Base Yield Slate (mass basis, at Base Severity RON)");
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Base H2",
                Config.BaseH2, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.BaseH2 = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Base Light Ends",
                Config.BaseLightEnds, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.BaseLightEnds = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Base Reformate",
                Config.BaseReformate, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.BaseReformate = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddLabelRow(c, "Feed PNA Awareness");
            // An unchecked or indeterminate checkbox both store false.
            UI.Shared.Common.CreateAndAddCheckBoxRow(c, "Use Feed PNA", Config.UseFeedPNA,
                (chk, e) => { Config.UseFeedPNA = chk.Checked.GetValueOrDefault(); CallSolverIfNeeded(); });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Reference Paraffin mass frac",
                Config.RefParaffinMassFrac, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.RefParaffinMassFrac = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "H2 PNA Factor",
                Config.H2PNAFactor, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.H2PNAFactor = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "Light Ends PNA Factor",
                Config.LightEndsPNAFactor, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.LightEndsPNAFactor = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.GetDefaultEditorForm("Base Yield Slate & PNA", 520, 440, c).Show();
        }

        /// <summary>
        /// The fractions are labelled as summing to 1, but Calculate normalises them, so any
        /// positive set works.
        /// </summary>
        private void ShowSNForm(string nf)
        {
            var c = UI.Shared.Common.GetDefaultContainer();
            UI.Shared.Common.CreateAndAddLabelRow(c, "Sulfur Partitioning (fractions, sum=1)");
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "S frac H2",
                Config.SFracH2, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.SFracH2 = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "S frac Light Ends",
                Config.SFracLightEnds, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.SFracLightEnds = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "S frac Reformate",
                Config.SFracReformate, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.SFracReformate = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddLabelRow(c, "Nitrogen Partitioning (fractions, sum=1)");
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "N frac H2",
                Config.NFracH2, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.NFracH2 = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "N frac Light Ends",
                Config.NFracLightEnds, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.NFracLightEnds = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.CreateAndAddTextBoxRow(c, nf, "N frac Reformate",
                Config.NFracReformate, (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.NFracReformate = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } });
            UI.Shared.Common.GetDefaultEditorForm("S/N Distribution", 520, 400, c).Show();
        }

        /// <summary>
        /// Names are stored as typed with no check; Calculate rejects blank or unknown names when
        /// it next runs.
        /// </summary>
        private void ShowSurrogatesForm()
        {
            var c = UI.Shared.Common.GetDefaultContainer();
            UI.Shared.Common.CreateAndAddLabelRow(c, "Surrogate Compound Names");
            UI.Shared.Common.CreateAndAddStringEditorRow(c, "H2 Surrogate", Config.H2Surrogate,
                (tb, e) => { Config.H2Surrogate = tb.Text; CallSolverIfNeeded(); });
            UI.Shared.Common.CreateAndAddStringEditorRow(c, "Light Ends Surrogate", Config.LightEndsSurrogate,
                (tb, e) => { Config.LightEndsSurrogate = tb.Text; CallSolverIfNeeded(); });
            UI.Shared.Common.CreateAndAddStringEditorRow(c, "Reformate Surrogate", Config.ReformateSurrogate,
                (tb, e) => { Config.ReformateSurrogate = tb.Text; CallSolverIfNeeded(); });
            UI.Shared.Common.GetDefaultEditorForm("Surrogate Compounds", 520, 280, c).Show();
        }

        /// <summary>
        /// Builds a read-only report from the last Results in the captured units, or shows a notice
        /// when nothing has been solved.
        /// </summary>
        private void ShowResultsForm(string nf, IUnitsOfMeasure su)
        {
            var c = UI.Shared.Common.GetDefaultContainer();
            if (Results == null)
            {
                UI.Shared.Common.CreateAndAddDescriptionRow(c, "No results available. Run the flowsheet first.", false);
            }
            else
            {
                UI.Shared.Common.CreateAndAddLabelRow(c, "Feed");
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Mass flow:", string.Format("{0:F4} {1}",
                    Results.FeedMassFlow.ConvertFromSI(su.massflow), su.massflow));
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Molar flow:", string.Format("{0:F4} {1}",
                    Results.FeedMolarFlow.ConvertFromSI(su.molarflow), su.molarflow));
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Temperature:", string.Format("{0:F2} {1}",
                    Results.FeedTemperature.ConvertFromSI(su.temperature), su.temperature));
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Pressure:", string.Format("{0:F2} {1}",
                    Results.FeedPressure.ConvertFromSI(su.pressure), su.pressure));
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Feed S (wt%):", string.Format("{0:F4}", Results.Inlet.SulfurWtPct));
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Feed N (wt%):", string.Format("{0:F4}", Results.Inlet.NitrogenWtPct));
                // The PNA line appears only when the fractions could be determined for the feed.
                if (Results.FeedPNA != null && Results.FeedPNA.Available)
                    UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Feed PNA (P/N/A):", string.Format("{0:F3} / {1:F3} / {2:F3}",
                        Results.FeedPNA.xP, Results.FeedPNA.xN, Results.FeedPNA.xA));
                UI.Shared.Common.CreateAndAddLabelRow(c, "Overall");
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Severity RON:", string.Format("{0:F2}", Results.SeverityRON));
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Reformate RON:", string.Format("{0:F2}", Results.ReformateRON));
                UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Heater duty:", string.Format("{0:F2} {1}",
                    (Results.HeaterDuty / 1000.0).ConvertFromSI(su.heatflow), su.heatflow));
                // Lists each product in outlet order and skips any entry that is null.
                foreach (var p in new[] { Results.H2, Results.LightEnds, Results.Reformate })
                {
                    if (p == null) continue;
                    UI.Shared.Common.CreateAndAddLabelRow(c, p.Name);
                    UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Mass flow:", string.Format("{0:F4} {1}",
                        p.MassFlow.ConvertFromSI(su.massflow), su.massflow));
                    UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "Mass yield:", string.Format("{0:F4}", p.MassYield));
                    UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "S (wt%):", string.Format("{0:F4}", p.SulfurWtPct));
                    UI.Shared.Common.CreateAndAddTwoLabelsRow(c, "N (wt%):", string.Format("{0:F4}", p.NitrogenWtPct));
                }
            }
            UI.Shared.Common.GetDefaultEditorForm("Reformer Results", 560, 640, c).Show();
        }

        #endregion

        #region CloneJSON

        /// <summary>
        /// Deep copy through a JSON round trip; Results is ignored by JSON, so the copy starts
        /// without results.
        /// </summary>
        public override object CloneJSON()
        {
            return JsonConvert.DeserializeObject<ReformerUnitOperation>(Newtonsoft.Json.JsonConvert.SerializeObject(this));
        }

        /// <summary>
        /// Deep copy through this object's own XML save and load, so it fails the same way SaveData
        /// does below access level 2.
        /// </summary>
        public override object CloneXML()
        {
            var newobj = new ReformerUnitOperation();
            (newobj as ICustomXMLSerialization).LoadData(this.SaveData());
            return newobj;
        }

        #endregion
    }
}
