/*
 * Computes equilibrium adsorbent loadings in mol/kg from partial pressures in Pa and temperature
 * in K, for single components and for mixtures. Langmuir affinities follow b = b0·exp(ΔH/(R·T)),
 * so a positive ΔH makes b fall as T rises; that is why loading at desorption conditions comes out
 * lower than at adsorption. PSACycleModel calls ComputeLoadings twice, once at feed conditions and
 * once at desorption conditions, and ComputeLoadings picks one of three mixture models.
 * GetPresetParameters builds fresh ComponentIsothermData objects for a zeolite preset, keyed by
 * component name.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    /// <summary>
    /// Pure-component and competitive multi-component adsorption isotherm models.
    /// All functions return loading in mol/kg.
    /// Partial pressures must be provided in Pa.
    /// </summary>
    public static class IsothermModels
    {
        /// <summary>
        /// Same value as R_GAS in PSACycleModel; the exponent dH/(R·T) needs dH in J/mol and T in
        /// K.
        /// </summary>
        private const double R = 8.314462; // J/(mol·K)

        // ── Affinity constant ─────────────────────────────────────────────────
        // b(T) = b0 * exp(ΔH / (R*T)),  ΔH is the heat of adsorption (positive) => exothermic
        private static double AffinityConstant(double b0, double dH, double T)
            => b0 * Math.Exp(dH / (R * T));

        // ── Single-component Langmuir ─────────────────────────────────────────
        /// <summary>q = qSat * b * p / (1 + b*p)  [mol/kg]</summary>
        public static double LangmuirPure(ComponentIsothermData d, double p, double T)
        {
            // Zero or negative pressure returns zero loading. With p > 0 and b > 0 the result
            // stays below qSat1.
            if (p <= 0.0) return 0.0;
            // Using the defaults b0_1 = 1e-10, dH1 = 20000 and T = 298.15 K: dH/(RT) ≈ 8.07, exp ≈
            // 3190, b ≈ 3.19e-7 1/Pa. At p = 1e5 Pa, b·p ≈ 0.0319 and q ≈ 5·0.0319/1.0319 ≈ 0.155
            // mol/kg. At 423.15 K, b drops to about 2.9e-8.
            double b = AffinityConstant(d.b0_1, d.dH1, T);
            return d.qSat1 * b * p / (1.0 + b * p);
        }

        // ── Single-component Dual-Site Langmuir ───────────────────────────────
        /// <summary>q = q1*b1*p/(1+b1*p) + q2*b2*p/(1+b2*p)  [mol/kg]</summary>
        public static double DualSiteLangmuirPure(ComponentIsothermData d, double p, double T)
        {
            if (p <= 0.0) return 0.0;
            double b1 = AffinityConstant(d.b0_1, d.dH1, T);
            double b2 = AffinityConstant(d.b0_2, d.dH2, T);
            // The two sites saturate independently, so the total approaches qSat1 + qSat2 (7
            // mol/kg with defaults) at high pressure. Each site follows its own temperature trend
            // through dH1 and dH2.
            return d.qSat1 * b1 * p / (1.0 + b1 * p)
                 + d.qSat2 * b2 * p / (1.0 + b2 * p);
        }

        // ── Single-component Freundlich ───────────────────────────────────────
        /// <summary>q = KF * p^(1/nF)  [mol/kg]</summary>
        public static double FreundlichPure(ComponentIsothermData d, double p, double T)
        {
            // Non-positive KF or nF returns zero; an nF of zero would otherwise make the exponent
            // infinite. With defaults KF = 0.001 and nF = 2 at p = 1e4 Pa, q = 0.001·100 = 0.1
            // mol/kg.
            if (p <= 0.0 || d.KF <= 0.0 || d.nF <= 0.0) return 0.0;
            return d.KF * Math.Pow(p, 1.0 / d.nF);
        }

        // ── Multi-component competitive Langmuir ──────────────────────────────
        /// <summary>
        /// qi = qsat_i * bi * pi / (1 + sum(bj * pj))
        /// partialPressures must be parallel to componentData (Pa).
        /// </summary>
        public static double[] CompetitiveLangmuir(IList<ComponentIsothermData> dataList,
                                                    double[] partialPressures,
                                                    double T)
        {
            // partialPressures must have at least dataList.Count entries in the same order. An
            // empty list returns an empty array.
            int n = dataList.Count;
            double[] b = new double[n];
            // The 1 is the free-site term. Every component's b·p goes into this one shared sum,
            // which is how components compete for sites.
            double denom = 1.0;
            for (int i = 0; i < n; i++)
            {
                b[i] = AffinityConstant(dataList[i].b0_1, dataList[i].dH1, T);
                denom += b[i] * partialPressures[i];
            }
            double[] q = new double[n];
            for (int i = 0; i < n; i++)
                q[i] = dataList[i].qSat1 * b[i] * partialPressures[i] / denom;
            return q;
        }

        // ── Multi-component competitive Dual-Site Langmuir ────────────────────
        /// <summary>
        /// qi = sum_site qsat_i,s * b_i,s * pi / (1 + sum_j b_j,s * pj)
        /// </summary>
        public static double[] CompetitiveDualSiteLangmuir(IList<ComponentIsothermData> dataList,
                                                            double[] partialPressures,
                                                            double T)
        {
            int n = dataList.Count;
            double[] b1 = new double[n];
            double[] b2 = new double[n];
            // Each site keeps its own competition sum: b1 terms crowd only site 1 and b2 terms
            // only site 2. A component strong on site 2 therefore does not displace others from
            // site 1.
            double denom1 = 1.0, denom2 = 1.0;
            for (int i = 0; i < n; i++)
            {
                b1[i] = AffinityConstant(dataList[i].b0_1, dataList[i].dH1, T);
                b2[i] = AffinityConstant(dataList[i].b0_2, dataList[i].dH2, T);
                denom1 += b1[i] * partialPressures[i];
                denom2 += b2[i] * partialPressures[i];
            }
            double[] q = new double[n];
            for (int i = 0; i < n; i++)
                q[i] = dataList[i].qSat1 * b1[i] * partialPressures[i] / denom1
                     + dataList[i].qSat2 * b2[i] * partialPressures[i] / denom2;
            return q;
        }

        // ── Multi-component Freundlich ────────────────────────────────────────
        /// <summary>
        /// Freundlich loading evaluated independently per component from its
        /// partial pressure:  q_i = K_Fi * p_i^(1/n_Fi)  (mol/kg).
        /// </summary>
        public static double[] CompetitiveFreundlich(IList<ComponentIsothermData> dataList,
                                                      double[] partialPressures,
                                                      double T)
        {
            int n = dataList.Count;
            double[] q = new double[n];
            for (int i = 0; i < n; i++)
                q[i] = FreundlichPure(dataList[i], partialPressures[i], T);
            return q;
        }

        // ── Unified dispatcher ────────────────────────────────────────────────
        /// <summary>
        /// Calculates equilibrium loading (mol/kg) for all components given partial pressures.
        /// </summary>
        public static double[] ComputeLoadings(IsothermModel model,
                                                IList<ComponentIsothermData> dataList,
                                                double[] partialPressures,
                                                double T)
        {
            // Any value other than the three listed falls back to competitive Langmuir, which uses
            // only the site-1 parameters.
            switch (model)
            {
                case IsothermModel.Langmuir:
                    return CompetitiveLangmuir(dataList, partialPressures, T);
                case IsothermModel.DualSiteLangmuir:
                    return CompetitiveDualSiteLangmuir(dataList, partialPressures, T);
                case IsothermModel.Freundlich:
                    return CompetitiveFreundlich(dataList, partialPressures, T);
                default:
                    return CompetitiveLangmuir(dataList, partialPressures, T);
            }
        }

        // ── Preset zeolite isotherm parameters ────────────────────────────────
        /// <summary>Returns preset component isotherm data for a known zeolite type.</summary>
        public static Dictionary<string, ComponentIsothermData> GetPresetParameters(ZeolitePreset preset,
                                                                                     IsothermModel model)
        {
            // Each call builds a new dictionary and new objects, so callers may change them
            // without affecting later calls. A preset with no case returns an empty dictionary.
            var result = new Dictionary<string, ComponentIsothermData>();

            switch (preset)
            {
                case ZeolitePreset.Zeolite5A:
                    // 5A and 13X have parameters only for Langmuir and Dual-Site Langmuir. With
                    // Freundlich neither branch runs and the dictionary stays empty.
                    if (model == IsothermModel.Langmuir)
                    {
                        result["Oxygen"] = new ComponentIsothermData
                            { ComponentName = "Oxygen", qSat1 = 2.54, b0_1 = 5.16e-10, dH1 = 12600 };
                        result["Nitrogen"] = new ComponentIsothermData
                            { ComponentName = "Nitrogen", qSat1 = 3.14, b0_1 = 4.93e-10, dH1 = 17200 };
                    }
                    else if (model == IsothermModel.DualSiteLangmuir)
                    {
                        result["Oxygen"] = new ComponentIsothermData
                            { ComponentName = "Oxygen", qSat1 = 1.6, b0_1 = 8.0e-10, dH1 = 11500,
                              qSat2 = 1.1, b0_2 = 2.0e-11, dH2 = 18000 };
                        result["Nitrogen"] = new ComponentIsothermData
                            { ComponentName = "Nitrogen", qSat1 = 2.0, b0_1 = 6.5e-10, dH1 = 15000,
                              qSat2 = 1.2, b0_2 = 5.0e-12, dH2 = 24000 };
                    }
                    break;

                case ZeolitePreset.Zeolite13X:
                    if (model == IsothermModel.Langmuir)
                    {
                        result["Carbon dioxide"] = new ComponentIsothermData
                            { ComponentName = "Carbon dioxide", qSat1 = 6.97, b0_1 = 3.0e-9, dH1 = 25100 };
                        result["Methane"] = new ComponentIsothermData
                            { ComponentName = "Methane", qSat1 = 4.22, b0_1 = 8.5e-10, dH1 = 14000 };
                    }
                    else if (model == IsothermModel.DualSiteLangmuir)
                    {
                        result["Carbon dioxide"] = new ComponentIsothermData
                            { ComponentName = "Carbon dioxide", qSat1 = 4.2, b0_1 = 5.0e-9, dH1 = 27000,
                              qSat2 = 2.77, b0_2 = 4.0e-11, dH2 = 36000 };
                        result["Methane"] = new ComponentIsothermData
                            { ComponentName = "Methane", qSat1 = 3.01, b0_1 = 1.1e-9, dH1 = 15000,
                              qSat2 = 1.21, b0_2 = 2.0e-12, dH2 = 20000 };
                    }
                    break;

                case ZeolitePreset.Zeolite4A:
                    // 4A and 3A ignore the model argument and set only the site-1 Langmuir values.
                    // The site-2 and Freundlich fields keep the ComponentIsothermData defaults.
                    result["Water"] = new ComponentIsothermData
                        { ComponentName = "Water", qSat1 = 11.0, b0_1 = 1.5e-8, dH1 = 44000 };
                    break;

                case ZeolitePreset.Zeolite3A:
                    result["Water"] = new ComponentIsothermData
                        { ComponentName = "Water", qSat1 = 9.5, b0_1 = 1.2e-8, dH1 = 48000 };
                    break;
            }

            return result;
        }
    }
}
