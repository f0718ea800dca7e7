namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Zeolite preset library - literature values for common zeolite types.
    /// </summary>
    public enum ZeolitePreset
    {
        /// <summary>
        /// Member order matches the Zeolite Preset drop-down, which casts the selected index
        /// straight to this enum. Reordering either one breaks the mapping.
        /// </summary>
        Custom,
        Zeolite3A,
        Zeolite4A,
        Zeolite5A,
        Zeolite13X
    }

    /// <summary>
    /// Langmuir isotherm: q = qmax * b*p / (1 + b*p)
    /// where b = b0 * exp(dH / (R*T)), dH being the (positive) heat of adsorption
    /// </summary>
    public static class LangmuirIsotherm
    {
        /// <summary>
        /// Returns 0 when pressure, temperature or b0 is not positive. R is in J/(mol·K), so dH
        /// must be in J/mol and T in K. When b·p = 1 the loading is exactly qMax/2; when b·p is
        /// much less than 1 it approaches qMax·b·p.
        /// </summary>
        public static double Calculate(double pressure, double temperature, double qMax, double b0, double heatOfAdsorption)
        {
            if (pressure <= 0 || temperature <= 0 || b0 <= 0) return 0.0;
            double R = 8.314462618;
            double b = b0 * Math.Exp(heatOfAdsorption / (R * temperature));
            return qMax * b * pressure / (1.0 + b * pressure);
        }

        /// <summary>
        /// Dual-site Langmuir: sum of two Langmuir sites (e.g., macropore + micropore).
        /// </summary>
        public static double CalculateDual(double pressure, double temperature,
            double qMax1, double b01, double dH1, double qMax2, double b02, double dH2)
        {
            // Each site applies its own zero guards, so a site with b0 <= 0 adds nothing while the
            // other site still counts.
            return Calculate(pressure, temperature, qMax1, b01, dH1) +
                   Calculate(pressure, temperature, qMax2, b02, dH2);
        }
    }

    /// <summary>
    /// Freundlich isotherm: q = KF * p^(1/n)
    /// </summary>
    public static class FreundlichIsotherm
    {
        /// <summary>
        /// Returns 0 for non-positive pressure or KF. Example: KF = 2, n = 2 and p = 100 Pa give 2
        /// · 100^0.5 = 20 mol/kg.
        /// </summary>
        public static double Calculate(double pressure, double KF, double n)
        {
            if (pressure <= 0 || KF <= 0) return 0.0;
            return KF * Math.Pow(pressure, 1.0 / n);
        }
    }

    /// <summary>
    /// Unified isotherm dispatcher for computing per-component loadings.
    /// p_ads / p_des arrays are indexed by the position in the compound key list.
    /// </summary>
    public static class IsothermModels
    {
        /// <summary>
        /// Compute per-component equilibrium loadings using the selected isotherm model.
        /// </summary>
        /// <param name="model">The active isotherm model.</param>
        /// <param name="dataList">Per-component isotherm parameters (ordered).</param>
        /// <param name="pressures">Per-component partial pressures (Pa) at adsorption conditions.</param>
        /// <param name="temperature">Adsorption temperature (K).</param>
        /// <returns>Per-component equilibrium loadings in mol/kg.</returns>
        public static double[] ComputeLoadings(IsothermModel model, IList<ComponentIsothermData> dataList,
            double[] pressures, double temperature)
        {
            // pressures must have at least dataList.Count entries, and entry i is read for
            // component i. Any model not handled below gives a zero loading.
            int n = dataList.Count;
            var result = new double[n];
            for (int i = 0; i < n; i++)
            {
                var d = dataList[i];
                switch (model)
                {
                    case IsothermModel.Langmuir:
                        result[i] = LangmuirIsotherm.Calculate(pressures[i], temperature, d.qSat1, d.b0_1, d.dH1);
                        break;
                    case IsothermModel.DualSiteLangmuir:
                        result[i] = LangmuirIsotherm.CalculateDual(pressures[i], temperature,
                            d.qSat1, d.b0_1, d.dH1, d.qSat2, d.b0_2, d.dH2);
                        break;
                    case IsothermModel.Freundlich:
                        result[i] = FreundlichIsotherm.Calculate(pressures[i], d.KF, d.nF);
                        break;
                    default:
                        result[i] = 0.0;
                        break;
                }
            }
            return result;
        }

        /// <summary>
        /// Get preset parameters for a zeolite type.
        /// Returns a dictionary keyed by canonical component names: N2, O2, CH4, CO, CO2, H2, H2O.
        /// Units: qSat1/qSat2 in mol/kg, b0 in 1/Pa, dH in J/mol, KF in mol/(kg·Pa^(1/n)), n dimensionless.
        /// </summary>
        public static Dictionary<string, ComponentIsothermData> GetPresetParameters(ZeolitePreset preset, IsothermModel model)
        {
            // Only site 1 (qSat1, b0_1, dH1) is filled; site 2 and the Freundlich fields keep the
            // ComponentIsothermData defaults. Custom returns an empty dictionary, so no parameters
            // get replaced.
            var presets = new Dictionary<string, ComponentIsothermData>();
            if (preset == ZeolitePreset.Custom)
                return presets;

            switch (preset)
            {
                case ZeolitePreset.Zeolite3A:
                    AddComponent(presets, "N2", 4.0, 1.0e-9, 11000);
                    AddComponent(presets, "O2", 3.5, 1.2e-9, 10000);
                    AddComponent(presets, "CH4", 2.0, 5.0e-10, 7000);
                    AddComponent(presets, "H2O", 18.0, 5.0e-8, 14000);
                    break;

                case ZeolitePreset.Zeolite4A:
                    AddComponent(presets, "N2", 5.5, 5.0e-9, 12000);
                    AddComponent(presets, "O2", 4.8, 8.0e-9, 10500);
                    AddComponent(presets, "CH4", 3.5, 2.0e-9, 8500);
                    AddComponent(presets, "CO", 4.5, 6.0e-9, 9500);
                    AddComponent(presets, "CO2", 8.0, 2.0e-8, 14000);
                    AddComponent(presets, "H2O", 22.0, 1.0e-7, 15500);
                    break;

                case ZeolitePreset.Zeolite5A:
                    AddComponent(presets, "N2", 5.8, 3.0e-9, 13000);
                    AddComponent(presets, "O2", 5.0, 5.0e-9, 11500);
                    AddComponent(presets, "CH4", 4.0, 1.5e-9, 9000);
                    AddComponent(presets, "CO", 5.0, 4.0e-9, 11000);
                    AddComponent(presets, "CO2", 9.0, 1.5e-8, 16000);
                    AddComponent(presets, "H2O", 20.0, 8.0e-8, 15000);
                    break;

                case ZeolitePreset.Zeolite13X:
                    AddComponent(presets, "N2", 7.0, 1.0e-9, 9500);
                    AddComponent(presets, "O2", 6.5, 1.5e-9, 9000);
                    AddComponent(presets, "CH4", 5.0, 8.0e-10, 8000);
                    AddComponent(presets, "CO", 6.5, 1.2e-9, 9200);
                    AddComponent(presets, "CO2", 10.0, 2.0e-9, 13000);
                    AddComponent(presets, "H2", 3.0, 5.0e-10, 7000);
                    AddComponent(presets, "H2O", 25.0, 5.0e-8, 16000);
                    break;
            }
            return presets;
        }

        private static void AddComponent(Dictionary<string, ComponentIsothermData> presets, string name,
            double qSat1, double b0_1, double dH1)
        {
            // Uses indexer assignment, so a repeated name replaces the earlier entry instead of
            // throwing.
            presets[name] = new ComponentIsothermData
            {
                ComponentName = name,
                qSat1 = qSat1,
                b0_1 = b0_1,
                dH1 = dH1
            };
        }
    }
}
