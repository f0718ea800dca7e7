using System;
using System.Collections.Generic;
using System.Linq;

namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    /// <summary>
    /// Simplified PSA / TSA cycle model based on equilibrium working capacity + mass balance.
    ///
    /// Cycle steps:
    ///   A) Pressurisation  (P_des → P_ads)       PressurisationTimeFraction of the cycle
    ///   B) Feed/Adsorption (P_ads)               half of the remaining cycle time
    ///   C) Blowdown        (P_ads → P_des)       a quarter of the remaining cycle time
    ///   D) Purge           (P_des)               a quarter of the remaining cycle time,
    ///                                            using part of the raffinate as purge gas
    /// </summary>
    public static class PSACycleModel
    {
        /// <summary>
        /// Same value as R in IsothermModels; the two must stay equal so void-gas moles agree with
        /// the isotherm units.
        /// </summary>
        private const double R_GAS = 8.314462; // J/(mol·K)

        // ── Public entry point ────────────────────────────────────────────────
        public static void Calculate(
            AdsorberConfiguration  cfg,
            IList<ComponentIsothermData> componentData,
            double[] feedMolarFlows,          // mol/s per component, parallel to componentData
            double   T_ads,                   // K, adsorption temperature
            double   P_ads,                   // Pa, adsorption pressure
            double   gasMolarDensity,         // mol/m3 at P_ads, T_ads (for void-space correction)
            AdsorberResults results)
        {
            // feedMolarFlows must have at least n entries. Results lists are only appended to, so
            // reusing one AdsorberResults accumulates steps and components.
            int n = componentData.Count;

            // ── Derived quantities ────────────────────────────────────────────
            double T_des   = cfg.DesorptionTemperature;
            double P_des   = cfg.DesorptionPressure;
            double mAds    = cfg.Bed.AdsorbentMass;           // kg
            double eps     = cfg.Bed.VoidFraction;
            // BedVolume × eps is the gas-filled volume; defaults give 1.43 × 0.4 ≈ 0.57 m3.
            double V_bed   = cfg.Bed.BedVolume * eps;         // m3  free volume
            double t_cycle = cfg.CycleTime;                   // s
            double tPres   = cfg.PressurisationTimeFraction;  // fraction of cycle
            // Example: tPres 0.1 gives tAds 0.45 and 0.225 each for blowdown and purge, summing to
            // 1.0; tPres above 1 makes every later duration negative.
            double tAds    = (1.0 - tPres) / 2.0;            // feed/adsorption time fraction

            // Step durations (s)
            double dt_press = tPres   * t_cycle;
            double dt_ads   = tAds    * t_cycle;
            double dt_bd    = tAds / 2.0 * t_cycle;
            double dt_purge = tAds / 2.0 * t_cycle;

            double totalFeed = 0.0;
            foreach (var f in feedMolarFlows) totalFeed += f;

            // ── Feed mol fractions ────────────────────────────────────────────
            double[] yFeed = new double[n];
            // Zero total feed leaves all fractions at zero, so partial pressures and loadings are
            // zero rather than NaN.
            for (int i = 0; i < n; i++)
                yFeed[i] = totalFeed > 0.0 ? feedMolarFlows[i] / totalFeed : 0.0;

            // Feed partial pressures in Pa
            double[] pFeed  = new double[n];
            double[] pDes   = new double[n];
            for (int i = 0; i < n; i++)
            {
                // Ideal partial pressures; desorption uses the feed composition, scaled only by
                // total pressure.
                pFeed[i] = yFeed[i] * P_ads;
                pDes[i]  = yFeed[i] * P_des;
            }

            // Equilibrium loadings at adsorption and desorption conditions (mol/kg)
            double[] qAds = IsothermModels.ComputeLoadings(cfg.IsothermModel, componentData, pFeed, T_ads);
            double[] qDes = IsothermModels.ComputeLoadings(cfg.IsothermModel, componentData, pDes,  T_des);

            // Working capacity per component (mol/kg)
            double[] dQ = new double[n];
            // Clamped so no component gets a negative working capacity in the step balances below.
            for (int i = 0; i < n; i++)
                dQ[i] = Math.Max(0.0, qAds[i] - qDes[i]);

            // ── Void-space compressibility factor ─────────────────────────────
            double zRef = gasMolarDensity > 0.0 && T_ads > 0.0 ? P_ads / (gasMolarDensity * R_GAS * T_ads) : 1.0;
            // Guard: if Z is non-positive or unreasonably large (>2) use 1.0 (ideal gas)
            if (zRef <= 0.0 || zRef > 2.0) zRef = 1.0;

            // ── Moles exchanged per step ──────────────────────────────────────

            // Step A: Pressurisation: void space filled + components adsorbed during ramp
            //  - void gas compressed from P_des to P_ads
            double nVoidPress = V_bed * (P_ads - P_des) / (zRef * R_GAS * T_ads);
            double nAdsLoad1  = 0.0;
            for (int i = 0; i < n; i++)
                nAdsLoad1 += dQ[i] * mAds * tPres;  // incremental loading during pressurisation
            // Void term with defaults, Z = 1, P_ads 1e5 Pa and 298.15 K: 0.952 × 80000 / 2479 ≈
            // 30.7 mol. Z falls back to 1 when the density is not positive or Z lies outside (0,
            // 2].
            double nPressStep = nVoidPress + nAdsLoad1;

            var stepA = new CycleStepResult
            {
                StepName      = "Pressurisation",
                Duration      = dt_press,
                EndPressure   = P_ads,
                MolesExchanged = nPressStep
            };
            for (int i = 0; i < n; i++) stepA.Composition[componentData[i].ComponentName] = yFeed[i];
            results.CycleSteps.Add(stepA);

            // Step B: Feed / Adsorption – the non-adsorbed part of the feed leaves as raffinate
            double[] nAds = new double[n];
            // Adsorbed moles are not capped by the feed; nRaff below is clamped at zero when this
            // exceeds the fed amount.
            for (int i = 0; i < n; i++)
                nAds[i] = dQ[i] * mAds * (1.0 - tPres);  // the rest of the working capacity (blowdown and purge release all of it)
            double nAdsTotal = 0.0;
            foreach (var qt in nAds) nAdsTotal += qt;

            double[] nThrough = new double[n];
            // The feed is continuous: over a cycle all of it passes the beds in their feed steps.
            for (int i = 0; i < n; i++)
                nThrough[i] = feedMolarFlows[i] * t_cycle;

            // Outlet stream at adsorption pressure: outlet = feed - adsorbed.
            double[] nRaff = new double[n];
            for (int i = 0; i < n; i++)
                nRaff[i] = Math.Max(0.0, nThrough[i] - nAds[i]);
            double nOut = 0.0;
            foreach (var r in nRaff) nOut += r;
            double[] yAdsOut = new double[n];
            // All fractions stay zero when nothing leaves, avoiding division by zero.
            for (int i = 0; i < n; i++)
                yAdsOut[i] = nOut > 0.0 ? nRaff[i] / nOut : 0.0;

            var stepB = new CycleStepResult
            {
                StepName      = "Feed/Adsorption",
                Duration      = dt_ads,
                EndPressure   = P_ads,
                MolesExchanged = nAdsTotal
            };
            for (int i = 0; i < n; i++) stepB.Composition[componentData[i].ComponentName] = yAdsOut[i];
            results.CycleSteps.Add(stepB);

            // Step C: Blowdown – components partially desorb and are recovered as desorbate
            // Removed gas = void gas released from P_ads to P_des + desorbed adsorbate
            double nVoidBD = nVoidPress;   // gas released from void space: what pressurisation brought in
            double[] nDesorbed = new double[n];
            // Half of each working capacity leaves here, and the purge step takes the other half.
            for (int i = 0; i < n; i++)
                nDesorbed[i] = Math.Max(0.0, dQ[i]) * mAds * 0.5;  // average partial desorption
            double nDesorbedTotal = 0.0;
            foreach (var nd in nDesorbed) nDesorbedTotal += nd;
            double nBD = nVoidBD + nDesorbedTotal;

            // Composition of blowdown = mix of void gas (the raffinate that repressurised the bed) +
            // desorbed components
            var yBD = new double[n];
            // nBD·yBD[i] recovers nVoidBD·yAdsOut[i] + nDesorbed[i] for the balance below.
            for (int i = 0; i < n; i++)
                yBD[i] = nBD > 0.0 ? (nVoidBD * yAdsOut[i] + nDesorbed[i]) / nBD : 0.0;

            var stepC = new CycleStepResult
            {
                StepName      = "Blowdown",
                Duration      = dt_bd,
                EndPressure   = P_des,
                MolesExchanged = nBD
            };
            for (int i = 0; i < n; i++) stepC.Composition[componentData[i].ComponentName] = yBD[i];
            results.CycleSteps.Add(stepC);

            // Step D: Purge – part of the raffinate sweeps the bed at desorption pressure
            double nPurgeThrough = cfg.PurgeFraction * nOut;

            // Moles of each component in the purge gas and desorbed during purge
            var nAdsPurge = new double[n];   // desorbed adsorbate
            var nDilute   = new double[n];   // purge gas (raffinate composition)
            // Purge gas carries the feed-step outlet composition.
            for (int i = 0; i < n; i++)
                nDilute[i]   = nPurgeThrough * yAdsOut[i];
            for (int i = 0; i < n; i++)
                nAdsPurge[i] = Math.Max(0.0, dQ[i]) * mAds * 0.5;  // partial desorption

            double nAdsPurgeTotal = 0.0;
            foreach (var d in nAdsPurge) nAdsPurgeTotal += d;
            double nPurgeCount = nPurgeThrough + nAdsPurgeTotal;
            var yPurge       = new double[n];
            for (int i = 0; i < n; i++)
                yPurge[i] = nPurgeCount > 0.0 ? (nDilute[i] + nAdsPurge[i]) / nPurgeCount : 0.0;

            var stepD = new CycleStepResult
            {
                StepName      = "Purge",
                Duration      = dt_purge,
                EndPressure   = P_des,
                MolesExchanged = nPurgeCount
            };
            for (int i = 0; i < n; i++) stepD.Composition[componentData[i].ComponentName] = yPurge[i];
            results.CycleSteps.Add(stepD);

            // ── Overall stream balances ───────────────────────────────────────
            // Desorbate = blowdown + purge effluent, averaged over the cycle (mol/s)
            var desorbateFlows = new double[n];
            // Step moles divided by t_cycle give flows averaged over the whole cycle.
            for (int i = 0; i < n; i++)
                desorbateFlows[i] = (nBD * yBD[i] + nPurgeCount * yPurge[i]) / t_cycle;

            // Raffinate = feed-step product less the part used as purge gas (mol/s)
            var raffinateFlows = new double[n];
            // The purge gas comes out of the feed-step product; the flow is clamped at zero per
            // component.
            for (int i = 0; i < n; i++)
                raffinateFlows[i] = Math.Max(0.0, nRaff[i] / t_cycle - nDilute[i] / t_cycle);

            // Part of the raffinate is used to repressurise the bed: per compound, the void gas at
            // the raffinate composition (released again at blowdown) and its pressurisation loading.
            for (int i = 0; i < n; i++)
                raffinateFlows[i] = Math.Max(0.0, raffinateFlows[i] - (nVoidPress * yAdsOut[i] + dQ[i] * mAds * tPres) / t_cycle);

            // Per-component results at cycle-average conditions
            for (int i = 0; i < n; i++)
            {
                // AdsorbedMolarFlow is the working capacity taken up and released per cycle, as in
                // the equilibrium model.
                results.ComponentResults.Add(new ComponentLoadingResult
                {
                    ComponentName     = componentData[i].ComponentName,
                    LoadingAdsorption = qAds[i],
                    LoadingDesorption = qDes[i],
                    AdsorbedMolarFlow  = dQ[i] * mAds / t_cycle,
                    RaffinateMolarFlow = raffinateFlows[i],
                    DesorbateMolarFlow = desorbateFlows[i]
                });
            }

            // Purge molar flow (for reporting)
            results.PurgeMolarFlow = nPurgeThrough / t_cycle;
        }
    }
}
