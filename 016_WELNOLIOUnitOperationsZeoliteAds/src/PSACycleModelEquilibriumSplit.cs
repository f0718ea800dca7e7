namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// PSA cycle steady-state model using equilibrium-based approach.
    /// Computes per-component working capacity difference between adsorption
    /// and desorption conditions, then splits feed flow between raffinate
    /// (retentate) and desorbate (enriched-in-adsorbed-component permeate).
    /// </summary>
    public static class PSACycleModel
    {
        /// <summary>
        /// Calculate PSA steady-state stream splits.
        /// </summary>
        /// <param name="config">Current adsorber configuration (holds per-component isotherms).</param>
        /// <param name="dataList">Per-component isotherm parameters in feed order.</param>
        /// <param name="feedFlows">Per-component feed molar flows (mol/s).</param>
        /// <param name="T">Adsorption temperature (K).</param>
        /// <param name="P_ads">Adsorption pressure (Pa).</param>
        /// <param name="effectiveCycleTime">Cycle time argument supplied by the unit operation.</param>
        /// <param name="results">Results object to populate.</param>
        public static void Calculate(AdsorberConfiguration config,
                                      IList<ComponentIsothermData> dataList,
                                      double[] feedFlows,
                                      double T,
                                      double P_ads,
                                      double effectiveCycleTime,
                                      AdsorberResults results)
        {
            // An empty component list is treated as an error rather than an empty result, because
            // the split loop below would then produce no component flows.
            int n = dataList.Count;
            if (n == 0)
                throw new InvalidOperationException("No components defined for adsorption.");

            DerivePartialPressuresFromFlows(config, results);

            double totalFeed = feedFlows.Sum();
            if (totalFeed > 0.0 && P_ads > 0.0)
                for (int i = 0; i < n; i++)
                    dataList[i].PartialPressure = feedFlows[i] / totalFeed * P_ads;

            // Adsorption loadings use the PartialPressure stored on each data entry, set above
            // from feedFlows and P_ads when both are positive.
            double[] p_ads_arr = dataList.Select(d => d.PartialPressure).ToArray();
            double P_des = config.DesorptionPressure;
            double T_des = config.DesorptionTemperature;

            var loadingAds = IsothermModels.ComputeLoadings(config.IsothermModel, dataList, p_ads_arr, T);

            var p_des_arr = new double[n];
            double totalPPads = p_ads_arr.Sum();
            // Desorption partial pressures keep the adsorption composition but are rescaled to sum
            // to P_des. Example: 80 and 20 kPa with P_des = 10 kPa give 8 and 2 kPa. All are zero
            // when every adsorption partial pressure is zero.
            for (int i = 0; i < n; i++)
                p_des_arr[i] = totalPPads > 0 ? p_ads_arr[i] / totalPPads * P_des : 0.0;

            var loadingDes = IsothermModels.ComputeLoadings(config.IsothermModel, dataList, p_des_arr, T_des);

            double adsorbentMass = config.Bed.AdsorbentMass;
            double cycleTime = effectiveCycleTime;

            for (int i = 0; i < n; i++)
            {
                // Working capacity is clamped at zero, so a component that loads more at
                // desorption conditions never gives a negative adsorbed flow.
                double workingCap = Math.Max(0.0, loadingAds[i] - loadingDes[i]);
                double adsorbedMolarFlowMax = workingCap * adsorbentMass / cycleTime;

                // Adsorption cannot exceed what the feed supplies. Raffinate plus desorbate
                // therefore equals the component feed while PurgeFraction lies in [0, 1].
                double adsorbedFlow = Math.Min(adsorbedMolarFlowMax, feedFlows[i]);
                double passThrough = feedFlows[i] - adsorbedFlow;

                // Example: feed 1 mol/s, capacity 0.3 mol/s and purge 0.1 give pass-through 0.7,
                // purge 0.07, desorbate 0.37 and raffinate 0.63 mol/s.
                double purgeFlow = config.PurgeFraction * passThrough;
                double desorbateFlow = adsorbedFlow + purgeFlow;
                double finalRaffinate = passThrough - purgeFlow;

                results.ComponentResults.Add(new ComponentLoadingResult
                {
                    ComponentName = dataList[i].ComponentName,
                    LoadingAdsorption = loadingAds[i],
                    LoadingDesorption = loadingDes[i],
                    AdsorbedMolarFlow = adsorbedFlow,
                    RaffinateMolarFlow = Math.Max(0.0, finalRaffinate),
                    DesorbateMolarFlow = Math.Max(0.0, desorbateFlow)
                });
            }
        }

        /// <summary>
        /// Derive per-component partial pressures from feed molar flows and total feed pressure,
        /// using Raoult's law for ideal gases. Sets PartialPressure on each ComponentIsothermData.
        /// </summary>
        private static void DerivePartialPressuresFromFlows(AdsorberConfiguration config, AdsorberResults results)
        {
            // Does nothing unless results carry a positive feed flow and adsorption pressure.
            // Components not found in config keep their previous PartialPressure.
            if (results == null || config.ComponentData.Count == 0)
                return;

            double P_ads = results.AdsorptionPressure;
            double totalFlow = results.FeedMolarFlow;

            if (totalFlow <= 0.0 || P_ads <= 0.0)
                return;

            foreach (var compResult in results.ComponentResults)
            {
                var data = config.GetComponentData(compResult.ComponentName);
                if (data != null)
                {
                    data.PartialPressure = (compResult.TotalMolarFlow / totalFlow) * P_ads;
                }
            }
        }
    }
}
