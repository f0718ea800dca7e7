/*
 * Models a shortcut hydrocracker on a flowsheet. Calculate reads one feed stream and turns a
 * clamped target conversion and a base yield slate into mass splits for five products. It adds
 * consumed hydrogen to the four lighter cuts and converts a set share of feed sulfur and nitrogen
 * into reported H2S and NH3. The lighter cuts are written as single surrogate compounds, and the
 * unconverted oil is written as a scaled copy of the feed. Config holds every tunable input: the
 * editor forms and SetPropertyValue write it and Calculate reads it. Results keeps the last
 * completed run for GetPropertyValue and the results form, and the remaining members handle
 * connectors, drawing, persistence and cloning.
 */
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.Extras;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.Refining.HCR.Editor;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.UnitOperations.Streams;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.XMLSerializer;
using Eto.Forms;
using Newtonsoft.Json;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;

namespace WELNOLIO.UnitOperations.Refining.HCR
{
    /// <summary>
    /// Acts both as a flowsheet unit operation through the base class and as a pluggable external
    /// operation through IExternalUnitOperation. Its state is Config plus the cached Results, image
    /// and editor window.
    /// </summary>
    public class HCRUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Path of the temporary PNG that Draw writes the embedded bitmap to before decoding it.
        /// Draw deletes the file again on each image-mode draw, so the field may name a file that
        /// no longer exists.
        /// </summary>
        private string _imagePath = "";

        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Reactors;

        /// <summary>
        /// Explicit interface members forward to the display overrides, so both paths report the
        /// same text.
        /// </summary>
        string IExternalUnitOperation.Name => GetDisplayName();
        string IExternalUnitOperation.Description => GetDisplayDescription();
        public string Prefix => "HCR-";
        public bool IsRefining { get; } = true;

        public override bool MobileCompatible => false;

        /// <summary>
        /// Atomic and molecular weights in kg/mol. Calculate divides a mass by the element weight
        /// to get moles and multiplies by the product weight to get mass again.
        /// </summary>
        private const double MW_S = 0.032065;
        private const double MW_N = 0.014007;
        private const double MW_H2S = 0.034081;
        private const double MW_NH3 = 0.017031;

        /// <summary>
        /// Single owner of all user inputs. It is saved through the XML serializer in SaveData and
        /// read fresh by every Calculate call.
        /// </summary>
        public HCRConfiguration Config { get; set; } = new HCRConfiguration();

        /// <summary>
        /// Decoded icon for image draw mode, built lazily by Draw. It is excluded from
        /// serialization, so a loaded or cloned object rebuilds it on first draw.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        private SKImage _image;
        /// <summary>
        /// Kept as a field so DisplayEditForm can reuse an open window instead of opening a second
        /// one.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        public FormEditorHCR _editorForm;

        /// <summary>
        /// Order defines the outlet index used throughout: 0 to 3 are the surrogate-based lighter
        /// cuts and 4 is the unconverted oil. Calculate, CreateConnectors and the connector names
        /// all rely on this order.
        /// </summary>
        private static readonly string[] _outletNames = new[] { "Light Ends", "Naphtha", "Kerosene", "Diesel", "UCO" };

        /// <summary>
        /// These strings must match the case labels in GetPropertyValue, GetPropertyUnit and
        /// SetPropertyValue exactly, or the property falls through to the base class.
        /// </summary>
        private static readonly string[] _inputProps = new[]
        {
            "Reactor Temperature", "Reactor Pressure", "LHSV", "Target Conversion",
            "H2 Consumption (kg/kg feed)", "S Removal Fraction", "N Removal Fraction"
        };

        /// <summary>
        /// Read-only result names. Their values come from Results and read as 0 until a run has
        /// finished.
        /// </summary>
        private static readonly string[] _outputProps = new[]
        {
            "Feed Mass Flow", "Conversion",
            "Light Ends Yield", "Naphtha Yield", "Kerosene Yield", "Diesel Yield", "UCO Yield",
            "H2 Consumption", "H2S Produced", "NH3 Produced", "Reactor Duty",
            "Feed xP", "Feed xN", "Feed xA"
        };

        public override string GetDisplayName() { return "Hydrocracker (Shortcut)"; }
        public override string GetDisplayDescription() { return "Shortcut Hydrocracker"; }
        /// <summary>
        /// The setter discards its value, so the description always comes from
        /// GetDisplayDescription.
        /// </summary>
        public override string ComponentDescription { get { return GetDisplayDescription(); } set { } }

        public override double GetPreferredGraphicObjectWidth() { return 80; }
        public override double GetPreferredGraphicObjectHeight() { return 120; }

        /// <summary>
        /// Replaced as a whole at the end of a successful Calculate and set to null by DeCalculate.
        /// It is excluded from both serializers, so saved or cloned objects start with no results.
        /// </summary>
        [XmlIgnore]
        [JsonIgnore]
        public HCRResults Results { get; private set; }

        /// <summary>
        /// Runs the whole model in a fixed order: validate connections, read the feed, derive
        /// yields, add hydrogen, split sulfur and nitrogen, check surrogates, write the outlets,
        /// set the duty, then publish Results. Every exception is thrown before the first outlet is
        /// written, so a failed run leaves outlets and Results as they were.
        /// </summary>
        public override void Calculate(object args = null)
        {
            var feed = this.GetInletMaterialStream(0);
            if (feed == null) throw new InvalidOperationException("Feed inlet stream not connected.");

            // All five outlets must be connected, because the mass split always assigns mass to
            // each of them.
            var outlets = new MaterialStream[5];
            for (int i = 0; i < 5; i++)
            {
                outlets[i] = this.GetOutletMaterialStream(i);
                if (outlets[i] == null) throw new InvalidOperationException(string.Format("Outlet {0} ({1}) not connected.", i, _outletNames[i]));
            }

            double feedMolar = feed.GetMolarFlow();
            // Reads feed mass from phase 0 and treats a missing value as 0. Zero mass still passes
            // the molar-flow check and gives zero product masses.
            double feedMass = feed.Phases[0].Properties.massflow.GetValueOrDefault(0.0);
            double T_in = feed.GetTemperature();
            double P_in = feed.GetPressure();
            if (feedMolar <= 0) throw new InvalidOperationException("Feed molar flow must be positive.");

            // The compound order from the phase-0 dictionary keys is taken to match the index
            // order of GetOverallComposition, since z[i] is paired with compounds[i].
            var compounds = feed.Phases[0].Compounds.Keys.ToList();
            double[] z = feed.GetOverallComposition();
            var compDict = new Dictionary<string, ICompound>();
            var compMolar = new Dictionary<string, double>();
            for (int i = 0; i < compounds.Count; i++)
            {
                compDict[compounds[i]] = feed.Phases[0].Compounds[compounds[i]];
                compMolar[compounds[i]] = z[i] * feedMolar;
            }

            // Only the SulfurWtPct and NitrogenWtPct fields of this aggregate are used below, as
            // feed weight percents. The whole object is stored in Results.Inlet.
            var inletCont = ContaminantAggregator.Aggregate(compMolar, compDict);

            // Aggregate feed PNA
            var feedPNA = FeedPNAAggregator.Aggregate(compMolar, compDict);

            // Conversion is held to 0.05 to 0.99, both before and after the PNA adjustment. This
            // keeps UCO above 0 and keeps the lighter cuts from vanishing.
            double convRaw = Math.Max(0.05, Math.Min(0.99, Config.TargetConversion));

            // PNA-aware severity adjustment
            if (Config.UseFeedPNA && feedPNA.Available)
            {
                // The conversion scales linearly with the paraffin deviation from the reference.
                // For example, xP 0.50 against a reference of 0.40 with factor 0.5 gives 0.8 ×
                // 1.05 = 0.84.
                double dXP = feedPNA.xP - Config.RefParaffinMassFrac;
                convRaw = Math.Max(0.05, Math.Min(0.99, convRaw * (1.0 + Config.ConversionPNAFactor * dXP)));
            }

            double lightBase = Config.BaseLightEnds;
            double natBase = Config.BaseNaphtha;
            double kBase = Config.BaseKerosene;
            double dBase = Config.BaseDiesel;
            double ucoBase = Config.BaseUCO;
            
            // ucoR is the base share of the lighter cuts. If the base UCO yield is 1 or more, it
            // falls back to 0.75 so the gain below stays finite.
            double ucoR = 1.0 - ucoBase;
            if (ucoR <= 0) ucoR = 0.75;
   
            // Scales the lighter cuts together so their sum becomes convRaw when the base slate
            // sums to 1.
            double lightGain = convRaw / ucoR;
            // Worked example with base yields 0.05/0.15/0.20/0.30/0.30 and convRaw 0.8: ucoR =
            // 0.70, lightGain = 1.1429 and ucoRetainedFrac = 0.6667. That gives
            // 0.0571/0.1714/0.2286/0.3429/0.2000, which sums to 1. The four lighter cuts keep
            // their base ratios to each other. A base UCO yield of 0 gives the UCO share
            // 1 - convRaw, the value the product tends to.
            double ucoRetainedFrac = (1.0 - convRaw) / (1.0 - ucoR);
   
            // With a non-zero base UCO, ucoBase × ucoRetainedFrac reduces to 1 − convRaw in the
            // normal case, so each branch gives the UCO share 1 − convRaw.
            double[] products = new[] {
                lightBase * lightGain,
                natBase * lightGain,
                kBase * lightGain,
                dBase * lightGain,
                ucoBase != 0 ? ucoBase * ucoRetainedFrac : 1.0 - convRaw
            };

            // Normalising makes the five shares sum to 1 even when the base yields do not. For
            // example, bases 0.1/0.1/0.1/0.1/0.3 with convRaw 0.8 give raw shares 0.1143 ×4 and
            // 0.2000, which sum to 0.6571. After normalising, UCO is 0.3043.
            double sumNorm = products.Sum();
            if (sumNorm > 0) for (int i = 0; i < 5; i++) products[i] /= sumNorm;

            // Conversion is taken after normalising, so it can differ from the target. In the
            // example above it is 0.6957, not 0.8.
            double conversion = 1.0 - products[4];

            // PNA-aware H2 consumption
            double h2Spec = Config.H2ConsumptionPerKgFeed;
            if (Config.UseFeedPNA && feedPNA.Available)
            {
                // Raises hydrogen demand linearly with aromatic content above the reference, and
                // never lets it go below zero.
                double dXA = feedPNA.xA - Config.RefAromaticMassFrac;
                h2Spec = Math.Max(0.0, h2Spec * (1.0 + Config.H2AromaticFactor * dXA));
            }
            // Hydrogen mass flow in the same units as the feed mass flow, since h2Spec is kg per
            // kg feed.
            double h2Consumption = feedMass * h2Spec;

            double[] outMass = new double[5];
            // Added hydrogen is shared among the four lighter cuts in proportion to their yields,
            // so total outlet mass is feed mass plus hydrogen. If those four yields are all zero,
            // each cut gets a quarter instead.
            double fracSum = products[0] + products[1] + products[2] + products[3];
            for (int i = 0; i < 4; i++)
                outMass[i] = feedMass * products[i] + h2Consumption * (fracSum > 0 ? products[i] / fracSum : 0.25);
            // UCO receives no hydrogen, so its mass stays its feed share.
            outMass[4] = feedMass * products[4];

            // Mass flows of sulfur and nitrogen in the feed, from weight percent. For example, 100
            // kg/s at 2 wt% S gives 2 kg/s.
            double inS = feedMass * (inletCont.SulfurWtPct / 100.0);
            double inN = feedMass * (inletCont.NitrogenWtPct / 100.0);
            // Removal fractions are clamped to 0 to 1, so retained amounts are never negative.
            double sRem = Math.Max(0.0, Math.Min(1.0, Config.SulfurRemovalFraction));
            double nRem = Math.Max(0.0, Math.Min(1.0, Config.NitrogenRemovalFraction));
            double sRetained = inS * (1.0 - sRem);
            double nRetained = inN * (1.0 - nRem);
            // Removed element mass is turned into product mass through moles. For example, 1 kg/s
            // of S gives 1/0.032065 × 0.034081 ≈ 1.063 kg/s H2S, and 1 kg/s of N gives ≈ 1.216
            // kg/s NH3. These amounts appear only in Results; no outlet stream carries them.
            double h2s = inS * sRem / MW_S * MW_H2S;
            double nh3 = inN * nRem / MW_N * MW_NH3;

            double[] sFracs = { Config.SFracLightEnds, Config.SFracNaphtha, Config.SFracKerosene, Config.SFracDiesel, Config.SFracUCO };
            double[] nFracs = { Config.NFracLightEnds, Config.NFracNaphtha, Config.NFracKerosene, Config.NFracDiesel, Config.NFracUCO };
            // The partition fractions need not sum to 1, because they are rescaled here. If a set
            // sums to zero or less, it stays unchanged, so every cut then gets none of that
            // retained element.
            Normalise(sFracs);
            Normalise(nFracs);

            var prodRes = new HCRProductResult[5];
            for (int i = 0; i < 5; i++)
            {
                // Each cut's share of the retained sulfur and nitrogen becomes a weight percent of
                // that cut's own mass. A cut with zero mass reports 0 rather than dividing by
                // zero.
                double sOut = sRetained * sFracs[i];
                double nOut = nRetained * nFracs[i];
                prodRes[i] = new HCRProductResult
                {
                    Name = _outletNames[i],
                    MassFlow = outMass[i],
                    MassYield = feedMass > 0 ? outMass[i] / feedMass : 0.0,
                    SulfurWtPct = outMass[i] > 0 ? 100.0 * sOut / outMass[i] : 0.0,
                    NitrogenWtPct = outMass[i] > 0 ? 100.0 * nOut / outMass[i] : 0.0
                };
            }

            // Only the four lighter cuts need a surrogate; UCO keeps the feed compounds.
            string[] surrogates = { Config.LightEndsSurrogate, Config.NaphthaSurrogate, Config.KeroseneSurrogate, Config.DieselSurrogate };
            double[] mw = new double[4];
            for (int i = 0; i < 4; i++)
            {
                if (string.IsNullOrWhiteSpace(surrogates[i]))
                    throw new InvalidOperationException("Surrogate compound for outlet '" + _outletNames[i] + "' is not configured.");
                ICompound sc;
                // The surrogate must be one of the feed's compounds with constant properties,
                // since its molar weight converts mass to moles. A missing name, missing compound
                // or non-positive weight stops the run before any outlet changes.
                if (!compDict.TryGetValue(surrogates[i], out sc) || sc == null || sc.ConstantProperties == null)
                    throw new InvalidOperationException(
                        "Surrogate compound '" + surrogates[i] + "' (for " + _outletNames[i] +
                        ") was not found in the feed compound list. Add it to the flowsheet's compound set.");
                mw[i] = sc.ConstantProperties.Molar_Weight;
                if (mw[i] <= 0)
                    throw new InvalidOperationException("Surrogate compound '" + surrogates[i] + "' has a non-positive molecular weight.");
            }

            // A reactor temperature or pressure of zero or below means "use the feed value".
            double Trx = Config.ReactorTemperature > 0 ? Config.ReactorTemperature : T_in;
            double Prx = Config.ReactorPressure > 0 ? Config.ReactorPressure : P_in;

            for (int i = 0; i < 4; i++)
            {
                var outStr = outlets[i];
                // Each lighter cut is rebuilt from scratch: every feed compound is zeroed and then
                // only the surrogate gets flow. The stream is flashed at the reactor temperature
                // and pressure.
                outStr.ClearAllProps();
                outStr.SetTemperature(Trx);
                outStr.SetPressure(Prx);
                foreach (var c in compounds) outStr.SetOverallCompoundMolarFlow(c, 0.0);
                // With mass in kg/s and molar weight in g/mol, this gives mol/s. For example, 2
                // kg/s of a 100 g/mol surrogate is 20 mol/s.
                double molarFlow = mw[i] > 0 ? outMass[i] * 1000.0 / mw[i] : 0.0;
                outStr.SetOverallCompoundMolarFlow(surrogates[i], molarFlow);
                outStr.SetMolarFlow(molarFlow);
                outStr.SetFlashSpec("PT");
                // Contaminant values are written onto the surrogate in every phase that holds it.
                // Sulfur and nitrogen come from the split above, and the remaining keys are set to
                // zero for these cuts.
                for (int p = 0; p < outStr.Phases.Count; p++)
                {
                    if (outStr.Phases[p].Compounds.ContainsKey(surrogates[i]))
                    {
                        var dest = outStr.Phases[p].Compounds[surrogates[i]];
                        ContaminantKeys.Set(dest, "WtPctSulfur", prodRes[i].SulfurWtPct);
                        ContaminantKeys.Set(dest, "WtPctNitrogen", prodRes[i].NitrogenWtPct);
                        ContaminantKeys.Set(dest, "MercaptanSulfurWtPct", 0.0);
                        ContaminantKeys.Set(dest, "Ni_ppm_wt", 0.0);
                        ContaminantKeys.Set(dest, "V_ppm_wt", 0.0);
                        ContaminantKeys.Set(dest, "Fe_ppm_wt", 0.0);
                        ContaminantKeys.Set(dest, "Na_ppm_wt", 0.0);
                        ContaminantKeys.Set(dest, "CCR_wt_pct", 0.0);
                        ContaminantKeys.Set(dest, "AsphaltenesWtPct", 0.0);
                    }
                }
            }

            var ucoStr = outlets[4];
            ucoStr.ClearAllProps();
            ucoStr.SetTemperature(Trx);
            ucoStr.SetPressure(Prx);
            // UCO is the feed composition scaled by its mass share, so every compound keeps its
            // feed mole ratio. For example, a 0.30 share of 50 mol/s feed gives 15 mol/s.
            double ucoScale = feedMass > 0 ? outMass[4] / feedMass : 0.0;
            ucoStr.SetMolarFlow(feedMolar * ucoScale);
            foreach (var c in compounds) ucoStr.SetOverallCompoundMolarFlow(c, compMolar[c] * ucoScale);
            ucoStr.SetFlashSpec("PT");
            for (int p = 0; p < ucoStr.Phases.Count; p++)
            {
                foreach (var c in compounds)
                {
                    // Feed contaminant data is copied to each UCO compound first. The sulfur and
                    // nitrogen values are then overwritten with the UCO result, so removal is
                    // reflected on every compound.
                    if (ucoStr.Phases[p].Compounds.ContainsKey(c))
                    {
                        var src = compDict[c];
                        var dest = ucoStr.Phases[p].Compounds[c];
                        ContaminantKeys.Propagate(src, dest);
                        ContaminantKeys.Set(dest, "WtPctSulfur", prodRes[4].SulfurWtPct);
                        ContaminantKeys.Set(dest, "WtPctNitrogen", prodRes[4].NitrogenWtPct);
                    }
                }
            }

            // Heat of reaction is in J per kg converted, so with kg/s of feed the duty is in W. It
            // is kept signed in Results.
            double duty = feedMass * conversion * Config.HeatOfReactionPerKgConv; // negative = exothermic
            var ene = this.GetEnergyStream();
            if (ene != null)
            {
                // The energy stream gets the magnitude only, in kW. An unconnected energy stream
                // is skipped without error.
                ene.EnergyFlow = Math.Abs(duty) / 1000.0; // kW
                ene.GraphicObject.Calculated = true;
            }

            // Published only after every outlet has been written, so readers never see results
            // from a partial run.
            Results = new HCRResults
            {
                FeedMassFlow = feedMass,
                FeedMolarFlow = feedMolar,
                FeedTemperature = T_in,
                FeedPressure = P_in,
                Inlet = inletCont,
                FeedPNA = feedPNA,
                Conversion = conversion,
                LightEnds = prodRes[0],
                Naphtha = prodRes[1],
                Kerosene = prodRes[2],
                Diesel = prodRes[3],
                UCO = prodRes[4],
                H2ConsumptionKgPerS = h2Consumption,
                H2SProducedKgPerS = h2s,
                NH3ProducedKgPerS = nh3,
                ReactorDuty = duty,
            };
        }

        /// <summary>
        /// Rescales the array in place so it sums to 1. A sum of zero or less leaves it unchanged,
        /// which also avoids division by zero.
        /// </summary>
        private static void Normalise(double[] fracs)
        {
            double s = fracs.Sum();
            if (s <= 0) return;
            for (int i = 0; i < fracs.Length; i++) fracs[i] /= s;
        }

        /// <summary>
        /// Clears Results, any connected outlets and the energy flow, so property reads return 0
        /// until the next Calculate.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            for (int i = 0; i < 5; i++)
            {
                var s = this.GetOutletMaterialStream(i);
                if (s != null) s.ClearAllProps();
            }
            var ene = this.GetEnergyStream();
            if (ene != null) ene.EnergyFlow = 0.0;
        }

        /// <summary>
        /// Saving needs access level 2 or higher. Below that it throws with a subscription message,
        /// and CloneXML throws too, since it goes through this method. Otherwise it appends this
        /// object's serialized fields, Config included, to the base elements.
        /// </summary>
        public override List<XElement> SaveData()
        {
            if (Support.Initialization.GetAccessLevel() < 2)
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.", ComponentName));
            var elements = base.SaveData();
            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return elements;
        }

        /// <summary>
        /// The base data loads first, and this method returns only the serializer's result.
        /// </summary>
        public override bool LoadData(List<XElement> data)
        {
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        /// <summary>
        /// Always returns a new hydrocracker, whatever type name is passed.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new HCRUnitOperation();
        }

        /// <summary>
        /// RO gives the result names and WR gives the editable inputs. Any other type gets both
        /// plus the base properties. baseProps is computed in every case but used only in the
        /// default branch.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            var baseProps = base.GetProperties(proptype);
            switch (proptype)
            {
                case PropertyType.RO: return _outputProps;
                case PropertyType.WR: return _inputProps;
                default: return _inputProps.Concat(_outputProps).Concat(baseProps).ToArray();
            }
        }

        /// <summary>
        /// Inputs come straight from Config, with temperature and pressure converted from SI.
        /// Results read as 0 when no run has finished, and PNA values read as 0 also when the feed
        /// PNA was unavailable.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            var r = this.Results;
            switch (prop)
            {
                case "Reactor Temperature": return Converter.ConvertFromSI(u.temperature, Config.ReactorTemperature);
                case "Reactor Pressure": return Converter.ConvertFromSI(u.pressure, Config.ReactorPressure);
                case "LHSV": return Config.LHSV;
                case "Target Conversion": return Config.TargetConversion;
                case "H2 Consumption (kg/kg feed)": return Config.H2ConsumptionPerKgFeed;
                case "S Removal Fraction": return Config.SulfurRemovalFraction;
                case "N Removal Fraction": return Config.NitrogenRemovalFraction;
                case "Feed Mass Flow": return r != null ? Converter.ConvertFromSI(u.massflow, r.FeedMassFlow) : 0.0;
                case "Conversion": return r?.Conversion ?? 0.0;
                case "Light Ends Yield": return r?.LightEnds.MassYield ?? 0.0;
                case "Naphtha Yield": return r?.Naphtha.MassYield ?? 0.0;
                case "Kerosene Yield": return r?.Kerosene.MassYield ?? 0.0;
                case "Diesel Yield": return r?.Diesel.MassYield ?? 0.0;
                case "UCO Yield": return r?.UCO.MassYield ?? 0.0;
                case "H2 Consumption": return r != null ? Converter.ConvertFromSI(u.massflow, r.H2ConsumptionKgPerS) : 0.0;
                case "H2S Produced": return r != null ? Converter.ConvertFromSI(u.massflow, r.H2SProducedKgPerS) : 0.0;
                case "NH3 Produced": return r != null ? Converter.ConvertFromSI(u.massflow, r.NH3ProducedKgPerS) : 0.0;
                // Divided by 1000 so the signed duty in W is passed in the same kW scale as the
                // energy stream.
                case "Reactor Duty": return r != null ? Converter.ConvertFromSI(u.heatflow, r.ReactorDuty / 1000.0) : 0.0;
                case "Feed xP": return r?.FeedPNA?.Available == true ? r.FeedPNA.xP : 0.0;
                case "Feed xN": return r?.FeedPNA?.Available == true ? r.FeedPNA.xN : 0.0;
                case "Feed xA": return r?.FeedPNA?.Available == true ? r.FeedPNA.xA : 0.0;
                default: return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Yields, fractions and PNA values have no case here, so they go to the base unit lookup.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            switch (prop)
            {
                case "Reactor Temperature": return u.temperature;
                case "Reactor Pressure": return u.pressure;
                case "LHSV": return "1/h";
                case "Feed Mass Flow":
                case "H2 Consumption":
                case "H2S Produced":
                case "NH3 Produced": return u.massflow;
                case "Reactor Duty": return u.heatflow;
                default: return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// A value that is neither a double nor a string, or a string that does not parse, becomes
        /// 0 and is still stored. A known property therefore reports success even on bad input.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            double d = 0.0;
            if (propval is double) d = (double)propval;
            else if (propval is string) double.TryParse((string)propval, out d);
            switch (prop)
            {
                case "Reactor Temperature": Config.ReactorTemperature = Converter.ConvertToSI(u.temperature, d); return true;
                case "Reactor Pressure": Config.ReactorPressure = Converter.ConvertToSI(u.pressure, d); return true;
                case "LHSV": Config.LHSV = d; return true;
                case "Target Conversion": Config.TargetConversion = d; return true;
                case "H2 Consumption (kg/kg feed)": Config.H2ConsumptionPerKgFeed = d; return true;
                case "S Removal Fraction": Config.SulfurRemovalFraction = d; return true;
                case "N Removal Fraction": Config.NitrogenRemovalFraction = d; return true;
                default: return base.SetPropertyValue(prop, propval, su);
            }
        }

        /// <summary>
        /// Lays out one feed inlet on the left, five outlets on the right and the duty connector at
        /// the bottom. It works whether the connector lists are empty or were built before.
        /// </summary>
        public void CreateConnectors()
        {
            float W = GraphicObject.Width, H = GraphicObject.Height, x = GraphicObject.X, y = GraphicObject.Y;
            // Existing connectors are moved rather than replaced, which keeps connections already
            // attached to index 0.
            if (GraphicObject.InputConnectors.Count == 0)
            {
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position = new Point(x, y + 0.5f * H),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Feed"
                });
            }
            else
            {
                GraphicObject.InputConnectors[0].Position = new Point(x, y + 0.5f * H);
                GraphicObject.InputConnectors[0].ConnectorName = "Feed";
            }

            // Forces exactly five outlets, adding or dropping from the end.
            while (GraphicObject.OutputConnectors.Count < 5)
                GraphicObject.OutputConnectors.Add(new ConnectionPoint { Type = ConType.ConOut, Direction = ConDir.Right });
            while (GraphicObject.OutputConnectors.Count > 5) GraphicObject.OutputConnectors.RemoveAt(GraphicObject.OutputConnectors.Count - 1);

            for (int i = 0; i < 5; i++)
            {
                // Centres each outlet in its fifth of the height, at 0.1, 0.3, 0.5, 0.7 and 0.9.
                // For H = 120 the offsets are 12, 36, 60, 84 and 108.
                float pos = (i + 0.5f) / 5f;
                GraphicObject.OutputConnectors[i].Position = new Point(x + W, y + pos * H);
                GraphicObject.OutputConnectors[i].ConnectorName = _outletNames[i];
            }

            GraphicObject.EnergyConnector.Position = new Point(x + 0.5f * W, y + H);
            GraphicObject.EnergyConnector.Direction = ConDir.Down;
            GraphicObject.EnergyConnector.ConnectorName = "Reactor Duty";
            GraphicObject.EnergyConnector.Active = true;
        }

        /// <summary>
        /// Picks the look by draw mode: 2 draws the embedded bitmap, 1 draws the vector icon in
        /// silhouette, and any other value draws the plain vector icon.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            if (GraphicObject.DrawMode == 2)
            {
                // On first use the embedded bitmap is saved to a temporary PNG and decoded into an
                // SKImage, which is then cached. Any failure is swallowed and the vector icon is
                // drawn for that frame, so the load is tried again on the next draw.
                if (_image == null)
                {
                    try
                    {
                        var resBmp = WELNOLIO.UnitOperations.Refining.Properties.Resources.hcr;
                        if (resBmp != null)
                        {
                            _imagePath = Path.GetTempFileName();
                            resBmp.Save(_imagePath, ImageFormat.Png);
                            using (var stream = new FileStream(_imagePath, FileMode.Open))
                            using (var loaded = SKBitmap.Decode(stream))
                            {
                                _image = SKImage.FromBitmap(loaded);
                            }
                        }
                    }
                    catch { }
                    if (_image == null) { DrawHcrIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height); return; }
                }
                // Removes the temporary file after loading. Errors are ignored because the cached
                // image no longer needs it.
                try { if (File.Exists(_imagePath)) File.Delete(_imagePath); } catch { }
                using (var paint = new SKPaint { IsAntialias = WELNOLIO.GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High })
                    canvas.DrawImage(_image, new SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), paint);
            }
            else if (GraphicObject.DrawMode == 1)
            {
                // The silhouette flag is shared through IconDrawing. The finally block turns it
                // off again even if drawing throws, so later icons are not affected.
                IconDrawing.SilhouetteMode = true;
                try { DrawHcrIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height); }
                finally { IconDrawing.SilhouetteMode = false; }
            }
            else DrawHcrIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
        }

        /// <summary>
        /// Every size is a fraction of w and h, so the icon scales with the graphic object. The
        /// body is drawn after the heads and covers their inner halves, giving a capsule outline.
        /// The two beds split the body at its vertical middle.
        /// </summary>
        private static void DrawHcrIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            var mutedBlue = new SKColor(100, 120, 140);
            var darkShadow = new SKColor(50, 70, 90);
            float borderW = w * 0.05f;

            // Main vessel drop shadow
            var mainRect = new SKRect(x + w * 0.27f, y + h * 0.10f, x + w * 0.73f, y + h * 0.90f);
            IconDrawing.DrawRoundRectShadow(canvas, mainRect, 3, 3, darkShadow, w, h);

            // Top nozzle
            var topVentRect = new SKRect(mainRect.MidX - w * 0.04f, y + borderW * 0.4f, mainRect.MidX + w * 0.04f, mainRect.Top + h * 0.04f);
            IconDrawing.DrawVesselRect(canvas, topVentRect, mutedBlue, darkShadow);

            // Bottom nozzle
            var botVentRect = new SKRect(mainRect.MidX - w * 0.04f, mainRect.Bottom - h * 0.04f, mainRect.MidX + w * 0.04f, y + h - borderW * 0.4f);
            IconDrawing.DrawVesselRect(canvas, botVentRect, mutedBlue, darkShadow);

            // Elliptical top and bottom heads
            var leftEllipseRect = new SKRect(mainRect.Left, y + h * 0.04f, mainRect.Right, y + h * 0.16f);
            var rightEllipseRect = new SKRect(mainRect.Left, y + h * 0.84f, mainRect.Right, y + h * 0.96f);
            IconDrawing.DrawVesselOval(canvas, leftEllipseRect, mutedBlue, darkShadow);
            IconDrawing.DrawVesselOval(canvas, rightEllipseRect, mutedBlue, darkShadow);

            // Vessel body
            IconDrawing.DrawVesselRect(canvas, mainRect, mutedBlue, darkShadow);

            // Two catalyst beds
            float centerY = mainRect.MidY;
            var bed1 = new SKRect(mainRect.Left + 3, mainRect.Top + 4, mainRect.Right - 3, centerY - 3);
            var bed2 = new SKRect(mainRect.Left + 3, centerY + 3, mainRect.Right - 3, mainRect.Bottom - 4);
            IconDrawing.DrawCatalystBed(canvas, bed1, darkShadow, 11, 14);
            IconDrawing.DrawCatalystBed(canvas, bed2, darkShadow, 23, 14);

            // Seam line between the beds
            using (var seamPaint = new SKPaint { Color = darkShadow, Style = SKPaintStyle.Stroke, StrokeWidth = 2.5f, StrokeCap = SKStrokeCap.Round, IsAntialias = true })
            {
                canvas.DrawLine(mainRect.Left + 2, centerY, mainRect.Right - 2, centerY, seamPaint);
            }
        }

        /// <summary>
        /// Renders the vector icon on a transparent 64×64 surface and converts it to a desktop
        /// bitmap.
        /// </summary>
        public override object GetIconBitmap()
        {
            const int size = 64;
            using (var bmp = new SKBitmap(new SKImageInfo(size, size)))
            {
                using (var canvas = new SKCanvas(bmp))
                {
                    canvas.Clear(SKColors.Transparent);
                    DrawHcrIcon(canvas, 0, 0, size, size);
                    return SkiaSharp.Views.Desktop.Extensions.ToBitmap(SKImage.FromBitmap(bmp));
                }
            }
        }

        /// <summary>
        /// Same 64×64 rendering, returned as PNG bytes.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            const int size = 64;
            using (var bmp = new SKBitmap(new SKImageInfo(size, size)))
            {
                using (var canvas = new SKCanvas(bmp))
                {
                    canvas.Clear(SKColors.Transparent);
                    DrawHcrIcon(canvas, 0, 0, size, size);
                    using (var img = SKImage.FromBitmap(bmp))
                    using (var data = img.Encode(SKEncodedImageFormat.Png, 100))
                        return data.ToArray();
                }
            }
        }

        /// <summary>
        /// Opens one editor window per object; a later call brings the existing window to the
        /// front.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorHCR { SimObject = this };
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
            // Refreshes the open editor. When called off the UI thread, the update is marshalled
            // onto it.
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                if (_editorForm.InvokeRequired)
                {
                    _editorForm.UIThreadInvoke(() => _editorForm.UpdateInfo());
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
                _editorForm.Close();
                _editorForm = null;
            }
        }

        /// <summary>
        /// Builds the side panel as buttons, each opening its own dialog. The unit system and
        /// number format are captured once when the panel is built and passed to the dialogs.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var rootContainer = (DynamicLayout)ctner;
            var su = this.FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            var nf = this.FlowSheet.FlowsheetOptions.NumberFormat;

            // Header
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(rootContainer, "Hydrocracker Configuration");

            // Action Buttons to launch editor dialogs
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(rootContainer, "Operating Conditions...", null, (btn, e) =>
            {
                ShowOperatingForm(nf, su);
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(rootContainer, "Yield Slate & Severity...", null, (btn, e) =>
            {
                ShowYieldForm(nf);
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(rootContainer, "Hydrotreating Severity...", null, (btn, e) =>
            {
                ShowHydrotreatForm(nf);
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(rootContainer, "S/N Product Distribution...", null, (btn, e) =>
            {
                ShowSNFractionsForm(nf);
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(rootContainer, "Surrogate Compounds...", null, (btn, e) =>
            {
                ShowSurrogatesForm();
            });

            // Results separator and button
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(rootContainer, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(rootContainer, "View Results...", null, (btn, e) =>
            {
                ShowResultsForm(nf, su);
            });
        }

        /// <summary>
        /// Edits change Config at once, but a recalculation is requested only when the global
        /// setting asks for it.
        /// </summary>
        private void CallSolverIfNeeded()
        {
            if (WELNOLIO.GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
                FlowSheet.RequestCalculation();
        }

        /// <summary>
        /// Every text box shows its value converted from SI into the selected units. Edits that are
        /// not valid expressions are ignored and leave Config unchanged; valid ones are converted
        /// back to SI before storing. Each click opens a new dialog, so several can be open at
        /// once.
        /// </summary>
        private void ShowOperatingForm(string nf, IUnitsOfMeasure su)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Reactor Operating Conditions");

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Reactor Temperature (" + su.temperature + ")", ExtensionMethods.General.ConvertFromSI(Config.ReactorTemperature, su.temperature), (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.ReactorTemperature = ExtensionMethods.General.ConvertToSI(ExtensionMethods.General.ParseExpressionToDouble(tb.Text), su.temperature);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Reactor Pressure (" + su.pressure + ")", ExtensionMethods.General.ConvertFromSI(Config.ReactorPressure, su.pressure), (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.ReactorPressure = ExtensionMethods.General.ConvertToSI(ExtensionMethods.General.ParseExpressionToDouble(tb.Text), su.pressure);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "LHSV (1/h)", Config.LHSV, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.LHSV = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "H2 Consumption (kg H2 / kg feed)", Config.H2ConsumptionPerKgFeed, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.H2ConsumptionPerKgFeed = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            // The sign of this value carries through to Results.ReactorDuty, while the energy
            // stream gets only its magnitude.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Heat of Reaction (J/kg converted, negative = exothermic)", Config.HeatOfReactionPerKgConv, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.HeatOfReactionPerKgConv = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Operating Conditions", 560, 480, container).Show();
        }

        /// <summary>
        /// The values entered here are used as they stand; Calculate clamps the conversion and
        /// normalises the yields, so entries outside 0 to 1 or slates that do not sum to 1 are
        /// still accepted.
        /// </summary>
        private void ShowYieldForm(string nf)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Target Conversion & Base Yield Slate (mass basis, per-pass)");

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Target Conversion (0..1)", Config.TargetConversion, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.TargetConversion = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Base Light Ends yield", Config.BaseLightEnds, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.BaseLightEnds = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Base Naphtha yield", Config.BaseNaphtha, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.BaseNaphtha = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Base Kerosene yield", Config.BaseKerosene, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.BaseKerosene = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Base Diesel yield", Config.BaseDiesel, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.BaseDiesel = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Base UCO yield", Config.BaseUCO, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.BaseUCO = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            // PNA-aware settings
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Feed PNA Awareness");

            WELNOLIO.UI.Shared.Common.CreateAndAddCheckBoxRow(container, "Use Feed PNA composition", Config.UseFeedPNA, (chk, e) =>
            {
                // An indeterminate check state counts as unchecked.
                Config.UseFeedPNA = chk.Checked.GetValueOrDefault();
                CallSolverIfNeeded();
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Reference Paraffin mass frac", Config.RefParaffinMassFrac, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.RefParaffinMassFrac = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Reference Aromatic mass frac", Config.RefAromaticMassFrac, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.RefAromaticMassFrac = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Conversion PNA Factor", Config.ConversionPNAFactor, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.ConversionPNAFactor = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "H2 Aromatic Factor", Config.H2AromaticFactor, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.H2AromaticFactor = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Yield Slate & Severity", 560, 560, container).Show();
        }

        /// <summary>
        /// These fractions are stored as entered and are clamped to 0 to 1 only inside Calculate.
        /// </summary>
        private void ShowHydrotreatForm(string nf)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Hydrotreating Removal Fractions");

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Sulfur Removal Fraction (0..1)", Config.SulfurRemovalFraction, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.SulfurRemovalFraction = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Nitrogen Removal Fraction (0..1)", Config.NitrogenRemovalFraction, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.NitrogenRemovalFraction = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Hydrotreating Severity", 480, 240, container).Show();
        }

        /// <summary>
        /// The label asks for sums of 1, but Calculate rescales each set, so any positive totals
        /// work. A set summing to zero puts none of that retained element in any product.
        /// </summary>
        private void ShowSNFractionsForm(string nf)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Retained Sulfur Partitioning (fractions, sum=1)");

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "S frac Light Ends", Config.SFracLightEnds, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.SFracLightEnds = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "S frac Naphtha", Config.SFracNaphtha, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.SFracNaphtha = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "S frac Kerosene", Config.SFracKerosene, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.SFracKerosene = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "S frac Diesel", Config.SFracDiesel, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.SFracDiesel = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "S frac UCO", Config.SFracUCO, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.SFracUCO = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Retained Nitrogen Partitioning (fractions, sum=1)");

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "N frac Light Ends", Config.NFracLightEnds, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.NFracLightEnds = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "N frac Naphtha", Config.NFracNaphtha, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.NFracNaphtha = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "N frac Kerosene", Config.NFracKerosene, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.NFracKerosene = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "N frac Diesel", Config.NFracDiesel, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.NFracDiesel = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "N frac UCO", Config.NFracUCO, (tb, e) =>
            {
                if (ExtensionMethods.General.IsValidDoubleExpression(tb.Text))
                {
                    Config.NFracUCO = ExtensionMethods.General.ParseExpressionToDouble(tb.Text);
                    CallSolverIfNeeded();
                }
            });

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("S/N Product Distribution", 520, 560, container).Show();
        }

        /// <summary>
        /// Names are stored exactly as typed, and Calculate matches them against feed compound
        /// keys. A blank or unknown name makes the next run throw.
        /// </summary>
        private void ShowSurrogatesForm()
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Surrogate Compound Names");

            WELNOLIO.UI.Shared.Common.CreateAndAddStringEditorRow(container, "Light Ends Surrogate", Config.LightEndsSurrogate, (tb, e) =>
            {
                Config.LightEndsSurrogate = tb.Text;
                CallSolverIfNeeded();
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddStringEditorRow(container, "Naphtha Surrogate", Config.NaphthaSurrogate, (tb, e) =>
            {
                Config.NaphthaSurrogate = tb.Text;
                CallSolverIfNeeded();
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddStringEditorRow(container, "Kerosene Surrogate", Config.KeroseneSurrogate, (tb, e) =>
            {
                Config.KeroseneSurrogate = tb.Text;
                CallSolverIfNeeded();
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddStringEditorRow(container, "Diesel Surrogate", Config.DieselSurrogate, (tb, e) =>
            {
                Config.DieselSurrogate = tb.Text;
                CallSolverIfNeeded();
            });

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Surrogate Compounds", 520, 360, container).Show();
        }

        /// <summary>
        /// Shows a snapshot of Results as it was when the dialog opened; later runs do not update
        /// it.
        /// </summary>
        private void ShowResultsForm(string nf, IUnitsOfMeasure su)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            if (Results == null)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container, "No results available. Run the flowsheet first.");
            }
            else
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Feed");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Mass flow:", string.Format("{0:F4} {1}", ExtensionMethods.General.ConvertFromSI(Results.FeedMassFlow, su.massflow), su.massflow));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Molar flow:", string.Format("{0:F4} {1}", ExtensionMethods.General.ConvertFromSI(Results.FeedMolarFlow, su.molarflow), su.molarflow));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Temperature:", string.Format("{0:F2} {1}", ExtensionMethods.General.ConvertFromSI(Results.FeedTemperature, su.temperature), su.temperature));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Pressure:", string.Format("{0:F2} {1}", ExtensionMethods.General.ConvertFromSI(Results.FeedPressure, su.pressure), su.pressure));
                // Feed sulfur and nitrogen come from the aggregate stored in Results.Inlet.
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Feed S (wt%):", string.Format("{0:F4}", Results.Inlet.SulfurWtPct));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Feed N (wt%):", string.Format("{0:F4}", Results.Inlet.NitrogenWtPct));
                if (Results.FeedPNA != null && Results.FeedPNA.Available)
                    WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Feed PNA (P/N/A):", string.Format("{0:F3} / {1:F3} / {2:F3}", Results.FeedPNA.xP, Results.FeedPNA.xN, Results.FeedPNA.xA));

                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Overall");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Conversion:", string.Format("{0:F4}", Results.Conversion));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "H2 consumption:", string.Format("{0:E4} kg/s", Results.H2ConsumptionKgPerS));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "H2S produced:", string.Format("{0:E4} kg/s", Results.H2SProducedKgPerS));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "NH3 produced:", string.Format("{0:E4} kg/s", Results.NH3ProducedKgPerS));
                // Duty is shown signed here, unlike on the energy stream.
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Reactor duty:", string.Format("{0:F2} {1}", ExtensionMethods.General.ConvertFromSI(Results.ReactorDuty / 1000.0, su.heatflow), su.heatflow));

                foreach (var prod in new[] { Results.LightEnds, Results.Naphtha, Results.Kerosene, Results.Diesel, Results.UCO })
                {
                    if (prod != null)
                    {
                        WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, prod.Name);
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Mass flow:", string.Format("{0:F4} {1}", ExtensionMethods.General.ConvertFromSI(prod.MassFlow, su.massflow), su.massflow));
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Mass yield:", string.Format("{0:F4}", prod.MassYield));
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Sulfur (wt%):", string.Format("{0:F4}", prod.SulfurWtPct));
                        WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Nitrogen (wt%):", string.Format("{0:F4}", prod.NitrogenWtPct));
                    }
                }
            }

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("HCR Results", 560, 640, container).Show();
        }

        /// <summary>
        /// A JSON round trip; Results is marked JsonIgnore, so the copy starts without results.
        /// </summary>
        public override object CloneJSON()
        {
            return JsonConvert.DeserializeObject<HCRUnitOperation>(JsonConvert.SerializeObject(this));
        }

        /// <summary>
        /// A copy through the XML save and load path. It carries the same access-level requirement
        /// as SaveData.
        /// </summary>
        public override object CloneXML()
        {
            var obj = new HCRUnitOperation();
            obj.LoadData(this.SaveData());
            return obj;
        }
    }
}
