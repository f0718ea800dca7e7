/*
 * Splits a connected feed stream's compounds among several outlet streams, one per configured cut,
 * and records per-cut flows, temperatures, average boiling points and contaminant figures.
 * Calculate checks the cut list and connections, turns each feed compound into a name, boiling
 * point and molar flow, and passes these with the interior cut points to
 * PseudocomponentCutter.Split. It then writes, flashes and audits every outlet in cut order.
 * Config is shared state: the editor forms change it, while Calculate, CreateConnectors and the
 * property lists read its cut list. Results is rebuilt by each Calculate, cleared by DeCalculate,
 * and read by the property accessors and the results form.
 */
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.Refining.ShortcutCDU.Editor;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using WELNOLIO.ExtensionMethods;
using System;
using System.Collections.Generic;
using System.Linq;
using Eto.Forms;
using WELNOLIO.Drawing.SkiaSharp;
using WELNOLIO.DrawingTools.Point;

namespace WELNOLIO.UnitOperations.Refining.ShortcutCDU
{
    /// <summary>
    /// Crude Distillation Unit (Shortcut) unit operation.
    ///
    /// The feed compounds are apportioned across the cuts by normal boiling point,
    /// with smoothed cut edges controlled by OverlapK. Each cut's outlet stream
    /// receives that cut's compound flows as its overall composition, at the cut's
    /// outlet pressure and specified (or estimated) temperature.
    ///
    /// Calculate() runs once and reports per-cut molar and mass flows, mole-weighted
    /// average NBP and contaminant levels, plus an energy-balance figure.
    /// </summary>
    public class ShortcutCDUUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Decoded resource image, cached after the first successful load in Draw so later redraws
        /// skip the temp-file round trip. It is not serialized, so a loaded or cloned object
        /// decodes it again.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        private SKImage _image;

        /// <summary>
        /// Temp file path that Draw uses to hand the embedded bitmap to SkiaSharp; Draw deletes the
        /// file once the image has been decoded.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// Editor window for this object. DisplayEditForm reuses it while it exists and is not
        /// disposed, and CloseEditForm resets it to null.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        public FormEditorShortcutCDU _editorForm;

        /// <summary>
        /// Places the unit in the column category of simulation objects.
        /// </summary>
        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Columns;

        /// <summary>
        /// These explicit interface members route the external-unit-operation name and description
        /// to the same display strings the flowsheet uses.
        /// </summary>
        string IExternalUnitOperation.Name => GetDisplayName();
        string IExternalUnitOperation.Description => GetDisplayDescription();

        public string Prefix => "CDU-";

        public override bool MobileCompatible => false;

        public override string GetDisplayName() => "Shortcut CDU";
        public override string GetDisplayDescription() => "Shortcut Crude Distillation Unit";

        /// <summary>
        /// The description is fixed: the getter returns the display description and the setter
        /// discards any value assigned to it.
        /// </summary>
        public override string ComponentDescription
        {
            get => GetDisplayDescription();
            set { }
        }

        /// <summary>
        /// Preferred drawing size is taller than wide, matching the tower shape that DrawTowerIcon
        /// draws.
        /// </summary>
        public override double GetPreferredGraphicObjectWidth() => 60f;
        public override double GetPreferredGraphicObjectHeight() => 120f;

        /// <summary>
        /// Holds the output of the last Calculate, or null. It is excluded from XML and JSON, so a
        /// saved, loaded or JSON-cloned unit has no results until it is solved again.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public ShortcutCDUResults Results { get; private set; }

        // ---------------------------------------------------------------------
        // Calculate / DeCalculate
        // ---------------------------------------------------------------------

        public override void Calculate(object args = null)
        {
            // Every precondition is checked before any outlet is touched, so a failed check throws
            // and leaves the outlet streams in their previous state.
            var feed = this.GetInletMaterialStream(0)
                ?? throw new InvalidOperationException("Feed inlet stream not connected.");

            // A null cut list counts as zero cuts and fails the two-cut minimum below.
            int noCuts = Config.Cuts?.Count ?? 0;
            if (noCuts < 2)
                throw new InvalidOperationException("At least two cuts must be defined.");

            // Validate strictly increasing TBP boundaries (all cuts except the last).
            for (int i = 0; i < noCuts - 2; i++)
            {
                // Only interior boundaries are compared: i runs up to noCuts - 3, so the pairs (i,
                // i + 1) cover cut indices 0 through noCuts - 2. With four cuts, boundaries 0 vs 1
                // and 1 vs 2 are checked, and the last cut's UpperTBP is never read. Equal
                // neighbouring boundaries throw as well.
                if (Config.Cuts[i].UpperTBP >= Config.Cuts[i + 1].UpperTBP)
                    throw new InvalidOperationException(
                        $"Cut boundary temperatures must be strictly ascending " +
                        $"(cut {i + 1} vs cut {i + 2}).");
            }

            // Resolve outlet streams; flag any null.
            var outlets = new MaterialStream[noCuts];
            // Outlet index i must be connected for cut i. The whole array is resolved first, so a
            // missing connection throws before any stream is modified.
            for (int i = 0; i < noCuts; i++)
            {
                outlets[i] = this.GetOutletMaterialStream(i);
                if (outlets[i] == null)
                    throw new InvalidOperationException(
                        $"Outlet stream {i} ({Config.Cuts[i].Name}) not connected.");
            }

            double feedMolar = feed.GetMolarFlow();
            // A zero or negative molar flow throws, so an empty feed never reaches the
            // apportioning step.
            if (feedMolar <= 0)
                throw new InvalidOperationException($"Feed molar flow must be positive (got {feedMolar} mol/s).");

            double feedT = feed.GetTemperature();
            double feedP = feed.GetPressure();
            // A missing mass flow is read as 0, which makes feedHeat 0 in the energy audit below.
            double feedMass = feed.Phases[0].Properties.massflow ?? 0.0;

            // Real feed compounds + their NBPs + moles.
            var compoundNames = feed.Phases[0].Compounds.Keys.ToList();
            // Fraction i is paired with compoundNames[i], so this relies on the composition array
            // following the same order as the compound keys of phase 0. Example: a feed of 100
            // mol/s with a fraction of 0.2 gives that compound 20 mol/s.
            var feedComp = feed.GetOverallComposition();
            int nPseudo = 0, nReal = 0;
            var inputs = new List<PseudocomponentCutter.CompoundInput>();
            for (int i = 0; i < compoundNames.Count; i++)
            {
                var cprops = feed.Phases[0].Compounds[compoundNames[i]].ConstantProperties;
                double NBP = cprops.Normal_Boiling_Point;
                // A compound whose IsPF equals 1 is counted as a pseudocomponent and every other
                // compound as real. The counts are only reported and are not used in the split.
                if (cprops.IsPF == 1) { nPseudo++; } else { nReal++; }
                inputs.Add(new PseudocomponentCutter.CompoundInput
                {
                    Name = compoundNames[i],
                    NBP = NBP,
                    MolarFlow = feedComp[i] * feedMolar
                });
            }

            // Build interior-cut-point list and apportion.
            var cutBoundaries = new List<double>();
            // The heaviest cut contributes no boundary, so n cuts give n - 1 interior cut points.
            // Example: three cuts with UpperTBP 450, 600 and 0 K give [450, 600]; the third value
            // is ignored.
            for (int i = 0; i < noCuts - 1; i++)
                cutBoundaries.Add(Config.Cuts[i].UpperTBP);

            // The result is indexed by cut position below, and each entry maps compound name to
            // molar flow in that cut. OverlapK sets the width of the smoothed edge around each cut
            // point.
            var cutComposition = PseudocomponentCutter.Split(inputs, cutBoundaries, Config.OverlapK);

            // Reset stored results and prepare for a fresh calc.
            Results = new ShortcutCDUResults
            {
                FeedMolarFlow = feedMolar,
                FeedMassFlow = feedMass,
                FeedTemperature = feedT,
                FeedPressure = feedP,
                PseudocomponentCount = nPseudo,
                RealCompoundCount = nReal
            };

            // Feed heat flow is mass enthalpy times mass flow. With kJ/kg and kg/s this is kW, the
            // same basis as each cut's heat flow added in the loop.
            double feedHeat = feed.GetMassEnthalpy() * feedMass;

            double outHeatTotal = 0.0;

            // Each pass writes one outlet and appends one result, so Results.Cuts ends up in the
            // same order as Config.Cuts.
            for (int ci = 0; ci < noCuts; ci++)
            {
                var outStream = outlets[ci];
                var cut = Config.Cuts[ci];
                var amounts = cutComposition[ci];
                // A cut's molar flow is the sum of its compound flows. It is 0 when no compound
                // falls in the cut.
                double cutTotalMol = amounts.Values.Sum();

                // Clearing first drops the state left by any earlier solve before the new
                // pressure, temperature and flows are set.
                outStream.ClearAllProps();
                outStream.SetPressure(cut.OutletPressure);

                // A positive OutletTemperature is used as given, and 0 or a negative value falls
                // back to the boundary estimate. Both branches set a pressure-temperature flash
                // spec.
                if (cut.OutletTemperature > 0)
                {
                    outStream.SetTemperature(cut.OutletTemperature);
                    outStream.SetFlashSpec("PT");
                }
                else
                {
                    double tcut = EstimateCutTemperature(ci, noCuts);
                    outStream.SetTemperature(tcut);
                    outStream.SetFlashSpec("PT");
                }

                // The total written here equals the sum of the compound flows written next, since
                // both come from the same amounts dictionary.
                outStream.SetMolarFlow(cutTotalMol);

                // Set the overall molar flow for ALL compounds on this stream (zero
                // for compounds outside this cut).
                foreach (var n in compoundNames)
                {
                    // Every feed compound gets a value, and any name missing from this cut's
                    // dictionary is written as 0.
                    double mol = amounts.TryGetValue(n, out var mv) ? mv : 0.0;
                    outStream.SetOverallCompoundMolarFlow(n, mol);
                }

                // Cut mass and mole-weighted average NBP.
                double cutMass = 0.0, nbpNumerator = 0.0;
                // Only compounds present in this cut's dictionary contribute to its mass and
                // boiling point.
                foreach (var kv in amounts)
                {
                    var cprops = feed.Phases[0].Compounds[kv.Key].ConstantProperties;
                    // Molar_Weight in g/mol times a flow in mol/s gives g/s, and dividing by 1000
                    // gives kg/s. Example: 10 mol/s at 200 g/mol is 2 kg/s.
                    cutMass += kv.Value * cprops.Molar_Weight / 1000.0;  // kg/s
                    double nbp = cprops.Normal_Boiling_Point;
                    // A NaN or non-positive boiling point adds nothing to the numerator, while
                    // that compound's moles stay in cutTotalMol, which is used as the divisor.
                    if (!double.IsNaN(nbp) && nbp > 0)
                        nbpNumerator += nbp * kv.Value;
                }
                // Example: 5 mol/s at 500 K and 5 mol/s at 600 K give (2500 + 3000) / 10 = 550 K.
                // An empty cut reports 0 instead of dividing by zero.
                double cutAvgNBP = cutTotalMol > 0 ? nbpNumerator / cutTotalMol : 0.0;

                // Contaminant aggregation for this cut's component slate.
                var cutCompounds = new Dictionary<string, WELNOLIO.Interfaces.ICompound>();
                // The lookup maps every feed compound name to its compound object, so any name in
                // amounts can be resolved by the aggregator.
                foreach (var n in compoundNames)
                    cutCompounds[n] = feed.Phases[0].Compounds[n];
                var cutContam = ContaminantAggregator.Aggregate(amounts, cutCompounds);

                // The reported temperature follows the same rule as the one set on the stream.
                // EstimateCutTemperature is called again here and returns the same value, since
                // Config has not changed in between.
                Results.Cuts.Add(new ShortcutCDUCutResult
                {
                    Name = cut.Name,
                    MolarFlow = cutTotalMol,
                    MassFlow = cutMass,
                    Temperature = cut.OutletTemperature > 0
                        ? cut.OutletTemperature
                        : EstimateCutTemperature(ci, noCuts),
                    Pressure = cut.OutletPressure,
                    AverageNBP = cutAvgNBP,
                    Contaminants = cutContam
                });

                // The cut's heat flow (kJ/kg × kg/s = kW) at its outlet state, which the flash gives;
                // an empty cut (no enthalpy) adds nothing.
                outStream.Calculate();
                // Heat flow uses cutMass computed above rather than a stream property, with the
                // enthalpy taken after the flash at the set pressure and temperature. Cuts with
                // zero mass are skipped.
                if (cutMass > 0) outHeatTotal += outStream.GetMassEnthalpy() * cutMass;
            }

            // The energy audit is informational only.
            Results.EnergyBalanceDeviation = outHeatTotal - feedHeat;
        }

        /// <summary>
        /// Example with three cuts whose UpperTBP values are 450, 600 and unused: cut 0 gives
        /// max(250, 420) = 420 K, cut 1 gives the midpoint 525 K, and cut 2 gives 630 K. A first
        /// boundary of 270 K gives max(250, 240) = 250 K, the floor.
        /// </summary>
        private double EstimateCutTemperature(int cutIndex, int nCuts)
        {
            // Temperature estimate for a cut without a specified outlet temperature:
            // below the first boundary for the lightest cut, above the last boundary
            // for the heaviest cut, otherwise the midpoint of the cut's boundaries.
            if (cutIndex == 0)
                return Math.Max(250.0, Config.Cuts[0].UpperTBP - 30.0);
            // This reads the boundary of the second-to-last cut because the last cut's own
            // UpperTBP is ignored. Calculate's two-cut minimum keeps index nCuts - 2 valid.
            if (cutIndex == nCuts - 1)
                return Config.Cuts[nCuts - 2].UpperTBP + 30.0;
            // A middle cut lies between the previous cut's UpperTBP and its own. With exactly two
            // cuts this line is never reached.
            return 0.5 * (Config.Cuts[cutIndex - 1].UpperTBP + Config.Cuts[cutIndex].UpperTBP);
        }

        public override void DeCalculate()
        {
            // Results is cleared, and each outlet connected for the current cut count is cleared;
            // unconnected outlets are skipped through the null-conditional call.
            Results = null;
            // Uses the current cut count, so outlets beyond it, such as those left after the cut
            // list shrank, are not cleared here.
            int n = Config?.Cuts?.Count ?? 0;
            for (int i = 0; i < n; i++)
                this.GetOutletMaterialStream(i)?.ClearAllProps();
        }

        // ---------------------------------------------------------------------
        // Persistence
        // ---------------------------------------------------------------------

        public override List<System.Xml.Linq.XElement> SaveData()
        {
            // Saving is refused with an exception when the reported access level is below 2. The
            // check runs before anything is serialized, and because CloneXML calls SaveData,
            // cloning fails in the same way.
            if (Support.Initialization.GetAccessLevel() < 2)
            {
                throw new Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://patreon.com/examplecreator to upgrade your membership and try again.");
            }
            // Base elements come first, followed by this object's own serialized data; LoadData
            // reads them back in the same two steps.
            var elements = base.SaveData();
            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return elements;
        }

        public override bool LoadData(List<System.Xml.Linq.XElement> data)
        {
            // The base result is discarded; the return value reflects only this class's
            // deserialization.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        public object ReturnInstance(string typename)
        {
            // A new default instance is returned whatever typename is passed.
            return new ShortcutCDUUnitOperation();
        }

        // ---------------------------------------------------------------------
        // Properties (editor + UI layers)
        // ---------------------------------------------------------------------

        // Flat list of per-cut contaminant properties, in cut order.
        private string[] BuildCutContaminantProps()
        {
            // Each cut gets twelve entries, in the fixed order below, each named "Cut <name>
            // <suffix>". GetPropertyValue and GetPropertyUnit parse the same suffixes back.
            // Example: a cut named Naphtha yields "Cut Naphtha Sulfur (wt%)" through "Cut Naphtha
            // Avg NBP".
            var props = new List<string>();
            // A null Config or a null cut list gives an empty array.
            int n = Config?.Cuts?.Count ?? 0;
            for (int i = 0; i < n; i++)
            {
                string cutName = Config.Cuts[i].Name;
                props.Add("Cut " + cutName + " Sulfur (wt%)");
                props.Add("Cut " + cutName + " Nitrogen (wt%)");
                props.Add("Cut " + cutName + " MercaptanS (wt%)");
                props.Add("Cut " + cutName + " Ni (ppm)");
                props.Add("Cut " + cutName + " V (ppm)");
                props.Add("Cut " + cutName + " Fe (ppm)");
                props.Add("Cut " + cutName + " Na (ppm)");
                props.Add("Cut " + cutName + " CCR (wt%)");
                props.Add("Cut " + cutName + " Asphaltenes (wt%)");
                props.Add("Cut " + cutName + " TAN (mgKOH/g)");
                props.Add("Cut " + cutName + " Mass Flow");
                props.Add("Cut " + cutName + " Avg NBP");
            }
            return props.ToArray();
        }

        /// <summary>
        /// Writable property names. GetPropertyValue reads all four, while SetPropertyValue handles
        /// the first three and passes "Number of Cuts" on to the base class.
        /// </summary>
        private static readonly string[] _inputProps = new[]
        {
            "Overlap (K)",
            "Top Pressure",
            "Bottom Pressure",
            "Number of Cuts",
        };

        /// <summary>
        /// Read-only feed-level names. Each is read from Results and reports 0 before a solve.
        /// </summary>
        private static readonly string[] _outputProps = new[]
        {
            "Feed Molar Flow",
            "Feed Mass Flow",
            "Feed Temperature",
            "Feed Pressure",
            "Pseudocomponents In Feed",
            "Energy Balance Deviation",
        };

        public override string[] GetProperties(PropertyType proptype)
        {
            string[] baseProps = base.GetProperties(proptype);
            // Per-cut names are rebuilt from Config.Cuts on every call, so they follow renamed,
            // added or removed cuts at once.
            string[] perCut = BuildCutContaminantProps();
            switch (proptype)
            {
                case PropertyType.RO:
                    // RO lists feed outputs followed by per-cut outputs; WR lists only the inputs;
                    // any other type lists inputs, outputs, per-cut entries and then the base
                    // class properties.
                    return _outputProps.Concat(perCut).ToArray();
                case PropertyType.WR:
                    return _inputProps;
                default:
                    return _inputProps.Concat(_outputProps).Concat(perCut).Concat(baseProps).ToArray();
            }
        }

        /// <summary>
        /// Parses a property name of form "Cut &lt;name&gt; &lt;suffix&gt;" against the
        /// current results, returning (cutOutput, suffix). Returns (null, null) when the
        /// prop isn't a per-cut property or there are no results yet.
        /// </summary>
        private (ShortcutCDUCutResult Cut, string Suffix) TryParseCutProp(string prop)
        {
            // Per-cut names are matched against the cut names stored in Results at the last solve.
            // A cut renamed since then matches nothing, and the caller falls through to the base
            // class.
            if (Results == null || !prop.StartsWith("Cut "))
                return (null, null);
            string rest = prop.Substring(4);
            foreach (var cr in Results.Cuts)
            {
                // The first cut, in result order, whose name plus a space prefixes the rest wins.
                // Example: "Cut Diesel Mass Flow" with a cut named Diesel yields the suffix "Mass
                // Flow".
                if (rest.StartsWith(cr.Name + " "))
                    return (cr, rest.Substring(cr.Name.Length + 1));
            }
            return (null, null);
        }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            // The cast expects a Units instance; any other IUnitsOfMeasure throws
            // InvalidCastException.
            var u = (Units)su;
            var r = Results;

            switch (prop)
            {
                case "Overlap (K)": return Config.OverlapK;
                case "Top Pressure": return Converter.ConvertFromSI(u.pressure, Config.TopPressure);
                case "Bottom Pressure": return Converter.ConvertFromSI(u.pressure, Config.BottomPressure);
                case "Number of Cuts": return Config.Cuts?.Count ?? 0;
                // Before a solve, the feed outputs return 0.0 and the pseudocomponent count
                // returns 0 rather than throwing.
                case "Feed Molar Flow": return r != null ? Converter.ConvertFromSI(u.molarflow, r.FeedMolarFlow) : 0.0;
                case "Feed Mass Flow": return r != null ? Converter.ConvertFromSI(u.massflow, r.FeedMassFlow) : 0.0;
                case "Feed Temperature": return r != null ? Converter.ConvertFromSI(u.temperature, r.FeedTemperature) : 0.0;
                case "Feed Pressure": return r != null ? Converter.ConvertFromSI(u.pressure, r.FeedPressure) : 0.0;
                case "Pseudocomponents In Feed": return r?.PseudocomponentCount ?? 0;
                case "Energy Balance Deviation": return r != null ? Converter.ConvertFromSI(u.heatflow, r.EnergyBalanceDeviation) : 0.0;
            }

            // Per-cut output: "Cut <name> <suffix>".
            var (cut, suffix) = TryParseCutProp(prop);
            if (cut != null)
            {
                switch (suffix)
                {
                    // Contaminant values are returned as stored, without unit conversion; only
                    // mass flow and average NBP are converted.
                    case "Sulfur (wt%)": return cut.Contaminants.SulfurWtPct;
                    case "Nitrogen (wt%)": return cut.Contaminants.NitrogenWtPct;
                    case "MercaptanS (wt%)": return cut.Contaminants.MercaptanSulfurWtPct;
                    case "Ni (ppm)": return cut.Contaminants.NiPpm;
                    case "V (ppm)": return cut.Contaminants.VPpm;
                    case "Fe (ppm)": return cut.Contaminants.FePpm;
                    case "Na (ppm)": return cut.Contaminants.NaPpm;
                    case "CCR (wt%)": return cut.Contaminants.CCRWtPct;
                    case "Asphaltenes (wt%)": return cut.Contaminants.AsphaltenesWtPct;
                    case "TAN (mgKOH/g)": return cut.Contaminants.TAN;
                    case "Mass Flow": return Converter.ConvertFromSI(u.massflow, cut.MassFlow);
                    case "Avg NBP": return Converter.ConvertFromSI(u.temperature, cut.AverageNBP);
                }
            }

            // Anything not matched above, including per-cut names with an unknown suffix, goes to
            // the base class.
            return base.GetPropertyValue(prop, su);
        }

        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            switch (prop)
            {
                // Overlap is reported in K in every unit system, matching GetPropertyValue, which
                // returns it unconverted.
                case "Overlap (K)": return "K";
                case "Top Pressure":
                case "Bottom Pressure":
                case "Feed Pressure": return u.pressure;
                case "Feed Molar Flow": return u.molarflow;
                case "Feed Mass Flow": return u.massflow;
                case "Feed Temperature": return u.temperature;
                case "Energy Balance Deviation": return u.heatflow;
            }

            // Per-cut output: report the unit for the per-cut property.
            var (cut, suffix) = TryParseCutProp(prop);
            if (cut != null)
            {
                switch (suffix)
                {
                    // Contaminant units are fixed strings; only mass flow and average NBP follow
                    // the selected unit system.
                    case "Sulfur (wt%)":
                    case "Nitrogen (wt%)":
                    case "MercaptanS (wt%)":
                    case "CCR (wt%)":
                    case "Asphaltenes (wt%)":
                        return "wt%";
                    case "Ni (ppm)":
                    case "Fe (ppm)":
                    case "Na (ppm)":
                    case "V (ppm)":
                        return "ppm wt";
                    case "TAN (mgKOH/g)": return "mgKOH/g";
                    case "Mass Flow": return u.massflow;
                    case "Avg NBP": return u.temperature;
                }
            }

            return base.GetPropertyUnit(prop, su);
        }

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            // A double is used as is. A string is parsed with the current culture and leaves 0
            // when parsing fails, and any other type gives 0.
            double val = 0.0;
            if (propval is double d) val = d;
            else if (propval is string s) double.TryParse(s, out val);

            switch (prop)
            {
                case "Overlap (K)":
                    // Overlap is stored in K without conversion, while the pressures are converted
                    // from the given unit to SI.
                    Config.OverlapK = val;
                    return true;
                case "Top Pressure":
                    Config.TopPressure = Converter.ConvertToSI(u.pressure, val);
                    return true;
                case "Bottom Pressure":
                    Config.BottomPressure = Converter.ConvertToSI(u.pressure, val);
                    return true;
            }

            // Unrecognized names go to the base class, and its return value is passed back.
            return base.SetPropertyValue(prop, propval, su);
        }

        // ---------------------------------------------------------------------
        // Connectors and rendering
        // ---------------------------------------------------------------------

        public void CreateConnectors()
        {
            // Connector geometry comes from the graphic object's current position and size, so
            // calling this again after a move or resize repositions every connector.
            float refWidth = this.GraphicObject.Width;
            float refHeight = this.GraphicObject.Height;
            float gx = this.GraphicObject.X;
            float gy = this.GraphicObject.Y;
            // Without a configuration or cut list, five outlets are laid out; an empty cut list
            // gives none.
            int nCuts = Config?.Cuts?.Count ?? 5;

            // The feed connector is created once. After that, the existing connector object is
            // only moved and renamed.
            if (this.GraphicObject.InputConnectors.Count == 0)
            {
                this.GraphicObject.InputConnectors.Add(new ConnectionPoint()
                {
                    Position = new Point(gx, gy + 0.5f * refHeight),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Crude Feed"
                });
            }
            else
            {
                this.GraphicObject.InputConnectors[0].Position = new Point(gx, gy + 0.5f * refHeight);
                this.GraphicObject.InputConnectors[0].ConnectorName = "Crude Feed";
            }

            // Add output connectors first if needed.
            while (this.GraphicObject.OutputConnectors.Count < nCuts)
            {
                // Outlets are added or removed at the end of the list until their count equals the
                // cut count, so connector i stays paired with cut i and with outlet stream index i
                // in Calculate.
                this.GraphicObject.OutputConnectors.Add(new ConnectionPoint()
                {
                    Type = ConType.ConOut,
                    Direction = ConDir.Right
                });
            }
            // Remove surplus.
            while (this.GraphicObject.OutputConnectors.Count > nCuts)
            {
                this.GraphicObject.OutputConnectors.RemoveAt(this.GraphicObject.OutputConnectors.Count - 1);
            }
            // Position evenly spaced on the right edge, one per cut.
            for (int i = 0; i < nCuts; i++)
            {
                // Connector i sits at fraction (i + 0.5) / nCuts of the height, from the top.
                // Example: four cuts give 0.125, 0.375, 0.625 and 0.875, so the lightest cut is at
                // the top.
                float y = (i + 0.5f) / nCuts;
                this.GraphicObject.OutputConnectors[i].Position = new Point(gx + refWidth, gy + y * refHeight);
                // When a cut list exists, the cut's name is used even if it is empty; the numbered
                // label appears only when there is no cut list.
                this.GraphicObject.OutputConnectors[i].ConnectorName = Config?.Cuts?[i].Name ?? ("Cut " + (i + 1));
            }

            // No energy connector — adiabatic.
            this.GraphicObject.EnergyConnector.Active = false;
        }

        public void Draw(object g)
        {
            // DrawMode 2 draws the embedded bitmap, DrawMode 1 draws the vector icon in silhouette
            // mode, and any other value draws the plain vector icon.
            SKCanvas canvas = (SKCanvas)g;

            if (this.GraphicObject.DrawMode == 2)
            {
                if (_image == null)
                {
                    try
                    {
                        // The bitmap reaches SkiaSharp by saving it as a PNG to a temp file and
                        // decoding that file. Any exception is swallowed and leaves _image null.
                        var bmp = Properties.Resources.shortcut_cdu;
                        if (bmp != null)
                        {
                            _imagePath = System.IO.Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var fs = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open))
                            using (var skBitmap = SkiaSharp.SKBitmap.Decode(fs))
                                _image = SKImage.FromBitmap(skBitmap);
                        }
                    }
                    catch { }
                    // Without an image, the vector icon is drawn and the method returns. _image
                    // stays null, so the load is tried again on the next draw.
                    if (_image == null)
                    {
                        DrawTowerIcon(canvas, this.GraphicObject.X, this.GraphicObject.Y,
                            this.GraphicObject.Width, this.GraphicObject.Height);
                        return;
                    }
                }

                // This runs on every draw in this mode. After the first removal File.Exists is
                // false and nothing more happens, and any error is ignored.
                try { if (System.IO.File.Exists(_imagePath)) System.IO.File.Delete(_imagePath); } catch { }

                using (var paint = new SKPaint()
                {
                    IsAntialias = WELNOLIO.GlobalSettings.Settings.DrawingAntiAlias,
                    FilterQuality = SKFilterQuality.High
                })
                {
                    // The image is stretched to fill the graphic object's rectangle.
                    canvas.DrawImage(_image,
                        new SKRect(this.GraphicObject.X, this.GraphicObject.Y,
                            this.GraphicObject.X + this.GraphicObject.Width,
                            this.GraphicObject.Y + this.GraphicObject.Height),
                        paint);
                }
            }
            else if (this.GraphicObject.DrawMode == 1)
            {
                // SilhouetteMode is a static flag on IconDrawing. The finally block resets it even
                // if drawing throws, so objects drawn later are not left in silhouette.
                IconDrawing.SilhouetteMode = true;
                try
                {
                    DrawTowerIcon(canvas, this.GraphicObject.X, this.GraphicObject.Y,
                        this.GraphicObject.Width, this.GraphicObject.Height);
                }
                finally
                {
                    IconDrawing.SilhouetteMode = false;
                }
            }
            else
            {
                DrawTowerIcon(canvas, this.GraphicObject.X, this.GraphicObject.Y,
                    this.GraphicObject.Width, this.GraphicObject.Height);
            }
        }

        /// <summary>
        /// Draws a column of fixed proportions scaled to w by h: a thin overhead line, a shell with
        /// heads, three side draws, a residue drum and six tray lines. For w = h = 64 the values
        /// are pad 3.2, cyTop 5.76, cyBot 58.24, cap 3.2 and colW 14.08.
        /// </summary>
        private static void DrawTowerIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            var fillBody = new SKColor(0x46, 0x6E, 0x96);
            var outline = new SKColor(0x1E, 0x32, 0x50);
            float pad = w * 0.05f;

            // Vertical column body — tall, thin.
            float cx = x + w * 0.5f;
            float cyTop = y + pad + h * 0.04f;
            float cyBot = y + h - pad - h * 0.04f;
            // colW is half the shell width, so the shell spans cx - colW to cx + colW, which is
            // 44% of w.
            float colW = w * 0.22f;
            float cap = h * 0.05f;

            // Overhead line above the column.
            var colRect = new SKRect(cx - w * 0.04f, y + pad * 0.4f, cx + w * 0.04f, cyTop);
            IconDrawing.DrawVesselRect(canvas, colRect, fillBody, outline);

            // Three side draws on the right of the column body.
            for (int i = 0; i < 3; i++)
            {
                // Side draws sit at 25%, 50% and 75% of the straight shell between the heads. With
                // w = h = 64 the first one is at 5.76 + 3.2 + 46.08 × 0.25 = 20.48.
                float ry = cyTop + cap + (cyBot - cyTop - 2 * cap) * (0.25f + i * 0.25f);
                var railRect = new SKRect(cx + colW, ry - h * 0.025f, cx + colW + w * 0.08f, ry + h * 0.025f);
                IconDrawing.DrawVesselRect(canvas, railRect, fillBody, outline);
            }

            // Bottom residue drum.
            var baseRect = new SKRect(cx + colW * 0.3f, cyBot - h * 0.02f,
                cx + colW + w * 0.14f, cyBot + h * 0.12f);
            // The drum is clamped to stay inside the object box. With h = 64 its bottom would be
            // 58.24 + 7.68 = 65.92, past the limit of 64 - 1.28 = 62.72, so it is set to 62.72.
            if (baseRect.Bottom > y + h - pad * 0.4f) baseRect.Bottom = y + h - pad * 0.4f;
            IconDrawing.DrawOvalShadow(canvas, baseRect, outline, w, h);
            IconDrawing.DrawVesselOval(canvas, baseRect, fillBody, outline);

            // Column shell with elliptical heads at top and bottom.
            var drumRect = new SKRect(cx - colW, cyTop + cap, cx + colW, cyBot - cap);
            // Drawing order matters: the shadow goes first, then both heads, then the body
            // rectangle over them, so only the outer halves of the heads show.
            IconDrawing.DrawRoundRectShadow(canvas, drumRect, 3, 3, outline, w, h);
            var dUp = new SKRect(cx - colW, cyTop, cx + colW, cyTop + 2 * cap);
            IconDrawing.DrawVesselOval(canvas, dUp, fillBody, outline);
            var dDown = new SKRect(cx - colW, cyBot - 2 * cap, cx + colW, cyBot);
            IconDrawing.DrawVesselOval(canvas, dDown, fillBody, outline);
            IconDrawing.DrawVesselRect(canvas, drumRect, fillBody, outline);

            // Tray-line marks on the column body.
            using (var tray = new SKPaint
            {
                Color = outline.WithAlpha(0xC8),
                Style = SKPaintStyle.Stroke,
                StrokeWidth = 1f,
                IsAntialias = true
            })
            {
                // Six lines are spaced evenly between the heads and inset 3 units from the shell
                // walls. With w = h = 64 they lie between t0 = 11.96 and t1 = 52.04.
                int nTrays = 6;
                float t0 = cyTop + cap + 3;
                float t1 = cyBot - cap - 3;
                for (int i = 0; i < nTrays; i++)
                {
                    float ty = t0 + (t1 - t0) * (i + 0.5f) / nTrays;
                    canvas.DrawLine(cx - colW + 3, ty, cx + colW - 3, ty, tray);
                }
            }
        }

        public override object GetIconBitmap()
        {
            // Renders the vector icon onto a transparent 64 by 64 bitmap, then converts it to a
            // desktop bitmap with the SkiaSharp desktop extensions.
            var info = new SKImageInfo(64, 64);
            var surface = new SKBitmap(info);
            using (var canvas = new SKCanvas(surface))
            {
                canvas.Clear(SKColors.Transparent);
                DrawTowerIcon(canvas, 0, 0, 64, 64);
                return SkiaSharp.Views.Desktop.Extensions.ToBitmap(SKImage.FromBitmap(surface));
            }
        }

        public override byte[] GetIconBitmapBytes()
        {
            // Draws the same icon as GetIconBitmap but encodes it to PNG bytes at quality 100,
            // disposing every Skia object after use.
            var info = new SKImageInfo(64, 64);
            using (var surface = new SKBitmap(info))
            using (var canvas = new SKCanvas(surface))
            {
                canvas.Clear(SKColors.Transparent);
                DrawTowerIcon(canvas, 0, 0, 64, 64);
                using (var image = SKImage.FromBitmap(surface))
                using (var data = image.Encode(SKEncodedImageFormat.Png, 100))
                    return data.ToArray();
            }
        }

        // ---------------------------------------------------------------------
        // Editor (DisplayEditForm / UpdateEditForm / CloneJSON / CloneXML)
        // ---------------------------------------------------------------------

        public override void DisplayEditForm()
        {
            // A new editor is created only when none exists or the old one was disposed; otherwise
            // the open one is activated.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorShortcutCDU() { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                this.FlowSheet.DisplayForm(_editorForm);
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
                // The refresh is marshalled to the editor's UI thread when this is called from
                // another thread.
                if (_editorForm.InvokeRequired)
                {
                    _editorForm.UIThreadInvoke(new Action(() => { _editorForm.UpdateInfo(); }));
                }
                else
                {
                    _editorForm.UpdateInfo();
                }
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // Resetting the field to null makes the next DisplayEditForm create a new window.
                _editorForm.Close();
                _editorForm = null;
            }
        }

        public bool IsRefining { get; } = true;

        /// <summary>
        /// Shared by the editor forms, Calculate, DeCalculate, CreateConnectors and the property
        /// lists. Unlike Results, it carries no JSON or XML ignore attribute.
        /// </summary>
        public ShortcutCDUConfiguration Config { get; set; } = new ShortcutCDUConfiguration();

        public void PopulateEditorPanel(object ctner)
        {
            // The container must be an Eto DynamicLayout. The unit system and number format are
            // captured now and used by every form the buttons open later.
            var layout = (DynamicLayout)ctner;
            var su = this.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            var nf = this.FlowSheet.FlowsheetOptions.NumberFormat;

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Shortcut CDU Configuration");

            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(layout, "Column Pressures & Overlap...", null, (btn, ev) =>
            {
                ShowColumnForm(nf, su);
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(layout, "Cut Definitions...", null, (btn, ev) =>
            {
                ShowCutsForm(nf, su);
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(layout, "View Results...", null, (btn, ev) =>
            {
                ShowResultsForm(nf, su);
            });
        }

        private void CallSolverIfNeeded()
        {
            // An edit starts a flowsheet calculation only when the global setting asks for it;
            // otherwise new values wait for the next solve.
            if (WELNOLIO.GlobalSettings.Settings.CallSolverOnEditorPropertyChanged == true)
                this.FlowSheet.RequestCalculation(null, false);
        }

        private void ShowColumnForm(string nf, Interfaces.IUnitsOfMeasure su)
        {
            var layout = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Column Pressure Profile");

            // Each text box shows the stored SI value converted to the display unit. On a valid
            // expression it stores the value back in SI; invalid text is ignored and the old value
            // is kept.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(layout, nf,
                "Top Pressure (" + su.pressure + ")",
                ((Double)Config.TopPressure).ConvertFromSI(su.pressure),
                (tb, ev) => {
                    if (((TextBox)tb).Text.IsValidDoubleExpression())
                    {
                        Config.TopPressure = ((TextBox)tb).Text.ParseExpressionToDouble().ConvertToSI(su.pressure);
                        CallSolverIfNeeded();
                    }
                }, null);

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(layout, nf,
                "Bottom Pressure (" + su.pressure + ")",
                ((Double)Config.BottomPressure).ConvertFromSI(su.pressure),
                (tb, ev) => {
                    if (((TextBox)tb).Text.IsValidDoubleExpression())
                    {
                        Config.BottomPressure = ((TextBox)tb).Text.ParseExpressionToDouble().ConvertToSI(su.pressure);
                        CallSolverIfNeeded();
                    }
                }, null);

            // The overlap width is shown and stored in K without unit conversion.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(layout, nf,
                "TBP Overlap Width (K)", ((Double)Config.OverlapK),
                (tb, ev) => {
                    if (((TextBox)tb).Text.IsValidDoubleExpression())
                    {
                        Config.OverlapK = ((TextBox)tb).Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                }, null);

            // The form is shown modelessly, so edits apply while it stays open.
            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Column Pressures & Overlap", 520, 260, layout).Show();
        }

        private void ShowCutsForm(string nf, Interfaces.IUnitsOfMeasure su)
        {
            var layout = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(layout,
                "Cuts are ordered light → heavy. Each cut's UpperTBP (K) is its upper cut-point; the heaviest cut (residue) ignores its UpperTBP.",
                false);

            // A null or empty cut list shows a placeholder. This form only edits existing cuts and
            // cannot add or remove any.
            if (Config.Cuts == null || Config.Cuts.Count == 0)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(layout, "(no cuts defined)", false);
            }
            else
            {
                for (int i = 0; i < Config.Cuts.Count; i++)
                {
                    // cut is declared inside the loop, so each handler below captures its own cut
                    // rather than the last one.
                    var cut = Config.Cuts[i];
                    // The heading text is fixed when the form is built and does not change when
                    // the name is edited.
                    WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, $"Cut {i + 1}: {cut.Name}");

                    WELNOLIO.UI.Shared.Common.CreateAndAddStringEditorRow(layout,
                        "Name", cut.Name,
                        (tb, ev) => { cut.Name = ((TextBox)tb).Text; CallSolverIfNeeded(); }, null);

                    WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(layout, nf,
                        "Upper TBP (" + su.temperature + ")",
                        ((Double)cut.UpperTBP).ConvertFromSI(su.temperature),
                        (tb, ev) => {
                            if (((TextBox)tb).Text.IsValidDoubleExpression())
                            {
                                // Edited boundaries are not checked for ascending order here;
                                // Calculate rejects a non-ascending list the next time it runs.
                                cut.UpperTBP = ((TextBox)tb).Text.ParseExpressionToDouble().ConvertToSI(su.temperature);
                                CallSolverIfNeeded();
                            }
                        }, null);

                    WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(layout, nf,
                        "Outlet Pressure (" + su.pressure + ")",
                        ((Double)cut.OutletPressure).ConvertFromSI(su.pressure),
                        (tb, ev) => {
                            if (((TextBox)tb).Text.IsValidDoubleExpression())
                            {
                                cut.OutletPressure = ((TextBox)tb).Text.ParseExpressionToDouble().ConvertToSI(su.pressure);
                                CallSolverIfNeeded();
                            }
                        }, null);

                    // Calculate uses the estimate only when the stored SI value is 0 or below.
                    // With a Celsius display unit, entering 0 stores 273.15 K, which is then used
                    // as a set temperature.
                    WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(layout, nf,
                        "Outlet Temperature (" + su.temperature + ", 0 = flash)",
                        ((Double)cut.OutletTemperature).ConvertFromSI(su.temperature),
                        (tb, ev) => {
                            if (((TextBox)tb).Text.IsValidDoubleExpression())
                            {
                                cut.OutletTemperature = ((TextBox)tb).Text.ParseExpressionToDouble().ConvertToSI(su.temperature);
                                CallSolverIfNeeded();
                            }
                        }, null);
                }
            }

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Cut Definitions", 560, 640, layout).Show();
        }

        private void ShowResultsForm(string nf, Interfaces.IUnitsOfMeasure su)
        {
            var layout = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            // Results is read once into a local, so the whole form shows a single solve. A form
            // opened before any solve keeps showing the placeholder.
            var results = Results;

            if (results == null)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(layout, "No results available. Run the flowsheet first.",
                    false);
            }
            else
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, "Feed");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Mass flow:",
                    $"{results.FeedMassFlow.ConvertFromSI(su.massflow):F4} {su.massflow}");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Molar flow:",
                    $"{results.FeedMolarFlow.ConvertFromSI(su.molarflow):F4} {su.molarflow}");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Temperature:",
                    $"{results.FeedTemperature.ConvertFromSI(su.temperature):F2} {su.temperature}");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Pressure:",
                    $"{results.FeedPressure.ConvertFromSI(su.pressure):F2} {su.pressure}");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Pseudocomponents:",
                    $"{results.PseudocomponentCount}");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Real compounds:",
                    $"{results.RealCompoundCount}");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Energy balance deviation:",
                    $"{results.EnergyBalanceDeviation.ConvertFromSI(su.heatflow):F2} {su.heatflow}");

                // Each per-cut block lists flows, conditions, average NBP, and only sulfur and
                // nitrogen among the contaminants; the others are available through the per-cut
                // properties.
                if (results.Cuts != null)
                {
                    foreach (var cr in results.Cuts)
                    {
                        WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(layout, cr.Name);
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Mass flow:",
                            $"{cr.MassFlow.ConvertFromSI(su.massflow):F4} {su.massflow}");
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Molar flow:",
                            $"{cr.MolarFlow.ConvertFromSI(su.molarflow):F4} {su.molarflow}");
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Volume flow:",
                            $"{cr.VolumeFlow.ConvertFromSI(su.volumetricFlow):F4} {su.volumetricFlow}");
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Temperature:",
                            $"{cr.Temperature.ConvertFromSI(su.temperature):F2} {su.temperature}");
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Pressure:",
                            $"{cr.Pressure.ConvertFromSI(su.pressure):F2} {su.pressure}");
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "Average NBP:",
                            $"{cr.AverageNBP.ConvertFromSI(su.temperature):F2} {su.temperature}");
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "S (wt%):",
                            $"{cr.Contaminants.SulfurWtPct:F4}");
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(layout, "N (wt%):",
                            $"{cr.Contaminants.NitrogenWtPct:F4}");
                    }
                }
            }

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Shortcut CDU Results", 560, 640, layout).Show();
        }

        /// <summary>
        /// Round-trips through JSON. Results carries JsonIgnore and is not copied, so the clone
        /// starts unsolved.
        /// </summary>
        // Replace: the new object's five default cuts would otherwise stay in front of the copied ones.
        public override object CloneJSON()
            => JsonConvert.DeserializeObject<ShortcutCDUUnitOperation>(JsonConvert.SerializeObject(this),
                new JsonSerializerSettings { ObjectCreationHandling = ObjectCreationHandling.Replace });

        public override object CloneXML()
        {
            // Round-trips through SaveData and LoadData, so it throws wherever saving throws, and
            // the clone starts from the saved elements rather than from this object's cached image
            // or editor.
            var myclone = new ShortcutCDUUnitOperation();
            myclone.LoadData(this.SaveData());
            return myclone;
        }
    }
}
