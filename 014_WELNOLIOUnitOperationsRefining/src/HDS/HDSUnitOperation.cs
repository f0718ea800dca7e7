/*
 * Models a shortcut hydrodesulfurizer as a flowsheet unit operation: it reads one feed stream,
 * computes sulfur and optional nitrogen conversion from Arrhenius rate constants and an nth-order
 * integrated rate law, and writes a product stream with the same molar flows but reduced
 * contaminant weight percents. Calculate stores every derived number in Results, which the
 * property accessors, the results dialog and DeCalculate read or clear. HDSConfiguration holds all
 * user inputs and is edited through string-keyed properties or through editor dialogs, each of
 * which can request a new solve. The rest handles saving, cloning, connectors and the vessel icon
 * drawn with SkiaSharp.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;

using Eto.Forms;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;

using WELNOLIO.DrawingTools.Point;
using WELNOLIO.Drawing.SkiaSharp;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Support;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UI.Shared;
using WELNOLIO.UnitOperations.Refining.HDS.Editor;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.Thermodynamics;

namespace WELNOLIO.UnitOperations.Refining.HDS
{
    using Shared = WELNOLIO.UI.Shared;

    /// <summary>
    /// Calculate needs input connector 0 and output connector 0, which CreateConnectors sets up as
    /// feed and product. Results holds the last calculation and is not persisted, so a loaded or
    /// cloned object shows zeros until it is recalculated.
    /// </summary>
    public class HDSUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {

        /// <summary>
        /// Universal gas constant in J/(mol·K), used in the Arrhenius exponent together with
        /// activation energies in J/mol and temperatures in K.
        /// </summary>
        private const double R = 8.314462618;

        /// <summary>
        /// Molar masses in kg/mol, so a kg/s flow divided by one gives mol/s.
        /// </summary>
        private const double MW_S = 0.032065;
        private const double MW_N = 0.014007;
        private const double MW_H2 = 0.002016;

        /// <summary>
        /// Cached decoded bitmap for DrawMode 2, built on the first draw that needs it and kept for
        /// later draws.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        SKImage _image;

        /// <summary>
        /// Temporary PNG path that the resource bitmap is written to before SkiaSharp decodes it.
        /// Draw removes the file once the image exists.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// The single open editor window, if any. DisplayEditForm, UpdateEditForm and CloseEditForm
        /// all check it for null or disposed before use.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        public FormEditorHDS _editorForm;

        /// <summary>
        /// Every kinetic and stoichiometric input lives here in SI units, except LHSV (1/h), the
        /// reaction orders and the fractions.
        /// </summary>
        public HDSConfiguration Config { get; set; } = new HDSConfiguration();

        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Reactors;

        /// <summary>
        /// Get-only with an initializer, so it is true for every instance.
        /// </summary>
        public bool IsRefining { get; } = true;

        /// <summary>
        /// Explicit interface members forward to the display overrides, so the interface name and
        /// the UI name stay the same.
        /// </summary>
        string IExternalUnitOperation.Name => GetDisplayName();
        string IExternalUnitOperation.Description => GetDisplayDescription();

        public string Prefix => "HDS-";

        public override bool MobileCompatible => false;

        /// <summary>
        /// These strings are the exact keys matched in GetPropertyValue, GetPropertyUnit and
        /// SetPropertyValue. Renaming one here without the switch cases sends that key to the base
        /// class instead.
        /// </summary>
        private static readonly string[] _inputProps =
        {
            "Reactor Temperature", "Reactor Pressure", "H2 Partial Pressure",
            "LHSV (1/h)", "Reaction Order", "Activation Energy (kJ/mol)",
            "Enable HDN"
        };
        /// <summary>
        /// Read-only result names. GetPropertyValue returns 0.0 for each of them while Results is
        /// null.
        /// </summary>
        private static readonly string[] _outputProps =
        {
            "Feed Mass Flow", "Feed Molar Flow", "Sulfur Conversion", "Nitrogen Conversion",
            "Mercaptan Conversion", "Inlet Sulfur (wt%)", "Outlet Sulfur (wt%)",
            "Inlet Nitrogen (wt%)", "Outlet Nitrogen (wt%)", "Sulfur Removed",
            "Nitrogen Removed", "H2 Consumption", "H2S Produced (mol/s)",
            "NH3 Produced (mol/s)", "Feed xP", "Feed xN", "Feed xA"
        };

        public HDSUnitOperation()
        {
        }

        public override string GetDisplayName()
        {
            return "Hydrodesulfurizer (Shortcut)";
        }

        public override string GetDisplayDescription()
        {
            return "Shortcut Hydrodesulfurizer";
        }

        public override string ComponentDescription
        {
            get => GetDisplayDescription();
            // Assignments are discarded, so the description always comes from
            // GetDisplayDescription.
            set { }
        }

        public override double GetPreferredGraphicObjectWidth() { return 60; }
        public override double GetPreferredGraphicObjectHeight() { return 80; }

        /// <summary>
        /// Replaced as a whole at the end of Calculate and set to null by DeCalculate. Readers take
        /// a local copy before checking it for null.
        /// </summary>
        [XmlIgnore] [JsonIgnore] public HDSResults Results { get; private set; }

        /// <summary>
        /// The steps run in this order: validate the streams, gather per-compound moles, aggregate
        /// contaminants and PNA, compute rate constants and conversions, compute removed masses and
        /// H2 demand, rewrite the product stream, then publish Results. Every exception is thrown
        /// before the product stream is touched, so a failed call leaves the previous product state
        /// in place.
        /// </summary>
        public override void Calculate(object args = null)
        {
            // Connector index 0 is the only feed. A missing connection fails immediately rather
            // than producing a partial result.
            MaterialStream feed = this.GetInletMaterialStream(0);
            if (feed == null) throw new InvalidOperationException("Feed inlet stream not connected.");
            MaterialStream product = this.GetOutletMaterialStream(0);
            if (product == null) throw new InvalidOperationException("Product outlet stream not connected.");

            // Temperature and pressure come from the feed and are later copied unchanged onto the
            // product.
            double F = feed.GetMolarFlow();
            // A null mass flow becomes 0, so every removed mass and the H2 demand come out 0 while
            // the conversions are still computed.
            double feedMassFlow = feed.Phases[0].Properties.massflow ?? 0.0;
            double T = feed.GetTemperature();
            double P = feed.GetPressure();
            // Zero or negative flow is rejected before any division or composition scaling.
            if (F <= 0) throw new InvalidOperationException("Feed molar flow must be positive.");

            // The i-th composition entry is matched to the i-th key of phase 0's compound
            // dictionary. Both must list compounds in the same order for molesIn to be correct.
            var compoundNames = feed.Phases[0].Compounds.Keys.ToList();
            var z = feed.GetOverallComposition();
            var compoundMap = new Dictionary<string, WELNOLIO.Interfaces.ICompound>();
            var molesIn = new Dictionary<string, double>();
            for (int i = 0; i < compoundNames.Count; i++)
            {
                // The feed compounds are kept by name because their contaminant keys are read
                // again when the product compounds are rewritten.
                compoundMap[compoundNames[i]] = feed.Phases[0].Compounds[compoundNames[i]];
                molesIn[compoundNames[i]] = z[i] * F;
            }

            // Both aggregators take the same per-compound mole flows, so the contaminant and PNA
            // summaries describe the same feed.
            var inlet = ContaminantAggregator.Aggregate(molesIn, compoundMap);

            CutPNA feedPNA = FeedPNAAggregator.Aggregate(molesIn, compoundMap);

            // A zero or negative reactor temperature means "use the feed temperature". Example:
            // ReactorTemperature 0 with a feed at 600 K gives effectiveT = 600 K.
            double effectiveT = Config.ReactorTemperature > 0 ? Config.ReactorTemperature : T;
            // Residence time in hours is the reciprocal of LHSV, so LHSV 2 gives 0.5 h. LHSV of 0
            // or less gives 0 h, which makes ConversionNthOrder return zero conversion.
            double tauH = Config.LHSV > 0 ? 1.0 / Config.LHSV : 0.0;
            // This is an SI pressure in Pa, because the editor and SetPropertyValue convert it to
            // SI before storing.
            double pH2 = Config.H2PartialPressure;

            // Arrhenius form k = k0·exp(−Ea/(R·T)). Example: Ea = 100000 J/mol at 623.15 K gives
            // Ea/(R·T) ≈ 19.30, so k ≈ k0·4.15e-9.
            double kS = Config.PreExponentialK0
                        * Math.Exp(-Config.ActivationEnergy / (R * effectiveT));
            double kN = Config.NitrogenPreExponentialK0
                        * Math.Exp(-Config.NitrogenActivationEnergy / (R * effectiveT));

            // The inlet sulfur wt% enters the rate law only for orders other than 1. Sulfur and
            // nitrogen share the same H2 pressure order.
            double sX = ConversionNthOrder(inlet.SulfurWtPct, kS,
                                           Config.H2PressureOrder, pH2,
                                           Config.ReactionOrder, tauH);

            // With HDN off, nitrogen conversion is exactly 0. The nitrogen outlet wt%, removed
            // mass, NH3 and nitrogen H2 demand then all stay at their inlet or zero values.
            double nX = Config.EnableHDN
                        ? ConversionNthOrder(inlet.NitrogenWtPct, kN,
                                             Config.H2PressureOrder, pH2,
                                             Config.NitrogenReactionOrder, tauH)
                        : 0.0;

            // Mercaptan conversion is a fixed user fraction, clamped to 0..1, and is not computed
            // kinetically. Example: 1.3 becomes 1.0 and −0.2 becomes 0.0.
            double mX = Math.Max(0.0, Math.Min(1.0, Config.MercaptanConversion));

            // Sulfur removed is the converted total sulfur; mercaptan sulfur is already part of
            // the total. Example: 10 kg/s feed at 1.5 wt% S with sX = 0.6 gives 0.09 kg/s.
            double sRemovedKgPerS = feedMassFlow * inlet.SulfurWtPct / 100.0 * sX;
            // Same form as the sulfur line above it. Example: 10 kg/s at 0.2 wt% N with nX = 0.5
            // gives 0.01 kg/s.
            double nRemovedKgPerS = feedMassFlow * inlet.NitrogenWtPct / 100.0 * nX;

            // Example: 0.09 kg/s of sulfur / 0.032065 kg/mol ≈ 2.807 mol/s. The same mole flows
            // are reported as H2S and NH3 produced, one mole per atom removed.
            double sRemovedMolPerS = sRemovedKgPerS / MW_S;
            double nRemovedMolPerS = nRemovedKgPerS / MW_N;

            // Example: 2.807 mol/s of S at 3 mol H2 per mol S gives 8.42 mol/s H2, which is
            // ×0.002016 ≈ 0.01698 kg/s. Nitrogen adds its own term on the same basis.
            double h2MolPerS = sRemovedMolPerS * Config.H2ConsumptionPerSulfur
                               + nRemovedMolPerS * Config.H2ConsumptionPerNitrogen;
            double h2KgPerS = h2MolPerS * MW_H2;

            // The aromatic-saturation H2 term is added only when the option is on and the PNA
            // aggregator reports data. Otherwise the H2 demand is heteroatom removal alone.
            if (Config.UseFeedPNA && feedPNA.Available)
            {
                // The product already includes the kg H2 per kg saturated factor, so the value is
                // an H2 mass flow. Example: 10 kg/s × xA 0.3 × fraction 0.5 × 0.01 gives 0.015
                // kg/s H2, about 7.44 mol/s.
                double aromaticSaturatedKgPerS = feedMassFlow * feedPNA.xA
                                                 * Math.Max(0.0, Math.Min(1.0, Config.AromaticSaturationFraction))
                                                 * Config.H2PerKgAromaticSaturated;
                h2KgPerS += aromaticSaturatedKgPerS;
                h2MolPerS += aromaticSaturatedKgPerS / MW_H2;
            }

            // The product is cleared first so no property from an earlier solve survives. Its
            // state is then rebuilt from the feed values.
            product.ClearAllProps();
            // The product takes the feed temperature and pressure, not the reactor temperature
            // used in the kinetics.
            product.SetTemperature(T);
            product.SetPressure(P);
            // Total and per-compound molar flows equal the feed's. Only contaminant annotations on
            // the compounds change, not the composition.
            product.SetMolarFlow(F);

            foreach (var name in compoundNames)
            {
                product.SetOverallCompoundMolarFlow(name, molesIn[name]);
            }
            // The spec is set after T, P and the flows, so a later flash of the product uses
            // pressure and temperature.
            product.SetFlashSpec("PT");

            // Every phase of the product gets the annotations, and a compound missing from a phase
            // is skipped rather than added.
            for (int p = 0; p < product.Phases.Count; p++)
            {
                foreach (var name in compoundNames)
                {
                    if (product.Phases[p].Compounds.ContainsKey(name))
                    {
                        var @in = compoundMap[name];
                        var @out = product.Phases[p].Compounds[name];
                        // Propagate runs first and the three Set calls run after it, so the scaled
                        // sulfur, nitrogen and mercaptan values are the last ones written on the
                        // outlet compound.
                        ContaminantKeys.Propagate(@in, @out);
                        // Each compound keeps its own inlet wt% scaled by the cut-wide conversion.
                        // Example: 2.0 wt% S with sX = 0.6 becomes 0.8 wt%.
                        ContaminantKeys.Set(@out, "WtPctSulfur", ContaminantKeys.Get(@in, "WtPctSulfur") * (1.0 - sX));
                        ContaminantKeys.Set(@out, "WtPctNitrogen", ContaminantKeys.Get(@in, "WtPctNitrogen") * (1.0 - nX));
                        ContaminantKeys.Set(@out, "MercaptanSulfurWtPct", ContaminantKeys.Get(@in, "MercaptanSulfurWtPct") * (1.0 - mX));
                    }
                }
            }

            // Only sulfur, nitrogen and mercaptan sulfur are reduced. Metals, CCR, asphaltenes and
            // TAN pass through at their inlet values.
            var outlet = new CutContaminants
            {
                SulfurWtPct = inlet.SulfurWtPct * (1.0 - sX),
                NitrogenWtPct = inlet.NitrogenWtPct * (1.0 - nX),
                MercaptanSulfurWtPct = inlet.MercaptanSulfurWtPct * (1.0 - mX),
                NiPpm = inlet.NiPpm, VPpm = inlet.VPpm, FePpm = inlet.FePpm, NaPpm = inlet.NaPpm,
                CCRWtPct = inlet.CCRWtPct, AsphaltenesWtPct = inlet.AsphaltenesWtPct, TAN = inlet.TAN
            };

            // Results is built as a new object and assigned last, so readers never see a
            // half-filled result from this call.
            Results = new HDSResults
            {
                FeedMassFlow = feedMassFlow, FeedMolarFlow = F,
                FeedTemperature = T, FeedPressure = P,
                Inlet = inlet, Outlet = outlet,
                FeedPNA = feedPNA,
                SulfurConversion = sX, NitrogenConversion = nX, MercaptanConversion = mX,
                SulfurRemovedKgPerS = sRemovedKgPerS, NitrogenRemovedKgPerS = nRemovedKgPerS,
                H2ConsumptionMolPerS = h2MolPerS, H2ConsumptionKgPerS = h2KgPerS,
                H2SProducedMolPerS = sRemovedMolPerS, NH3ProducedMolPerS = nRemovedMolPerS,
                RateConstantS = kS, RateConstantN = kN, ResidenceTimeHours = tauH,
            };
        }

        // nth-order: X = 1 − [1 + (n−1)·k·pH2^m·S_in^(n−1)·τ]^(−1/(n−1))
        // First-order (n=1): X = 1 − exp(−k·pH2^m·τ)
        private static double ConversionNthOrder(double sIn, double k, double pOrder, double pH2, double n, double tauH)
        {
            // Returns 0 when there is no sulfur, no rate or no residence time, which also covers
            // LHSV ≤ 0 and k0 ≤ 0.
            if (sIn <= 0 || k <= 0 || tauH <= 0) return 0.0;
            // Pressures below 1 are raised to 1, so at very low pH2 the pressure factor is 1 and
            // kEff equals k whatever the order m. Example: pH2 = 5e6 Pa with m = 1 gives kEff =
            // 5e6·k.
            double kEff = k * Math.Pow(Math.Max(pH2, 1.0), pOrder);
            // Orders within 1e-9 of 1 use the exponential limit, because the general formula would
            // divide by n−1 ≈ 0. Example: kEff·τ = 1 gives X = 1 − e^−1 ≈ 0.632.
            if (Math.Abs(n - 1.0) < 1e-9)
            {
                return 1.0 - Math.Exp(-kEff * tauH);
            }
            // Example: n = 2, kEff = 1, sIn = 1.5 and τ = 0.5 give inner = 1.75, so X = 1 − 1/1.75
            // ≈ 0.4286.
            double inner = 1.0 + (n - 1.0) * kEff * Math.Pow(sIn, n - 1.0) * tauH;
            // Only orders below 1 can drive inner to zero or below, since (n−1) is then negative.
            // That case is treated as complete conversion.
            if (inner <= 0.0) return 1.0;
            double x = 1.0 - Math.Pow(inner, -1.0 / (n - 1.0));
            // The result is clamped so callers always get a conversion between 0 and 1.
            return Math.Max(0.0, Math.Min(1.0, x));
        }

        /// <summary>
        /// Drops the stored results and wipes the product stream, so property reads return 0.0 and
        /// the results dialog shows its placeholder text.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            var sout = this.GetOutletMaterialStream(0);
            sout?.ClearAllProps();
        }

        /// <summary>
        /// Returns the base element list plus this object's own serialized fields.
        /// </summary>
        public override List<XElement> SaveData()
        {
            // Throws when the access level is below 2. CloneXML calls SaveData, so it fails the
            // same way.
            if (Initialization.GetAccessLevel() < 2)
            {
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.", ComponentName));
            }
            // Base data goes first and the serializer output is appended after it. LoadData reads
            // in the same order.
            List<XElement> xel = base.SaveData();
            xel.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return xel;
        }

        public override bool LoadData(List<XElement> data)
        {
            // The base load result is ignored, and only the serializer's result is returned.
            base.LoadData(data);
            bool result = XMLSerializer.XMLSerializer.Deserialize(this, data, false);
            return result;
        }

        /// <summary>
        /// The type name argument is not read, so every call returns a new HDS instance with
        /// default configuration.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new HDSUnitOperation();
        }

        /// <summary>
        /// RO returns only the output names and WR returns only the input names. Any other type
        /// returns inputs, then outputs, then the base class's list.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            // The base list is fetched on every call but used only in the default branch.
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
        /// Inputs are read from Config and converted from SI to the caller's unit set. Outputs come
        /// from Results and read as 0.0 when no calculation is stored.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            // The cast assumes the caller passes the concrete Units class.
            var units = (Units)su;
            // Takes a local copy so a DeCalculate between the null check and the read does not
            // change which object is used.
            var results = Results;
            switch (prop)
            {
                case "Reactor Temperature":
                    return Converter.ConvertFromSI(units.temperature, Config.ReactorTemperature);
                case "Reactor Pressure":
                    return Converter.ConvertFromSI(units.pressure, Config.ReactorPressure);
                case "H2 Partial Pressure":
                    return Converter.ConvertFromSI(units.pressure, Config.H2PartialPressure);
                case "LHSV (1/h)":
                    return Config.LHSV;
                case "Reaction Order":
                    return Config.ReactionOrder;
                case "Activation Energy (kJ/mol)":
                    // Config keeps J/mol, and this property reports kJ/mol. SetPropertyValue
                    // multiplies by 1000 for the reverse step.
                    return Config.ActivationEnergy / 1000.0;
                case "Enable HDN":
                    return Config.EnableHDN;
                case "Feed Mass Flow":
                    // Flows are stored in SI (kg/s, mol/s) and converted only when read.
                    return results != null ? Converter.ConvertFromSI(units.massflow, results.FeedMassFlow) : 0.0;
                case "Feed Molar Flow":
                    return results != null ? Converter.ConvertFromSI(units.molarflow, results.FeedMolarFlow) : 0.0;
                case "Sulfur Conversion":
                    // Conversions are fractions between 0 and 1 and are returned without unit
                    // conversion.
                    return results?.SulfurConversion ?? 0.0;
                case "Nitrogen Conversion":
                    return results?.NitrogenConversion ?? 0.0;
                case "Mercaptan Conversion":
                    return results?.MercaptanConversion ?? 0.0;
                case "Inlet Sulfur (wt%)":
                    return results?.Inlet.SulfurWtPct ?? 0.0;
                case "Outlet Sulfur (wt%)":
                    return results?.Outlet.SulfurWtPct ?? 0.0;
                case "Inlet Nitrogen (wt%)":
                    return results?.Inlet.NitrogenWtPct ?? 0.0;
                case "Outlet Nitrogen (wt%)":
                    return results?.Outlet.NitrogenWtPct ?? 0.0;
                case "Sulfur Removed":
                    return results != null ? Converter.ConvertFromSI(units.massflow, results.SulfurRemovedKgPerS) : 0.0;
                case "Nitrogen Removed":
                    return results != null ? Converter.ConvertFromSI(units.massflow, results.NitrogenRemovedKgPerS) : 0.0;
                case "H2 Consumption":
                    return results != null ? Converter.ConvertFromSI(units.massflow, results.H2ConsumptionKgPerS) : 0.0;
                case "H2S Produced (mol/s)":
                    return results?.H2SProducedMolPerS ?? 0.0;
                case "NH3 Produced (mol/s)":
                    return results?.NH3ProducedMolPerS ?? 0.0;
                case "Feed xP":
                    // PNA fractions read 0.0 both when there are no results and when the feed had
                    // no PNA data.
                    return results?.FeedPNA?.Available == true ? results.FeedPNA.xP : 0.0;
                case "Feed xN":
                    return results?.FeedPNA?.Available == true ? results.FeedPNA.xN : 0.0;
                case "Feed xA":
                    return results?.FeedPNA?.Available == true ? results.FeedPNA.xA : 0.0;
                // Names not listed above, including any base-class properties, go to the base
                // implementation.
                default:
                    return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Only properties with a physical or fixed unit are listed. Names not listed, including
        /// fractions, orders and flags, get whatever the base class returns.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var units = (Units)su;
            switch (prop)
            {
                case "Reactor Temperature":
                    return units.temperature;
                case "Reactor Pressure":
                case "H2 Partial Pressure":
                    return units.pressure;
                // LHSV and the activation energy have fixed unit strings because they are never
                // converted through the unit set.
                case "LHSV (1/h)":
                    return "1/h";
                case "Activation Energy (kJ/mol)":
                    return "kJ/mol";
                case "Feed Mass Flow":
                case "Sulfur Removed":
                case "Nitrogen Removed":
                case "H2 Consumption":
                    return units.massflow;
                case "Feed Molar Flow":
                    return units.molarflow;
                case "Inlet Sulfur (wt%)":
                case "Outlet Sulfur (wt%)":
                case "Inlet Nitrogen (wt%)":
                case "Outlet Nitrogen (wt%)":
                    return "wt%";
                default:
                    return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// Only the seven input names are handled here. Output names and anything else go to the
        /// base class.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var units = (Units)su;
            // Defaults used when parsing fails: a string like "abc" sets a numeric input to 0.0
            // and Enable HDN to false.
            double numVal = 0.0;
            bool boolVal = false;
            // Only double, bool and string values are read. Any other boxed type, such as an int,
            // leaves both defaults.
            if (propval is double d)
            {
                numVal = d;
            }
            else if (propval is bool b)
            {
                boolVal = b;
            }
            else if (propval is string str)
            {
                // A string is tried as a number first. "true" fails that parse and sets boolVal,
                // while "1" parses as a number and leaves boolVal false.
                if (!double.TryParse(str, out numVal))
                {
                    bool.TryParse(str, out boolVal);
                }
            }

            // Each case converts from the caller's units to SI and returns true without checking
            // the range.
            switch (prop)
            {
                case "Reactor Temperature":
                    Config.ReactorTemperature = Converter.ConvertToSI(units.temperature, numVal); return true;
                case "Reactor Pressure":
                    Config.ReactorPressure = Converter.ConvertToSI(units.pressure, numVal); return true;
                case "H2 Partial Pressure":
                    Config.H2PartialPressure = Converter.ConvertToSI(units.pressure, numVal); return true;
                case "LHSV (1/h)":
                    Config.LHSV = numVal; return true;
                case "Reaction Order":
                    Config.ReactionOrder = numVal; return true;
                case "Activation Energy (kJ/mol)":
                    // The value is taken in kJ/mol and stored in J/mol. Example: 80 becomes 80000.
                    Config.ActivationEnergy = numVal * 1000.0; return true;
                case "Enable HDN":
                    // Reads only boolVal, so a numeric value passed here turns HDN off.
                    Config.EnableHDN = boolVal; return true;
            }
            // Reached only when no case matched, because every case returns.
            return base.SetPropertyValue(prop, propval, su);
        }

        /// <summary>
        /// Creates, or re-positions, one feed connector and one product connector. Existing
        /// connectors are updated in place so their stream attachments survive a resize or move.
        /// </summary>
        public void CreateConnectors()
        {
            // Example: X = 100, Y = 50, W = 60, H = 80 put the feed at (100, 90) and the product
            // at (160, 90), the vertical midpoints of the left and right edges.
            float w = GraphicObject.Width;
            float h = GraphicObject.Height;
            float x = GraphicObject.X;
            float y = GraphicObject.Y;

            // Index 0 must be the feed, because Calculate reads inlet 0 and outlet 0.
            if (GraphicObject.InputConnectors.Count == 0)
            {
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position = new Point(x, y + 0.5f * h),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Feed",
                });
            }
            else
            {
                GraphicObject.InputConnectors[0].Position = new Point(x, y + 0.5f * h);
                GraphicObject.InputConnectors[0].ConnectorName = "Feed";
            }

            if (GraphicObject.OutputConnectors.Count == 0)
            {
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    Position = new Point(x + w, y + 0.5f * h),
                    Type = ConType.ConOut,
                    Direction = ConDir.Right,
                    ConnectorName = "Treated Product",
                });
            }
            else
            {
                GraphicObject.OutputConnectors[0].Position = new Point(x + w, y + 0.5f * h);
                GraphicObject.OutputConnectors[0].ConnectorName = "Treated Product";
            }

            // The unit takes no energy stream, so its energy connector is switched off.
            GraphicObject.EnergyConnector.Active = false;
        }

        /// <summary>
        /// DrawMode 2 draws a cached raster image, DrawMode 1 draws the vector icon in silhouette
        /// style, and any other mode draws the normal vector icon.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;

            if (GraphicObject.DrawMode == 2)
            {
                // The image is decoded only once and reused on later draws.
                if (_image == null)
                {
                    try
                    {
                        // The embedded bitmap is saved to a temporary PNG file and then decoded by
                        // SkiaSharp from a file stream.
                        var bmp = WELNOLIO.UnitOperations.Refining.Properties.Resources.hds;
                        if (bmp != null)
                        {
                            _imagePath = System.IO.Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            // The stream and the SKBitmap are disposed right after
                            // SKImage.FromBitmap, and the SKImage is kept in _image.
                            using (var stream = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open))
                            using (var bitmap = SKBitmap.Decode(stream))
                            {
                                _image = SKImage.FromBitmap(bitmap);
                            }
                        }
                    }
                    catch { }

                    // If loading failed at any step, the exception is swallowed and this draw
                    // falls back to the vector icon. The next draw tries again because _image is
                    // still null.
                    if (_image == null)
                    {
                        DrawReactorIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }
                // Runs on every DrawMode 2 draw, not only after loading. Any delete error is
                // ignored.
                try { if (System.IO.File.Exists(_imagePath)) System.IO.File.Delete(_imagePath); } catch { }

                // The cached image is stretched to fill the graphic object's bounds.
                using (var paint = new SKPaint())
                {
                    paint.IsAntialias = Settings.DrawingAntiAlias;
                    paint.FilterQuality = SKFilterQuality.High;
                    canvas.DrawImage(_image, new SKRect(GraphicObject.X, GraphicObject.Y,
                                                        GraphicObject.X + GraphicObject.Width,
                                                        GraphicObject.Y + GraphicObject.Height), paint);
                }
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // SilhouetteMode is a static flag shared by all drawing. The finally block resets
                // it even if drawing throws, so other icons are not left in silhouette style.
                IconDrawing.SilhouetteMode = true;
                try
                {
                    DrawReactorIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                }
                finally
                {
                    IconDrawing.SilhouetteMode = false;
                }
            }
            else
            {
                DrawReactorIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>
        /// Draws the reactor shape inside (x, y, w, h), with every dimension proportional to w and
        /// h. This lets the same routine serve the flowsheet object and the 64×64 icons.
        /// </summary>
        private static void DrawReactorIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            // Two fixed colours: a fill for vessel parts and a darker one for outlines, the shadow
            // and the bed lines.
            var vesselFill = new SKColor(130, 140, 90);
            var intervalColor = new SKColor(60, 70, 40);

            // For w = 60 and h = 80: capW = 3, halfW = 19.2 (shell 38.4 wide), top cap at y+3,
            // bottom cap at y+77, innerCapH = 9.6.
            float capW = w * 0.05f;
            float cx = x + w * 0.5f;
            float halfW = w * 0.32f;

            float topCapTop = y + capW;
            float botCapBot = y + h - capW;

            // Head height as a fraction of total height. The ovals are twice this tall and centred
            // on the shell's top and bottom edges.
            float innerCapH = h * 0.12f;

            // Short nozzles at the top and bottom centre, 8% of the width wide, drawn first so the
            // heads and shell end up on top of them.
            var topPipe = new SKRect(cx - w * 0.04f, y + capW * 0.2f, cx + w * 0.04f, topCapTop + innerCapH * 0.4f);
            IconDrawing.DrawVesselRect(canvas, topPipe, vesselFill, intervalColor);

            var botPipe = new SKRect(cx - w * 0.04f, botCapBot - innerCapH * 0.4f, cx + w * 0.04f, y + h - capW * 0.2f);
            IconDrawing.DrawVesselRect(canvas, botPipe, vesselFill, intervalColor);

            // With the numbers above, the shell runs from y+12.6 to y+67.4.
            var shell = new SKRect(cx - halfW, topCapTop + innerCapH, cx + halfW, botCapBot - innerCapH);
            // The shadow is drawn before the ovals and the shell so it sits behind them.
            IconDrawing.DrawRoundRectShadow(canvas, shell, 3f, 3f, intervalColor, w, h);

            // The top oval spans y+3 to y+22.2, so its lower half overlaps the shell.
            var topOval = new SKRect(cx - halfW, topCapTop, cx + halfW, topCapTop + 2f * innerCapH);
            IconDrawing.DrawVesselOval(canvas, topOval, vesselFill, intervalColor);
            var botOval = new SKRect(cx - halfW, botCapBot - 2f * innerCapH, cx + halfW, botCapBot);
            IconDrawing.DrawVesselOval(canvas, botOval, vesselFill, intervalColor);

            // The shell is drawn after both ovals, so it paints over their halves inside the shell
            // and only the outer halves show as heads.
            IconDrawing.DrawVesselRect(canvas, shell, vesselFill, intervalColor);

            // Catalyst packed bed
            var cat = new SKRect(shell.Left + 3f, shell.Top + 3f, shell.Right - 3f, shell.Bottom - 3f);
            // The bed is inset 3 units from each shell edge.
            IconDrawing.DrawCatalystBed(canvas, cat, intervalColor, 7, 22);

            // The dash array means 3 units on and 3 units off. The paint and the path effect are
            // disposed after drawing.
            using (var dash = SKPathEffect.CreateDash(new float[] { 3, 3 }, 0))
            using (var paint = new SKPaint
            {
                Color = intervalColor.WithAlpha(170),
                Style = SKPaintStyle.Stroke,
                StrokeWidth = 1f,
                IsAntialias = true,
                PathEffect = dash,
            })
            {
                int n = 5;
                for (int i = 1; i <= n; i++)
                {
                    // Each line is shortened by 2 units at both ends so it stays inside the bed
                    // outline.
                    float px = cat.Left + (cat.Width * i) / (n + 1);
                    canvas.DrawLine(px, cat.Top + 2f, px, cat.Bottom - 2f, paint);
                }
            }
        }

        /// <summary>
        /// Renders the vector icon into a transparent 64×64 bitmap and returns it converted to a
        /// desktop bitmap.
        /// </summary>
        public override object GetIconBitmap()
        {
            var bitmap = new SKBitmap(new SKImageInfo(64, 64));
            using (var canvas = new SKCanvas(bitmap))
            {
                canvas.Clear(SKColors.Transparent);
                DrawReactorIcon(canvas, 0f, 0f, 64, 64);
                // The conversion runs inside the using block, while the canvas is still alive.
                return bitmap.ToBitmap();
            }
        }

        /// <summary>
        /// Same icon as GetIconBitmap, but returned as PNG bytes.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using (var bitmap = new SKBitmap(new SKImageInfo(64, 64)))
            using (var canvas = new SKCanvas(bitmap))
            {
                canvas.Clear(SKColors.Transparent);
                DrawReactorIcon(canvas, 0f, 0f, 64, 64);
                // PNG at quality 100. Image, data, canvas and bitmap are all disposed before the
                // method returns.
                using (var image = SKImage.FromBitmap(bitmap))
                using (var data = image.Encode(SKEncodedImageFormat.Png, 100))
                    return data.ToArray();
            }
        }

        /// <summary>
        /// Keeps at most one editor window: it creates a new one when none exists or the old one
        /// was disposed, and otherwise brings the existing one to the front.
        /// </summary>
        public override void DisplayEditForm()
        {
            // The Tag value is set on the form before it is handed to the flowsheet for display.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorHDS { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else
            {
                _editorForm.Activate();
            }
        }

        /// <summary>
        /// Refreshes an open editor. When the call comes from a non-UI thread it is marshalled to
        /// the form's thread first.
        /// </summary>
        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(new Action(() => _editorForm.UpdateInfo()));
                else
                    _editorForm.UpdateInfo();
            }
        }

        /// <summary>
        /// Closes the window and clears the field, so the next DisplayEditForm builds a fresh one.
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
        /// Fills the container with buttons, each of which opens its own dialog. The unit system
        /// and number format are read once here and captured by the handlers.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var container = (DynamicLayout)ctner;
            var units = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            var nf = FlowSheet.FlowsheetOptions.NumberFormat;

            Shared.Common.CreateAndAddLabelRow(container, "HDS Configuration");

            // Each button's handler builds a new dialog on every click, so the dialogs show Config
            // values as they are at that moment.
            Shared.Common.CreateAndAddButtonRow(container, "Operating Conditions...", null,
                (btn, e) => ShowOperatingForm(nf, units));
            Shared.Common.CreateAndAddButtonRow(container, "Sulfur Kinetics...", null,
                (btn, e) => ShowSulfurKineticsForm(nf));
            Shared.Common.CreateAndAddButtonRow(container, "Nitrogen (HDN) Kinetics...", null,
                (btn, e) => ShowNitrogenKineticsForm(nf));
            Shared.Common.CreateAndAddButtonRow(container, "H2 Consumption & PNA...", null,
                (btn, e) => ShowH2PNAForm(nf));

            Shared.Common.CreateAndAddLabelRow(container, "Results");
            Shared.Common.CreateAndAddButtonRow(container, "View Results...", null,
                (btn, e) => ShowResultsForm(nf, units));
        }

        /// <summary>
        /// Every dialog edit calls this after writing to Config. A new solve is requested only when
        /// the global setting asks for it.
        /// </summary>
        private void CallSolverIfNeeded()
        {
            if (Settings.CallSolverOnEditorPropertyChanged)
                FlowSheet.RequestCalculation();
        }

        /// <summary>
        /// Values are shown converted from SI to the selected units. Each text change that parses
        /// as an expression is converted back to SI and stored at once, and other text is ignored.
        /// </summary>
        private void ShowOperatingForm(string nf, IUnitsOfMeasure su)
        {
            var l = Shared.Common.GetDefaultContainer();

            Shared.Common.CreateAndAddLabelRow(l, "Reactor Operating Conditions");

            // Stored in K. A zero value makes Calculate use the feed temperature instead.
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Reactor Temperature (" + su.temperature + ")",
                Config.ReactorTemperature.ConvertFromSI(su.temperature),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.ReactorTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature); CallSolverIfNeeded(); } }, null);

            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Reactor Pressure (" + su.pressure + ")",
                Config.ReactorPressure.ConvertFromSI(su.pressure),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.ReactorPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure); CallSolverIfNeeded(); } }, null);

            Shared.Common.CreateAndAddTextBoxRow(l, nf, "H2 Partial Pressure (" + su.pressure + ")",
                Config.H2PartialPressure.ConvertFromSI(su.pressure),
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.H2PartialPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure); CallSolverIfNeeded(); } }, null);

            Shared.Common.CreateAndAddTextBoxRow(l, nf, "LHSV (1/h)", Config.LHSV,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.LHSV = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            // LHSV and the H2/oil ratio are stored without unit conversion.
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "H2/Oil Ratio (Nm3/m3)", Config.H2ToOilRatio,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.H2ToOilRatio = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            // The dialog is modeless and is not tracked in a field, so several copies can be open
            // at once.
            var form = Shared.Common.GetDefaultEditorForm("Operating Conditions", 560, 400, l);
            form.Show();
        }

        /// <summary>
        /// The kinetic inputs here are the pre-exponential factor, activation energy, reaction
        /// order and H2 pressure order used by Calculate and ConversionNthOrder, plus the fixed
        /// mercaptan fraction.
        /// </summary>
        private void ShowSulfurKineticsForm(string nf)
        {
            var l = Shared.Common.GetDefaultContainer();

            Shared.Common.CreateAndAddLabelRow(l, "Sulfur Kinetics (pseudo-nth-order)");

            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Reaction Order n", Config.ReactionOrder,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.ReactionOrder = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Pre-Exponential k0", Config.PreExponentialK0,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.PreExponentialK0 = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            // This field takes J/mol directly, while the "Activation Energy (kJ/mol)" property
            // scales by 1000. Entering 80 here means 80 J/mol.
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Activation Energy (J/mol)", Config.ActivationEnergy,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.ActivationEnergy = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "H2 Pressure Order m", Config.H2PressureOrder,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.H2PressureOrder = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            // Values outside 0..1 are stored as typed, and Calculate clamps them when it uses
            // them.
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Mercaptan Conversion (0..1)", Config.MercaptanConversion,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.MercaptanConversion = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            var form = Shared.Common.GetDefaultEditorForm("Sulfur Kinetics", 520, 360, l);
            form.Show();
        }

        /// <summary>
        /// The HDN checkbox gates whether the nitrogen kinetics below are used at all in Calculate.
        /// </summary>
        private void ShowNitrogenKineticsForm(string nf)
        {
            var l = Shared.Common.GetDefaultContainer();

            Shared.Common.CreateAndAddLabelRow(l, "Nitrogen (HDN) Kinetics");
            // An indeterminate (null) checkbox state is stored as false.
            Shared.Common.CreateAndAddCheckBoxRow(l, "Enable HDN", Config.EnableHDN,
                (chk, e) => { Config.EnableHDN = chk.Checked.GetValueOrDefault(); CallSolverIfNeeded(); }, null);
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Pre-Exponential k0 (N)", Config.NitrogenPreExponentialK0,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.NitrogenPreExponentialK0 = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Activation Energy (N, J/mol)", Config.NitrogenActivationEnergy,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.NitrogenActivationEnergy = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Reaction Order (N)", Config.NitrogenReactionOrder,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.NitrogenReactionOrder = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            var form = Shared.Common.GetDefaultEditorForm("Nitrogen Kinetics", 520, 320, l);
            form.Show();
        }

        /// <summary>
        /// Holds the H2 stoichiometry per mole of S and N removed and the aromatic-saturation
        /// settings added to H2 demand in Calculate.
        /// </summary>
        private void ShowH2PNAForm(string nf)
        {
            var l = Shared.Common.GetDefaultContainer();

            Shared.Common.CreateAndAddLabelRow(l, "H2 Consumption Stoichiometry");
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "mol H2 / mol S removed", Config.H2ConsumptionPerSulfur,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.H2ConsumptionPerSulfur = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "mol H2 / mol N removed", Config.H2ConsumptionPerNitrogen,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.H2ConsumptionPerNitrogen = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            Shared.Common.CreateAndAddLabelRow(l, "Feed PNA / Aromatic Saturation");
            // Turning this on has an effect only when the feed's PNA aggregation reports data.
            Shared.Common.CreateAndAddCheckBoxRow(l, "Use Feed PNA composition", Config.UseFeedPNA,
                (chk, e) => { Config.UseFeedPNA = chk.Checked.GetValueOrDefault(); CallSolverIfNeeded(); }, null);
            // Like the mercaptan fraction, this is clamped to 0..1 only at calculation time.
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "Aromatic Saturation Fraction (0..1)", Config.AromaticSaturationFraction,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.AromaticSaturationFraction = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);
            Shared.Common.CreateAndAddTextBoxRow(l, nf, "kg H2 / kg aromatic saturated", Config.H2PerKgAromaticSaturated,
                (tb, e) => { if (tb.Text.IsValidDoubleExpression()) { Config.H2PerKgAromaticSaturated = tb.Text.ParseExpressionToDouble(); CallSolverIfNeeded(); } }, null);

            var form = Shared.Common.GetDefaultEditorForm("H2 Consumption & PNA", 520, 400, l);
            form.Show();
        }

        /// <summary>
        /// Builds a read-only snapshot of Results when the dialog opens. It does not refresh after
        /// later solves.
        /// </summary>
        private void ShowResultsForm(string nf, IUnitsOfMeasure su)
        {
            var l = Shared.Common.GetDefaultContainer();

            // With no stored calculation, only a hint line is shown.
            if (Results == null)
            {
                Shared.Common.CreateAndAddDescriptionRow(l, "No results available. Run the flowsheet first.");
            }
            else
            {
                // A local reference keeps every row reading from one result object.
                var r = Results;
                Shared.Common.CreateAndAddLabelRow(l, "Feed");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Mass flow:", $"{r.FeedMassFlow.ConvertFromSI(su.massflow):F4} {su.massflow}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Molar flow:", $"{r.FeedMolarFlow.ConvertFromSI(su.molarflow):F4} {su.molarflow}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Temperature:", $"{r.FeedTemperature.ConvertFromSI(su.temperature):F2} {su.temperature}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Pressure:", $"{r.FeedPressure.ConvertFromSI(su.pressure):F2} {su.pressure}");

                Shared.Common.CreateAndAddTwoLabelsRow(l, "Inlet S (wt%):", $"{r.Inlet.SulfurWtPct:F4}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Inlet N (wt%):", $"{r.Inlet.NitrogenWtPct:F4}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Outlet S (wt%):", $"{r.Outlet.SulfurWtPct:F4}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Outlet N (wt%):", $"{r.Outlet.NitrogenWtPct:F4}");

                // The PNA row appears only when the feed had PNA data.
                if (r.FeedPNA != null && r.FeedPNA.Available)
                {
                    Shared.Common.CreateAndAddTwoLabelsRow(l, "Feed PNA (P/N/A):", $"{r.FeedPNA.xP:F3} / {r.FeedPNA.xN:F3} / {r.FeedPNA.xA:F3}");
                }

                Shared.Common.CreateAndAddLabelRow(l, "Conversions");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Sulfur conversion:", $"{r.SulfurConversion:F4}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Nitrogen conversion:", $"{r.NitrogenConversion:F4}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Mercaptan conversion:", $"{r.MercaptanConversion:F4}");

                Shared.Common.CreateAndAddLabelRow(l, "Flows & Kinetics");
                // Removed masses and H2 are shown in fixed kg/s and mol/s in E4 format, not in the
                // selected unit set.
                Shared.Common.CreateAndAddTwoLabelsRow(l, "S removed:", $"{r.SulfurRemovedKgPerS:E4} kg/s");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "N removed:", $"{r.NitrogenRemovedKgPerS:E4} kg/s");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "H2 consumption:", $"{r.H2ConsumptionKgPerS:E4} kg/s");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "H2 consumption:", $"{r.H2ConsumptionMolPerS:E4} mol/s");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "H2S produced:", $"{r.H2SProducedMolPerS:E4} mol/s");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "NH3 produced:", $"{r.NH3ProducedMolPerS:E4} mol/s");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "k(T) Sulfur:", $"{r.RateConstantS:E4}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "k(T) Nitrogen:", $"{r.RateConstantN:E4}");
                Shared.Common.CreateAndAddTwoLabelsRow(l, "Residence time:", $"{r.ResidenceTimeHours:F4} h");
            }

            var form = Shared.Common.GetDefaultEditorForm("HDS Results", 560, 600, l);
            form.Show();
        }

        /// <summary>
        /// Round-trips through JSON. Results carries JsonIgnore, so the clone has no results until
        /// it is recalculated.
        /// </summary>
        public override object CloneJSON()
        {
            return JsonConvert.DeserializeObject<HDSUnitOperation>(JsonConvert.SerializeObject(this));
        }

        /// <summary>
        /// Goes through SaveData, so it is subject to the same access-level check and throws below
        /// level 2.
        /// </summary>
        public override object CloneXML()
        {
            var uobj = new HDSUnitOperation();
            // LoadData on a fresh instance restores the base data first and then this object's own
            // fields.
            uobj.LoadData(SaveData());
            return uobj;
        }

    }
}
