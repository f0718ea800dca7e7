/*
 * Models a zeolite adsorber in a flowsheet: it splits one feed stream into a raffinate and a
 * desorbate outlet by working out each component's working capacity from isotherm loadings at
 * adsorption and desorption conditions. Calculate first finds and checks the streams and
 * configuration. It then builds an ordered list of isotherm data per component and runs either the
 * in-class equilibrium model or PSACycleModel, each of which appends one split per component to
 * Results. Totals, key-component figures, heat of adsorption and Ergun pressure drop are then
 * derived and written to the two outlets. Config is the persisted input that editors and the
 * property grid both write; Results is rebuilt on each run and cleared by DeCalculate.
 */
namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
    using WELNOLIO.ExtensionMethods;
    using WELNOLIO.GlobalSettings;
    using WELNOLIO.Interfaces;
    using WELNOLIO.Interfaces.Enums;
    using WELNOLIO.Interfaces.Enums.GraphicObjects;
    using WELNOLIO.SharedClasses;
    using WELNOLIO.SharedClasses.SystemsOfUnits;
    using WELNOLIO.Support;
    using WELNOLIO.Thermodynamics.Streams;
    using WELNOLIO.UI.Shared;
    using WELNOLIO.UnitOperations.UnitOperations;
    using WELNOLIO.UnitOperations.ZeoliteAdsorber.Shared;
    using Eto.Forms;
    using Newtonsoft.Json;
    using SkiaSharp;
    using SkiaSharp.Views.Desktop;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;
    using System.Xml.Linq;

    /// <summary>
    /// Flowsheet unit with one feed inlet and two outlets. All model inputs live in Config. The
    /// stream fields are caches that ResolveStreams refills at the start of each Calculate, and
    /// again in DeCalculate when they are null.
    /// </summary>
    public class ZeoliteAdsorberUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Inlet connector 0. It is excluded from all three serializers, so it is null after
        /// loading or cloning until ResolveStreams runs.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        private MaterialStream FeedInlet;

        /// <summary>
        /// Outlet connector 0. It receives the non-adsorbed flow, set by a PH flash at the reduced
        /// pressure.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        private MaterialStream RaffinateOutlet;

        /// <summary>
        /// Outlet connector 1. It receives the adsorbed flow plus purge, at the desorption
        /// temperature and pressure.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        private MaterialStream DesorbateOutlet;

        /// <summary>
        /// Decoded resource image for DrawMode 2. It is built on the first draw that needs it and
        /// reused afterwards.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        private SKImage _image;
        /// <summary>
        /// Temp file used to move the resource bitmap into SkiaSharp; Draw deletes it whenever it
        /// still exists.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// Single editor window; DisplayEditForm reuses it until it is disposed.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        public ZeoliteAdsorber.Editors.FormEditorZeoliteAdsorber _editorForm;

        public override SimulationObjectClass ObjectClass => SimulationObjectClass.SeparationEquipment;

        string IExternalUnitOperation.Name => "Zeolite Adsorber";

        string IExternalUnitOperation.Description => "Zeolite adsorption unit operation (PSA/TSA/Equilibrium)";

        public string Prefix => "ZA-";

        public bool IsPremium { get; } = true;

        public override bool MobileCompatible { get => false; }

        public override string GetDisplayName() => "Zeolite Adsorber";

        public override string GetDisplayDescription() => "Zeolite adsorption unit operation (PSA/TSA/Equilibrium)";

        public override string ComponentDescription
        {
            get { return GetDisplayDescription(); }
            set { }
        }

        public override double GetPreferredGraphicObjectWidth() => 64.0;

        public override double GetPreferredGraphicObjectHeight() => 64.0;

        /// <summary>
        /// All user inputs: modes, bed geometry, operating conditions and per-component isotherm
        /// parameters. It is serialized, unlike Results.
        /// </summary>
        public AdsorberConfiguration Config { get; set; } = new AdsorberConfiguration();

        /// <summary>
        /// Null until the first successful Calculate and after DeCalculate. The results form and
        /// the output properties check for null before reading it.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [JsonIgnore]
        public AdsorberResults Results { get; private set; }

        #region Validation

        /// <summary>
        /// Throws on the first invalid input, so Calculate stops before any outlet is changed. It
        /// needs FeedInlet to have been set by ResolveStreams.
        /// </summary>
        private void ValidateInputs()
        {
            if (FeedInlet == null)
                throw new InvalidOperationException("Feed inlet stream not connected.");

            double feedFlow = FeedInlet.GetMolarFlow();
            // A NaN flow fails the comparison with zero, so the separate IsNaN and IsInfinity
            // checks are needed to reject it.
            if (feedFlow <= 0 || double.IsNaN(feedFlow) || double.IsInfinity(feedFlow))
                throw new InvalidOperationException($"Feed molar flow must be positive (got {feedFlow} mol/s).");

            double feedT = FeedInlet.GetTemperature();
            if (feedT <= 0 || double.IsNaN(feedT) || double.IsInfinity(feedT))
                throw new InvalidOperationException($"Feed temperature must be positive (got {feedT} K).");

            double feedP = FeedInlet.GetPressure();
            if (feedP <= 0 || double.IsNaN(feedP) || double.IsInfinity(feedP))
                throw new InvalidOperationException($"Feed pressure must be positive (got {feedP} Pa).");

            // The configured adsorption temperature is only checked when it will actually be used
            // instead of the feed temperature.
            if (!Config.UseInletTemperature)
            {
                double adsT = Config.AdsorptionTemperature;
                if (adsT <= 0 || double.IsNaN(adsT) || double.IsInfinity(adsT))
                    throw new InvalidOperationException($"Adsorption temperature must be positive (got {adsT} K).");
            }

            double desT = Config.DesorptionTemperature;
            if (desT <= 0 || double.IsNaN(desT) || double.IsInfinity(desT))
                throw new InvalidOperationException($"Desorption temperature must be positive (got {desT} K).");

            double desP = Config.DesorptionPressure;
            if (desP <= 0 || double.IsNaN(desP) || double.IsInfinity(desP))
                throw new InvalidOperationException($"Desorption pressure must be positive (got {desP} Pa).");

            // A positive adsorbent mass and cycle time keep the working-capacity flow in
            // RunEquilibriumModel finite, since that flow is mass times capacity divided by cycle
            // time.
            if (Config.Bed.AdsorbentMass <= 0)
                throw new InvalidOperationException("Adsorbent mass must be positive.");

            if (Config.CycleTime <= 0)
                throw new InvalidOperationException("Cycle time must be positive.");

            // Pressure and combined swing need the desorption pressure strictly below the feed
            // pressure. For example, 120000 Pa against a 100000 Pa feed is rejected. Temperature
            // swing alone skips this check.
            if (desP >= feedP && Config.RegenerationMode != RegenerationMode.TemperatureSwing)
                throw new InvalidOperationException(
                    $"Desorption pressure ({desP:F0} Pa) must be lower than feed pressure " +
                    $"({feedP:F0} Pa) for PSA/combined regeneration.");
        }

        /// <summary>
        /// Maps connector indices to roles: inlet 0 is feed, outlet 0 is raffinate and outlet 1 is
        /// desorbate. These match the connector names given in CreateConnectors. An unconnected
        /// port leaves its field null.
        /// </summary>
        private void ResolveStreams()
        {
            FeedInlet = this.GetInletMaterialStream(0);
            RaffinateOutlet = this.GetOutletMaterialStream(0);
            DesorbateOutlet = this.GetOutletMaterialStream(1);
        }

        #endregion

        #region Calculate

        /// <summary>
        /// Runs the whole solve in a fixed order. Streams, then validation, then component data,
        /// then Results, then the model, then aggregates, then pressure drop, then outlets. Each
        /// later step reads what the earlier ones stored.
        /// </summary>
        public override void Calculate(object args = null)
        {
            // Streams must be refreshed before validation, because the cached fields are not
            // serialized and connections may have changed since the last run.
            ResolveStreams();
            ValidateInputs();

            // T_ads feeds both the isotherm loadings and the Ergun gas properties, while P_ads
            // always comes from the feed stream.
            double T_ads = Config.UseInletTemperature
                ? FeedInlet.GetTemperature()
                : Config.AdsorptionTemperature;
            double P_ads = FeedInlet.GetPressure();
            double T_des = Config.DesorptionTemperature;
            double P_des = Config.DesorptionPressure;

            // Get per-component feed flows from the material stream
            var compoundNames = FeedInlet.Phases[0].Compounds.Keys.ToList();
            // Brings Config's component list in line with the feed's compounds before lookups, so
            // preset and user parameters are found by name.
            Config.SyncComponentList(compoundNames);
            // N and the order of compoundNames define the index used by yFeed, feedFlows,
            // pFeedArr, dataList and the per-component results that follow.
            int N = compoundNames.Count;

            var dataList = new List<ComponentIsothermData>(N);
            foreach (var name in compoundNames)
            {
                // A name with no entry gets a new ComponentIsothermData. That entry is not added
                // to Config, so it holds only the type's default parameters for this run.
                var d = Config.GetComponentData(name);
                if (d == null)
                {
                    d = new ComponentIsothermData { ComponentName = name };
                }
                dataList.Add(d);
            }

            // Feed mole composition and total feed flow
            double[] yFeed = FeedInlet.GetOverallComposition();
            // Per-component flow is mole fraction times total flow. For example, y = 0.79 with 10
            // mol/s gives 7.9 mol/s. This relies on GetOverallComposition using the same order as
            // Compounds.Keys.
            double feedFlow = FeedInlet.GetMolarFlow();
            var feedFlows = new double[N];
            for (int i = 0; i < N; i++)
                feedFlows[i] = yFeed[i] * feedFlow;

            // Feed partial pressures (P_total * y_i)
            var pFeedArr = new double[N];
            // These partial pressures drive only the equilibrium model. The PSA model derives
            // its own from feedFlows and P_ads.
            for (int i = 0; i < N; i++)
                pFeedArr[i] = yFeed[i] * P_ads;

            // Prepare results
            Results = new AdsorberResults
            {
                AdsorptionTemperature = T_ads,
                AdsorptionPressure = P_ads,
                DesorptionTemperature = T_des,
                DesorptionPressure = P_des,
                FeedMolarFlow = feedFlow
            };

            // Feed molar flow over feed volumetric flow
            double gasMolarDensity = 0.0;
            // Density is taken from phase 2 first, then from phase 0. Each try block swallows any
            // failure to read the property and leaves zero in place.
            double rhoGas = 0.0;
            try { rhoGas = FeedInlet.Phases[2].Properties.density ?? 0.0; } catch { }
            if (rhoGas <= 0) try { rhoGas = FeedInlet.Phases[0].Properties.density ?? 0.0; } catch { }
            double massFlow = FeedInlet.Phases[0].Properties.massflow ?? 0.0;
            // Without a positive density and mass flow, gasMolarDensity stays 0. Example: 10 mol/s
            // and 0.29 kg/s at 5.8 kg/m3 give 0.05 m3/s, so the density is 200 mol/m3.
            if (rhoGas > 0 && massFlow > 0)
            {
                gasMolarDensity = feedFlow / (massFlow / rhoGas);
            }

            // Run cycle/equilibrium calculation
            if (Config.OperationMode == OperationMode.PSACycle)
            {
                // Both branches append to Results.ComponentResults, so Results has to be created
                // above before either is called.
                PSACycleModel.Calculate(Config, dataList, feedFlows, T_ads, P_ads, gasMolarDensity, Results);
            }
            else
            {
                // The equilibrium branch uses pFeedArr, which is y_i times P_ads, and takes its
                // cycle time from Config.
                RunEquilibriumModel(dataList, feedFlows, pFeedArr, T_ads, P_ads, T_des, P_des);
            }

            // Aggregate stream flows
            double totalRaffinate = 0;
            // Raffinate and desorbate totals are sums of the clamped per-component flows. They
            // also serve as the total molar flows for the outlet streams.
            double totalDesorbate = 0;
            foreach (var cr in Results.ComponentResults)
            {
                totalRaffinate += cr.RaffinateMolarFlow;
                totalDesorbate += cr.DesorbateMolarFlow;
            }
            Results.RaffinateMolarFlow = totalRaffinate;
            Results.DesorbateMolarFlow = totalDesorbate;

            // Key component performance
            double maxCap = -1;
            foreach (var cr in Results.ComponentResults)
            {
                if (cr.AdsorbedMolarFlow > maxCap)
                {
                    maxCap = cr.AdsorbedMolarFlow;
                    Results.KeyComponentName = cr.ComponentName;
                }
            }
            var keyResult = Results.ComponentResults.FirstOrDefault(c => c.ComponentName == Results.KeyComponentName);
            if (keyResult != null && feedFlow > 0)
            {
                // The key name is looked up again in compoundNames to find its feed flow.
                // Component results use the same names, so the index matches.
                double feedKey = feedFlows[compoundNames.IndexOf(Results.KeyComponentName)];
                // Recovery is the desorbate share of the key's feed; for example, 0.4 of 1.0 mol/s
                // gives 0.4. Each ratio is set to 0 when its denominator is zero.
                Results.KeyComponentRecovery = feedKey > 0
                    ? keyResult.DesorbateMolarFlow / feedKey : 0.0;
                Results.KeyComponentPurityDesorbate = totalDesorbate > 0
                    ? keyResult.DesorbateMolarFlow / totalDesorbate : 0.0;
                Results.KeyComponentPurityRaffinate = totalRaffinate > 0
                    ? keyResult.RaffinateMolarFlow / totalRaffinate : 0.0;
            }

            // Heat of adsorption
            double heatAds = 0;
            // Results.ComponentResults[i] is read by index. This works because both models add
            // exactly one entry per dataList item, in dataList order.
            for (int i = 0; i < N; i++)
            {
                var cr = Results.ComponentResults[i];
                // Only positive adsorbed flows contribute, each weighted by its site-1 heat dH1.
                // For example, 0.2 mol/s with 14000 gives 2800.
                if (cr.AdsorbedMolarFlow > 0)
                    heatAds += cr.AdsorbedMolarFlow * dataList[i].dH1;
            }
            Results.HeatOfAdsorption = heatAds;

            // Pressure drop through packed bed (Ergun equation)
            Results.PressureDrop = CalculateErgunPressureDrop(
                Config.Bed, compoundNames, yFeed, feedFlow, T_ads, P_ads);

            // Raffinate outlet pressure: P = P_ads - ΔP
            double P_raffinate = P_ads - Results.PressureDrop;
            // The raffinate leaves at P_ads minus the bed pressure drop. A drop equal to or larger
            // than the feed pressure stops the run here, before either outlet is written.
            if (P_raffinate <= 0)
            {
                throw new Exception(
                    $"Raffinate outlet pressure is non-positive ({P_raffinate:F0} Pa). " +
                    $"Pressure drop ({Results.PressureDrop:F0} Pa) exceeds feed pressure ({P_ads:F0} Pa). " +
                    $"Check bed geometry and flow conditions.");
            }

            // Raffinate outlet temperature from energy balance (PH flash).
            // Adsorption is exothermic, so the raffinate stream is heated by Q_ads / mass_flow.
            double totalMassFlow = FeedInlet.Phases[0].Properties.massflow ?? 0.0;
            // The heat is divided by mass flow times 1000 and added to the feed's mass enthalpy;
            // for example, 2000 over 0.5 kg/s adds 4. With no mass flow, the raffinate keeps the
            // feed enthalpy.
            double raffinateH = totalMassFlow > 0
                ? FeedInlet.GetMassEnthalpy() + Results.HeatOfAdsorption / (totalMassFlow * 1000.0)
                : FeedInlet.GetMassEnthalpy();

            // Update material streams
            SetOutletStream(RaffinateOutlet, compoundNames, Results.ComponentResults,
                cr => cr.RaffinateMolarFlow, totalRaffinate, raffinateH, P_raffinate, usePHFlash: true);
            // The desorbate is set from temperature and pressure rather than enthalpy, using the
            // configured desorption conditions.
            SetOutletStream(DesorbateOutlet, compoundNames, Results.ComponentResults,
                cr => cr.DesorbateMolarFlow, totalDesorbate, T_des, P_des);
        }

        /// <summary>
        /// Equilibrium model: computes loadings at adsorption and desorption conditions and splits
        /// the feed into raffinate and desorbate from the working capacity, cycle time and purge fraction.
        /// </summary>
        private void RunEquilibriumModel(IList<ComponentIsothermData> dataList,
            double[] feedFlows, double[] p_ads_arr,
            double T_ads, double P_ads, double T_des, double P_des)
        {
            // Each component gets a loading at the feed partial pressure and T_ads, and another at
            // the scaled pressure and T_des. The positive difference, times adsorbent mass over
            // cycle time, caps how much can be adsorbed.
            int N = dataList.Count;
            var loadingAds = IsothermModels.ComputeLoadings(Config.IsothermModel, dataList, p_ads_arr, T_ads);

            var p_des_arr = new double[N];
            // Partial pressures keep their feed proportions and are scaled so that they sum to
            // P_des. For example, 400 kPa and 100 kPa with P_des at 100 kPa become 80 kPa and 20
            // kPa. If they sum to zero, every desorption pressure is zero.
            double totalPPads = p_ads_arr.Sum();
            for (int i = 0; i < N; i++)
                p_des_arr[i] = totalPPads > 0 ? p_ads_arr[i] / totalPPads * P_des : 0.0;

            var loadingDes = IsothermModels.ComputeLoadings(Config.IsothermModel, dataList, p_des_arr, T_des);

            double adsorbentMass = Config.Bed.AdsorbentMass;
            double cycleTime = Config.CycleTime;

            for (int i = 0; i < N; i++)
            {
                // A desorption loading above the adsorption loading would give a negative
                // capacity, so it is clamped to zero and that component is not adsorbed.
                double workingCap = Math.Max(0, loadingAds[i] - loadingDes[i]);
                // Example: 2 mol/kg × 100 kg / 600 s = 0.333 mol/s. The Min below then caps it at
                // the component's feed flow.
                double adsorbedFlow = workingCap * adsorbentMass / cycleTime;
                adsorbedFlow = Math.Min(adsorbedFlow, feedFlows[i]);

                double passThrough = feedFlows[i] - adsorbedFlow;
                // Purge takes a share of what passes through. With a feed of 1.0, adsorption of
                // 0.333 and purge fraction 0.1: pass-through is 0.667, purge 0.0667, desorbate 0.4
                // and raffinate 0.6. The two outlets add up to the feed.
                double purgeFlow = Config.PurgeFraction * passThrough;
                double desorbateFlow = adsorbedFlow + purgeFlow;
                double finalRaffinate = passThrough - purgeFlow;

                Results.ComponentResults.Add(new ComponentLoadingResult
                {
                    ComponentName = dataList[i].ComponentName,
                    LoadingAdsorption = loadingAds[i],
                    LoadingDesorption = loadingDes[i],
                    AdsorbedMolarFlow = adsorbedFlow,
                    RaffinateMolarFlow = Math.Max(0, finalRaffinate),
                    DesorbateMolarFlow = Math.Max(0, desorbateFlow)
                });
            }
        }

        /// <summary>
        /// Calculate pressure drop through a packed adsorbent bed using the Ergun equation.
        /// Uses feed gas properties at adsorption conditions and vessel/bed geometry.
        /// </summary>
        private double CalculateErgunPressureDrop(BedGeometry bed, IList<string> compoundKeys,
            double[] moleFracs, double n_feed_total, double T, double P)
        {
            // Returns 0 instead of throwing when geometry, density or molecular weight cannot be
            // set. In that case the raffinate pressure simply equals P_ads.
            double D = bed.VesselDiameter;
            double L = bed.BedLength;
            double d = bed.ParticleDiameter;
            double epsilon = bed.VoidFraction;
            double psi = bed.ParticleSphericity;

            if (D <= 0 || L <= 0 || d <= 0 || epsilon <= 0 || psi <= 0)
                return 0.0;

            double rho = 0;
            // Gas properties are read with the same phase 2, then phase 0 order that Calculate
            // uses for gasMolarDensity.
            try { rho = FeedInlet.Phases[2].Properties.density ?? 0.0; } catch { }
            if (rho <= 0) try { rho = FeedInlet.Phases[0].Properties.density ?? 0.0; } catch { }
            if (rho <= 0) return 0.0;

            double mu = 0;
            try { mu = FeedInlet.Phases[2].Properties.viscosity ?? 0.0; } catch { }
            // If no viscosity can be read, 2e-5 is used in the viscous term instead.
            if (mu <= 0) mu = 2e-5;

            // Molecular weight
            double MW = 0;
            int N = compoundKeys.Count;
            for (int i = 0; i < N; i++)
            {
                // Compounds are looked up by name in phase 0. A key missing from that dictionary
                // would throw here, because this loop has no try block.
                var cp = FeedInlet.Phases[0].Compounds[compoundKeys[i]].ConstantProperties;
                // Mixture molecular weight is the mole-fraction-weighted sum, with each value
                // divided by 1000. For example, 0.79 × 28.0 plus 0.21 × 32.0 gives about 0.0288.
                MW += moleFracs[i] * cp.Molar_Weight / 1000.0;
            }
            if (MW <= 0) return 0.0;

            double A = Math.PI / 4.0 * D * D;
            // Superficial velocity is mass flow over density, shared among the beds, over one
            // bed's cross-section. For example, 10 mol/s × 0.029 / 5.8 / 1 / 0.785 (D = 1) gives
            // about 0.064.
            double u_o = n_feed_total * MW / rho / bed.NumberOfBeds / A;

            // Effective diameter is sphericity times particle diameter, for example 0.9 × 0.002 =
            // 0.0018. Void fraction 0.4 gives omega 0.6 and epsilon cubed 0.064.
            double eq_d = psi * d;
            double omega = 1 - epsilon;
            double epsilon3 = epsilon * epsilon * epsilon;

            double viscousTerm  = 150.0 * mu * u_o * omega * omega / (eq_d * eq_d * epsilon3);
            double inertialTerm = 1.75  * rho * u_o * u_o * omega  / (eq_d * epsilon3);

            // The Ergun gradient, viscous plus inertial, is multiplied by bed length to give the
            // total drop across the bed.
            return (viscousTerm + inertialTerm) * L;
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Writes one outlet. With usePHFlash, T_or_H is a mass enthalpy and the flash spec is set
        /// to PH; otherwise it is a temperature. A null stream is skipped.
        /// </summary>
        private static void SetOutletStream(MaterialStream stream,
            IList<string> componentNames,
            IList<ComponentLoadingResult> componentResults,
            Func<ComponentLoadingResult, double> flowSelector,
            double totalMolarFlow, double T_or_H, double P, bool usePHFlash = false)
        {
            if (stream == null) return;

            stream.SetPressure(P);
            if (usePHFlash) stream.SetMassEnthalpy(T_or_H);
            else stream.SetTemperature(T_or_H);
            if (usePHFlash) stream.SetFlashSpec("PH");

            // A zero or negative total clears every component named in the feed list and returns
            // early, so no per-component flows from the results are applied.
            if (totalMolarFlow <= 0)
            {
                stream.SetMolarFlow(0.0);
                foreach (var name in componentNames)
                    stream.SetOverallCompoundMolarFlow(name, 0.0);
                return;
            }

            stream.SetMolarFlow(totalMolarFlow);

            // Per-component flows are taken by flowSelector from each result and matched to the
            // stream by component name.
            foreach (var cr in componentResults)
                stream.SetOverallCompoundMolarFlow(cr.ComponentName, flowSelector(cr));
        }

        #endregion

        #region DeCalculate

        /// <summary>
        /// Drops Results and clears both outlets. Streams are resolved first if the cache is empty,
        /// for example after loading, so that the outlets can still be found.
        /// </summary>
        public override void DeCalculate()
        {
            Results = null;
            if (RaffinateOutlet == null) ResolveStreams();
            if (RaffinateOutlet != null) RaffinateOutlet.ClearAllProps();
            if (DesorbateOutlet != null) DesorbateOutlet.ClearAllProps();
        }

        #endregion

        #region Connectors / Graphic Object

        /// <summary>
        /// Sets up one feed connector on the left at mid-height and two outlets on the right at a
        /// quarter and three quarters of the height. The energy connector is turned off.
        /// </summary>
        public void CreateConnectors()
        {
            int w = GraphicObject.Width;
            int h = GraphicObject.Height;
            float X = GraphicObject.X;
            float Y = GraphicObject.Y;

            // When exactly one input and two outputs already exist, they are only moved and
            // renamed. Any other count adds three new connection points to whatever connectors are
            // already there.
            if (GraphicObject.InputConnectors.Count == 1 && GraphicObject.OutputConnectors.Count == 2)
            {
                GraphicObject.InputConnectors[0].Position =
                    new WELNOLIO.DrawingTools.Point.Point(X, Y + 0.5f * h);
                GraphicObject.InputConnectors[0].ConnectorName = "Feed Gas In";
                GraphicObject.OutputConnectors[0].Position =
                    new WELNOLIO.DrawingTools.Point.Point(X + w, Y + 0.25f * h);
                GraphicObject.OutputConnectors[0].ConnectorName = "Raffinate Out";
                GraphicObject.OutputConnectors[1].Position =
                    new WELNOLIO.DrawingTools.Point.Point(X + w, Y + 0.75f * h);
                GraphicObject.OutputConnectors[1].ConnectorName = "Desorbate Out";
            }
            else
            {
                var inputC = new ConnectionPoint
                {
                    Position = new WELNOLIO.DrawingTools.Point.Point(X, Y + 0.5f * h),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Feed Gas In"
                };
                GraphicObject.InputConnectors.Add(inputC);

                var outputC1 = new ConnectionPoint
                {
                    Position = new WELNOLIO.DrawingTools.Point.Point(X + w, Y + 0.25f * h),
                    Type = ConType.ConOut,
                    Direction = ConDir.Right,
                    ConnectorName = "Raffinate Out"
                };
                GraphicObject.OutputConnectors.Add(outputC1);

                var outputC2 = new ConnectionPoint
                {
                    Position = new WELNOLIO.DrawingTools.Point.Point(X + w, Y + 0.75f * h),
                    Type = ConType.ConOut,
                    Direction = ConDir.Right,
                    ConnectorName = "Desorbate Out"
                };
                GraphicObject.OutputConnectors.Add(outputC2);
            }

            GraphicObject.EnergyConnector.Active = false;
        }

        /// <summary>
        /// DrawMode 2 draws the bitmap resource and falls back to the vector icon if it cannot be
        /// loaded. DrawMode 1 draws the outline silhouette, and any other mode draws the vector
        /// icon.
        /// </summary>
        public void Draw(object g)
        {
            SKCanvas canvas = (SKCanvas)g;

            if (GraphicObject.DrawMode == 2)
            {
                if (_image == null)
                {
                    try
                    {
                        // SkiaSharp cannot read the resource bitmap directly, so it is saved as
                        // PNG to a temp file and decoded from there. Any failure is swallowed and
                        // leaves _image null.
                        var bmp = Properties.Resources.zeolite_adsorber;
                        if (bmp != null)
                        {
                            _imagePath = System.IO.Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using var stream = new System.IO.FileStream(_imagePath, System.IO.FileMode.Open);
                            using var skbmp = SkiaSharp.SKBitmap.Decode(stream);
                            _image = SKImage.FromBitmap(skbmp);
                        }
                    }
                    catch { }

                    // If decoding fails, this draw call falls back to the vector icon. Because
                    // _image stays null, the load is tried again on the next draw.
                    if (_image == null)
                    {
                        DrawAdsorberIcon(canvas, GraphicObject.X, GraphicObject.Y,
                            GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }

                // The temp file is removed after the first successful load; later draws find no
                // file and skip this step.
                try
                {
                    if (System.IO.File.Exists(_imagePath))
                        System.IO.File.Delete(_imagePath);
                }
                catch { }

                using var paint = new SKPaint
                {
                    IsAntialias = GlobalSettings.Settings.DrawingAntiAlias,
                    FilterQuality = SKFilterQuality.High
                };
                // The cached image is stretched to fill the graphic object's bounds.
                canvas.DrawImage(_image,
                    new SKRect(GraphicObject.X, GraphicObject.Y,
                        GraphicObject.X + GraphicObject.Width,
                        GraphicObject.Y + GraphicObject.Height), paint);
            }
            else if (GraphicObject.DrawMode == 1)
            {
                DrawAdsorberSilhouette(canvas, GraphicObject.X, GraphicObject.Y,
                    GraphicObject.Width, GraphicObject.Height);
            }
            else
            {
                DrawAdsorberIcon(canvas, GraphicObject.X, GraphicObject.Y,
                    GraphicObject.Width, GraphicObject.Height);
            }
        }

        /// <summary>
        /// Draws the vessel in outline only. The sizes all scale from the smaller side: with w = h
        /// = 64, the margin is 3.2, the frame 57.6, rx about 31.7, and the body about 31.7 wide,
        /// centred.
        /// </summary>
        private static void DrawAdsorberSilhouette(SKCanvas canvas, float x, float y, int w, int h)
        {
            using var outline = new SKPaint
            {
                Color = SKColors.Black,
                StrokeWidth = 1.5f,
                IsStroke = true,
                IsAntialias = GlobalSettings.Settings.DrawingAntiAlias
            };

            float margin = Math.Min(w, h) * 0.05f;
            float fx = x + margin;
            float fy = y + margin;
            float fw = w - 2 * margin;
            float fh = h - 2 * margin;
            float rx = fw * 0.55f;
            float cx = fx + fw * 0.5f;
            float vesselTop = fh * 0.12f;
            float recTop = fy + vesselTop * 0.6f;
            float recBot = fy + fh - vesselTop * 0.6f;
            float recW = rx * 0.5f;
            // The corner radius is 22% of the smaller of the vessel width and body height, so the
            // rounding stays in proportion at any size.
            float cornerR = Math.Min(rx, recBot - recTop) * 0.22f;

            var recRect = new SKRect(cx - recW, recTop, cx + recW, recBot);
            var topRect = new SKRect(cx - recW, fy, cx + recW, fy + vesselTop * 2);
            var botRect = new SKRect(cx - recW, fy + fh - vesselTop * 2, cx + recW, fy + fh);

            canvas.DrawOval(topRect, outline);
            canvas.DrawOval(botRect, outline);
            canvas.DrawRoundRect(recRect, cornerR, cornerR, outline);

            // Two small caps are drawn: one on the top head, sitting slightly above the frame, and
            // one on the bottom head, sitting slightly below it.
            float capW = rx * 0.22f;
            float capH = vesselTop * 0.9f;
            var inCap = new SKRect(cx - capW * 0.5f, fy - capH * 0.2f, cx + capW * 0.5f, fy + capH * 0.8f);
            var outCap = new SKRect(cx - capW * 0.5f, fy + fh - capH * 0.8f, cx + capW * 0.5f, fy + fh + capH * 0.2f);
            canvas.DrawRect(inCap, outline);
            canvas.DrawRect(outCap, outline);

            // One side nozzle sits on the right wall, a quarter of the way down the body.
            var sideCap = new SKRect(cx + recW, recTop + (recBot - recTop) * 0.25f,
                cx + recW + rx * 0.25f, recTop + (recBot - recTop) * 0.25f + capH * 0.7f);
            canvas.DrawRect(sideCap, outline);
        }

        /// <summary>
        /// Renders the vector icon onto a transparent offscreen bitmap with its origin at 0,0. Both
        /// icon export methods use it.
        /// </summary>
        private static SKImage DrawAdsorberIcon(int w, int h)
        {
            var bmp = new SKBitmap(new SKImageInfo(w, h));
            using var canvas = new SKCanvas(bmp);
            canvas.Clear(SKColors.Transparent);
            DrawAdsorberIcon(canvas, 0, 0, w, h);
            return SKImage.FromBitmap(bmp);
        }

        /// <summary>
        /// Uses the same geometry as the silhouette, filled and shaded. Shadows are drawn first so
        /// that the vessel shapes paint over them.
        /// </summary>
        private static void DrawAdsorberIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            var vesselFill = new SKColor(95, 110, 170);
            var vesselLine = new SKColor(40, 50, 100);

            float margin = Math.Min(w, h) * 0.05f;
            float fx = x + margin;
            float fy = y + margin;
            float fw = w - 2 * margin;
            float fh = h - 2 * margin;
            float rx = fw * 0.55f;
            float cx = fx + fw * 0.5f;
            float vesselTop = fh * 0.12f;
            float recTop = fy + vesselTop * 0.6f;
            float recBot = fy + fh - vesselTop * 0.6f;
            float recW = rx * 0.5f;
            float cornerR = Math.Min(rx, recBot - recTop) * 0.22f;

            var recRect = new SKRect(cx - recW, recTop, cx + recW, recBot);
            var topRect = new SKRect(cx - recW, fy, cx + recW, fy + vesselTop * 2);
            var botRect = new SKRect(cx - recW, fy + fh - vesselTop * 2, cx + recW, fy + fh);

            IconDrawing.DrawRoundRectShadow(canvas, recRect, cornerR, cornerR, vesselLine, w, h);
            IconDrawing.DrawOvalShadow(canvas, topRect, vesselLine, w, h);
            IconDrawing.DrawOvalShadow(canvas, botRect, vesselLine, w, h);

            IconDrawing.DrawVesselOval(canvas, topRect, vesselFill, vesselLine);
            IconDrawing.DrawVesselOval(canvas, botRect, vesselFill, vesselLine);

            IconDrawing.DrawVesselRoundRect(canvas, recRect, cornerR, cornerR, vesselFill, vesselLine);

            // The bed area is inset to 90% of the body width and 12% from the top and bottom of
            // the body height.
            var beadRect = new SKRect(cx - recW * 0.9f, recTop + (recBot - recTop) * 0.12f,
                cx + recW * 0.9f, recBot - (recBot - recTop) * 0.12f);
            IconDrawing.DrawCatalystBed(canvas, beadRect, vesselLine, 71, 42);

            float capW = rx * 0.22f;
            float capH = vesselTop * 0.9f;
            var inlet = new SKRect(cx - capW * 0.5f, fy - capH * 0.2f,
                cx + capW * 0.5f, fy + capH * 0.8f);
            var outlet = new SKRect(cx - capW * 0.5f, fy + fh - capH * 0.8f,
                cx + capW * 0.5f, fy + fh + capH * 0.2f);
            IconDrawing.DrawVesselRect(canvas, inlet, vesselFill, vesselLine);
            IconDrawing.DrawVesselRect(canvas, outlet, vesselFill, vesselLine);

            var sideCap = new SKRect(cx + recW,
                recTop + (recBot - recTop) * 0.25f,
                cx + recW + rx * 0.25f,
                recTop + (recBot - recTop) * 0.25f + capH * 0.7f);
            IconDrawing.DrawVesselRect(canvas, sideCap, vesselFill, vesselLine);
        }

        #endregion

        #region Custom Editor

        /// <summary>
        /// Keeps a single editor: a new one is created and shown only when none exists or the old
        /// one has been disposed; otherwise the open one is brought to the front.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new ZeoliteAdsorber.Editors.FormEditorZeoliteAdsorber { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else
            {
                _editorForm.Activate();
            }
        }

        /// <summary>
        /// Refreshes the open editor, passing the update to the UI thread when called from another
        /// thread.
        /// </summary>
        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke(new Action(() => _editorForm.UpdateInfo()));
                else
                    _editorForm.UpdateInfo();
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                _editorForm.Close();
                _editorForm = null;
            }
        }

        /// <summary>
        /// Builds the embedded panel as three buttons, each opening its own form. The number format
        /// and unit system are captured once, when the panel is built.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var container = (DynamicLayout)ctner;
            var su = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            string nf = FlowSheet.FlowsheetOptions.NumberFormat;

            Common.CreateAndAddLabelRow(container, "Zeolite Adsorber");
            Common.CreateAndAddDescriptionRow(container,
                "Configure bed/cycle parameters, isotherm parameters, and view results in separate sub-forms.");
            Common.CreateAndAddLabelRow(container, "Configuration");
            Common.CreateAndAddButtonRow(container, "Configuration Parameters...", null, (_, __) =>
            {
                ShowConfigurationForm(nf, su);
            });

            Common.CreateAndAddLabelRow(container, "Isotherm Parameters");
            Common.CreateAndAddButtonRow(container, "Isotherm Parameters...", null, (_, __) =>
            {
                ShowIsothermForm(nf, su);
            });

            Common.CreateAndAddLabelRow(container, "Results");
            Common.CreateAndAddButtonRow(container, "View Results...", null, (_, __) =>
            {
                ShowResultsForm(nf, su);
            });
        }

        /// <summary>
        /// Edits only trigger a flowsheet recalculation when the global setting for solving on
        /// property change is on.
        /// </summary>
        private void CallSolverIfNeeded()
        {
            if (GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
                FlowSheet.RequestCalculation(null);
        }

        /// <summary>
        /// Opens a tabbed form whose handlers write directly into Config. Each valid edit may ask
        /// for a recalculation. The dropdowns turn the selected index into an enum, so the list
        /// order must match the enum declaration order.
        /// </summary>
        private void ShowConfigurationForm(string nf, IUnitsOfMeasure su)
        {
            var modelContainer = Common.GetDefaultContainer();
            modelContainer.Tag = "Model";

            var bedContainer = Common.GetDefaultContainer();
            bedContainer.Tag = "Bed Geometry";

            var opContainer = Common.GetDefaultContainer();
            opContainer.Tag = "Operating Conditions";

            var psaContainer = Common.GetDefaultContainer();
            psaContainer.Tag = "PSA Cycle";

            // -- Model tab --
            Common.CreateAndAddLabelRow(modelContainer, "Model Selection");
            Common.CreateAndAddDropDownRow(modelContainer, "Operation Mode",
                new List<string> { "Equilibrium", "PSA Cycle" }, (int)Config.OperationMode,
                (dd, e) => { Config.OperationMode = (OperationMode)dd.SelectedIndex; CallSolverIfNeeded(); });

            Common.CreateAndAddDropDownRow(modelContainer, "Isotherm Model",
                new List<string> { "Langmuir", "Dual-Site Langmuir", "Freundlich" }, (int)Config.IsothermModel,
                (dd, e) => { Config.IsothermModel = (IsothermModel)dd.SelectedIndex; CallSolverIfNeeded(); });

            // The preset list follows ZeolitePreset's order: Custom, 3A, 4A, 5A, 13X.
            Common.CreateAndAddDropDownRow(modelContainer, "Zeolite Preset",
                new List<string> { "Custom", "Zeolite 3A", "Zeolite 4A", "Zeolite 5A", "Zeolite 13X" },
                (int)Config.Preset,
                (dd, e) =>
                {
                    Config.Preset = (ZeolitePreset)dd.SelectedIndex;
                    // Choosing Custom only stores the choice and leaves the existing parameters as
                    // they are.
                    if (Config.Preset != ZeolitePreset.Custom)
                    {
                        // GetPresetParameters returns entries keyed by names such as N2 or CO2.
                        // These only line up with Config entries whose ComponentName matches
                        // exactly.
                        var presetParams = IsothermModels.GetPresetParameters(Config.Preset, Config.IsothermModel);
                        foreach (var kvp in presetParams)
                        {
                            var existing = Config.GetComponentData(kvp.Key);
                            if (existing != null)
                            {
                                // All eight parameters are overwritten. Preset entries set only
                                // qSat1, b0_1 and dH1, so site 2 and the Freundlich values are
                                // reset to the defaults of a new ComponentIsothermData.
                                existing.qSat1 = kvp.Value.qSat1;
                                existing.b0_1 = kvp.Value.b0_1;
                                existing.dH1 = kvp.Value.dH1;
                                existing.qSat2 = kvp.Value.qSat2;
                                existing.b0_2 = kvp.Value.b0_2;
                                existing.dH2 = kvp.Value.dH2;
                                existing.KF = kvp.Value.KF;
                                existing.nF = kvp.Value.nF;
                            }
                            else
                            {
                                // Preset components that are not yet in Config are added, which
                                // can place names in Config that the feed does not contain.
                                Config.ComponentData.Add(kvp.Value);
                            }
                        }
                    }
                    CallSolverIfNeeded();
                });

            Common.CreateAndAddDropDownRow(modelContainer, "Regeneration Mode",
                new List<string> { "Pressure Swing", "Temperature Swing", "Combined" }, (int)Config.RegenerationMode,
                (dd, e) => { Config.RegenerationMode = (RegenerationMode)dd.SelectedIndex; CallSolverIfNeeded(); });

            // -- Bed tab --
            Common.CreateAndAddLabelRow(bedContainer, "Bed Geometry");
            // Dimensional inputs are shown in the flowsheet's units and converted to SI before
            // being stored. Text that is not a valid expression is ignored, and the value stays as
            // it was.
            Common.CreateAndAddTextBoxRow(bedContainer, nf, "Adsorbent Mass (" + su.mass + ")",
                Config.Bed.AdsorbentMass.ConvertFromSI(su.mass),
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.Bed.AdsorbentMass = tb.Text.ParseExpressionToDouble().ConvertToSI(su.mass);
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(bedContainer, nf, "Void Fraction (-)", Config.Bed.VoidFraction,
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.Bed.VoidFraction = tb.Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(bedContainer, nf, "Bulk Density (" + su.density + ")",
                Config.Bed.BulkDensity.ConvertFromSI(su.density),
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.Bed.BulkDensity = tb.Text.ParseExpressionToDouble().ConvertToSI(su.density);
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(bedContainer, nf, "Number of Beds (PSA)", Config.Bed.NumberOfBeds,
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        // The parsed value is truncated to an integer, so 2.7 becomes 2. The Ergun
                        // velocity divides by this count.
                        Config.Bed.NumberOfBeds = (int)tb.Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(bedContainer, nf, "Vessel Diameter (" + su.diameter + ")",
                Config.Bed.VesselDiameter.ConvertFromSI(su.diameter),
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.Bed.VesselDiameter = tb.Text.ParseExpressionToDouble().ConvertToSI(su.diameter);
                        CallSolverIfNeeded();
                    }
                });
            // Bed length uses the diameter unit for both display and conversion.
            Common.CreateAndAddTextBoxRow(bedContainer, nf, "Bed Length (" + su.diameter + ")",
                Config.Bed.BedLength.ConvertFromSI(su.diameter),
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.Bed.BedLength = tb.Text.ParseExpressionToDouble().ConvertToSI(su.diameter);
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(bedContainer, nf, "Particle Diameter (" + su.diameter + ")",
                Config.Bed.ParticleDiameter.ConvertFromSI(su.diameter),
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.Bed.ParticleDiameter = tb.Text.ParseExpressionToDouble().ConvertToSI(su.diameter);
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(bedContainer, nf, "Particle Sphericity (-)", Config.Bed.ParticleSphericity,
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.Bed.ParticleSphericity = tb.Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                });

            // -- Operating Conditions tab --
            Common.CreateAndAddLabelRow(opContainer, "Adsorption");
            // When checked, Calculate uses the feed temperature and ignores the Adsorption
            // Temperature field below.
            Common.CreateAndAddCheckBoxRow(opContainer, "Use Inlet Temperature", Config.UseInletTemperature,
                (chk, e) => { Config.UseInletTemperature = chk.Checked.GetValueOrDefault(); CallSolverIfNeeded(); });
            Common.CreateAndAddTextBoxRow(opContainer, nf, "Adsorption Temperature (" + su.temperature + ")",
                Config.AdsorptionTemperature.ConvertFromSI(su.temperature),
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.AdsorptionTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature);
                        CallSolverIfNeeded();
                    }
                });

            Common.CreateAndAddLabelRow(opContainer, "Desorption / Regeneration");
            Common.CreateAndAddTextBoxRow(opContainer, nf, "Desorption Pressure (" + su.pressure + ")",
                Config.DesorptionPressure.ConvertFromSI(su.pressure),
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.DesorptionPressure = tb.Text.ParseExpressionToDouble().ConvertToSI(su.pressure);
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(opContainer, nf, "Desorption Temperature (" + su.temperature + ")",
                Config.DesorptionTemperature.ConvertFromSI(su.temperature),
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.DesorptionTemperature = tb.Text.ParseExpressionToDouble().ConvertToSI(su.temperature);
                        CallSolverIfNeeded();
                    }
                });

            // -- PSA Cycle tab --
            Common.CreateAndAddLabelRow(psaContainer, "PSA Cycle Parameters");
            // Cycle time is stored exactly as typed, in seconds, with no unit conversion.
            // ValidateInputs requires it to be positive.
            Common.CreateAndAddTextBoxRow(psaContainer, nf, "Cycle Time (s)", Config.CycleTime,
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.CycleTime = tb.Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                });
            // Purge fraction is the share of pass-through flow sent to the desorbate. With a value
            // from 0 to 1, both outlet flows stay non-negative and add up to the feed.
            Common.CreateAndAddTextBoxRow(psaContainer, nf, "Purge Fraction (-)", Config.PurgeFraction,
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.PurgeFraction = tb.Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                });
            Common.CreateAndAddTextBoxRow(psaContainer, nf, "Pressurisation Time Fraction (-)", Config.PressurisationTimeFraction,
                (tb, e) =>
                {
                    if (tb.Text.IsValidDoubleExpression())
                    {
                        Config.PressurisationTimeFraction = tb.Text.ParseExpressionToDouble();
                        CallSolverIfNeeded();
                    }
                });

            // The four containers become tabs in the order they are passed here.
            var tabForm = Common.GetDefaultTabbedForm("Zeolite Adsorber - Configuration Parameters",
                620, 600, modelContainer, bedContainer, opContainer, psaContainer);
            tabForm.Show();
        }

        /// <summary>
        /// Lists editable isotherm parameters for each component in Config. Every component shows
        /// all eight fields, whichever model is selected.
        /// </summary>
        private void ShowIsothermForm(string nf, IUnitsOfMeasure su)
        {
            // Refresh component list from flowsheet if stream is connected
            try
            {
                // The component list is synced from the flowsheet's selected compounds rather than
                // from the feed stream. Any exception is swallowed, and Config's current list is
                // kept.
                if (FlowSheet?.SelectedCompounds != null)
                    Config.SyncComponentList(FlowSheet.SelectedCompounds.Values.Select(c => c.Name));
            }
            catch { }

            var isothermContainer = Common.GetDefaultContainer();
            Common.CreateAndAddLabelRow(isothermContainer, "Per-Component Isotherm Parameters");
            Common.CreateAndAddDescriptionRow(isothermContainer,
                "Isotherm model selected on Configuration > Model. Langmuir uses qSat1, b0_1, dH1. " +
                "Dual-Site Langmuir also uses site 2 (qSat2, b0_2, dH2). Freundlich uses KF, nF.");

            if (Config.ComponentData.Count == 0)
            {
                Common.CreateAndAddDescriptionRow(isothermContainer,
                    "No components available. Connect a feed stream or add compounds to the flowsheet.");
            }
            else
            {
                foreach (var comp in Config.ComponentData)
                {
                    // A local copy per iteration, so each handler writes to the component whose
                    // row it belongs to.
                    var c = comp;
                    Common.CreateAndAddLabelRow(isothermContainer, "Component: " + c.ComponentName);

                    Common.CreateAndAddTextBoxRow(isothermContainer, nf, "qSat1 (mol/kg)", c.qSat1,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                c.qSat1 = tb.Text.ParseExpressionToDouble();
                                CallSolverIfNeeded();
                            }
                        });

                    Common.CreateAndAddTextBoxRow(isothermContainer, nf, "b0_1 (1/Pa)", c.b0_1,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                c.b0_1 = tb.Text.ParseExpressionToDouble();
                                CallSolverIfNeeded();
                            }
                        });

                    Common.CreateAndAddTextBoxRow(isothermContainer, nf, "dH1 (J/mol)", c.dH1,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                c.dH1 = tb.Text.ParseExpressionToDouble();
                                CallSolverIfNeeded();
                            }
                        });

                    // Site 2 (Dual-Site Langmuir)
                    Common.CreateAndAddTextBoxRow(isothermContainer, nf, "qSat2 (mol/kg)", c.qSat2,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                c.qSat2 = tb.Text.ParseExpressionToDouble();
                                CallSolverIfNeeded();
                            }
                        });

                    Common.CreateAndAddTextBoxRow(isothermContainer, nf, "b0_2 (1/Pa)", c.b0_2,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                c.b0_2 = tb.Text.ParseExpressionToDouble();
                                CallSolverIfNeeded();
                            }
                        });

                    Common.CreateAndAddTextBoxRow(isothermContainer, nf, "dH2 (J/mol)", c.dH2,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                c.dH2 = tb.Text.ParseExpressionToDouble();
                                CallSolverIfNeeded();
                            }
                        });

                    // Freundlich
                    Common.CreateAndAddTextBoxRow(isothermContainer, nf, "KF (mol/(kg·Pa^(1/n)))", c.KF,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                c.KF = tb.Text.ParseExpressionToDouble();
                                CallSolverIfNeeded();
                            }
                        });

                    Common.CreateAndAddTextBoxRow(isothermContainer, nf, "nF (-)", c.nF,
                        (tb, e) =>
                        {
                            if (tb.Text.IsValidDoubleExpression())
                            {
                                c.nF = tb.Text.ParseExpressionToDouble();
                                CallSolverIfNeeded();
                            }
                        });
                }
            }

            var isothermForm = Common.GetDefaultEditorForm("Zeolite Adsorber - Isotherm Parameters",
                560, 600, isothermContainer);
            isothermForm.Show();
        }

        /// <summary>
        /// Shows a read-only snapshot of Results when the form opens. Later runs do not update an
        /// open form.
        /// </summary>
        private void ShowResultsForm(string nf, IUnitsOfMeasure su)
        {
            var resultsContainer = Common.GetDefaultContainer();
            var r = Results;
            if (r == null)
            {
                Common.CreateAndAddLabelRow(resultsContainer, "No Results");
                Common.CreateAndAddDescriptionRow(resultsContainer, "The unit has not been calculated yet.");
                Common.GetDefaultEditorForm("Zeolite Adsorber - Results", 520, 300, resultsContainer).Show();
                return;
            }
            else
            {
                Common.CreateAndAddLabelRow(resultsContainer, "Operating Conditions");
                // Operating conditions are always shown in °C and bar, using fixed offsets and
                // divisors, not the flowsheet unit system. For example, 298.15 K shows as 25 and
                // 500000 Pa as 5.
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Adsorption T",
                    ((r.AdsorptionTemperature) - 273.15).ToString(nf) + " °C");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Adsorption P",
                    (r.AdsorptionPressure / 100000.0).ToString(nf) + " bar");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Desorption T",
                    ((r.DesorptionTemperature) - 273.15).ToString(nf) + " °C");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Desorption P",
                    (r.DesorptionPressure / 100000.0).ToString(nf) + " bar");

                Common.CreateAndAddLabelRow(resultsContainer, "Stream Summary");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Feed Molar Flow",
                    r.FeedMolarFlow.ConvertFromSI(su.molarflow).ToString(nf) + " " + su.molarflow);
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Raffinate Molar Flow",
                    r.RaffinateMolarFlow.ConvertFromSI(su.molarflow).ToString(nf) + " " + su.molarflow);
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Desorbate Molar Flow",
                    r.DesorbateMolarFlow.ConvertFromSI(su.molarflow).ToString(nf) + " " + su.molarflow);
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Purge Molar Flow",
                    r.PurgeMolarFlow.ConvertFromSI(su.molarflow).ToString(nf) + " " + su.molarflow);

                Common.CreateAndAddLabelRow(resultsContainer, "Separation Performance");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Key Component", r.KeyComponentName ?? "");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Recovery (desorbate)",
                    (r.KeyComponentRecovery * 100).ToString(nf) + " %");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Purity (desorbate)",
                    (r.KeyComponentPurityDesorbate * 100).ToString(nf) + " mol%");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Purity (raffinate)",
                    (r.KeyComponentPurityRaffinate * 100).ToString(nf) + " mol%");

                Common.CreateAndAddLabelRow(resultsContainer, "Per-Component Loading");
                if (r.ComponentResults != null)
                {
                    foreach (var cr in r.ComponentResults)
                    {
                        Common.CreateAndAddTwoLabelsRow(resultsContainer, cr.ComponentName + " - q_ads (mol/kg)",
                            cr.LoadingAdsorption.ToString(nf));
                        Common.CreateAndAddTwoLabelsRow(resultsContainer, cr.ComponentName + " - q_des (mol/kg)",
                            cr.LoadingDesorption.ToString(nf));
                        // Δq comes from the result's WorkingCapacity property, not from
                        // subtracting the two rows above.
                        Common.CreateAndAddTwoLabelsRow(resultsContainer, cr.ComponentName + " - Δq (mol/kg)",
                            cr.WorkingCapacity.ToString(nf));
                        Common.CreateAndAddTwoLabelsRow(resultsContainer, cr.ComponentName + " - Adsorbed (mmol/s)",
                            (cr.AdsorbedMolarFlow * 1000).ToString(nf));
                    }
                }

                Common.CreateAndAddLabelRow(resultsContainer, "Energy & Pressure Drop");
                // Heat of adsorption is divided by 1000 and labelled kW, regardless of the
                // selected unit system.
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Heat of Adsorption",
                    (r.HeatOfAdsorption / 1000).ToString(nf) + " kW");
                Common.CreateAndAddTwoLabelsRow(resultsContainer, "Bed Pressure Drop",
                    ((r.PressureDrop)).ConvertFromSI(su.deltaP).ToString(nf) + " " + su.deltaP);

                // Cycle steps are listed only when Results has some; neither model shown here adds
                // any.
                if (r.CycleSteps != null && r.CycleSteps.Count > 0)
                {
                    Common.CreateAndAddLabelRow(resultsContainer, "PSA Cycle Steps");
                    foreach (var step in r.CycleSteps)
                    {
                        Common.CreateAndAddTwoLabelsRow(resultsContainer, step.StepName + " - Duration (s)",
                            step.Duration.ToString(nf));
                        Common.CreateAndAddTwoLabelsRow(resultsContainer, step.StepName + " - End Pressure (bar)",
                            (step.EndPressure / 100000.0).ToString(nf));
                        Common.CreateAndAddTwoLabelsRow(resultsContainer, step.StepName + " - Moles Exchanged (mmol)",
                            (step.MolesExchanged * 1000).ToString(nf));
                    }
                }
            }

            var resultsForm = Common.GetDefaultEditorForm("Zeolite Adsorber - Results",
                560, 600, resultsContainer);
            resultsForm.Show();
        }

        #endregion

        #region Serialization

        /// <summary>
        /// Both icon exports draw a fresh 64×64 vector icon; they do not use the cached resource
        /// image.
        /// </summary>
        public override object GetIconBitmap()
        {
            return DrawAdsorberIcon(64, 64).ToBitmap();
        }

        public override byte[] GetIconBitmapBytes()
        {
            using var img = DrawAdsorberIcon(64, 64);
            using var data = img.Encode(SKEncodedImageFormat.Png, 100);
            return data.ToArray();
        }

        /// <summary>
        /// Clones by a JSON round trip. The streams, Results and editor are excluded, so the clone
        /// starts uncalculated, with only Config and other serialized state.
        /// </summary>
        public override object CloneJSON()
        {
            return JsonConvert.DeserializeObject<ZeoliteAdsorberUnitOperation>(JsonConvert.SerializeObject(this));
        }

        /// <summary>
        /// XML cloning goes through SaveData, so it fails under the same access-level check as
        /// saving.
        /// </summary>
        public override object CloneXML()
        {
            var obj = new ZeoliteAdsorberUnitOperation();
            obj.LoadData(SaveData());
            return obj;
        }

        public override List<XElement> SaveData()
        {
            // Saving throws when the access level from Initialization is below 2, before any data
            // is written.
            if (Initialization.GetAccessLevel() < 2)
                throw new Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.");

            // The base class elements come first, followed by this object's serialized properties,
            // including Config.
            List<XElement> elements = base.SaveData();
            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this));
            return elements;
        }

        /// <summary>
        /// The base state is restored first, and the result of this class's deserialization is what
        /// gets returned.
        /// </summary>
        public override bool LoadData(List<XElement> data)
        {
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data);
        }

        /// <summary>
        /// The type name is ignored; a new default instance is always returned.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new ZeoliteAdsorberUnitOperation();
        }

        #endregion

        #region Property Grid

        /// <summary>
        /// These names are the keys matched by GetPropertyValue, GetPropertyUnit and
        /// SetPropertyValue; renaming one here means renaming it in every switch.
        /// </summary>
        private static readonly string[] _inputProps = new[]
        {
            "Operation Mode",
            "Isotherm Model",
            "Regeneration Mode",
            "Use Inlet Temperature",
            "Adsorption Temperature",
            "Desorption Pressure",
            "Desorption Temperature",
            "Adsorbent Mass",
            "Bed Void Fraction",
            "Bulk Density",
            "Number of Beds",
            "Vessel Diameter",
            "Bed Length",
            "Particle Diameter",
            "Particle Sphericity",
            "Cycle Time",
            "Purge Fraction",
            "Pressurisation Time Fraction"
        };

        /// <summary>
        /// The read-only outputs all come from Results, and each reads as 0 before the first
        /// calculation.
        /// </summary>
        private static readonly string[] _outputProps = new[]
        {
            "Feed Molar Flow",
            "Raffinate Molar Flow",
            "Desorbate Molar Flow",
            "Key Component Recovery",
            "Key Component Purity (Desorbate)",
            "Key Component Purity (Raffinate)",
            "Heat of Adsorption",
            "Purge Molar Flow",
            "Pressure Drop"
        };

        /// <summary>
        /// WR returns only the inputs and RO only the outputs; any other type returns inputs, then
        /// outputs, then the base properties.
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
        /// Values are converted from SI to the given unit system. The percentages are fractions
        /// times 100, and the heat is divided by 1000 before conversion.
        /// </summary>
        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            var su_ = (Units)su;
            var r = Results;

            switch (prop)
            {
                case "Operation Mode":
                    return Config.OperationMode.ToString();
                case "Isotherm Model":
                    return Config.IsothermModel.ToString();
                case "Regeneration Mode":
                    return Config.RegenerationMode.ToString();
                case "Use Inlet Temperature":
                    return Config.UseInletTemperature;
                case "Adsorption Temperature":
                    return Converter.ConvertFromSI(su_.temperature, Config.AdsorptionTemperature);
                case "Desorption Pressure":
                    return Converter.ConvertFromSI(su_.pressure, Config.DesorptionPressure);
                case "Desorption Temperature":
                    return Converter.ConvertFromSI(su_.temperature, Config.DesorptionTemperature);
                case "Adsorbent Mass":
                    return Converter.ConvertFromSI(su_.mass, Config.Bed.AdsorbentMass);
                case "Bed Void Fraction":
                    return Config.Bed.VoidFraction;
                case "Bulk Density":
                    return Converter.ConvertFromSI(su_.density, Config.Bed.BulkDensity);
                case "Number of Beds":
                    return (double)Config.Bed.NumberOfBeds;
                case "Vessel Diameter":
                    return Converter.ConvertFromSI(su_.diameter, Config.Bed.VesselDiameter);
                case "Bed Length":
                    return Converter.ConvertFromSI(su_.diameter, Config.Bed.BedLength);
                case "Particle Diameter":
                    return Converter.ConvertFromSI(su_.diameter, Config.Bed.ParticleDiameter);
                case "Particle Sphericity":
                    return Config.Bed.ParticleSphericity;
                case "Cycle Time":
                    return Config.CycleTime;
                case "Purge Fraction":
                    return Config.PurgeFraction;
                case "Pressurisation Time Fraction":
                    return Config.PressurisationTimeFraction;
                case "Feed Molar Flow":
                    return r != null ? Converter.ConvertFromSI(su_.molarflow, r.FeedMolarFlow) : 0.0;
                case "Raffinate Molar Flow":
                    return r != null ? Converter.ConvertFromSI(su_.molarflow, r.RaffinateMolarFlow) : 0.0;
                case "Desorbate Molar Flow":
                    return r != null ? Converter.ConvertFromSI(su_.molarflow, r.DesorbateMolarFlow) : 0.0;
                case "Key Component Recovery":
                    // For example, a stored recovery of 0.4 is reported as 40.
                    return r != null ? r.KeyComponentRecovery * 100.0 : 0.0;
                case "Key Component Purity (Desorbate)":
                    return r != null ? r.KeyComponentPurityDesorbate * 100.0 : 0.0;
                case "Key Component Purity (Raffinate)":
                    return r != null ? r.KeyComponentPurityRaffinate * 100.0 : 0.0;
                case "Heat of Adsorption":
                    return r != null ? Converter.ConvertFromSI(su_.heatflow, r.HeatOfAdsorption / 1000.0) : 0.0;
                case "Purge Molar Flow":
                    return r != null ? Converter.ConvertFromSI(su_.molarflow, r.PurgeMolarFlow) : 0.0;
                case "Pressure Drop":
                    return r != null ? Converter.ConvertFromSI(su_.deltaP, r.PressureDrop) : 0.0;
                default:
                    return base.GetPropertyValue(prop, su);
            }
        }

        /// <summary>
        /// Units cover the dimensional properties only. Cycle time and the percentages get fixed
        /// strings, and other names go to the base class.
        /// </summary>
        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            switch (prop)
            {
                case "Adsorption Temperature":
                case "Desorption Temperature":
                    return u.temperature;
                case "Desorption Pressure":
                    return u.pressure;
                case "Adsorbent Mass":
                    return u.mass;
                case "Bulk Density":
                    return u.density;
                case "Vessel Diameter":
                case "Bed Length":
                case "Particle Diameter":
                    return u.diameter;
                case "Feed Molar Flow":
                case "Raffinate Molar Flow":
                case "Desorbate Molar Flow":
                case "Purge Molar Flow":
                    return u.molarflow;
                case "Heat of Adsorption":
                    return u.heatflow;
                case "Pressure Drop":
                    return u.deltaP;
                case "Cycle Time":
                    return "s";
                case "Key Component Recovery":
                case "Key Component Purity (Desorbate)":
                case "Key Component Purity (Raffinate)":
                    return "%";
                default:
                    return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// Stores into Config after converting to SI. Known names always return true, even when an
        /// enum name fails to parse. Unknown names return false without calling the base class.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var u = (Units)su;
            double val = 0.0;
            // A double is used as given and a string is parsed. Any other type, or text that fails
            // to parse, gives 0 for the numeric properties.
            if (propval is double d) val = d;
            else if (propval is string s) double.TryParse(s, out val);

            switch (prop)
            {
                // The modes are parsed from enum names, matching what GetPropertyValue returns.
                // Text that cannot be parsed leaves the current mode as it was.
                case "Operation Mode":
                    if (Enum.TryParse<OperationMode>(propval?.ToString(), out var om))
                        Config.OperationMode = om;
                    return true;
                case "Isotherm Model":
                    if (Enum.TryParse<IsothermModel>(propval?.ToString(), out var im))
                        Config.IsothermModel = im;
                    return true;
                case "Regeneration Mode":
                    if (Enum.TryParse<RegenerationMode>(propval?.ToString(), out var rm))
                        Config.RegenerationMode = rm;
                    return true;
                // This uses Convert.ToBoolean on the raw value, not the parsed double.
                case "Use Inlet Temperature":
                    Config.UseInletTemperature = Convert.ToBoolean(propval);
                    return true;
                case "Adsorption Temperature":
                    Config.AdsorptionTemperature = Converter.ConvertToSI(u.temperature, val);
                    return true;
                case "Desorption Pressure":
                    Config.DesorptionPressure = Converter.ConvertToSI(u.pressure, val);
                    return true;
                case "Desorption Temperature":
                    Config.DesorptionTemperature = Converter.ConvertToSI(u.temperature, val);
                    return true;
                case "Adsorbent Mass":
                    Config.Bed.AdsorbentMass = Converter.ConvertToSI(u.mass, val);
                    return true;
                case "Bed Void Fraction":
                    Config.Bed.VoidFraction = val;
                    return true;
                case "Bulk Density":
                    Config.Bed.BulkDensity = Converter.ConvertToSI(u.density, val);
                    return true;
                // The value is truncated to an integer, as in the editor.
                case "Number of Beds":
                    Config.Bed.NumberOfBeds = (int)val;
                    return true;
                case "Vessel Diameter":
                    Config.Bed.VesselDiameter = Converter.ConvertToSI(u.diameter, val);
                    return true;
                case "Bed Length":
                    Config.Bed.BedLength = Converter.ConvertToSI(u.diameter, val);
                    return true;
                case "Particle Diameter":
                    Config.Bed.ParticleDiameter = Converter.ConvertToSI(u.diameter, val);
                    return true;
                case "Particle Sphericity":
                    Config.Bed.ParticleSphericity = val;
                    return true;
                case "Cycle Time":
                    Config.CycleTime = val;
                    return true;
                case "Purge Fraction":
                    Config.PurgeFraction = val;
                    return true;
                case "Pressurisation Time Fraction":
                    Config.PressurisationTimeFraction = val;
                    return true;
                default:
                    return false;
            }
        }

        #endregion
    }
}
