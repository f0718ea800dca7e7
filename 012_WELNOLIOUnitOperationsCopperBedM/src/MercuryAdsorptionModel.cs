/*
 * Computes a mercury sorbent bed's equilibrium loading, breakthrough time and outlet concentration
 * from a configuration and the inlet gas state. Calculate is the entry point. It takes the loading
 * either straight from MaxHgCapacity or from the Langmuir or Freundlich isotherm at the Hg partial
 * pressure. It then derives either a stoichiometric lifetime or a Wheeler-Jonas breakthrough time
 * with a logistic outlet curve. Concentrations are µg/m3 at actual conditions unless named Nm3,
 * and are converted through the gas molar density against the NTP density. ApplyPreset only
 * rewrites configuration fields that Calculate later reads, and the class holds no mutable state.
 */
using System;

namespace WELNOLIO.UnitOperations.CopperBedMercuryAdsorber
{
    // =========================================================================
    //  CORE MODEL FUNCTIONS
    // =========================================================================
    public static class MercuryAdsorptionModel
    {
        private const double R = 8.314462;
        private const double M_Hg = 200.59;
        private const double T_NTP = 273.15;
        private const double P_NTP = 101_325.0;

        // NTP molar density: 1 / 0.02241383 = 44.615 mol/Nm3
        private static readonly double RHO_MOL_NTP = P_NTP / (R * T_NTP);

        // ---- Unit conversions -----------------------------------------------

        /// <summary>
        /// Mole fraction to mass concentration (ug Hg / m3).
        /// C = yHg x rho_molar x M_Hg x 1e6
        /// </summary>
        public static double MoleFractionToConcentration(double y_Hg, double gasMolarDensity)
        {
            // Multiplying by M_Hg in g/mol gives g/m3 and the 1e6 turns that into µg/m3; any
            // non-positive input returns 0 rather than a negative concentration.
            if (y_Hg <= 0.0 || gasMolarDensity <= 0.0) return 0.0;
            return y_Hg * gasMolarDensity * M_Hg * 1e6;
        }

        public static double ActualToNormal(double C_act, double gasMolarDensity)
        {
            if (C_act <= 0.0 || gasMolarDensity <= 0.0) return 0.0;
            // Scales by the ratio of NTP to actual molar density; for example 100 µg/m3 at 1537
            // mol/m3 gives 100 × 44.615 / 1537 ≈ 2.90 µg/Nm3, and NormalToActual is its inverse.
            return C_act * RHO_MOL_NTP / gasMolarDensity;
        }

        public static double NormalToActual(double C_nm3, double gasMolarDensity)
        {
            if (C_nm3 <= 0.0 || gasMolarDensity <= 0.0) return 0.0;
            return C_nm3 * gasMolarDensity / RHO_MOL_NTP;
        }

        /// <summary>
        /// mol/kg times g/mol is g/kg, which equals mg/g, so 0.4985 mol/kg × 200.59 ≈ 100 mg/g.
        /// </summary>
        public static double MolPerKgToMgPerG(double q_molkg) { return q_molkg * M_Hg; }
        public static double MgPerGToUgPerG(double q_mgg) { return q_mgg * 1000.0; }

        // ---- Langmuir isotherm ----------------------------------------------
        private static double LangmuirB(double b0, double dH, double T)
        {
            // At the default 313.15 K and 6e4 J/mol the exponent is about 23.0, so b ≈ 2e-6 ×
            // 1.0e10 ≈ 2.0e4 1/Pa.
            return b0 * Math.Exp(dH / (R * T));  // dH positive: b decreases with T
        }

        public static double LangmuirLoading(double qSat, double b0, double dH,
                                              double p_Hg, double T)
        {
            if (p_Hg <= 0.0 || T <= 0.0) return 0.0;
            double b = LangmuirB(b0, dH, T);
            // Loading rises almost linearly while b·p is small and levels off toward qSat, so for
            // positive inputs it stays below qSat and is in the same unit.
            return qSat * b * p_Hg / (1.0 + b * p_Hg);
        }

        // ---- Freundlich isotherm --------------------------------------------
        public static double FreundlichLoading(double K_F, double n_F, double p_Hg)
        {
            if (p_Hg <= 0.0 || K_F <= 0.0 || n_F <= 0.0) return 0.0;
            // Unlike Langmuir this ignores temperature and has no ceiling; loading keeps growing
            // as p^(1/n_F).
            return K_F * Math.Pow(p_Hg, 1.0 / n_F);
        }

        // ---- Isotherm dispatcher --------------------------------------------
        public static double ComputeEquilibriumLoading(
            CopperBedConfiguration cfg, double p_Hg, double T)
        {
            // Any model value other than Freundlich falls through to Langmuir.
            if (cfg.IsothermModel == HgIsothermModel.Freundlich)
                return FreundlichLoading(cfg.K_F, cfg.n_F, p_Hg);
            return LangmuirLoading(cfg.qSat, cfg.b0, cfg.dH, p_Hg, T);
        }

        // ---- Wheeler-Jonas breakthrough time --------------------------------
        public static double WheelerJonasBreakthroughTime(
            double q_e_mgg,
            double W,
            double C_in,
            double C_b,
            double Q,
            double k_v,
            out double t_s,
            out double delta_t)
        {
            t_s = delta_t = 0.0;
            // Zero or negative inlet concentration, flow or sorbent mass gives an infinite
            // lifetime, with both out values left at 0.
            if (C_in <= 0.0 || Q <= 0.0 || W <= 0.0) return double.PositiveInfinity;

            // q in mg/g times W in kg times 1e6 is the held Hg in µg; dividing by µg/m3 × m3/s
            // gives seconds.
            double num = q_e_mgg * W * 1e6;
            double den = C_in * Q;
            t_s = num / den;

            // The floor caps the ratio at 1e6, and a C_b at or above C_in is replaced by a ratio
            // just above 1 so the logarithm stays finite; for example C_in 100, C_b 1 and k_v
            // 0.002 give delta_t = ln(99)/0.002 ≈ 2298 s.
            double ratio = C_in / Math.Max(C_b, C_in * 1e-6);
            if (ratio <= 1.0) ratio = 1.000001;

            // A ratio below 2 makes the logarithm negative, so delta_t is negative and t_b comes
            // out later than t_s.
            delta_t = (k_v > 0.0) ? (1.0 / k_v) * Math.Log(ratio - 1.0) : 0.0;

            double t_b = t_s - delta_t;
            // A correction larger than t_s would give a negative time, so the result is floored at
            // 0.
            return Math.Max(0.0, t_b);
        }

        // ---- Outlet concentration (overloaded bed scenario) -----------------
        public static double WheelerJonasOutletConcentration(
            double C_in, double t_s, double k_v, double t)
        {
            if (C_in <= 0.0) return 0.0;
            // With no mass-transfer rate the curve becomes a step from 0 to C_in at t_s.
            if (k_v <= 0.0) return (t >= t_s) ? C_in : 0.0;
            // On this logistic curve C_out = C_in/2 at t = t_s. The ±700 cut-offs keep Math.Exp
            // below double overflow near 709. An infinite t_s lands in the zero branch.
            double arg = k_v * (t_s - t);
            if (arg > 700.0) return 0.0;
            if (arg < -700.0) return C_in;
            return Math.Min(C_in, Math.Max(0.0, C_in / (1.0 + Math.Exp(arg))));
        }

        // ---- Sorbent preset presets -----------------------------------------
        public static void ApplyPreset(CopperBedConfiguration cfg, SorbentPreset preset)
        {
            // Each preset rewrites MaxHgCapacity, the parameters of both isotherms, k_v, bulk
            // density and void fraction; SorbentMass, mode and isotherm choice are kept, so
            // BedVolume shifts with the new density.
            switch (preset)
            {
                case SorbentPreset.CuSOnAlumina:
                    cfg.MaxHgCapacity = 100.0; cfg.qSat = 0.50; cfg.b0 = 2.0e-6;
                    cfg.dH = 6.0e4; cfg.K_F = 8.0; cfg.n_F = 3.0;
                    cfg.k_v = 0.002;
                    cfg.Bed.BulkDensity = 700.0; cfg.Bed.VoidFraction = 0.40;
                    break;

                case SorbentPreset.CopperOnActivatedCarbon:
                    cfg.MaxHgCapacity = 200.0; cfg.qSat = 1.00; cfg.b0 = 1.0e-6;
                    cfg.dH = 5.5e4; cfg.K_F = 15.0; cfg.n_F = 2.5;
                    cfg.k_v = 0.003;
                    cfg.Bed.BulkDensity = 450.0; cfg.Bed.VoidFraction = 0.45;
                    break;

                case SorbentPreset.SulphurImpregnatedCarbon:
                    cfg.MaxHgCapacity = 150.0; cfg.qSat = 0.75; cfg.b0 = 3.0e-6;
                    cfg.dH = 5.8e4; cfg.K_F = 12.0; cfg.n_F = 2.8;
                    cfg.k_v = 0.0025;
                    cfg.Bed.BulkDensity = 500.0; cfg.Bed.VoidFraction = 0.42;
                    break;

                    // Custom: leave all fields unchanged
            }
        }

        // ---- Master calculation orchestrator --------------------------------

        /// <summary>
        /// <paramref name="gasMolarDensity"/>: molar density of gas (mol/m3),
        ///   M_Hg = 200.59 g/mol.
        /// <paramref name="Q_actual"/>: actual volumetric flow (m3/s), used for
        ///   Wheeler-Jonas breakthrough time and mass removal.
        /// </summary>
        public static void Calculate(
            CopperBedConfiguration cfg,
            double C_in_actual,    // inlet Hg conc, actual (ug/m3)
            double P,              // pressure (Pa)
            double T,              // temperature (K)
            double gasMolarDensity,// mol/m3 from stream state
            double Q_actual,       // actual volumetric flow (m3/s)
            CopperBedResults results)
        {
            // Only the capacity, lifetime, outlet and removal fields of results are written here;
            // stream-condition, inlet and pressure-drop fields keep whatever they held.
            double W = cfg.Bed.SorbentMass;
            // A non-positive molar density makes this 0, which the floor below then replaces with
            // C_in × 1e-6.
            double C_b = NormalToActual(cfg.BreakthroughConcentrationNm3, gasMolarDensity);
            C_b = Math.Max(C_b, C_in_actual * 1e-6);  // avoid log(infinity)

            double q_e_molkg, q_e_mgg, q_e_ugg;

            if (cfg.OperationMode == CopperBedOperationMode.CapacityBased)
            {
                // The conversion to mol/kg lets both modes share the unit steps below, and it
                // round-trips: 100 mg/g → 0.4985 mol/kg → 100 mg/g.
                q_e_molkg = cfg.MaxHgCapacity / M_Hg;
            }
            else
            {
                // This is the Hg partial pressure in Pa (mole fraction × P), which is what the
                // isotherms take.
                double p_Hg = gasMolarDensity > 0.0
                  ? C_in_actual * P / (gasMolarDensity * M_Hg * 1e6)
                  : 0.0;
                // Example: 100 µg/m3 at 1537 mol/m3 and 4e6 Pa gives p_Hg ≈ 1.30e-3 Pa; Langmuir
                // defaults at 313.15 K give b·p ≈ 26 and q ≈ 0.48 mol/kg ≈ 97 mg/g.
                q_e_molkg = ComputeEquilibriumLoading(cfg, p_Hg, T);
            }

            q_e_mgg = MolPerKgToMgPerG(q_e_molkg);             // mg Hg / g sorbent
            q_e_ugg = MgPerGToUgPerG(q_e_mgg);                 // ug Hg / g sorbent

            results.EquilibriumCapacity = q_e_mgg;
            // mg/g times kg equals g, hence the 1e-3 to reach kg; 100 mg/g over 1000 kg holds 100
            // kg of Hg.
            results.TotalBedCapacityKg = (q_e_mgg * W) * 1e-3;

            // Breakthrough time
            double t_s = 0.0, delta_t = 0.0;
            double C_out;

            if (cfg.OperationMode == CopperBedOperationMode.CapacityBased)
            {
                // Pure stoichiometric lifetime with no mass-transfer spread; for example 1e5 µg/g
                // × 1000 kg × 1e3 = 1e11 µg, fed at 100 µg/m3 × 1 m3/s, lasts 1e9 s.
                double t_b = Q_actual > 0.0 && C_in_actual > 0.0
                  ? q_e_ugg * W * 1e3 / (C_in_actual * Q_actual)   // ug/g * kg / (ug/m3 * m3/s) = s
                  : double.PositiveInfinity;

                results.BedLifetimeSeconds = t_b;
                results.StoichiometricBreakthroughTime = t_b;
                results.MassTransferCorrection = 0.0;

                // This mode has no outlet curve, so the outlet is reported at the breakthrough
                // target, efficiency becomes 1 − C_b/C_in, and BedAgeHours is not used.
                C_out = C_b;
                results.BedSaturationFraction = 0.0;
            }
            else
            {
                double t_b = WheelerJonasBreakthroughTime(
                  q_e_mgg, W, C_in_actual, C_b, Q_actual, cfg.k_v,
                  out t_s, out delta_t);

                results.BedLifetimeSeconds = t_b;
                results.StoichiometricBreakthroughTime = t_s;
                results.MassTransferCorrection = delta_t;

                double t_age = cfg.BedAgeHours * 3600.0;
                // The logistic midpoint is t_s, not t_b; an infinite t_b is passed instead so that
                // the outlet stays 0.
                C_out = WheelerJonasOutletConcentration(C_in_actual,
                  double.IsPositiveInfinity(t_b) ? t_b : t_s, cfg.k_v, t_age);
                // A zero lifetime counts as fully saturated, while an infinite one gives 0.
                results.BedSaturationFraction = t_b > 0.0 ? Math.Min(1.0, t_age / t_b) : 1.0;
            }

            // Keeps the removal between 0 and C_in whichever branch produced C_out.
            C_out = Math.Max(0.0, Math.Min(C_in_actual, C_out));
            double Hg_removed = C_in_actual - C_out;   // ug/m3

            results.OutletHgConcentration = C_out;
            results.OutletHgConcentrationNm3 = ActualToNormal(C_out, gasMolarDensity);
            results.HgRemovalEfficiency = C_in_actual > 0.0 ? Hg_removed / C_in_actual : 0.0;

            results.HgRemovedMassFlow = Hg_removed * Q_actual;  // ug/s
            // µg/s divided by g/mol × 1e6 µg/g gives mol/s.
            results.HgRemovedMolarFlow = results.HgRemovedMassFlow / (M_Hg * 1e6);
        }
    }
}
