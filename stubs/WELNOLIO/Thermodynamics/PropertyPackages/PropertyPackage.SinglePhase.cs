// Stand-in for the host simulator: the rest of the property package base that the ThermoPack packages (020)
// call and override: the constructor with the CAPE-OPEN flag, the methods' labels, the single-phase (_ISOL)
// properties, Z, partial volumes, solid enthalpy and Cp, the enthalpy/entropy overrides, the vapour fugacity
// mode and the CAPE-OPEN error helper; the bodies use the ideal models above.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Newtonsoft.Json;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    /// <summary>The labels of the models a package uses (shown to the user).</summary>
    public class PropertyPackageMethods
    {
        public string Vapor_Fugacity = "", Vapor_Enthalpy_Entropy_CpCv = "", Vapor_Density = "";
        public string Liquid_Fugacity = "", Liquid_Enthalpy_Entropy_CpCv = "", Liquid_Density = "";
    }

    public abstract partial class PropertyPackage
    {
        public enum VaporPhaseFugacityCalcMode { Ideal, PengRobinson }

        protected PropertyPackage() { }

        /// <summary>comode: created as a CAPE-OPEN thermo server (never here).</summary>
        protected PropertyPackage(bool comode) { }

        public bool IsConfigurable { get; set; }

        [XmlIgnore, JsonIgnore]
        public PropertyPackageMethods PropertyMethodsInfo { get; } = new PropertyPackageMethods();

        public VaporPhaseFugacityCalcMode VaporPhaseFugacityCalculationMode { get; set; } = VaporPhaseFugacityCalcMode.Ideal;

        /// <summary>When set, enthalpy and entropy come from the two functions below.</summary>
        public bool OverrideEnthalpyCalculation { get; set; }

        [XmlIgnore, JsonIgnore]
        public Func<Array, double, double, State, PropertyPackage, double> EnthalpyCalculationOverride { get; set; }

        [XmlIgnore, JsonIgnore]
        public Func<Array, double, double, State, PropertyPackage, double> EntropyCalculationOverride { get; set; }

        public virtual void ConfigParameters() { }

        public virtual bool SupportsComponent(ICompoundConstantProperties comp) => true;

        public Phase RET_PHASECODE(int phaseIndex) => (Phase)phaseIndex;

        public double[] RET_VTB() => Compounds().Select(c => c.Normal_Boiling_Point).ToArray();

        /// <summary>Liquid density of one compound, kg/m3.</summary>
        public double AUX_LIQDENSi(ICompoundConstantProperties comp, double T) =>
            comp.Molar_Weight / 1000 / AUX_LIQVOLi(Compounds().FindIndex(c => c.Name == comp.Name), T);

        /// <summary>Partial molar volumes of each phase's compounds (ideal: the phase's molar volume).</summary>
        public virtual void DW_CalcCompPartialVolume(Phase phase, double T, double P)
        {
            foreach (var kv in CurrentMaterialStream.Phases.Where(kv => kv.Key > 0))
            {
                double rho = DW_CalcDensity(RET_VMOL((Phase)kv.Key), T, P, kv.Key == 2 ? State.Vapor : State.Liquid);
                foreach (var c in kv.Value.Compounds.Values) c.PartialVolume = c.ConstantProperties.Molar_Weight / rho;
            }
        }

        // ---------------------------------------------------------------- single-phase properties

        private State StateOf(Phase phase) => phase == Phase.Vapor ? State.Vapor : phase == Phase.Solid ? State.Solid : State.Liquid;

        public virtual double DW_CalcCp_ISOL(Phase phase, double T, double P) => DW_CalcCp(RET_VMOL(phase), T, P, StateOf(phase));
        public virtual double DW_CalcCv_ISOL(Phase phase, double T, double P) =>
            DW_CalcCp_ISOL(phase, T, P) - (phase == Phase.Vapor ? R / AUX_MMM(phase) : 0);
        public virtual double DW_CalcK_ISOL(Phase phase, double T, double P) => DW_CalcThermalConductivity(RET_VMOL(phase), T, P, StateOf(phase));
        public virtual double DW_CalcTensaoSuperficial_ISOL(Phase phase, double T, double P) => AUX_SURFTM(T);
        public virtual double DW_CalcMM_ISOL(Phase phase, double T, double P) => AUX_MMM(phase);
        public virtual double DW_CalcViscosidadeDinamica_ISOL(Phase phase, double T, double P) => DW_CalcViscosity(RET_VMOL(phase), T, P, StateOf(phase));
        public virtual double DW_CalcMassaEspecifica_ISOL(Phase phase, double T, double P, double pvp = 0) => DW_CalcDensity(RET_VMOL(phase), T, P, StateOf(phase));
        /// <summary>Vapour pressure of the (first) compound, Pa.</summary>
        public virtual double DW_CalcPVAP_ISOL(double T) => AUX_PVAPi(0, T);

        /// <summary>Enthalpy flow of the stream's liquid and vapour, kW.</summary>
        public virtual double DW_CalcEnergyFlowMistura_ISOL(double T, double P)
        {
            var ms = CurrentMaterialStream;
            double h = ms.Phases[1].Properties.massfraction.GetValueOrDefault() * DW_CalcEnthalpy(RET_VMOL(Phase.Liquid), T, P, State.Liquid)
                + ms.Phases[2].Properties.massfraction.GetValueOrDefault() * DW_CalcEnthalpy(RET_VMOL(Phase.Vapor), T, P, State.Vapor);
            return h * ms.Phases[0].Properties.massflow.GetValueOrDefault();
        }

        // ---------------------------------------------------------------- solids

        /// <summary>Solid Cp of a mixture given in mole fractions, kJ/(kg K).</summary>
        public double DW_CalcSolidHeatCapacityCp(double T, Array Vx, List<ICompoundConstantProperties> cprops) =>
            AUX_SOLIDCP(AUX_CONVERT_MOL_TO_MASS(Vx), cprops, T);

        /// <summary>Solid enthalpy from 298.15 K, kJ/kg: the solid Cp taken at the mean temperature.</summary>
        public double CalcSolidEnthalpyFromCp(double T, Array Vx, List<ICompoundConstantProperties> cprops) =>
            (T - 298.15) * DW_CalcSolidHeatCapacityCp((T + 298.15) / 2, Vx, cprops);

        /// <summary>Throws the exception as the CAPE-OPEN error the arguments describe.</summary>
        public void ThrowCAPEException(Exception ex, string name, string description, string interfaceName, string moreInfo, string operation, string scope, int code)
        {
            throw new InvalidOperationException(name + ": " + description + " (" + operation + ")", ex);
        }
    }
}
