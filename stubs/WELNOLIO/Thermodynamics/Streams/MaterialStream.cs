// Stand-in for the host simulator: a material stream. Overall state in Phases[0]; Calculate() flashes it by
// its spec (PT, PH, PS, PVF, TVF) with its property package and fills the phases
// (0 mixture, 1 overall liquid, 2 vapour, 3 liquid 1, 4 liquid 2, 5 liquid 3, 6 aqueous, 7 solid).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using Newtonsoft.Json;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Thermodynamics.BaseClasses;
using WELNOLIO.Thermodynamics.PropertyPackages;

namespace WELNOLIO.Thermodynamics.Streams
{
    [Serializable]
    public class MaterialStream : BaseClass, IMaterialStream
    {
        public static readonly string[] PhaseNames = Enum.GetNames(typeof(PhaseLabel));

        public Dictionary<int, BaseClasses.Phase> Phases { get; set; } = new Dictionary<int, BaseClasses.Phase>();

        /// <summary>"PT", "PH", "PS", "PVF" or "TVF".</summary>
        public string FlashSpec { get; set; } = "PT";

        /// <summary>Which overall flow was given last: "Mass" or "Molar".</summary>
        public string FlowSpec { get; set; } = "Mass";

        public bool AtEquilibrium { get; set; }

        private static readonly string[] specs = { "PT", "PH", "PS", "PVF", "TVF" };

        /// <summary>FlashSpec as the enum.</summary>
        [XmlIgnore, JsonIgnore]
        public StreamSpec SpecType { get => (StreamSpec)Array.IndexOf(specs, FlashSpec); set => FlashSpec = specs[(int)value]; }

        /// <summary>Kept for the host's single-compound flash choice; the stand-in's flash is the same either way.</summary>
        public bool OverrideSingleCompoundFlashBehavior { get; set; }

        [NonSerialized] private PropertyPackage _pp;

        [XmlIgnore, JsonIgnore]
        public PropertyPackage PropertyPackage
        {
            get => _pp ?? FlowSheet?.PropertyPackages.Values.OfType<PropertyPackage>().FirstOrDefault();
            set => _pp = value;
        }

        public MaterialStream()
        {
            ObjectClass = SimulationObjectClass.Streams;
            for (int i = 0; i < PhaseNames.Length; i++) Phases[i] = new BaseClasses.Phase(PhaseNames[i]);
        }

        public MaterialStream(string name, string description) : this() { ComponentName = name; ComponentDescription = description; }

        public override string GetDisplayName() => "Material Stream";

        /// <summary>Adds the compounds (in this order) to every phase.</summary>
        public void SetCompounds(IEnumerable<ConstantProperties> compounds)
        {
            foreach (var ph in Phases.Values)
            {
                ph.Compounds.Clear();
                foreach (var c in compounds) ph.Compounds[c.Name] = new Compound(c.Name, c);
            }
        }

        public override void SetFlowsheet(IFlowsheet fs)
        {
            base.SetFlowsheet(fs);
            if (Phases[0].Compounds.Count == 0 && fs != null)
                SetCompounds(fs.SelectedCompounds.Values.Select(c => CompoundTable.Get(c.Name)));
        }

        // ------------------------------------------------------------ overall state

        public double GetTemperature() => Phases[0].Properties.temperature.GetValueOrDefault();
        public double GetPressure() => Phases[0].Properties.pressure.GetValueOrDefault();
        public double GetMassFlow() => Phases[0].Properties.massflow.GetValueOrDefault();
        public double GetMolarFlow() => Phases[0].Properties.molarflow.GetValueOrDefault();
        public double GetVolumetricFlow() => Phases[0].Properties.volumetric_flow.GetValueOrDefault();
        public double GetMassEnthalpy() => Phases[0].Properties.enthalpy.GetValueOrDefault();
        public double GetMassEntropy() => Phases[0].Properties.entropy.GetValueOrDefault();

        /// <summary>Mass enthalpy (kJ/kg) at temperature T and the stream's pressure: a PT flash of a
        /// copy (the stand-in always flashes; callers pass equilibrium = true).</summary>
        public double GetMassEnthalpyAt(double T, bool equilibrium)
        {
            var copy = (MaterialStream)Clone();
            copy.SetTemperature(T);
            copy.SetFlashSpec("PT");
            copy.Calculate();
            return copy.GetMassEnthalpy();
        }
        public double[] GetOverallComposition() => GetPhaseComposition(0);

        /// <summary>Mole fractions of a phase (index as in Phases) in compound order.</summary>
        public double[] GetPhaseComposition(int phaseIndex) => Phases[phaseIndex].Compounds.Values.Select(c => c.MoleFraction.GetValueOrDefault()).ToArray();

        public void SetTemperature(double value) { Phases[0].Properties.temperature = value; }
        public void SetPressure(double value) { Phases[0].Properties.pressure = value; }
        public void SetMassEnthalpy(double value) { Phases[0].Properties.enthalpy = value; }
        public void SetMassEntropy(double value) { Phases[0].Properties.entropy = value; }
        public void SetVaporFraction(double value) { Phases[2].Properties.molarfraction = value; }
        public void SetFlashSpec(string spec) { FlashSpec = spec; }

        public void SetMassFlow(double value) { Phases[0].Properties.massflow = value; FlowSpec = "Mass"; UpdateFlows(); }
        public void SetMolarFlow(double value) { Phases[0].Properties.molarflow = value; FlowSpec = "Molar"; UpdateFlows(); }

        /// <summary>m3/s at the stream's own conditions: Calculate() scales the flows to it after the flash.</summary>
        public void SetVolumetricFlow(double value) { Phases[0].Properties.volumetric_flow = value; FlowSpec = "Volumetric"; }

        /// <summary>Overall mole fractions in compound order (normalised).</summary>
        public void SetOverallComposition(double[] z)
        {
            double s = z.Sum();
            var comps = Phases[0].Compounds.Values.ToList();
            for (int i = 0; i < comps.Count; i++) comps[i].MoleFraction = z[i] / s;
            UpdateFlows();
        }

        public void SetOverallMolarComposition(double[] z) => SetOverallComposition(z);

        public void SetOverallCompoundMolarFlow(string name, double value)
        {
            var comps = Phases[0].Compounds.Values.ToList();
            Phases[0].Compounds[name].MolarFlow = value;
            double n = comps.Sum(c => c.MolarFlow.GetValueOrDefault());
            foreach (var c in comps) c.MoleFraction = n > 0 ? c.MolarFlow / n : 0;
            Phases[0].Properties.molarflow = n;
            FlowSpec = "Molar";
            UpdateFlows();
        }

        public void SetOverallCompoundMassFlow(string name, double value) =>
            SetOverallCompoundMolarFlow(name, value / Phases[0].Compounds[name].ConstantProperties.Molar_Weight * 1000);

        public double GetCompoundMassFlow(string name) => Phases[0].Compounds[name].MassFlow.GetValueOrDefault();

        /// <summary>Mass fractions, molar mass and the flow not given, from the mole fractions.</summary>
        private void UpdateFlows()
        {
            var comps = Phases[0].Compounds.Values.ToList();
            double mw = comps.Sum(c => c.MoleFraction.GetValueOrDefault() * c.ConstantProperties.Molar_Weight);
            if (mw <= 0) return;
            var p = Phases[0].Properties;
            foreach (var c in comps) c.MassFraction = c.MoleFraction.GetValueOrDefault() * c.ConstantProperties.Molar_Weight / mw;
            if (FlowSpec == "Mass") p.molarflow = p.massflow.GetValueOrDefault() / mw * 1000;
            else p.massflow = p.molarflow.GetValueOrDefault() * mw / 1000;
            p.molecularWeight = mw;
            foreach (var c in comps)
            {
                c.MolarFlow = c.MoleFraction * p.molarflow;
                c.MassFlow = c.MassFraction * p.massflow;
            }
        }

        // ------------------------------------------------------------ phases

        public BaseClasses.Phase GetPhase(string name)
        {
            if (name == "Liquid") name = "OverallLiquid";
            int i = Array.IndexOf(PhaseNames, name);
            if (i < 0) throw new ArgumentException("Unknown phase: " + name);
            return Phases[i];
        }

        public double GetPhaseMolarFraction(string name) => GetPhase(name).Properties.molarfraction.GetValueOrDefault();
        public double GetPhaseMassFraction(string name) => GetPhase(name).Properties.massfraction.GetValueOrDefault();

        // ------------------------------------------------------------ calculation

        public void AssignSelfToPP()
        {
            if (PropertyPackage == null) throw new InvalidOperationException(ComponentName + ": no property package.");
            PropertyPackage.CurrentMaterialStream = this;
        }

        public override void Calculate(object args = null)
        {
            if (Phases[0].Compounds.Count == 0) throw new InvalidOperationException(ComponentName + ": no compounds.");
            double? volume = FlowSpec == "Volumetric" ? Phases[0].Properties.volumetric_flow : null;
            if (volume.HasValue && GetMassFlow() <= 0) SetMassFlow(1);
            UpdateFlows();
            AssignSelfToPP();
            var specs = PropertyPackage.FlashSpecPair(FlashSpec);
            PropertyPackage.DW_CalcEquilibrium(specs[0], specs[1]);
            // As the simulator does after a package's own flash: the properties of each phase present.
            if (PropertyPackage.GetType().GetMethod("DW_CalcEquilibrium", new[] { typeof(PropertyPackages.FlashSpec), typeof(PropertyPackages.FlashSpec) }).DeclaringType != typeof(PropertyPackages.PropertyPackage))
                foreach (var ph in new[] { PropertyPackages.Phase.Vapor, PropertyPackages.Phase.Liquid1, PropertyPackages.Phase.Solid })
                    if (Phases[(int)ph].Properties.molarfraction > 0)
                    {
                        Phases[(int)ph].Properties.temperature = Phases[0].Properties.temperature;
                        Phases[(int)ph].Properties.pressure = Phases[0].Properties.pressure;
                        PropertyPackage.DW_CalcPhaseProps(ph);
                    }
            if (volume.HasValue)
            {
                // Again with the mass flow that has the volume asked for.
                SetMassFlow(GetMassFlow() * volume.Value / GetVolumetricFlow());
                Calculate();
                FlowSpec = "Volumetric";
                return;
            }
            AtEquilibrium = true;
            Calculated = true;
            LastUpdated = DateTime.Now;
        }

        /// <summary>Empties every phase's properties but the overall state, and the phases' compound amounts.</summary>
        public void ClearAllProps()
        {
            foreach (var kv in Phases.Where(kv => kv.Key > 0))
            {
                kv.Value.Properties.Clear();
                foreach (var c in kv.Value.Compounds.Values) { c.MoleFraction = 0; c.MassFraction = 0; c.MolarFlow = 0; c.MassFlow = 0; }
            }
        }

        /// <summary>Empties the whole stream: its state, flows and composition.</summary>
        public void Clear()
        {
            ClearAllProps();
            Phases[0].Properties.Clear();
            foreach (var c in Phases[0].Compounds.Values) { c.MoleFraction = 0; c.MassFraction = 0; c.MolarFlow = 0; c.MassFlow = 0; }
            Calculated = false;
            AtEquilibrium = false;
        }

        /// <summary>Takes another stream's compounds, state, phases and spec.</summary>
        public void Assign(MaterialStream other)
        {
            Phases = CopyPhases(other.Phases);
            FlashSpec = other.FlashSpec;
            FlowSpec = other.FlowSpec;
            AtEquilibrium = other.AtEquilibrium;
            if (_pp == null) _pp = other._pp;
        }

        /// <summary>Takes one phase of another stream as this stream's whole (compounds, state, spec), its flows
        /// only when copyFlows is set; the other phases are left for this stream's own flash.</summary>
        public void AssignFromPhase(PhaseLabel phase, MaterialStream other, bool copyFlows)
        {
            Assign(other);
            var p = Phases[0] = CopyPhases(new Dictionary<int, BaseClasses.Phase> { { 0, other.Phases[(int)phase] } })[0];
            p.Name = PhaseNames[0];
            ClearAllProps();
            AtEquilibrium = false;
            if (copyFlows) return;
            p.Properties.massflow = p.Properties.molarflow = p.Properties.volumetric_flow = null;
            foreach (var c in p.Compounds.Values) { c.MolarFlow = 0; c.MassFlow = 0; }
        }

        public object Clone()
        {
            var ms = (MaterialStream)MemberwiseClone();
            ms.Phases = CopyPhases(Phases);
            ms.ExtraProperties = new System.Dynamic.ExpandoObject();
            return ms;
        }

        private static Dictionary<int, BaseClasses.Phase> CopyPhases(Dictionary<int, BaseClasses.Phase> phases)
        {
            var d = new Dictionary<int, BaseClasses.Phase>();
            foreach (var kv in phases)
            {
                var ph = new BaseClasses.Phase(kv.Value.Name);
                foreach (var f in typeof(PhaseProperties).GetFields()) f.SetValue(ph.Properties, f.GetValue(kv.Value.Properties));
                foreach (var c in kv.Value.Compounds.Values)
                    ph.Compounds[c.Name] = new Compound(c.Name, (ConstantProperties)c.ConstantProperties)
                    { MoleFraction = c.MoleFraction, MassFraction = c.MassFraction, MolarFlow = c.MolarFlow, MassFlow = c.MassFlow };
                d[kv.Key] = ph;
            }
            return d;
        }

        // ------------------------------------------------------------ properties and saving

        private static readonly string[] props = { "Temperature", "Pressure", "Mass Flow", "Molar Flow", "Volumetric Flow", "Mass Enthalpy", "Mass Entropy", "Vapor Fraction" };

        public override string[] GetProperties(PropertyType proptype) =>
            proptype == PropertyType.RO ? new string[0] : props;

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su = null)
        {
            var u = su as SharedClasses.SystemsOfUnits.Units ?? new SharedClasses.SystemsOfUnits.SI();
            var p = Phases[0].Properties;
            string unit = GetPropertyUnit(prop, u);
            double? v;
            switch (prop)
            {
                case "Temperature": v = p.temperature; break;
                case "Pressure": v = p.pressure; break;
                case "Mass Flow": v = p.massflow; break;
                case "Molar Flow": v = p.molarflow; break;
                case "Volumetric Flow": v = p.volumetric_flow; break;
                case "Mass Enthalpy": v = p.enthalpy; break;
                case "Mass Entropy": v = p.entropy; break;
                case "Vapor Fraction": v = Phases[2].Properties.molarfraction; break;
                default: return null;
            }
            return v.HasValue ? SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(unit, v.Value) : (object)null;
        }

        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su = null)
        {
            var u = su as SharedClasses.SystemsOfUnits.Units ?? new SharedClasses.SystemsOfUnits.SI();
            switch (prop)
            {
                case "Temperature": return u.temperature;
                case "Pressure": return u.pressure;
                case "Mass Flow": return u.massflow;
                case "Molar Flow": return u.molarflow;
                case "Volumetric Flow": return u.volumetricFlow;
                case "Mass Enthalpy": return u.enthalpy;
                case "Mass Entropy": return u.entropy;
                default: return "";
            }
        }

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su = null)
        {
            double v = SharedClasses.SystemsOfUnits.Converter.ConvertToSI(GetPropertyUnit(prop, su), Convert.ToDouble(propval, System.Globalization.CultureInfo.InvariantCulture));
            switch (prop)
            {
                case "Temperature": SetTemperature(v); return true;
                case "Pressure": SetPressure(v); return true;
                case "Mass Flow": SetMassFlow(v); return true;
                case "Molar Flow": SetMolarFlow(v); return true;
                case "Mass Enthalpy": SetMassEnthalpy(v); return true;
                case "Mass Entropy": SetMassEntropy(v); return true;
                case "Vapor Fraction": SetVaporFraction(v); return true;
                default: return false;
            }
        }

        public override bool LoadData(List<XElement> data)
        {
            bool ok = base.LoadData(data);
            foreach (var ph in Phases.Values)
                foreach (var c in ph.Compounds.Values) ((Compound)c).ConstantProperties = CompoundTable.Get(c.Name);
            return ok;
        }
    }
}
