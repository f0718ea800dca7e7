// Stand-in for the host simulator: the property package base. Its own models are the ideal ones
// (Raoult's law with Lee-Kesler vapour pressure, ideal gas, ideal-gas Cp, liquid enthalpy from the heat of
// vaporisation, Rackett liquid density, simple viscosity and conductivity); a package that overrides
// DW_CalcKvalue, DW_CalcFugCoeff, DW_CalcEnthalpy or FlashBase changes what the flashes compute.
// Vectors follow the compound order of CurrentMaterialStream. Enthalpies are kJ/kg (0 for the ideal gas
// at 298.15 K), entropies kJ/(kg K) (0 for the ideal gas at 298.15 K and 101325 Pa).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using Newtonsoft.Json;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Thermodynamics.BaseClasses;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    [Serializable]
    public abstract partial class PropertyPackage : IPropertyPackage
    {
        public const double R = 8.314462618;

        public string Name { get; set; } = "";
        public string Tag { get; set; } = "";
        public string UniqueID { get; set; } = Guid.NewGuid().ToString();
        public string ComponentName { get; set; } = "";
        public string ComponentDescription { get; set; } = "";

        [NonSerialized] private IMaterialStream _ms;

        [XmlIgnore, JsonIgnore]
        public IMaterialStream CurrentMaterialStream
        {
            get => _ms;
            set { _ms = value; RunPostMaterialStreamSetRoutine(); }
        }

        public virtual void RunPostMaterialStreamSetRoutine() { }

        [NonSerialized] private FlashAlgorithm _flash;

        [XmlIgnore, JsonIgnore]
        public virtual FlashAlgorithm FlashBase
        {
            get => _flash ?? (_flash = new NestedLoops());
            set => _flash = value;
        }

        /// <summary>Shows the package's Windows Forms editor: the compounds it sees and their data.</summary>
        public virtual void DisplayEditingForm()
        {
            var f = new Form { Text = ComponentName + " (" + GetType().Name + ")", Width = 520, Height = 320 };
            var grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
            foreach (var h in new[] { "Compound", "Molar mass", "Tc (K)", "Pc (Pa)", "Acentric factor" }) grid.Columns.Add(h, h);
            foreach (var c in Compounds())
                grid.Rows.Add(c.Name, c.Molar_Weight, c.Critical_Temperature, c.Critical_Pressure, c.Acentric_Factor);
            f.Controls.Add(grid);
            f.Show();
        }

        /// <summary>The model that holds the package's binary parameters; the ideal package has none.</summary>
        public virtual object GetModel() => null;

        // ---------------------------------------------------------------- compound data

        /// <summary>Constant properties in the current stream's compound order.</summary>
        public List<ConstantProperties> Compounds()
        {
            if (CurrentMaterialStream == null) throw new InvalidOperationException(ComponentName + ": no current material stream.");
            return CurrentMaterialStream.Phases[0].Compounds.Values.Select(c => (ConstantProperties)c.ConstantProperties).ToList();
        }

        public string[] RET_VNAMES() => Compounds().Select(c => c.Name).ToArray();
        public double[] RET_VTC() => Compounds().Select(c => c.Critical_Temperature).ToArray();
        public double[] RET_VPC() => Compounds().Select(c => c.Critical_Pressure).ToArray();
        public double[] RET_VW() => Compounds().Select(c => c.Acentric_Factor).ToArray();
        public double[] RET_VMM() => Compounds().Select(c => c.Molar_Weight).ToArray();
        public double[] RET_NullVector() => new double[Compounds().Count];
        public double[] RET_UnitaryVector() => Enumerable.Repeat(1.0, Compounds().Count).ToArray();

        public double[] RET_VMOL(Phase phase) =>
            CurrentMaterialStream.Phases[(int)phase].Compounds.Values.Select(c => c.MoleFraction.GetValueOrDefault()).ToArray();

        public double[] RET_VMAS(Phase phase) =>
            CurrentMaterialStream.Phases[(int)phase].Compounds.Values.Select(c => c.MassFraction.GetValueOrDefault()).ToArray();

        /// <summary>Molar mass of a mixture, g/mol.</summary>
        public double AUX_MMM(Array Vz)
        {
            var mw = RET_VMM();
            double s = 0;
            for (int i = 0; i < mw.Length; i++) s += (double)Vz.GetValue(i) * mw[i];
            return s;
        }

        public double AUX_MMM(Phase phase) => AUX_MMM(RET_VMOL(phase));

        // ---------------------------------------------------------------- pure-compound models

        /// <summary>Lee-Kesler vapour pressure, Pa.</summary>
        public virtual double AUX_PVAPi(int i, double T)
        {
            var c = Compounds()[i];
            double Tr = T / c.Critical_Temperature, w = c.Acentric_Factor;
            // Above Tc the Tr^6 terms overflow (hydrogen at room temperature): ln P goes on along its
            // slope at Tc, the Clausius-Clapeyron line that AUX_HVAPi's value at Tc gives.
            if (Tr > 1) return c.Critical_Pressure * Math.Exp((5.82394 + w * 4.83002) * (1 - 1 / Tr));
            return Auxiliary.PROPS.Pvp_leekesler(T, c.Critical_Temperature, c.Critical_Pressure, w);
        }

        /// <summary>Heat of vaporisation from the Lee-Kesler slope (Clausius-Clapeyron), J/mol.</summary>
        public virtual double AUX_HVAPi(int i, double T)
        {
            var c = Compounds()[i];
            double Tr = Math.Min(T / c.Critical_Temperature, 1.0), w = c.Acentric_Factor;
            double d0 = 6.09648 / (Tr * Tr) - 1.28862 / Tr + 6 * 0.169347 * Math.Pow(Tr, 5);
            double d1 = 15.6875 / (Tr * Tr) - 13.4721 / Tr + 6 * 0.43577 * Math.Pow(Tr, 5);
            return Math.Max(0, R * c.Critical_Temperature * Tr * Tr * (d0 + w * d1));
        }

        /// <summary>Ideal-gas enthalpy from 298.15 K, J/mol.</summary>
        public double AUX_HIGi(int i, double T)
        {
            var a = Compounds()[i].IG_Cp_Coefficients;
            Func<double, double> F = t => a[0] * t + a[1] * t * t / 2 + a[2] * t * t * t / 3 + a[3] * t * t * t * t / 4;
            return F(T) - F(298.15);
        }

        /// <summary>Ideal-gas entropy from 298.15 K at 101325 Pa, J/(mol K), pressure term excluded.</summary>
        public double AUX_SIGi(int i, double T)
        {
            var a = Compounds()[i].IG_Cp_Coefficients;
            Func<double, double> F = t => a[0] * Math.Log(t) + a[1] * t + a[2] * t * t / 2 + a[3] * t * t * t / 3;
            return F(T) - F(298.15);
        }

        /// <summary>Ideal-gas Cp, J/(mol K).</summary>
        public double AUX_CPi(int i, double T)
        {
            var a = Compounds()[i].IG_Cp_Coefficients;
            return a[0] + a[1] * T + a[2] * T * T + a[3] * T * T * T;
        }

        /// <summary>Rackett liquid molar volume anchored at the table density, m3/mol.</summary>
        public double AUX_LIQVOLi(int i, double T)
        {
            var c = Compounds()[i];
            double Zra = 0.29056 - 0.08775 * c.Acentric_Factor;
            double Tr = Math.Min(T / c.Critical_Temperature, 0.99), Trr = Math.Min(c.Liquid_Density_Temperature / c.Critical_Temperature, 0.99);
            double Vref = c.Molar_Weight / 1000 / c.Liquid_Density;
            return Vref * Math.Pow(Zra, Math.Pow(1 - Tr, 2.0 / 7) - Math.Pow(1 - Trr, 2.0 / 7));
        }

        // ---------------------------------------------------------------- mixture models

        /// <summary>Fugacity coefficients: 1 in the ideal gas, Psat/P in the ideal liquid.</summary>
        public virtual double[] DW_CalcFugCoeff(Array Vx, double T, double P, State st)
        {
            int n = Vx.Length;
            var phi = new double[n];
            for (int i = 0; i < n; i++) phi[i] = st == State.Vapor ? 1.0 : AUX_PVAPi(i, T) / P;
            return phi;
        }

        /// <summary>K-values from the fugacity coefficients of the two phases.</summary>
        public virtual double[] DW_CalcKvalue(Array Vx, Array Vy, double T, double P)
        {
            var fl = DW_CalcFugCoeff(Vx, T, P, State.Liquid);
            var fv = DW_CalcFugCoeff(Vy, T, P, State.Vapor);
            return fl.Select((f, i) => f / fv[i]).ToArray();
        }

        /// <summary>Mass enthalpy of a phase, kJ/kg.</summary>
        public virtual double DW_CalcEnthalpy(Array Vx, double T, double P, State st)
        {
            double h = 0;
            for (int i = 0; i < Vx.Length; i++)
            {
                double x = (double)Vx.GetValue(i);
                if (x == 0) continue;
                h += x * (AUX_HIGi(i, T) - (st == State.Vapor ? 0 : AUX_HVAPi(i, T)));
            }
            return h / AUX_MMM(Vx);
        }

        /// <summary>Mass entropy of a phase, kJ/(kg K).</summary>
        public virtual double DW_CalcEntropy(Array Vx, double T, double P, State st)
        {
            double s = 0;
            for (int i = 0; i < Vx.Length; i++)
            {
                double x = (double)Vx.GetValue(i);
                if (x == 0) continue;
                double si = st == State.Vapor ? AUX_SIGi(i, T) - R * Math.Log(P / 101325)
                    : AUX_SIGi(i, T) - R * Math.Log(AUX_PVAPi(i, T) / 101325) - AUX_HVAPi(i, T) / T;
                s += x * (si - R * Math.Log(x));
            }
            return s / AUX_MMM(Vx);
        }

        /// <summary>Mass Cp of a phase at fixed composition, kJ/(kg K).</summary>
        public virtual double DW_CalcCp(Array Vx, double T, double P, State st) =>
            (DW_CalcEnthalpy(Vx, T + 0.05, P, st) - DW_CalcEnthalpy(Vx, T - 0.05, P, st)) / 0.1;

        /// <summary>Density of a phase, kg/m3.</summary>
        public virtual double DW_CalcDensity(Array Vx, double T, double P, State st)
        {
            double mw = AUX_MMM(Vx) / 1000;
            if (st == State.Vapor) return P * mw / (R * T);
            double v = 0;
            for (int i = 0; i < Vx.Length; i++) v += (double)Vx.GetValue(i) * AUX_LIQVOLi(i, T);
            return mw / v;
        }

        /// <summary>Viscosity of a phase, Pa s: liquid ln mu = sum x ln mu_i (Andrade data); gas by Lucas
        /// (non-polar form), mixed by Herning-Zipperer.</summary>
        public virtual double DW_CalcViscosity(Array Vx, double T, double P, State st)
        {
            var cs = Compounds();
            if (st != State.Vapor)
            {
                double lnmu = 0;
                for (int i = 0; i < cs.Count; i++) lnmu += (double)Vx.GetValue(i) * (cs[i].Liquid_Viscosity_A + cs[i].Liquid_Viscosity_B / T);
                return Math.Exp(lnmu);
            }
            double num = 0, den = 0;
            for (int i = 0; i < cs.Count; i++)
            {
                double y = (double)Vx.GetValue(i), sq = Math.Sqrt(cs[i].Molar_Weight);
                num += y * AUX_VAPVISCi(i, T) * sq;
                den += y * sq;
            }
            return num / den;
        }

        public double AUX_VAPVISCi(int i, double T)
        {
            var c = Compounds()[i];
            double Tr = T / c.Critical_Temperature, Pcb = c.Critical_Pressure / 1e5;
            double xi = 0.176 * Math.Pow(c.Critical_Temperature / (Math.Pow(c.Molar_Weight, 3) * Math.Pow(Pcb, 4)), 1.0 / 6);
            double f = 0.807 * Math.Pow(Tr, 0.618) - 0.357 * Math.Exp(-0.449 * Tr) + 0.340 * Math.Exp(-4.058 * Tr) + 0.018;
            return f / xi * 1e-7;
        }

        /// <summary>Thermal conductivity of a phase, W/(m K): liquid by Sato-Riedel (mass-weighted), gas by
        /// Eucken (mole-weighted).</summary>
        public virtual double DW_CalcThermalConductivity(Array Vx, double T, double P, State st)
        {
            var cs = Compounds();
            double mw = AUX_MMM(Vx), k = 0;
            for (int i = 0; i < cs.Count; i++)
            {
                double x = (double)Vx.GetValue(i), M = cs[i].Molar_Weight;
                if (x == 0) continue;
                if (st != State.Vapor)
                {
                    double Tr = Math.Min(T / cs[i].Critical_Temperature, 1), Tbr = cs[i].Normal_Boiling_Point / cs[i].Critical_Temperature;
                    k += x * M / mw * 1.11 / Math.Sqrt(M) * (3 + 20 * Math.Pow(1 - Tr, 2.0 / 3)) / (3 + 20 * Math.Pow(1 - Tbr, 2.0 / 3));
                }
                else k += x * AUX_VAPVISCi(i, T) / (M / 1000) * (AUX_CPi(i, T) - R + 2.25 * R);
            }
            return k;
        }

        // ---------------------------------------------------------------- flashes

        /// <summary>Flash of the current stream's overall composition; enthalpy in kJ/kg, entropy in
        /// kJ/(kg K), the estimate is a temperature (or a pressure for T-VF).</summary>
        public virtual IFlashCalculationResult CalculateEquilibrium2(FlashCalculationType calctype, double val1, double val2, double initialestimate)
        {
            var z = RET_VMOL(Phase.Mixture);
            object[] r;
            double T = double.NaN, P = double.NaN;
            switch (calctype)
            {
                case FlashCalculationType.PressureTemperature: P = val1; T = val2; r = (object[])FlashBase.Flash_PT(z, P, T, this); break;
                case FlashCalculationType.PressureEnthalpy: P = val1; r = (object[])FlashBase.Flash_PH(z, P, val2, initialestimate, this); T = (double)r[4]; break;
                case FlashCalculationType.PressureEntropy: P = val1; r = (object[])FlashBase.Flash_PS(z, P, val2, initialestimate, this); T = (double)r[4]; break;
                case FlashCalculationType.PressureVaporFraction: P = val1; r = (object[])FlashBase.Flash_PV(z, P, val2, initialestimate, this); T = (double)r[4]; break;
                case FlashCalculationType.TemperatureVaporFraction: T = val1; r = (object[])FlashBase.Flash_TV(z, T, val2, initialestimate, this); P = (double)r[4]; break;
                default: throw new NotSupportedException(calctype.ToString());
            }
            var res = new FlashCalculationResult
            {
                CalculatedTemperature = T, CalculatedPressure = P, VaporPhaseMoleFraction = (double)r[1],
                LiquidPhase1MoleFractions = (double[])r[2], VaporPhaseMoleFractions = (double[])r[3],
                Kvalues = (double[])r[calctype == FlashCalculationType.PressureTemperature ? 9 : 6],
            };
            RecordSolverData(calctype, z, val2, res);
            return res;
        }

        /// <summary>Flash of the composition given (in the flowsheet's compound order) on a scratch copy of the
        /// current stream: enthalpy in J/mol and entropy in J/(mol K), given and returned.</summary>
        public virtual IFlashCalculationResult CalculateEquilibrium(FlashCalculationType calctype, double val1, double val2, double[] mixmolefrac, object constraints, double initialestimate)
        {
            var saved = CurrentMaterialStream;
            var ms = saved != null ? (MaterialStream)((MaterialStream)saved).Clone() : new MaterialStream();
            if (saved == null) ms.SetCompounds(Flowsheet.SelectedCompounds.Values.Select(c => CompoundTable.Get(c.Name)));
            ms.SetOverallComposition(mixmolefrac);
            CurrentMaterialStream = ms;
            try
            {
                double mw = AUX_MMM(mixmolefrac);
                bool molarSpec = calctype == FlashCalculationType.PressureEnthalpy || calctype == FlashCalculationType.PressureEntropy;
                var r = (FlashCalculationResult)CalculateEquilibrium2(calctype, val1, molarSpec ? val2 / mw : val2, initialestimate);
                double T = r.CalculatedTemperature.Value, P = r.CalculatedPressure.Value, V = r.VaporPhaseMoleFraction;
                var x = r.LiquidPhase1MoleFractions;
                var y = r.VaporPhaseMoleFractions;
                Func<Func<double[], State, double>, double> molar = prop =>
                    (V < 1 ? (1 - V) * AUX_MMM(x) * prop(x, State.Liquid) : 0) + (V > 0 ? V * AUX_MMM(y) * prop(y, State.Vapor) : 0);
                r.CalculatedEnthalpy = molar((v, st) => DW_CalcEnthalpy(v, T, P, st));
                r.CalculatedEntropy = molar((v, st) => DW_CalcEntropy(v, T, P, st));
                return r;
            }
            finally { _ms = saved; }
        }

        /// <summary>Compressibility factor of a phase (1 in the ideal gas).</summary>
        public virtual double AUX_Z(double[] Vx, double T, double P, PhaseName state) =>
            P * AUX_MMM(Vx) / 1000 / (DW_CalcDensity(Vx, T, P, state == PhaseName.Vapor ? State.Vapor : State.Liquid) * R * T);

        /// <summary>Flashes the current stream by its spec and fills its phases.</summary>
        public virtual void DW_CalcEquilibrium(string spec)
        {
            var ms = CurrentMaterialStream;
            var p0 = ms.Phases[0].Properties;
            FlashCalculationResult r;
            switch (spec)
            {
                case "PT": r = (FlashCalculationResult)CalculateEquilibrium2(FlashCalculationType.PressureTemperature, p0.pressure.Value, p0.temperature.Value, 0); break;
                case "PH": r = (FlashCalculationResult)CalculateEquilibrium2(FlashCalculationType.PressureEnthalpy, p0.pressure.Value, p0.enthalpy.Value, p0.temperature.GetValueOrDefault()); break;
                case "PS": r = (FlashCalculationResult)CalculateEquilibrium2(FlashCalculationType.PressureEntropy, p0.pressure.Value, p0.entropy.Value, p0.temperature.GetValueOrDefault()); break;
                case "PVF": r = (FlashCalculationResult)CalculateEquilibrium2(FlashCalculationType.PressureVaporFraction, p0.pressure.Value, ms.Phases[2].Properties.molarfraction.Value, p0.temperature.GetValueOrDefault()); break;
                case "TVF": r = (FlashCalculationResult)CalculateEquilibrium2(FlashCalculationType.TemperatureVaporFraction, p0.temperature.Value, ms.Phases[2].Properties.molarfraction.Value, p0.pressure.GetValueOrDefault()); break;
                default: throw new ArgumentException("Unknown flash spec: " + spec);
            }
            double T = r.CalculatedTemperature.Value, P = r.CalculatedPressure.Value, V = r.VaporPhaseMoleFraction;
            // The stream's state first (packages read T and P from the mixture phase).
            p0.temperature = T;
            p0.pressure = P;
            SetPhase(Phase.Vapor, T, P, V, r.VaporPhaseMoleFractions);
            SetPhase(Phase.Liquid1, T, P, 1 - V, r.LiquidPhase1MoleFractions);
            SetPhase(Phase.Liquid, T, P, 1 - V, r.LiquidPhase1MoleFractions);
            if (V > 0) DW_CalcPhaseProps(Phase.Vapor);
            if (V < 1) { DW_CalcPhaseProps(Phase.Liquid1); DW_CalcPhaseProps(Phase.Liquid); }
            DW_CalcOverallProps();
        }

        private void SetPhase(Phase phase, double T, double P, double frac, double[] x)
        {
            var ph = CurrentMaterialStream.Phases[(int)phase];
            ph.Properties.Clear();
            ph.Properties.temperature = T;
            ph.Properties.pressure = P;
            ph.Properties.molarfraction = frac;
            ph.Properties.massfraction = frac > 0 ? frac * AUX_MMM(x) / AUX_MMM(RET_VMOL(Phase.Mixture)) : 0;
            double ntot = CurrentMaterialStream.Phases[0].Properties.molarflow.GetValueOrDefault();
            var comps = ph.Compounds.Values.ToList();
            double mw = frac > 0 ? AUX_MMM(x) : 0;
            for (int i = 0; i < comps.Count; i++)
            {
                double xi = frac > 0 ? x[i] : 0;
                comps[i].MoleFraction = xi;
                comps[i].MassFraction = mw > 0 ? xi * comps[i].ConstantProperties.Molar_Weight / mw : 0;
                comps[i].MolarFlow = ntot * frac * xi;
                comps[i].MassFlow = comps[i].MolarFlow * comps[i].ConstantProperties.Molar_Weight / 1000;
            }
        }

        /// <summary>Fills the properties of one phase from its composition, T and P.</summary>
        public virtual void DW_CalcPhaseProps(Phase phase)
        {
            var ph = CurrentMaterialStream.Phases[(int)phase];
            var pr = ph.Properties;
            var x = RET_VMOL(phase);
            double T = pr.temperature.Value, P = pr.pressure.Value;
            var st = phase == Phase.Vapor ? State.Vapor : State.Liquid;
            double mw = AUX_MMM(x);
            double ntot = CurrentMaterialStream.Phases[0].Properties.molarflow.GetValueOrDefault();
            pr.molecularWeight = mw;
            pr.molarflow = ntot * pr.molarfraction;
            pr.massflow = pr.molarflow * mw / 1000;
            double mtot = CurrentMaterialStream.Phases[0].Properties.massflow.GetValueOrDefault();
            pr.massfraction = mtot > 0 ? pr.massflow / mtot : pr.molarfraction;
            pr.density = DW_CalcDensity(x, T, P, st);
            pr.volumetric_flow = pr.massflow / pr.density;
            pr.enthalpy = DW_CalcEnthalpy(x, T, P, st);
            pr.entropy = DW_CalcEntropy(x, T, P, st);
            pr.molar_enthalpy = pr.enthalpy * mw;
            pr.molar_entropy = pr.entropy * mw;
            pr.enthalpyF = pr.enthalpy + AUX_HFm25(phase);
            pr.entropyF = pr.entropy;
            pr.heatCapacityCp = DW_CalcCp(x, T, P, st);
            pr.heatCapacityCv = st == State.Vapor ? pr.heatCapacityCp - R / mw : pr.heatCapacityCp;
            var cs = Compounds();
            double cpig = 0;
            for (int i = 0; i < cs.Count; i++) cpig += x[i] * AUX_CPi(i, T);
            pr.idealGasHeatCapacityRatio = cpig / (cpig - R);
            pr.viscosity = DW_CalcViscosity(x, T, P, st);
            pr.kinematic_viscosity = pr.viscosity / pr.density;
            pr.thermalConductivity = DW_CalcThermalConductivity(x, T, P, st);
            pr.compressibilityFactor = P * mw / 1000 / (pr.density * R * T);
        }

        /// <summary>Fills the mixture phase (index 0) from the vapour and liquid phases.</summary>
        public virtual void DW_CalcOverallProps()
        {
            var ms = CurrentMaterialStream;
            var m = ms.Phases[0].Properties;
            var parts = new[] { ms.Phases[2].Properties, ms.Phases[3].Properties }.Where(p => p.molarfraction > 0).ToList();
            Func<Func<PhaseProperties, double?>, double> massAvg = g => parts.Sum(p => p.massfraction.GetValueOrDefault() * g(p).GetValueOrDefault());
            m.temperature = parts[0].temperature;
            m.pressure = parts[0].pressure;
            m.molarfraction = 1;
            m.massfraction = 1;
            m.molecularWeight = AUX_MMM(RET_VMOL(Phase.Mixture));
            m.massflow = m.molarflow * m.molecularWeight / 1000;
            m.volumetric_flow = parts.Sum(p => p.volumetric_flow.Value);
            m.density = m.volumetric_flow > 0 ? m.massflow / m.volumetric_flow : parts.Sum(p => p.massfraction.Value * p.density.Value);
            m.enthalpy = massAvg(p => p.enthalpy);
            m.entropy = massAvg(p => p.entropy);
            m.enthalpyF = massAvg(p => p.enthalpyF);
            m.entropyF = massAvg(p => p.entropyF);
            m.heatCapacityCp = massAvg(p => p.heatCapacityCp);
            m.heatCapacityCv = massAvg(p => p.heatCapacityCv);
            m.viscosity = massAvg(p => p.viscosity);
            m.thermalConductivity = massAvg(p => p.thermalConductivity);
            m.kinematic_viscosity = m.viscosity / m.density;
            m.molar_enthalpy = m.enthalpy * m.molecularWeight;
            m.molar_entropy = m.entropy * m.molecularWeight;
            m.compressibilityFactor = parts.Sum(p => p.molarfraction.Value * p.compressibilityFactor.Value);
        }
    }
}
