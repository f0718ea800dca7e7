// Stand-in for the host simulator: the rest of the property package base that the electrolyte packages
// (026) call and override: the FlashSpec flash entry, per-name vapour pressure, per-phase property
// dispatch, the RET_/AUX_ vector and mixture helpers (on the ideal models above), save/load/clone,
// the editors' entry points and the flowsheet the package sits in.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using Newtonsoft.Json;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    public enum FlashSpec { T, P, H, S, VAP }

    /// <summary>A phase the package reports, and its index in MaterialStream.Phases.</summary>
    public class PhaseInfo
    {
        public string PhaseLabel { get; set; } = "Disabled";
        public int DWPhaseIndex { get; set; }
    }

    public abstract partial class PropertyPackage
    {
        [XmlIgnore, JsonIgnore]
        public IFlowsheet Flowsheet { get; set; }

        public virtual bool MobileCompatible => true;
        public virtual bool ImplementsCrossPlatformEditor => false;
        public virtual void PopulateCrossPlatformEditor(object container) { }
        public virtual System.Windows.Forms.Form GetEditingForm() => null;

        /// <summary>The phases the flash fills: vapour, liquid 1 and the solid.</summary>
        [XmlIgnore, JsonIgnore]
        public Dictionary<string, PhaseInfo> PhaseMappings { get; } = new Dictionary<string, PhaseInfo>
        {
            { "Vapor", new PhaseInfo { PhaseLabel = "Vapor", DWPhaseIndex = 2 } },
            { "Liquid1", new PhaseInfo { PhaseLabel = "Liquid1", DWPhaseIndex = 3 } },
            { "Liquid2", new PhaseInfo { PhaseLabel = "Disabled", DWPhaseIndex = 4 } },
            { "Liquid3", new PhaseInfo { PhaseLabel = "Disabled", DWPhaseIndex = 5 } },
            { "Aqueous", new PhaseInfo { PhaseLabel = "Disabled", DWPhaseIndex = 6 } },
            { "Solid", new PhaseInfo { PhaseLabel = "Solid", DWPhaseIndex = 7 } },
        };

        // ---------------------------------------------------------------- save, load, clone

        public virtual List<XElement> SaveData() => XMLSerializer.XMLSerializer.Serialize(this);

        public virtual bool LoadData(List<XElement> data) => XMLSerializer.XMLSerializer.Deserialize(this, data);

        public virtual PropertyPackage Clone()
        {
            var pp = (PropertyPackage)Activator.CreateInstance(GetType());
            pp.LoadData(SaveData());
            return pp;
        }

        public virtual object ReturnInstance(string typename) => Activator.CreateInstance(GetType());

        // ---------------------------------------------------------------- flash entries

        /// <summary>Flashes the current stream for a pair of specifications; the base maps the pair to
        /// the flash spec names (T/P, P/H, P/S, P/VAP, T/VAP).</summary>
        public virtual void DW_CalcEquilibrium(FlashSpec spec1, FlashSpec spec2)
        {
            string spec = flashSpecs.FirstOrDefault(kv => spec1 != spec2 && kv.Value.Contains(spec1) && kv.Value.Contains(spec2)).Key
                ?? throw new NotSupportedException(spec1 + "/" + spec2);
            DW_CalcEquilibrium(spec);
        }

        private static readonly Dictionary<string, FlashSpec[]> flashSpecs = new Dictionary<string, FlashSpec[]>
        {
            { "PT", new[] { FlashSpec.T, FlashSpec.P } }, { "PH", new[] { FlashSpec.P, FlashSpec.H } },
            { "PS", new[] { FlashSpec.P, FlashSpec.S } }, { "PVF", new[] { FlashSpec.P, FlashSpec.VAP } },
            { "TVF", new[] { FlashSpec.T, FlashSpec.VAP } },
        };

        /// <summary>The flash spec name as the pair the packages take.</summary>
        public static FlashSpec[] FlashSpecPair(string spec) =>
            flashSpecs.TryGetValue(spec, out var pair) ? pair : throw new ArgumentException("Unknown flash spec: " + spec);

        /// <summary>K-values in the form the flashes call; the base is DW_CalcKvalue(Array, Array, T, P).</summary>
        public virtual double[] DW_CalcKvalue(double[] Vx, double[] Vy, double T, double P, string type = "LV") =>
            DW_CalcKvalue((Array)Vx, (Array)Vy, T, P);

        public virtual double AUX_PVAPi(string name, double T) => AUX_PVAPi(Array.IndexOf(RET_VNAMES(), name), T);

        // ---------------------------------------------------------------- per-phase properties

        public virtual void DW_CalcProp(string property, Phase phase) => DW_CalcPhaseProps(phase);

        public virtual void DW_CalcSolidPhaseProps() { }

        public virtual double DW_CalcEnthalpyDeparture(Array Vx, double T, double P, State st) =>
            DW_CalcEnthalpy(Vx, T, P, st) - RET_Hid(298.15, T, Vx);

        public virtual double DW_CalcEntropyDeparture(Array Vx, double T, double P, State st) =>
            DW_CalcEntropy(Vx, T, P, st) - RET_Sid(298.15, T, P, Vx);

        public List<ICompoundConstantProperties> DW_GetConstantProperties() =>
            Compounds().Cast<ICompoundConstantProperties>().ToList();

        /// <summary>Fugacity coefficients of the phase's compounds (kept on the compounds).</summary>
        public void DW_CalcCompFugCoeff(Phase phase)
        {
            var ph = CurrentMaterialStream.Phases[(int)phase];
            var x = RET_VMOL(phase);
            var phi = DW_CalcFugCoeff(x, ph.Properties.temperature.GetValueOrDefault(), ph.Properties.pressure.GetValueOrDefault(), StateOf(phase));
            int i = 0;
            foreach (var c in ph.Compounds.Values) c.FugacityCoeff = phi[i++];
        }

        /// <summary>Volumetric flow of each compound of a phase (kept on the compounds), m3/s.</summary>
        public void DW_CalcCompVolFlow(int phaseIndex)
        {
            var ph = CurrentMaterialStream.Phases[phaseIndex];
            double rho = ph.Properties.density.GetValueOrDefault();
            foreach (Compound c in ph.Compounds.Values) c.VolumetricFlow = rho > 0 ? c.MassFlow / rho : 0;
        }

        /// <summary>Overall liquid (phase 1) from liquid 1.</summary>
        public void DW_CalcLiqMixtureProps()
        {
            var ms = CurrentMaterialStream;
            var l1 = ms.Phases[3];
            var l = ms.Phases[1];
            foreach (var f in typeof(PhaseProperties).GetFields()) f.SetValue(l.Properties, f.GetValue(l1.Properties));
            foreach (var c in l.Compounds.Values)
            {
                var s = l1.Compounds[c.Name];
                c.MoleFraction = s.MoleFraction; c.MassFraction = s.MassFraction; c.MolarFlow = s.MolarFlow; c.MassFlow = s.MassFlow;
            }
        }

        public void DW_ZerarPhaseProps(Phase phase) => CurrentMaterialStream.Phases[(int)phase].Properties.Clear();

        public void DW_ZerarComposicoes(Phase phase)
        {
            foreach (var c in CurrentMaterialStream.Phases[(int)phase].Compounds.Values)
            { c.MoleFraction = 0; c.MassFraction = 0; c.MolarFlow = 0; c.MassFlow = 0; }
        }

        /// <summary>Properties the base adds to a phase beyond DW_CalcProp (none here).</summary>
        public virtual void CalcAdditionalPhaseProperties(int phaseIndex) { }

        // ---------------------------------------------------------------- vectors

        public double[,] RET_VKij() => new double[Compounds().Count, Compounds().Count];
        public double[] RET_VZRa() => Compounds().Select(c => 0.29056 - 0.08775 * c.Acentric_Factor).ToArray();
        /// <summary>Ideal-gas Cp of each compound, kJ/(kg K).</summary>
        public double[] RET_VCP(double T) => Enumerable.Range(0, Compounds().Count).Select(i => AUX_CPi(i, T) / Compounds()[i].Molar_Weight).ToArray();
        /// <summary>Heat of vaporisation of each compound, kJ/kg.</summary>
        public double[] RET_VHVAP(double T) => Enumerable.Range(0, Compounds().Count).Select(i => AUX_HVAPi(i, T) / Compounds()[i].Molar_Weight).ToArray();

        /// <summary>Ideal-gas enthalpy of a mixture from Tref, kJ/kg.</summary>
        public double RET_Hid(double Tref, double T, Array Vz)
        {
            double h = 0;
            for (int i = 0; i < Vz.Length; i++) h += (double)Vz.GetValue(i) * (AUX_HIGi(i, T) - AUX_HIGi(i, Tref));
            return h / AUX_MMM(Vz);
        }

        public double RET_Hid(double Tref, double T, Phase phase) => RET_Hid(Tref, T, RET_VMOL(phase));

        /// <summary>Ideal-gas entropy of a mixture from Tref and 101325 Pa, with mixing, kJ/(kg K).</summary>
        public double RET_Sid(double Tref, double T, double P, Array Vz)
        {
            double s = 0;
            for (int i = 0; i < Vz.Length; i++)
            {
                double x = (double)Vz.GetValue(i);
                if (x > 0) s += x * (AUX_SIGi(i, T) - AUX_SIGi(i, Tref) - R * Math.Log(P / 101325) - R * Math.Log(x));
            }
            return s / AUX_MMM(Vz);
        }

        public double RET_Sid(double Tref, double T, double P, Phase phase) => RET_Sid(Tref, T, P, RET_VMOL(phase));

        /// <summary>Heat of vaporisation of a mixture given in mass fractions, kJ/kg.</summary>
        public double RET_HVAPM(Array Vw, double T)
        {
            var hv = RET_VHVAP(T);
            double h = 0;
            for (int i = 0; i < Vw.Length; i++) h += (double)Vw.GetValue(i) * hv[i];
            return h;
        }

        /// <summary>Heat of fusion of a mixture given in mass fractions, kJ/kg (none in the table).</summary>
        public double RET_HFUSM(Array Vw, double T) => 0.0;

        public Array AUX_CONVERT_MOL_TO_MASS(double[] Vz)
        {
            double mw = AUX_MMM(Vz);
            var m = RET_VMM();
            return Vz.Select((x, i) => mw > 0 ? x * m[i] / mw : 0).ToArray();
        }

        public Array AUX_CONVERT_MOL_TO_MASS(Array Vz) => AUX_CONVERT_MOL_TO_MASS(Vz.Cast<double>().ToArray());

        /// <summary>Mass fraction of a compound in a phase, from the phase's mole fractions.</summary>
        public double AUX_CONVERT_MOL_TO_MASS(string name, int phaseIndex)
        {
            var comps = CurrentMaterialStream.Phases[phaseIndex].Compounds;
            double mw = comps.Values.Sum(c => c.MoleFraction.GetValueOrDefault() * c.ConstantProperties.Molar_Weight);
            return mw > 0 ? comps[name].MoleFraction.GetValueOrDefault() * comps[name].ConstantProperties.Molar_Weight / mw : 0;
        }

        // ---------------------------------------------------------------- mixture helpers (ideal models)

        /// <summary>Ideal-gas Cp of a phase, kJ/(kg K).</summary>
        public double AUX_CPm(Phase phase, double T)
        {
            var x = RET_VMOL(phase);
            double cp = 0;
            for (int i = 0; i < x.Length; i++) cp += x[i] * AUX_CPi(i, T);
            return cp / AUX_MMM(x);
        }

        /// <summary>Formation enthalpy of a phase at 25 °C, kJ/kg.</summary>
        public double AUX_HFm25(Phase phase)
        {
            var x = RET_VMOL(phase);
            var cs = Compounds();
            double h = 0;
            for (int i = 0; i < x.Length; i++) h += x[i] * cs[i].IG_Enthalpy_of_Formation_25C * 1000;
            return h / AUX_MMM(x);
        }

        /// <summary>Formation entropy of a phase at 25 °C, kJ/(kg K): (ΔHf − ΔGf)/298.15.</summary>
        public double AUX_SFm25(Phase phase)
        {
            var x = RET_VMOL(phase);
            var cs = Compounds();
            double s = 0;
            for (int i = 0; i < x.Length; i++) s += x[i] * (cs[i].IG_Enthalpy_of_Formation_25C - cs[i].IG_Gibbs_Energy_of_Formation_25C) * 1000 / 298.15;
            return s / AUX_MMM(x);
        }

        public double AUX_LIQVISCm(double T, double P, int phaseIndex) => DW_CalcViscosity(RET_VMOL((Phase)phaseIndex), T, P, State.Liquid);
        public double AUX_VAPVISCm(double T, double rho, double MW) => DW_CalcViscosity(RET_VMOL(Phase.Vapor), T, 101325, State.Vapor);
        public double AUX_CONDTL(double T, int phaseIndex) => DW_CalcThermalConductivity(RET_VMOL((Phase)phaseIndex), T, 101325, State.Liquid);
        public double AUX_CONDTG(double T, double P) => DW_CalcThermalConductivity(RET_VMOL(Phase.Vapor), T, P, State.Vapor);
        public double AUX_LIQDENS(double T, double P = 101325, double Pvp = 0, int phaseIndex = 1) => DW_CalcDensity(RET_VMOL((Phase)phaseIndex), T, P, State.Liquid);
        public virtual double AUX_VAPDENS(double T, double P) => DW_CalcDensity(RET_VMOL(Phase.Vapor), T, P, State.Vapor);

        /// <summary>Density of the solid phase from the compounds' liquid densities, kg/m3.</summary>
        public double AUX_SOLIDDENS()
        {
            var w = RET_VMAS(Phase.Solid);
            var cs = Compounds();
            double v = 0;
            for (int i = 0; i < w.Length; i++) v += w[i] / cs[i].Liquid_Density;
            return v > 0 ? 1 / v : 0;
        }

        /// <summary>Solid Cp from mass fractions, kJ/(kg K): ideal-gas Cp as the estimate.</summary>
        public double AUX_SOLIDCP(Array Vw, List<ICompoundConstantProperties> cprops, double T)
        {
            double cp = 0;
            for (int i = 0; i < Vw.Length; i++) cp += (double)Vw.GetValue(i) * AUX_CPi(i, T) / cprops[i].Molar_Weight;
            return cp;
        }

        /// <summary>Surface tension of the liquid, N/m (Macleod-Sugden-like estimate from water's 0.072).</summary>
        public double AUX_SURFTM(double T) => 0.0728 * Math.Pow(Math.Max(0, (647.1 - T) / (647.1 - 293.15)), 1.256);

        /// <summary>Henry constant of a dissolved gas, Pa (mole-fraction basis): the vapour pressure
        /// extrapolated beyond Tc.</summary>
        public double AUX_KHenry(string name, double T) => AUX_PVAPi(Array.IndexOf(RET_VNAMES(), name), T);
    }
}
