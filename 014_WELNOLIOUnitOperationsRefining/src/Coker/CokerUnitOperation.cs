/*
 * Models a shortcut delayed coker as a flowsheet unit operation. Calculate reads one feed stream
 * and derives mass yields of dry gas, LPG, naphtha, LGO, HGO and coke from the feed's carbon
 * residue, optionally adjusted by its aromatic and paraffin fractions, then splits sulfur and
 * nitrogen over the products and coke. Outlets 0 to 3 each carry one configured surrogate
 * compound, while outlet 4 scales the feed's own composition. Coke leaves through no stream: it is
 * only reported in Results, along with metals and heater duty, and the duty is also written to the
 * energy stream. Settings live in Config and are exposed by name through Get/SetPropertyValue,
 * stored in SI. CreateConnectors builds one inlet, five outlets in the order of _outletNames and
 * an energy connector, matching the port indices Calculate reads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Eto.Forms;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Interfaces;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.Drawing.SkiaSharp;
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.UnitOperations.UnitOperations;
using Newtonsoft.Json;
using System.Xml.Serialization;
using System.Xml.Linq;
using SkiaSharp;
using SkiaSharp.Views.Desktop;

namespace WELNOLIO.UnitOperations.Refining.Coker
{
    /// <summary>
    /// Unit operation that is also exposed as an external unit operation, so it supplies its own
    /// name, description, icon, connectors and drawing through that interface.
    /// </summary>
    public class CokerUnitOperation : WELNOLIO.UnitOperations.UnitOperations.UnitOpBaseClass, Interfaces.IExternalUnitOperation
    {
        #region Fields

        /// <summary>
        /// Cached decoded bitmap for the DrawMode 2 rendering. It is built lazily in Draw and
        /// excluded from both binary and XML serialization.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        private SKImage _image;

        /// <summary>
        /// Single editor window for this object. DisplayEditForm reuses it until it is disposed,
        /// and it is not serialized.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        public Editor.FormEditorCoker _editorForm;

        #endregion

        /// <summary>
        /// Groups the coker with the column-type objects in the flowsheet's object classification.
        /// </summary>
        public override SimulationObjectClass ObjectClass
        {
            get { return SimulationObjectClass.Columns; }
        }

        /// <summary>
        /// Explicit interface implementation, so the interface name comes from the same display
        /// name used elsewhere.
        /// </summary>
        string Interfaces.IExternalUnitOperation.Name
        {
            get { return GetDisplayName(); }
        }

        string Interfaces.IExternalUnitOperation.Description
        {
            get { return GetDisplayDescription(); }
        }

        /// <summary>
        /// Tag prefix for newly placed objects of this type.
        /// </summary>
        public string Prefix
        {
            get
            {
                return "COK-";
            }
        }

        /// <summary>
        /// Reported as not usable on the mobile front end.
        /// </summary>
        public override bool MobileCompatible
        {
            get
            {
                return false;
            }
        }

        public override string GetDisplayName()
        {
            return "Delayed Coker (Shortcut)";
        }

        public override string GetDisplayDescription()
        {
            return "Shortcut Delayed Coker";
        }

        /// <summary>
        /// Always returns the fixed display description; assigned values are discarded by the empty
        /// setter.
        /// </summary>
        public override string ComponentDescription
        {
            get
            {
                return GetDisplayDescription();
            }
            set
            {

            }
        }

        /// <summary>
        /// Default node size is 80 wide by 120 tall. CreateConnectors and DrawCokerIcon lay things
        /// out as fractions of this box.
        /// </summary>
        public override double GetPreferredGraphicObjectWidth() { return 80; }

        public override double GetPreferredGraphicObjectHeight() { return 120; }

        /// <summary>
        /// Holds the last successful calculation, or null before the first run and after
        /// DeCalculate. It is skipped by XML and JSON serialization, so clones and saved files do
        /// not carry it.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public CokerResults Results { get; private set; }

        /// <summary>
        /// Order matters. Connections and flows are checked first, then yields and contaminant
        /// splits are computed, then surrogates are validated, and only then are outlet streams
        /// overwritten. Any exception up to that point leaves the streams and the previous Results
        /// untouched.
        /// </summary>
        public override void Calculate(object args = null)
        {
            // Inlet port 0 is the only feed; a missing connection stops the calculation before
            // anything is changed.
            var feed = this.GetInletMaterialStream(0);
            if (feed == null) throw new InvalidOperationException("Feed inlet stream not connected.");

            // All five product outlets must be connected. The index i matches _outletNames, the
            // yMass entries and the product array below.
            var outlets = new MaterialStream[5];
            for (int i = 0; i < 5; i++)
            {
                outlets[i] = this.GetOutletMaterialStream(i);
                if (outlets[i] == null) throw new InvalidOperationException(string.Format("Outlet {0} ({1}) not connected.", i, _outletNames[i]));
            }

            // Mass flow is read from phase 0 and treated as 0 when unset. A zero mass flow with
            // positive molar flow gives zero flow on every outlet.
            double feedMolar = feed.GetMolarFlow();
            double feedMass = feed.Phases[0].Properties.massflow ?? 0.0;
            double feedT = feed.GetTemperature();
            double feedP = feed.GetPressure();

            // Only molar flow is guarded, because the per-compound moles below are built from it.
            if (feedMolar <= 0) throw new InvalidOperationException("Feed molar flow must be positive.");

            // --- contaminants & PNA --------------------------------------
            var compounds = new List<string>(feed.Phases[0].Compounds.Keys);
            // Relies on the composition array being in the same order as the phase's compound
            // keys, since z[i] is paired with compounds[i].
            double[] z = feed.GetOverallComposition();
            // dict maps names to the feed's compound objects, and moles holds each compound's
            // molar flow (fraction × total). Both are reused for aggregation, surrogate lookup and
            // HGO scaling.
            var dict = new Dictionary<string, Interfaces.ICompound>();
            var moles = new Dictionary<string, double>();
            for (int i = 0; i < compounds.Count; i++)
            {
                dict[compounds[i]] = feed.Phases[0].Compounds[compounds[i]];
                moles[compounds[i]] = z[i] * feedMolar;
            }

            // The inlet aggregate supplies the CCR, sulfur, nitrogen and metals figures used
            // below. The PNA aggregate supplies paraffin, naphthene and aromatic fractions plus an
            // Available flag.
            var inlet = ContaminantAggregator.Aggregate(moles, dict);
            var pna = FeedPNAAggregator.Aggregate(moles, dict);

            // --- Nelson yields (CCR -> % wt) -----------------------------
            double ccr = (inlet.CCRWtPct > 0) ? inlet.CCRWtPct : Config.FallbackCCR;

            // Linear yields in wt% anchored on CCR. FallbackCCR is used when the feed carries no
            // positive CCR. Coke is proportional to CCR, while gas and naphtha are a base value
            // plus a CCR slope.
            double coke = Config.CokeFromCCRFactor * ccr;
            double gas = Config.GasBase + Config.GasCCRSlope * ccr;
            double naph = Config.NaphthaBase + Config.NaphthaCCRSlope * ccr;

            // Optional PNA correction. Each yield is scaled by 1 + factor × (feed fraction −
            // reference fraction), and the multiplier is floored at 0 so a yield is never flipped
            // negative. Example: xA 0.35 against a reference 0.25 with factor 2 gives coke × 1.2.
            if (Config.UseFeedPNA && pna.Available)
            {
                double dA = pna.xA - Config.RefAromaticMassFrac;
                double dP = pna.xP - Config.RefParaffinMassFrac;
                coke *= Math.Max(0.0, 1.0 + Config.CokeAromaticFactor * dA);
                gas *= Math.Max(0.0, 1.0 + Config.GasParaffinFactor * dP);
                // Naphtha is scaled with the same paraffin factor and deviation as gas.
                naph *= Math.Max(0.0, 1.0 + Config.GasParaffinFactor * dP);
            }

            // The gas-oil liquid is whatever is left of 100 wt% after coke, gas and naphtha,
            // clamped at 0 when those three already exceed 100.
            double liquid = 100.0 - (coke + gas + naph);
            if (liquid < 0) liquid = 0;

            // --- split gas/liquid and normalise to 100 --------------------
            double dry = Math.Max(0.0, Math.Min(1.0, Config.DryGasOfTotalGas));
            // Both split fractions are clamped to [0, 1]. DryGasOfTotalGas divides gas into dry
            // gas and LPG, and LGOofGasOil divides the liquid into LGO and HGO.
            double lgo = Math.Max(0.0, Math.Min(1.0, Config.LGOofGasOil));

            // Because liquid fills any shortfall, s is 100 whenever the first three yields sum
            // below 100, and norm is 1. Example: coke 40, gas 40, naphtha 30 gives liquid 0, s =
            // 110, and each yield is scaled by 100/110.
            double s = coke + gas + naph + liquid;
            if (s <= 0) s = 100;
            double norm = 100.0 / s;
            coke *= norm; gas *= norm; naph *= norm; liquid *= norm;

            // 0 dry gas, 1 LPG, 2 naphtha, 3 LGO, 4 HGO
            double[] yMass = new double[5];
            // Converts wt% to mass fractions per outlet. Example: gas 9 with dry 0.6 gives 0.054
            // dry gas and 0.036 LPG; liquid 63 with lgo 0.4 gives 0.252 LGO and 0.378 HGO.
            yMass[0] = gas * dry / 100.0;
            yMass[1] = gas * (1.0 - dry) / 100.0;
            yMass[2] = naph / 100.0;
            yMass[3] = liquid * lgo / 100.0;
            yMass[4] = liquid * (1.0 - lgo) / 100.0;

            // The five outlet fractions plus cokeYield sum to 1 after normalisation, so outlet
            // mass plus coke mass equals feed mass.
            double cokeYield = coke / 100.0;

            // --- stream mass / moles ------------------------------------
            double[] massFlow = new double[5];
            // Outlet and coke mass flows are feed mass flow times each fraction, in the feed's
            // mass-flow units.
            for (int i = 0; i < 5; i++) massFlow[i] = feedMass * yMass[i];
            double cokeMass = feedMass * cokeYield;

            // --- contaminant partition ------------------------------------
            double totalS = feedMass * inlet.SulfurWtPct / 100.0;
            // Total sulfur and nitrogen mass flows come from the feed wt%. Example: 10 kg/s at 2
            // wt% S gives 0.2 kg/s of sulfur to distribute.
            double totalN = feedMass * inlet.NitrogenWtPct / 100.0;

            // Per-product share arrays in outlet order, with the coke share held separately as the
            // sixth member of each set.
            double[] sFracs = { Config.SFracDryGas, Config.SFracLPG, Config.SFracNaphtha, Config.SFracLGO, Config.SFracHGO };
            double[] nFracs = { Config.NFracDryGas, Config.NFracLPG, Config.NFracNaphtha, Config.NFracLGO, Config.NFracHGO };
            double cokeSFrac = Config.SFracCoke, cokeNFrac = Config.NFracCoke;
            // After these calls the five product shares and the coke share of each element sum to
            // 1, unless the configured shares sum to zero or less, in which case they stay as
            // configured.
            Normalise(sFracs, ref cokeSFrac);
            Normalise(nFracs, ref cokeNFrac);
            // normalise() also rescaled cokeSFrac / cokeNFrac with the shared denominator

            var products = new CokerProductResult[5];
            // Product wt% is the partitioned element mass over the product mass. Example: 0.02
            // kg/s of S in a 1 kg/s naphtha stream gives 2 wt%. An empty product reports 0 rather
            // than dividing by zero.
            for (int i = 0; i < 5; i++)
            {
                double sMass = totalS * sFracs[i];
                double nMass = totalN * nFracs[i];
                products[i] = new CokerProductResult
                {
                    Name = _outletNames[i],
                    MassFlow = massFlow[i],
                    MassYield = yMass[i],
                    SulfurWtPct = massFlow[i] > 0 ? 100.0 * sMass / massFlow[i] : 0,
                    NitrogenWtPct = massFlow[i] > 0 ? 100.0 * nMass / massFlow[i] : 0
                };
            }

            // --- per-product surrogate compounds ----------------
            // Outlet -> surrogate compound name (index 0..3 ; index 4 = HGO is multi-compound,
            // seeded by proportional scaling of the feed instead of a single surrogate).
            string[] surNames = { Config.DryGasSurrogate, Config.LPGSurrogate, Config.NaphthaSurrogate, Config.LGOSurrogate };

            // Validate up front, before we mutate any stream
            var surMW = new double[4];
            // Each surrogate name must be set and present in the feed's compound set with a
            // positive molecular weight. All four are checked before the first outlet stream is
            // cleared.
            for (int i = 0; i < 4; i++)
            {
                if (string.IsNullOrWhiteSpace(surNames[i]))
                    throw new InvalidOperationException("Surrogate compound for outlet '" + _outletNames[i] + "' is not configured.");

                Interfaces.ICompound c;
                if (!dict.TryGetValue(surNames[i], out c) || c == null || c.ConstantProperties == null)
                    throw new InvalidOperationException("Surrogate compound '" + surNames[i] + "' (for " + _outletNames[i] +
                        ") was not found in the feed compound list. Add it to the flowsheet's compound set.");

                // The molecular weights are kept for converting each outlet's mass flow into a
                // molar flow of its surrogate.
                surMW[i] = c.ConstantProperties.Molar_Weight;
                if (surMW[i] <= 0)
                    throw new InvalidOperationException("Surrogate compound '" + surNames[i] + "' has a non-positive molecular weight.");
            }

            // thermal common to all outlets
            double exitT = (Config.HeaterOutletTemperature > 0) ? Config.HeaterOutletTemperature : feedT;
            // A non-positive configured heater outlet temperature or drum pressure means the
            // feed's own value is used instead. Every outlet gets the same T and P.
            double drumP = (Config.DrumPressure > 0) ? Config.DrumPressure : feedP;

            // Outlets 0..3: single surrogate, composition-correct by construction
            for (int i = 0; i < 4; i++)
            {
                // ClearAllProps drops the outlet's previous state before temperature, pressure and
                // flows are written.
                var mstr = outlets[i];
                mstr.ClearAllProps();
                mstr.SetTemperature(exitT);
                mstr.SetPressure(drumP);

                // Zero every compound first
                foreach (var compound in compounds) mstr.SetOverallCompoundMolarFlow(compound, 0.0);

                // All material in outlet i goes to its surrogate: [kg/s] -> [kmol/s]
                double molarFlow = surMW[i] > 0 ? (massFlow[i] * 1000.0) / surMW[i] : 0.0;
                // All outlet mass is assigned to the surrogate as mass × 1000 / MW. Example: 2 ×
                // 1000 / 16 = 125. Every other compound was just set to zero, so the outlet holds
                // only the surrogate.
                mstr.SetOverallCompoundMolarFlow(surNames[i], molarFlow);
                // The total molar flow equals the surrogate's flow, so the overall composition is
                // 1 for that compound.
                mstr.SetMolarFlow(molarFlow);
                // The outlet is later flashed at the temperature and pressure set above.
                mstr.SetFlashSpec("PT");

                // Contaminant keys are written on the surrogate in every phase where it appears.
                for (int p = 0; p < mstr.Phases.Count; p++)
                {
                    if (mstr.Phases[p].Compounds.ContainsKey(surNames[i]))
                    {
                        var c = mstr.Phases[p].Compounds[surNames[i]];
                        // Sulfur and nitrogen carry this product's partitioned wt%. Mercaptan
                        // sulfur, metals, CCR and asphaltenes are zeroed, which matches Results
                        // placing the metals in the coke.
                        ContaminantKeys.Set(c, "WtPctSulfur", products[i].SulfurWtPct);
                        ContaminantKeys.Set(c, "WtPctNitrogen", products[i].NitrogenWtPct);
                        ContaminantKeys.Set(c, "MercaptanSulfurWtPct", 0.0);
                        ContaminantKeys.Set(c, "Ni_ppm_wt", 0.0);
                        ContaminantKeys.Set(c, "V_ppm_wt", 0.0);
                        ContaminantKeys.Set(c, "Fe_ppm_wt", 0.0);
                        ContaminantKeys.Set(c, "Na_ppm_wt", 0.0);
                        ContaminantKeys.Set(c, "CCR_wt_pct", 0.0);
                        ContaminantKeys.Set(c, "AsphaltenesWtPct", 0.0);
                    }
                }
            }

            // Outlet 4: HGO proportionally scales the feed's own overall composition
            // rather than routing all of it through a surrogate.
            {
                // The HGO outlet keeps the feed's molar composition: every compound's molar flow
                // is scaled by the same mass ratio.
                var mstr = outlets[4];
                mstr.ClearAllProps();
                mstr.SetTemperature(exitT);
                mstr.SetPressure(drumP);

                // Example: with HGO at 0.378 of feed mass, every compound and the total molar flow
                // are multiplied by 0.378. A zero feed mass gives an empty HGO stream.
                double factor = feedMass > 0 ? massFlow[4] / feedMass : 0.0;

                mstr.SetMolarFlow(feedMolar * factor);
                foreach (var compound in compounds) mstr.SetOverallCompoundMolarFlow(compound, moles[compound] * factor);
                mstr.SetFlashSpec("PT");

                for (int p = 0; p < mstr.Phases.Count; p++)
                {
                    foreach (var compound in compounds)
                    {
                        if (mstr.Phases[p].Compounds.ContainsKey(compound))
                        {
                            // Propagate copies the feed compound's contaminant fields first, so
                            // any field not overridden below, such as mercaptan sulfur, keeps the
                            // feed value. Sulfur and nitrogen are then replaced with the HGO
                            // figures, and metals, CCR and asphaltenes are zeroed.
                            var src = dict[compound];
                            var c = mstr.Phases[p].Compounds[compound];
                            // Copy the feed compound's contaminant fields, then override them
                            // with this cut's values.
                            ContaminantKeys.Propagate(src, c);

                            ContaminantKeys.Set(c, "WtPctSulfur", products[4].SulfurWtPct);
                            ContaminantKeys.Set(c, "WtPctNitrogen", products[4].NitrogenWtPct);
                            ContaminantKeys.Set(c, "Ni_ppm_wt", 0.0);
                            ContaminantKeys.Set(c, "V_ppm_wt", 0.0);
                            ContaminantKeys.Set(c, "Fe_ppm_wt", 0.0);
                            ContaminantKeys.Set(c, "Na_ppm_wt", 0.0);
                            ContaminantKeys.Set(c, "CCR_wt_pct", 0.0);
                            ContaminantKeys.Set(c, "AsphaltenesWtPct", 0.0);
                        }
                    }
                }
            }

            // --- energy stream (heater duty) --------------------------------
            double duty = feedMass * Config.HeaterDutyPerKgFeed;   // [J/s] == [W]

            // Duty is feed mass flow times the configured J/kg, which gives watts. Example: 10
            // kg/s at 5e5 J/kg is 5e6 W. The energy stream is optional and is given the value in
            // kW.
            var energy = this.GetEnergyStream();
            if (energy != null)
            {
                // energy stream unit = kW
                energy.EnergyFlow = duty / 1000.0;
                // Marks the energy stream's graphic as solved, since its flow is set here without
                // a separate calculation.
                energy.GraphicObject.Calculated = true;
            }

            // Collects everything the property grid and results view read. Coke wt% uses the coke
            // share of each element over the coke mass. All feed Ni, V, Fe and Na are reported in
            // the coke, as feed mass × ppm / 1e6; for example, 10 kg/s at 50 ppm gives 0.0005
            // kg/s.
            Results = new CokerResults
            {
                FeedMassFlow = feedMass,
                FeedMolarFlow = feedMolar,
                FeedTemperature = feedT,
                FeedPressure = feedP,
                Inlet = inlet,
                FeedPNA = pna,
                CCRUsedWtPct = ccr,
                DryGas = products[0],
                LPG = products[1],
                Naphtha = products[2],
                LGO = products[3],
                HGO = products[4],
                CokeMassFlow = cokeMass,
                CokeYield = cokeYield,
                CokeSulfurWtPct = cokeMass > 0 ? 100.0 * totalS * cokeSFrac / cokeMass : 0,
                CokeNitrogenWtPct = cokeMass > 0 ? 100.0 * totalN * cokeNFrac / cokeMass : 0,
                MetalsNiInCokeKgPerS = feedMass * inlet.NiPpm / 1e6,
                MetalsVInCokeKgPerS = feedMass * inlet.VPpm / 1e6,
                MetalsFeInCokeKgPerS = feedMass * inlet.FePpm / 1e6,
                MetalsNaInCokeKgPerS = feedMass * inlet.NaPpm / 1e6,
                HeaterDuty = duty
            };
        }

        /// <summary>
        /// Append `extra` as one more fraction, renormalise the list to sum 1, and write the
        /// scaled value back into `extra`.
        /// </summary>
        private static void Normalise(double[] fracs, ref double extra)
        {
            // The sum includes the extra value, so all six shares are divided together. Example:
            // {0.1, 0.1, 0.2, 0.3, 0.3} with extra 0.5 sums to 1.5 and becomes thirds of those
            // values, with extra = 0.333.
            double s = extra;
            for (int i = 0; i < fracs.Length; i++) s += fracs[i];
            // A non-positive sum leaves both the array and extra unchanged, avoiding a division by
            // zero or a sign flip.
            if (s <= 0) return;
            for (int i = 0; i < fracs.Length; i++) fracs[i] /= s;
            extra = extra / s;
        }

        /// <summary>
        /// Undoes a calculation: results are dropped, every connected outlet is cleared and the
        /// heater duty is reset to zero. Unconnected ports are skipped.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            for (int i = 0; i < 5; i++)
            {
                var mstr = this.GetOutletMaterialStream(i);
                if (mstr != null) mstr.ClearAllProps();
            }
            var energy = this.GetEnergyStream();
            if (energy != null) energy.EnergyFlow = 0.0;
        }

        public override List<XElement> SaveData()
        {
            // Saving is refused with an exception unless the access level is at least 2. CloneXML
            // goes through this method, so it is refused as well.
            if (Support.Initialization.GetAccessLevel() < 2)
            {
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://patreon.com/welnolio to upgrade your membership and try again.", ComponentName));
            }

            // The base element list is extended with this object's own serialized public
            // properties, including Config.
            var elements = base.SaveData();

            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));

            return elements;
        }

        public override bool LoadData(List<XElement> data)
        {
            // The base load result is not checked; the returned value is the outcome of the
            // object's own deserialization.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        /// <summary>
        /// The type name is ignored; every call creates a fresh coker with default configuration.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new CokerUnitOperation();
        }

        /// <summary>
        /// WR returns only the editable inputs and RO only the computed outputs. Any other type
        /// returns inputs, outputs and the base class properties together.
        /// </summary>
        public override string[] GetProperties(PropertyType proptype)
        {
            string[] baseprops = base.GetProperties(proptype);

            switch (proptype)
            {
                case PropertyType.WR:
                    return _inputProps;
                case PropertyType.RO:
                    return _outputProps;
                default:
                    return _inputProps.Concat(_outputProps).Concat(baseprops).ToArray();
            }
        }

        /// <summary>
        /// Property names must match the strings in _inputProps and _outputProps exactly. Unmatched
        /// names fall through to the base class.
        /// </summary>
        public override object GetPropertyValue(string prop, Interfaces.IUnitsOfMeasure su)
        {
            var units = (Units)su;
            var r = this.Results;
            switch (prop)
            {
                // Config values are stored in SI and converted to the caller's unit set on the way
                // out. Duty per kg and the CCR factors are returned as stored.
                case "Heater Outlet Temperature":
                    return Converter.ConvertFromSI(units.temperature, Config.HeaterOutletTemperature);
                case "Drum Pressure":
                    return Converter.ConvertFromSI(units.pressure, Config.DrumPressure);
                case "Heater Duty Per Kg Feed":
                    return Config.HeaterDutyPerKgFeed;
                case "Coke-from-CCR Factor":
                    return Config.CokeFromCCRFactor;
                case "Fallback CCR":
                    return Config.FallbackCCR;

                // Result properties return 0.0 while Results is null, so the grid shows zeros
                // instead of failing before a run.
                case "Feed Mass Flow":
                    return r != null ? Converter.ConvertFromSI(units.massflow, r.FeedMassFlow) : 0.0;
                case "CCR Used":
                    return r?.CCRUsedWtPct ?? 0.0;
                case "Dry Gas Yield":
                    return r?.DryGas.MassYield ?? 0.0;
                case "LPG Yield":
                    return r?.LPG.MassYield ?? 0.0;
                case "Naphtha Yield":
                    return r?.Naphtha.MassYield ?? 0.0;
                case "LGO Yield":
                    return r?.LGO.MassYield ?? 0.0;
                case "HGO Yield":
                    return r?.HGO.MassYield ?? 0.0;
                case "Coke Yield":
                    return r?.CokeYield ?? 0.0;
                case "Coke Mass Flow":
                    return r != null ? Converter.ConvertFromSI(units.massflow, r.CokeMassFlow) : 0.0;
                // HeaterDuty is held in W and divided by 1000 before conversion, so it is treated
                // as kW in SI heat-flow terms, the same scale written to the energy stream.
                case "Heater Duty":
                    return r != null ? Converter.ConvertFromSI(units.heatflow, r.HeaterDuty / 1000.0) : 0.0;
                case "Ni In Coke":
                    return r != null ? Converter.ConvertFromSI(units.massflow, r.MetalsNiInCokeKgPerS) : 0.0;
                case "V In Coke":
                    return r != null ? Converter.ConvertFromSI(units.massflow, r.MetalsVInCokeKgPerS) : 0.0;
                // PNA fractions are shown only when the feed supplied them; otherwise 0.0 is
                // returned.
                case "Feed xP":
                    return (r != null && r.FeedPNA?.Available == true) ? r.FeedPNA.xP : 0.0;
                case "Feed xN":
                    return (r != null && r.FeedPNA?.Available == true) ? r.FeedPNA.xN : 0.0;
                case "Feed xA":
                    return (r != null && r.FeedPNA?.Available == true) ? r.FeedPNA.xA : 0.0;
            }

            return base.GetPropertyValue(prop, su);
        }

        /// <summary>
        /// Only dimensional properties get a unit. Duty per kg is always J/kg and is never
        /// converted, and yields and PNA fractions fall through to the base class.
        /// </summary>
        public override string GetPropertyUnit(string prop, Interfaces.IUnitsOfMeasure su)
        {
            var units = (Units)su;
            switch (prop)
            {
                case "Heater Outlet Temperature":
                    return units.temperature;
                case "Drum Pressure":
                    return units.pressure;
                case "Heater Duty Per Kg Feed":
                    return "J/kg";
                case "Feed Mass Flow":
                case "Coke Mass Flow":
                case "Ni In Coke":
                case "V In Coke":
                    return units.massflow;
                case "Heater Duty":
                    return units.heatflow;
            }

            return base.GetPropertyUnit(prop, su);
        }

        /// <summary>
        /// Accepts a double or a numeric string. An unparseable string, or any other type, leaves
        /// value at 0, and that 0 is still assigned if the name matches.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, Interfaces.IUnitsOfMeasure su)
        {
            var units = (Units)su;
            double value = 0;
            if (propval is double)
            {
                value = (double)propval;
            }
            else if (propval is string)
            {
                double.TryParse((string)propval, out value);
            }

            switch (prop)
            {
                // Temperature and pressure are converted from the caller's units to SI before
                // being stored, mirroring GetPropertyValue.
                case "Heater Outlet Temperature":
                    Config.HeaterOutletTemperature = Converter.ConvertToSI(units.temperature, value);
                    return true;
                case "Drum Pressure":
                    Config.DrumPressure = Converter.ConvertToSI(units.pressure, value);
                    return true;
                case "Heater Duty Per Kg Feed":
                    Config.HeaterDutyPerKgFeed = value;
                    return true;
                case "Coke-from-CCR Factor":
                    Config.CokeFromCCRFactor = value;
                    return true;
                case "Fallback CCR":
                    Config.FallbackCCR = value;
                    return true;
            }

            return base.SetPropertyValue(prop, propval, su);
        }

        /// <summary>
        /// Connector layout: one inlet on the left edge, five outlets on the right edge and the
        /// energy connector at the bottom centre.
        /// </summary>
        public void CreateConnectors()
        {
            float w = this.GraphicObject.Width;
            float h = this.GraphicObject.Height;
            float x = this.GraphicObject.X;
            float y = this.GraphicObject.Y;

            // 1 inlet (left),  5 outlets (right),  1 energy (heater duty, bottom)

            if (this.GraphicObject.InputConnectors.Count == 0)
                this.GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position = new Point(x, y + 0.5f * h),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Feed"
                });
            else
            {
                // An existing inlet is repositioned instead of replaced, so its stream connection
                // survives a resize or reload.
                this.GraphicObject.InputConnectors[0].Position = new Point(x, y + 0.5f * h);
                this.GraphicObject.InputConnectors[0].ConnectorName = "Feed";
            }

            // The output list is padded or trimmed to exactly five, keeping existing connectors
            // and their connections where possible.
            while (this.GraphicObject.OutputConnectors.Count < 5)
                this.GraphicObject.OutputConnectors.Add(new ConnectionPoint { Type = ConType.ConOut, Direction = ConDir.Right });
            while (this.GraphicObject.OutputConnectors.Count > 5)
                this.GraphicObject.OutputConnectors.RemoveAt(this.GraphicObject.OutputConnectors.Count - 1);

            for (int i = 0; i < 5; i++)
            {
                // Outlets sit at the centres of five equal bands of height. Example: for h = 120
                // the offsets are 12, 36, 60, 84 and 108.
                float fy = (i + 0.5f) / 5f;
                this.GraphicObject.OutputConnectors[i].Position = new Point(x + w, y + fy * h);
                this.GraphicObject.OutputConnectors[i].ConnectorName = _outletNames[i];
            }

            // The energy connector is placed bottom-centre pointing down, and it is activated so
            // the heater duty stream can attach.
            this.GraphicObject.EnergyConnector.Position = new Point(x + 0.5f * w, y + h);
            this.GraphicObject.EnergyConnector.Direction = ConDir.Down;
            this.GraphicObject.EnergyConnector.ConnectorName = "Heater Duty";
            this.GraphicObject.EnergyConnector.Active = true;
        }

        /// <summary>
        /// DrawMode 2 draws a bitmap, DrawMode 1 draws the vector glyph in silhouette and any other
        /// mode draws the plain glyph.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            if (this.GraphicObject.DrawMode == 2)
            {
                if (_image == null)
                {
                    try
                    {
                        // The embedded bitmap is written to a temporary PNG and decoded into an
                        // image once; later draws reuse _image.
                        var bmp = Properties.Resources.coker;
                        if (bmp != null)
                        {
                            _imagePath = System.IO.Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var stream = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open))
                            using (var bitmap = SKBitmap.Decode(stream))
                            {
                                _image = SKImage.FromBitmap(bitmap);
                            }
                        }
                    }
                    catch
                    {
                        // no image available -> fall through to the canvas primitive
                    }

                    // When the resource is missing or decoding fails, the vector glyph is drawn
                    // for this frame and the load is retried on the next draw.
                    if (_image == null)
                    {
                        DrawCokerIcon(canvas, this.GraphicObject.X, this.GraphicObject.Y, this.GraphicObject.Width, this.GraphicObject.Height);
                        return;
                    }
                }

                try
                {
                    // The temporary file is removed after decoding. Failures are ignored because
                    // the cached image no longer needs it.
                    if (System.IO.File.Exists(_imagePath)) System.IO.File.Delete(_imagePath);
                }
                catch
                {
                    // best effort
                }

                // Antialiasing follows the global drawing setting, and high filter quality smooths
                // scaling the image into the node box.
                var finalPaint = new SKPaint()
                {
                    IsAntialias = WELNOLIO.GlobalSettings.Settings.DrawingAntiAlias,
                    FilterQuality = SKFilterQuality.High
                };

                using (var paint = finalPaint)
                {
                    canvas.DrawImage(
                        _image,
                        new SKRect(this.GraphicObject.X, this.GraphicObject.Y,
                            this.GraphicObject.X + this.GraphicObject.Width, this.GraphicObject.Y + this.GraphicObject.Height),
                        paint);
                }
            }
            else if (this.GraphicObject.DrawMode == 1)
            {
                // SilhouetteMode is a shared flag on the drawing helper, so it is reset in finally
                // so that an exception cannot leave later drawings in silhouette.
                IconDrawing.SilhouetteMode = true;
                try
                {
                    DrawCokerIcon(canvas, this.GraphicObject.X, this.GraphicObject.Y, this.GraphicObject.Width, this.GraphicObject.Height);
                }
                finally
                {
                    IconDrawing.SilhouetteMode = false;
                }
            }
            else
            {
                DrawCokerIcon(canvas, this.GraphicObject.X, this.GraphicObject.Y, this.GraphicObject.Width, this.GraphicObject.Height);
            }
        }

        /// <summary>
        /// Vector glyph for the Coker: two parallel coke drums (rounded-top columns on pedestals)
        /// topped by a feed header pipe, with a small coke-particle scatter inside each drum,
        /// scaled into the node's own (x, y, width, height) box.
        /// </summary>
        private static void DrawCokerIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            // Fill and outline colours shared by every shape in the glyph.
            var vessel = new SKColor(80, 80, 90);
            var outline = new SKColor(30, 30, 40);

            // proportions, expressed in units of the node's own width/height
            float drumW = w * 0.30f, gap = w * 0.08f;
            // Centres the two-drum group horizontally. The group is 0.68 of the width, so left0 =
            // x + 0.16w; for w = 80 that gives drumW 24, gap 6.4 and left0 x + 12.8.
            float left0 = x + (w - 2 * drumW - gap) * 0.5f;  // left edge of the two-drum group

            // feed header pipe spanning both drum tops
            using (var pipe = IconDrawing.CreateBorder(outline, 2.2f))
                canvas.DrawLine(left0 + drumW * 0.5f, y + h * 0.12f,
                                left0 + drumW + gap + drumW * 0.5f, y + h * 0.12f, pipe);

            // deterministic coke-particle scatter, seeded per call rather than Random(), so the
            // glyph stays stable across redraws instead of shimmering every frame
            var rnd = new Random(13);

            // Draws the two drums side by side. The second is offset by one drum width plus the
            // gap.
            for (int i = 0; i < 2; i++)
            {
                float left = left0 + i * (drumW + gap);
                // The drum body spans from 20% to 75% of the height, and the dome oval above it
                // spans from 10% to 30%.
                var drum = new SKRect(left, y + h * 0.20f, left + drumW, y + h * 0.75f);

                // pedestal + rounded top
                IconDrawing.DrawRoundRectShadow(canvas, drum, 2f, 2f, outline, w, h);

                var domeRect = new SKRect(left, y + h * 0.10f, left + drumW, y + h * 0.30f);
                IconDrawing.DrawVesselOval(canvas, domeRect, vessel, outline);
                // The body rectangle is drawn after the dome, so it covers the oval's lower half
                // and leaves a rounded top.
                IconDrawing.DrawVesselRect(canvas, drum, vessel, outline);

                // a slightly tapered base so each drum reads as grounded instead of
                // floating off its own end
                using (var basePath = new SKPath())
                {
                    // Trapezoid from the drum bottom down to 92% of the height, narrowing to the
                    // middle half of the drum width.
                    basePath.MoveTo(left, drum.Bottom);
                    basePath.LineTo(left + drumW, drum.Bottom);
                    basePath.LineTo(left + drumW * 0.75f, y + h * 0.92f);
                    basePath.LineTo(left + drumW * 0.25f, y + h * 0.92f);
                    basePath.Close();
                    IconDrawing.DrawVesselPath(canvas, basePath, vessel, outline);
                }

                // coke particles: a scatter of small dark dots in the lower half of the drum
                var region = new SKRect(left + 3f, y + h * 0.48f, left + drumW - 3f, drum.Bottom - 2f);
                // 18 dots of radius 0.8 to 2.2 are placed inside the drum, inset 3 pixels. One
                // Random instance serves both drums, so they get different but repeatable
                // patterns.
                using (var particle = new SKPaint())
                {
                    particle.Color = new SKColor(25, 25, 30, 220);
                    particle.Style = SKPaintStyle.Fill;
                    particle.IsAntialias = true;
                    for (int p = 0; p < 18; p++)
                    {
                        float px = region.Left + (float)rnd.NextDouble() * region.Width;
                        float py = region.Top + (float)rnd.NextDouble() * region.Height;
                        float pr = 0.8f + (float)rnd.NextDouble() * 1.4f;
                        canvas.DrawCircle(px, py, pr, particle);
                    }
                }
            }

            // a short riser at the header pipe's middle, between the two drum tops
            // (drawn last, over the drums' own dome ovals)
            float centerX = left0 + drumW + gap * 0.5f;
            // The riser oval is 8% of the width wide, centred in the gap between the drums and
            // straddling the header pipe at 12% of the height.
            var riser = new SKRect(centerX - w * 0.04f, y + h * 0.08f, centerX + w * 0.04f, y + h * 0.16f);
            IconDrawing.DrawVesselOval(canvas, riser, vessel, outline);
        }

        /// <summary>
        /// Renders the vector glyph onto a transparent 64×64 bitmap and converts it to a desktop
        /// bitmap for toolbars and palettes.
        /// </summary>
        public override object GetIconBitmap()
        {
            var bmp = new SKBitmap(new SKImageInfo(64, 64));

            using (var surface = new SKCanvas(bmp))
            {
                surface.Clear(SKColors.Transparent);

                DrawCokerIcon(surface, 0f, 0f, 64, 64);

                return SKImage.FromBitmap(bmp).ToBitmap();
            }
        }

        /// <summary>
        /// Same 64×64 rendering, encoded as PNG at quality 100 and returned as raw bytes.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using (var bmp = new SKBitmap(new SKImageInfo(64, 64)))
            using (var surface = new SKCanvas(bmp))
            {
                surface.Clear(SKColors.Transparent);

                DrawCokerIcon(surface, 0f, 0f, 64, 64);

                using (var image = SKImage.FromBitmap(bmp))
                using (var encoded = image.Encode(SKEncodedImageFormat.Png, 100))
                {
                    return encoded.ToArray();
                }
            }
        }

        /// <summary>
        /// Opens a new editor only when none exists or the last one was disposed; otherwise the
        /// existing window is brought to the front.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new Editor.FormEditorCoker { SimObject = this };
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
            if (_editorForm != null)
            {
                if (!_editorForm.IsDisposed)
                {
                    // UpdateInfo is marshalled to the form's UI thread when called from a
                    // calculation thread.
                    if (_editorForm.InvokeRequired)
                        ExtensionMethods.General.UIThreadInvoke(_editorForm, new Action(() => { _editorForm.UpdateInfo(); }));
                    else
                        _editorForm.UpdateInfo();
                }
            }
        }

        /// <summary>
        /// The reference is cleared only when the form was still open and has just been closed.
        /// </summary>
        public override void CloseEditForm()
        {
            if (_editorForm != null)
            {
                if (!_editorForm.IsDisposed)
                {
                    _editorForm.Close();
                    _editorForm = null;
                }
            }
        }

        /// <summary>
        /// Builds the embedded editor panel, with buttons that open separate windows for
        /// configuration and results.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var container = (DynamicLayout)ctner;
            string nf = this.FlowSheet.FlowsheetOptions.NumberFormat;

            UI.Shared.Common.CreateAndAddLabelRow(container, "Shortcut Delayed Coker");
            UI.Shared.Common.CreateAndAddDescriptionRow(container, "CCR-anchored Nelson yield model → dry gas / LPG / naphtha / LGO / HGO + coke.", false);

            UI.Shared.Common.CreateAndAddLabelRow(container, "Configuration");

            UI.Shared.Common.CreateAndAddButtonRow(container, "Coker Parameters (All)...", null, (sender, e) =>
            {
                // The layouts are built at click time, so they show the current Config and the
                // latest Results. The number format is the one read when the panel was populated.
                var dl = EtoEditorHelpers.BuildConfigLayout(this.Config, nf, this.FlowSheet, "Coker Parameters");
                var form = UI.Shared.Common.GetDefaultEditorForm("Coker Parameters", 600, 640, dl);
                form.Show();
            });

            UI.Shared.Common.CreateAndAddLabelRow(container, "Results");
            UI.Shared.Common.CreateAndAddButtonRow(container, "View Results...", null, (sender, e) =>
            {
                var dl = EtoEditorHelpers.BuildResultsLayout(this.Results, nf, "Coker Results");
                var form = UI.Shared.Common.GetDefaultEditorForm("Coker Results", 600, 600, dl);
                form.Show();
            });
        }

        /// <summary>
        /// Clones by round-tripping through JSON. Results is JSON-ignored, so the copy starts
        /// uncalculated.
        /// </summary>
        public override object CloneJSON()
        {
            return Newtonsoft.Json.JsonConvert.DeserializeObject<CokerUnitOperation>(JsonConvert.SerializeObject(this));
        }

        public override object CloneXML()
        {
            // Clones through SaveData and LoadData, so the copy carries the saved configuration
            // and is subject to the same access check.
            CokerUnitOperation unitop = new CokerUnitOperation();
            unitop.LoadData(this.SaveData());
            return unitop;
        }
        #region Configuration

        public bool IsRefining { get; } = true;

        /// <summary>
        /// Every yield, split, surrogate and thermal setting used by Calculate. It is replaced
        /// wholesale on load and starts with the configuration class's defaults.
        /// </summary>
        public CokerConfiguration Config { get; set; } = new CokerConfiguration();

        #endregion
        #region Constructors

        public CokerUnitOperation() : base()
        {
        }


        #endregion

        #region Private Fields and Constants

        /// <summary>
        /// Path of the temporary PNG used while decoding the drawing bitmap. It is empty until Draw
        /// first writes one.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// Outlet names in port order. They label connectors, error messages and product results,
        /// and their indices match yMass and the surrogate array.
        /// </summary>
        private static readonly string[] _outletNames = { "Dry Gas", "LPG", "Naphtha", "LGO", "HGO" };

        /// <summary>
        /// Editable property names. Each must match a case in GetPropertyValue, GetPropertyUnit
        /// where it has a unit, and SetPropertyValue.
        /// </summary>
        private static readonly string[] _inputProps = {
            "Heater Outlet Temperature", "Drum Pressure", "Heater Duty Per Kg Feed",
            "Coke-from-CCR Factor", "Fallback CCR"
        };

        /// <summary>
        /// Read-only result names reported under the RO property type. Each is matched by name in
        /// GetPropertyValue.
        /// </summary>
        private static readonly string[] _outputProps = {
            "Feed Mass Flow", "CCR Used",
            "Dry Gas Yield", "LPG Yield", "Naphtha Yield", "LGO Yield", "HGO Yield",
            "Coke Yield", "Coke Mass Flow", "Heater Duty",
            "Ni In Coke", "V In Coke",
            "Feed xP", "Feed xN", "Feed xA"
        };

        #endregion
    }
}
