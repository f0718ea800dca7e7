/*
 * Models a fluid catalytic cracker as one feed inlet, five product outlets and an optional energy
 * outlet on a flowsheet. Calculate reads the feed and picks a mass-yield slate. The slate comes
 * either from Weekman lumps integrated over the riser time or from a base slate rescaled to a
 * clamped target conversion. It then splits feed mass, sulfur and nitrogen over the products and
 * coke, writes one surrogate compound into each of the first four outlets and the scaled feed
 * composition into the fifth, and sends coke mass times its combustion heat to the energy stream.
 * The outcome is stored in Results, which the property accessors and the editor panel read; the
 * property name arrays, the outlet index order and the connector order must stay aligned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.Xml.Linq;
using System.IO;
using Eto.Forms;
using Newtonsoft.Json;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.Streams;
using WELNOLIO.UnitOperations.Refining.FCC.Editor;
using WELNOLIO.UnitOperations.Refining.Shared;
using WELNOLIO.UI.Shared;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.GlobalSettings;
using SkiaSharp;
using SkiaSharp.Views.Desktop;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using Converter = WELNOLIO.SharedClasses.SystemsOfUnits.Converter;
using WELNOLIO.Drawing.SkiaSharp;

namespace WELNOLIO.UnitOperations.Refining.FCC
{
    /// <summary>
    /// Shortcut Fluid Catalytic Cracker (FCC) unit operation.
    ///
    /// The riser and regenerator are collapsed into either a fixed-yield
    /// correlation or Weekman 3-lump kinetics. Sulfur and nitrogen are
    /// distributed over the products by configurable split fractions, and
    /// the feed's aggregated contaminants and PNA content adjust conversion
    /// and coke yield.
    ///
    /// Five product outlets: Dry Gas, LPG, Gasoline, LCO and Slurry. The
    /// first four are represented by surrogate compounds; the slurry carries
    /// the feed composition. Coke is burned in the regenerator and reported
    /// as the regenerator duty on the energy stream.
    /// </summary>
    public class FCCUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        public override SimulationObjectClass ObjectClass => SimulationObjectClass.Reactors;

        string IExternalUnitOperation.Name => GetDisplayName();

        string IExternalUnitOperation.Description => GetDisplayDescription();

        public string Prefix => "FCC-";

        public override bool MobileCompatible => false;

        public override string GetDisplayName() => "Fluid Catalytic Cracker (Shortcut)";

        public override string GetDisplayDescription() => "Shortcut Fluid Catalytic Cracker";

        /// <summary>
        /// The setter discards any assigned value, so the description always reads as the display
        /// description.
        /// </summary>
        public override string ComponentDescription { get => GetDisplayDescription(); set { } }

        /// <summary>
        /// The preferred shape is taller than wide (80 by 120), which leaves room for five evenly
        /// spaced outlet connectors on the right edge.
        /// </summary>
        public override double GetPreferredGraphicObjectWidth() { return 80.0; }

        public override double GetPreferredGraphicObjectHeight() { return 120.0; }

        /// <summary>
        /// Gas constant used by ArrheniusScale; activation energies must be in J/mol and
        /// temperatures in kelvin for the exponent to come out dimensionless.
        /// </summary>
        private const double R = 8.314462618; // J/(mol·K), for Weekman/Arrhenius kinetics

        /// <summary>
        /// Decoded bitmap for the bitmap draw mode, built on the first successful draw and reused
        /// afterwards; it is excluded from serialization, so it is rebuilt after load or clone.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        private SKImage _image;

        /// <summary>
        /// Temporary file that Draw writes the embedded PNG to before decoding it with SkiaSharp.
        /// </summary>
        private string _imagePath = "";

        /// <summary>
        /// User configuration. Lives on this op (not on the flowsheet) so it
        /// ships with the object and round-trips through save/clone.
        /// </summary>
        public FCCConfiguration Config { get; set; } = new FCCConfiguration();

        /// <summary>Computed results from the last successful Calculate.</summary>
        [XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public FCCResults Results { get; private set; }

        /// <summary>
        /// Open settings window, if any; DisplayEditForm reuses it while it is not disposed, and
        /// CloseEditForm clears it.
        /// </summary>
        [NonSerialized]
        [XmlIgnore]
        public FormEditorFCC _editorForm;

        /// <summary>
        /// Outlet order: index i is outlet stream i in Calculate, output connector i in
        /// CreateConnectors and entry i of the yields and products arrays, so reordering one means
        /// reordering all.
        /// </summary>
        private static readonly string[] _outletNames =
            new string[] { "Dry Gas", "LPG", "Gasoline", "LCO", "Slurry" };

        public bool IsRefining { get; } = true;

        // Input-side properties a user can change and Calculate() consumes.
        // Everything else is produced by Calculate() from these.
        private static readonly string[] _inputProps = new string[] {
            "Yield Method",
            "Reactor Temperature",
            "Reactor Pressure",
            "Catalyst/Oil Ratio",
            "Riser Residence Time (s)",
            "Target Conversion",
        };

        /// <summary>
        /// Read-only results; each name needs a matching case in GetPropertyValue, otherwise the
        /// base class answers for it.
        /// </summary>
        private static readonly string[] _outputProps = new string[] {
            "Feed Mass Flow",
            "Conversion",
            "Dry Gas Yield", "LPG Yield", "Gasoline Yield", "LCO Yield", "Slurry Yield",
            "Coke Yield",
            "Coke Mass Flow",
            "Regenerator Duty",
            "Ni Deposited", "V Deposited",
            "Feed xP", "Feed xN", "Feed xA",
        };

        // ---------------------------------------------------------------- yields

        private static double ArrheniusScale(double k0, double Ea, double Tref, double T)
        {
            // Rescales a rate constant from Tref to T as k0·exp(−Ea/R·(1/T − 1/Tref)); at T equal
            // to Tref it returns k0, and a non-positive T skips the correction. Example: Ea 50000
            // J/mol, Tref 773 K and T 793 K give an exponent of about 0.196, so the factor is
            // about 1.22.
            if (T <= 0)
                return k0;
            return k0 * Math.Exp(-Ea / R * (1.0 / T - 1.0 / Tref));
        }

        /// <summary>
        /// Starts from pure feed (VGO lump 1, gasoline 0) and integrates over tau with fixed-step
        /// fourth-order Runge–Kutta. VGO decays second order at rate k1+k3; gasoline forms at k1·V²
        /// and cracks first order at k2. The outputs are lump fractions of the feed, which
        /// Calculate uses as mass yields.
        /// </summary>
        private static void WeekmanIntegrate(double k1, double k2, double k3, double tau, out double yV, out double yG)
        {
            yV = 1.0;
            yG = 0.0;

            // A non-positive residence time leaves the feed fully unconverted.
            if (tau <= 0)
                return;

            // Always 200 equal steps, whatever tau is; for example, tau 3 s gives h = 0.015 s.
            var steps = 200;
            var h = tau / steps;

            for (var i = 0; i < steps; i++)
            {
                (double A0, double A1) F(double aV, double aG)
                {
                    // Right-hand side of the two-lump ODE pair, evaluated four times per step,
                    // once for each Runge–Kutta stage.
                    var dV = -(k1 + k3) * aV * aV;
                    var dG = k1 * aV * aV - k2 * aG;
                    return (dV, dG);
                }

                // Stages are the slope at the start, two midpoint slopes and one at the full step;
                // their 1:2:2:1 weighted average advances both lumps together.
                var k1r = F(yV, yG);
                var k2r = F(yV + 0.5 * h * k1r.A0, yG + 0.5 * h * k1r.A1);
                var k3r = F(yV + 0.5 * h * k2r.A0, yG + 0.5 * h * k2r.A1);
                var k4r = F(yV + h * k3r.A0, yG + h * k3r.A1);

                yV = yV + (h / 6.0) * (k1r.A0 + 2 * k2r.A0 + 2 * k3r.A0 + k4r.A0);
                yG = yG + (h / 6.0) * (k1r.A1 + 2 * k2r.A1 + 2 * k3r.A1 + k4r.A1);

                // Clamped after every step so that round-off cannot carry a negative lump into the
                // next step.
                if (yV < 0) { yV = 0; }
                if (yG < 0) { yG = 0; }
            }
        }

        /// <summary>
        /// Scales fracs and extra by their combined sum so that all of them total 1; a sum of zero
        /// or less leaves everything as given. Example: five fractions of 0.2 plus extra 1.0 sum to
        /// 2, so each fraction becomes 0.1 and extra becomes 0.5. This lets the coke share be
        /// normalised together with the five product shares.
        /// </summary>
        private static void Normalise(double[] fracs, ref double extra)
        {
            var s = extra;
            for (var i = 0; i < fracs.Length; i++)
                s += fracs[i];

            if (s <= 0)
                return;

            for (var i = 0; i < fracs.Length; i++)
                fracs[i] /= s;

            extra /= s;
        }

        // ------------------------------------------------------------- Calculate

        public override void Calculate(object args = null)
        {
            // The feed inlet and all five outlets must be connected before any outlet is touched;
            // otherwise the method throws, and Results from the previous run stays in place.
            var feed = this.GetInletMaterialStream(0);
            if (feed == null)
                throw new InvalidOperationException("Feed inlet stream not connected.");

            MaterialStream[] outlet = new MaterialStream[5];
            for (var i = 0; i < 5; i++)
            {
                outlet[i] = this.GetOutletMaterialStream(i);
                if (outlet[i] == null)
                    throw new InvalidOperationException($"Outlet {i} ({_outletNames[i]}) not connected.");
            }

            // Molar flow drives the slurry composition, while mass flow from the first phase
            // drives every yield; a missing mass flow reads as 0, which makes all product masses
            // zero.
            var FIn = feed.GetMolarFlow();
            var FInMass = feed.Phases[0].Properties.massflow ?? 0.0;
            var TIn = feed.GetTemperature();
            var PIn = feed.GetPressure();

            // Zero or negative feed is treated as an error rather than as an empty result.
            if (FIn <= 0)
                throw new InvalidOperationException("Feed molar flow must be positive.");

            // Compound keys and overall mole fractions are taken to share the same order, so
            // xFeed[i] belongs to compKeys[i].
            var compKeys = feed.Phases[0].Compounds.Keys.ToList();
            var xFeed = feed.GetOverallComposition();

            // Per-compound molar flows and compound objects feed both aggregators and, later, the
            // slurry outlet.
            var feedCompounds = new Dictionary<string, ICompound>();
            var feedComponentFlows = new Dictionary<string, double>();
            for (var i = 0; i < compKeys.Count; i++)
            {
                feedCompounds[compKeys[i]] = feed.Phases[0].Compounds[compKeys[i]];
                feedComponentFlows[compKeys[i]] = xFeed[i] * FIn;
            }

            // inlet supplies the feed's aggregate sulfur, nitrogen, CCR and metals; feedPNA
            // supplies paraffin, naphthene and aromatic fractions plus an Available flag that
            // gates the PNA corrections.
            var inlet = ContaminantAggregator.Aggregate(feedComponentFlows, feedCompounds);
            var feedPNA = FeedPNAAggregator.Aggregate(
                feedComponentFlows, feedCompounds);

            // ---------------------------------------------------------- yields

            var yields = new double[6];

            // Indices 0–4 of yields follow _outletNames and index 5 is coke, all as mass fractions
            // of feed. The kinetic values stay 0 in Results when the fixed slate is used.
            double K1 = 0.0, K2 = 0.0, K3 = 0.0, kinVgoConv = 0.0, kinGasolineYield = 0.0;
            double conversion;
            // In this branch, the converted-but-not-gasoline remainder plus gasoline plus the
            // unconverted part adds up to 1 whenever the three configured proportions are
            // positive.
            if (Config.YieldMethod == FCCYieldMethod.Kinetic)
            {
                // A non-positive reactor temperature falls back to the feed temperature. A
                // non-positive Tref falls back to that reactor temperature, which makes every
                // Arrhenius factor 1.
                var Tr = Config.ReactorTemperature > 0 ? Config.ReactorTemperature : TIn;
                var Tref = Config.WeekmanTref > 0 ? Config.WeekmanTref : Tr;

                // 3-lump Weekman kinetics — rate constants temperature
                // adjusted from their reference temperature, then VGO
                // and Gasoline lumps integrated over the riser residence time.
                K1 = ArrheniusScale(Config.WeekmanK0_1, Config.WeekmanEa_1,
                    Tref, Tr);
                K2 = ArrheniusScale(Config.WeekmanK0_2, Config.WeekmanEa_2,
                    Tref, Tr);
                K3 = ArrheniusScale(Config.WeekmanK0_3, Config.WeekmanEa_3,
                    Tref, Tr);

                double yV, yG;
                WeekmanIntegrate(K1, K2, K3, Config.RiserResidenceTime,
                    out yV, out yG);

                kinVgoConv = 1.0 - yV;                // VGO converted
                kinGasolineYield = yG;                   // Gasoline lump

                // Converted VGO that did not end up as gasoline.
                var rawGasoline = kinVgoConv - yG;
                // Guards against round-off making the remainder negative, which would give
                // negative dry gas, LPG and coke yields.
                if (rawGasoline < 0) { rawGasoline = 0; }

                // That remainder is distributed across Dry Gas / LPG / Coke
                // by the configured proportions (normalised to sum to 1).
                var baseSum = (Config.KineticDryGasFraction
                    + Config.KineticLPGFraction
                    + Config.KineticCokeFraction);
                // If the three proportions sum to zero or less, dividing by 1 keeps them as
                // entered instead of dividing by zero.
                if (baseSum <= 0) { baseSum = 1.0; }
                var pDry = Config.KineticDryGasFraction / baseSum;
                var pLpg = Config.KineticLPGFraction / baseSum;
                var pCoke = Config.KineticCokeFraction / baseSum;

                // The LCO share of the unconverted feed is clamped to [0, 1], and the rest of the
                // unconverted feed becomes slurry.
                var lcoFrac = Math.Max(0, Math.Min(1, Config.UnconvertedLCOFraction));

                // Example: V = 0.30 and G = 0.50 give conversion 0.70 and a remainder of 0.20.
                // Proportions 3:5:2 split that into 0.06 dry gas, 0.10 LPG and 0.04 coke, and an
                // LCO fraction of 0.6 gives 0.18 LCO and 0.12 slurry.
                yields[0] = rawGasoline * pDry;                   // DryGas
                yields[1] = rawGasoline * pLpg;                   // LPG
                yields[2] = yG;                               // Gasoline
                yields[3] = (1.0 - kinVgoConv) * lcoFrac;      // LCO share of unconverted
                yields[4] = (1.0 - kinVgoConv) * (1.0 - lcoFrac);  // Slurry share
                yields[5] = rawGasoline * pCoke;                  // Coke

                // Conversion counts everything not left as LCO or slurry, which in this branch
                // equals kinVgoConv.
                conversion = 1.0 - (yields[3] + yields[4]);
            }
            else
            {
                // Fixed-yield correlation.
                var conv = Math.Max(0.05, Math.Min(0.95, Config.TargetConversion));

                // The target is clamped to [0.05, 0.95]. With PNA enabled, it is then scaled by 1
                // + ConversionPNAFactor·(xP − RefParaffinMassFrac) and clamped again. Example:
                // target 0.70, factor 0.5 and xP 0.40 against a reference of 0.30 give 0.70·1.05 =
                // 0.735.
                if (Config.UseFeedPNA && feedPNA.Available)
                {
                    var deltaP = feedPNA.xP - Config.RefParaffinMassFrac;
                    conv = Math.Max(0.05, Math.Min(0.95,
                        conv * (1.0 + Config.ConversionPNAFactor * deltaP)));
                }

                // unconv is the base slate's fraction outside LCO and slurry; a slate where LCO
                // plus slurry reach 1 or more falls back to 0.75. Converted products are scaled by
                // conv/unconv and LCO and slurry by (1 − conv)/(1 − unconv). Example: base LCO
                // 0.15 and slurry 0.10 give 0.75, so conv 0.80 gives fConv ≈ 1.067 and fUnconv =
                // 0.80.
                var unconv = 1.0 - (Config.BaseLCO + Config.BaseSlurry);
                if (unconv <= 0) { unconv = 0.75; }
                var fConv = conv / unconv;
                // A base slate without LCO and slurry has nothing to scale (and 1 − unconv is 0).
                var fUnconv = unconv < 1.0 ? (1.0 - conv) / (1.0 - unconv) : 0.0;

                yields[0] = Config.BaseDryGas * fConv;
                yields[1] = Config.BaseLPG * fConv;
                yields[2] = Config.BaseGasoline * fConv;
                yields[3] = Config.BaseLCO * fUnconv;
                yields[4] = Config.BaseSlurry * fUnconv;
                yields[5] = Config.BaseCoke * fConv;

                // CCR-based coke — scaled directly off the feed's
                // aggregated CCR content, independent of conversion.
                var cokeCCR = Math.Max(0.0, inlet.CCRWtPct) / 100.0
                    * Config.CokeFromCCRFactor;
                // Coke gains CCR wt% divided by 100 times CokeFromCCRFactor; for example, 3 wt%
                // CCR with factor 0.8 adds 0.024. A negative CCR counts as zero.
                yields[5] += cokeCCR;

                // With PNA enabled, coke is scaled by 1 + CokeAromaticFactor·(xA −
                // RefAromaticMassFrac) and floored at zero.
                if (Config.UseFeedPNA && feedPNA.Available)
                {
                    var deltaA = feedPNA.xA - Config.RefAromaticMassFrac;
                    yields[5] = Math.Max(0, yields[5]
                        * (1.0 + Config.CokeAromaticFactor * deltaA));
                }

                // Keep the yields summing to one (coke is a mass yield
                // here, like the others).
                var sumY = yields.Sum();
                // Dividing by the sum spreads the CCR and aromatic coke changes back over the
                // other products, so the reported conversion can differ from the clamped target.
                // An all-zero slate is left as it is.
                if (sumY > 0)
                {
                    for (var j = 0; j < yields.Length; j++)
                        yields[j] /= sumY;
                }

                // Taken after normalisation, so it reflects the coke additions as well as the
                // target.
                conversion = 1.0 - (yields[3] + yields[4]);
            }

            // ------------------------------------------------ mass per outlet

            var mass = new double[5];
            // Product masses exclude coke, so the five outlets together carry FInMass·(1 − coke
            // yield); coke mass appears only in Results and in the regenerator duty.
            for (var k = 0; k < 5; k++)
                mass[k] = FInMass * yields[k];

            // ---------------------------------------------- contaminants

            var cokeMassPerTimeKg = FInMass * yields[5];

            // Feed wt% of sulfur and nitrogen is turned into mass flow and then shared out by the
            // split fractions; the coke share is kept for the coke wt% values in Results.
            var feedSulfurPerTime = FInMass * inlet.SulfurWtPct / 100.0;
            var feedNitrogenPerTime = FInMass * inlet.NitrogenWtPct / 100.0;

            var sFracs = new double[] { Config.SFracDryGas, Config.SFracLPG, Config.SFracGasoline, Config.SFracLCO, Config.SFracSlurry };
            var nFracs = new double[] { Config.NFracDryGas, Config.NFracLPG, Config.NFracGasoline, Config.NFracLCO, Config.NFracSlurry };

            var cokeSFrac = Config.SFracCoke;
            var cokeNFrac = Config.NFracCoke;
            // Normalising with the coke share included makes the six shares of each element sum to
            // 1, so feed sulfur and nitrogen are conserved whenever the configured fractions sum
            // above zero.
            Normalise(sFracs, ref cokeSFrac);
            Normalise(nFracs, ref cokeNFrac);

            var products = new FCCProductResult[5];
            products[0] = Results?.DryGas;
            if (products[0] == null)
                products[0] = new FCCProductResult { Name = "Dry Gas" };
            products[1] = Results?.LPG;
            if (products[1] == null)
                products[1] = new FCCProductResult { Name = "LPG" };
            products[2] = Results?.Gasoline;
            if (products[2] == null)
                products[2] = new FCCProductResult { Name = "Gasoline" };
            products[3] = Results?.LCO;
            if (products[3] == null)
                products[3] = new FCCProductResult { Name = "LCO" };
            products[4] = Results?.Slurry;
            if (products[4] == null)
                products[4] = new FCCProductResult { Name = "Slurry" };

            // For each product, wt% = 100 × element mass flow ÷ product mass flow, and a zero-mass
            // product reports 0. Example: 10 kg/s of feed at 2 wt% S is 0.2 kg/s of sulfur; a 0.3
            // share into a 3 kg/s product gives 2 wt%.
            for (var i = 0; i < 5; i++)
            {
                products[i] = new FCCProductResult { Name = _outletNames[i] };
                products[i].MassFlow = mass[i];
                products[i].MassYield = yields[i];

                var sulfurPerTime = feedSulfurPerTime * sFracs[i];
                var nitrogenPerTime = feedNitrogenPerTime * nFracs[i];
                products[i].SulfurWtPct = mass[i] > 0
                    ? 100.0 * sulfurPerTime / mass[i]
                    : 0.0;
                products[i].NitrogenWtPct = mass[i] > 0
                    ? 100.0 * nitrogenPerTime / mass[i]
                    : 0.0;
            }

            // Surrogates are needed only for dry gas, LPG, gasoline and LCO; slurry reuses the
            // feed compounds.
            var surrogates = new string[] {
                Config.DryGasSurrogate,
                Config.LPGSurrogate,
                Config.GasolineSurrogate,
                Config.LCOSurrogate
            };
            var outletMW = new double[4];
            for (var i = 0; i < 4; i++)
            {
                // Each surrogate must be named, present in the feed's compound list with constant
                // properties, and have a positive molar weight. Any failure throws before any
                // outlet stream is written.
                if (string.IsNullOrWhiteSpace(surrogates[i]))
                    throw new InvalidOperationException(
                        $"Surrogate compound for outlet '{_outletNames[i]}' is not configured.");

                if (!feedCompounds.TryGetValue(surrogates[i], out var sgt) ||
                    sgt?.ConstantProperties == null)
                    throw new InvalidOperationException(
                        $"Surrogate compound '{surrogates[i]}' (for {_outletNames[i]}) was not found in the feed compound list. Add it to the flowsheet's compound set.");

                outletMW[i] = sgt.ConstantProperties.Molar_Weight;
                if (outletMW[i] <= 0)
                    throw new InvalidOperationException(
                        $"Surrogate compound '{surrogates[i]}' has a non-positive molecular weight.");
            }

            // Every outlet leaves at the configured reactor temperature and pressure; each falls
            // back to the feed value when it is not set above zero.
            var outT = Config.ReactorTemperature > 0
                ? Config.ReactorTemperature
                : TIn;
            var outP = Config.ReactorPressure > 0
                ? Config.ReactorPressure
                : PIn;

            for (var i = 0; i < 4; i++)
            {
                var s = outlet[i];
                // Clearing the stream and zeroing every feed compound first makes the surrogate
                // the only compound carrying flow in these four outlets.
                s.ClearAllProps();
                s.SetTemperature(outT);
                s.SetPressure(outP);

                foreach (var key in compKeys)
                    s.SetOverallCompoundMolarFlow(key, 0.0);

                // Mass flow × 1000 ÷ molar weight gives the molar flow; for example, 2 kg/s of a
                // 100 g/mol surrogate is 20 mol/s. The total molar flow is set equal to that
                // compound flow, with a PT spec matching the conditions set above.
                var surrogateMoles = outletMW[i] > 0
                    ? mass[i] * 1000.0 / outletMW[i]
                    : 0.0;
                s.SetOverallCompoundMolarFlow(surrogates[i], surrogateMoles);
                s.SetMolarFlow(surrogateMoles);
                s.SetFlashSpec("PT");

                // Tag the surrogate with the outlet's average contaminants;
                // mercaptans, metals, CCR and asphaltenes are zeroed.
                for (var p = 0; p < s.Phases.Count; p++)
                {
                    // The tags go onto the surrogate entry in every phase that lists it, not just
                    // one phase.
                    if (s.Phases[p].Compounds.ContainsKey(surrogates[i]))
                    {
                        var c = s.Phases[p].Compounds[surrogates[i]];
                        ContaminantKeys.Set(c, "WtPctSulfur", products[i].SulfurWtPct);
                        ContaminantKeys.Set(c, "WtPctNitrogen", products[i].NitrogenWtPct);
                        ContaminantKeys.Set(c, "MercaptanSulfurWtPct", 0.0);
                        ContaminantKeys.Set(c, "Ni_ppm_wt", 0.0);
                        ContaminantKeys.Set(c, "V_ppm_wt", 0.0);
                        ContaminantKeys.Set(c, "Fe_ppm_wt", 0.0);
                        ContaminantKeys.Set(c, "Na_ppm_wt", 0.0);
                        ContaminantKeys.Set(c, "CCR_wt_pct", 0.0);
                        ContaminantKeys.Set(c, "AsphaltenesWtPct", 0.0);
                    }
                }
            }

            // ------------------------------------------------------- slurry

            // Slurry carries the feed composition, scaled to its mass yield.
            var slurry = outlet[4];
            // Slurry molar flows are the feed's scaled by the slurry mass yield; for example, a
            // yield of 0.08 sets the total and per-compound molar flows to 8 % of the feed's. A
            // zero feed mass gives an empty slurry.
            slurry.ClearAllProps();
            slurry.SetTemperature(outT);
            slurry.SetPressure(outP);

            var slurryFraction = FInMass > 0 ? mass[4] / FInMass : 0.0;
            slurry.SetMolarFlow(FIn * slurryFraction);
            foreach (var key in compKeys)
                slurry.SetOverallCompoundMolarFlow(key, feedComponentFlows[key] * slurryFraction);
            slurry.SetFlashSpec("PT");

            // Each compound first copies the feed compound's contaminant tags. Sulfur and nitrogen
            // are then overwritten with the slurry average, and metals, CCR and asphaltenes are
            // zeroed; mercaptan sulfur keeps the copied feed value.
            for (var p = 0; p < slurry.Phases.Count; p++)
            {
                foreach (var key in compKeys)
                {
                    if (slurry.Phases[p].Compounds.ContainsKey(key))
                    {
                        var src = feedCompounds[key];
                        var dst = slurry.Phases[p].Compounds[key];
                        ContaminantKeys.Propagate(src, dst);
                        ContaminantKeys.Set(dst, "WtPctSulfur", products[4].SulfurWtPct);
                        ContaminantKeys.Set(dst, "WtPctNitrogen", products[4].NitrogenWtPct);
                        ContaminantKeys.Set(dst, "Ni_ppm_wt", 0.0);
                        ContaminantKeys.Set(dst, "V_ppm_wt", 0.0);
                        ContaminantKeys.Set(dst, "Fe_ppm_wt", 0.0);
                        ContaminantKeys.Set(dst, "Na_ppm_wt", 0.0);
                        ContaminantKeys.Set(dst, "CCR_wt_pct", 0.0);
                        ContaminantKeys.Set(dst, "AsphaltenesWtPct", 0.0);
                    }
                }
            }

            // Coke burn duty in the regenerator.
            var regenDuty = cokeMassPerTimeKg * Config.CokeCombustionHeat;
            // The energy outlet is optional; without it, the duty exists only in Results.
            // EnergyFlow receives the duty divided by 1000, the same scaling GetPropertyValue
            // applies before unit conversion, while Results keeps the unscaled value.
            var energy = this.GetEnergyStream();
            if (energy != null)
            {
                energy.EnergyFlow = regenDuty / 1000.0;
                energy.GraphicObject.Calculated = true;
            }

            // Results is replaced only after every step above has succeeded. Coke wt% uses the
            // coke shares of sulfur and nitrogen. Deposited metals are feed mass flow × ppm ÷ 10⁶;
            // for example, 10 kg/s at 20 ppm Ni gives 2e-4.
            Results = new FCCResults
            {
                FeedMassFlow = FInMass,
                FeedMolarFlow = FIn,
                FeedTemperature = TIn,
                FeedPressure = PIn,
                Inlet = inlet,
                FeedPNA = feedPNA,
                Conversion = conversion,
                DryGas = products[0],
                LPG = products[1],
                Gasoline = products[2],
                LCO = products[3],
                Slurry = products[4],
                CokeMassFlow = cokeMassPerTimeKg,
                CokeSulfurWtPct = cokeMassPerTimeKg > 0
                    ? 100.0 * feedSulfurPerTime * cokeSFrac / cokeMassPerTimeKg
                    : 0.0,
                CokeNitrogenWtPct = cokeMassPerTimeKg > 0
                    ? 100.0 * feedNitrogenPerTime * cokeNFrac / cokeMassPerTimeKg
                    : 0.0,
                MetalsNiDepositedKgPerS = FInMass * inlet.NiPpm / 1.0e6,
                MetalsVDepositedKgPerS = FInMass * inlet.VPpm / 1.0e6,
                MetalsFeDepositedKgPerS = FInMass * inlet.FePpm / 1.0e6,
                MetalsNaDepositedKgPerS = FInMass * inlet.NaPpm / 1.0e6,
                RegeneratorDuty = regenDuty,
                WeekmanK1 = K1,
                WeekmanK2 = K2,
                WeekmanK3 = K3,
                KineticVGOConversion = kinVgoConv,
                KineticGasolineYield = kinGasolineYield,
            };
        }

        public override void DeCalculate()
        {
            // Undoes Calculate: drops Results so every output property reads 0, clears each
            // connected outlet and zeroes the energy flow.
            Results = null;

            for (var i = 0; i < 5; i++)
            {
                var s = this.GetOutletMaterialStream(i);
                s?.ClearAllProps();
            }

            var energy = this.GetEnergyStream();
            if (energy != null)
                energy.EnergyFlow = 0.0;
        }

        // ------------------------------------------------------ serialization

        public override List<XElement> SaveData()
        {
            // Saving is refused below access level 2 by throwing; CloneXML goes through SaveData,
            // so it is refused as well.
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
                throw new Exception(string.Format("[{0}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://patreon.com/welnolio to upgrade your membership and try again.", ComponentName));

            // Base data comes first, then this object's own members; Results, the editor form and
            // the image are marked XmlIgnore.
            var data = base.SaveData();
            data.AddRange(XMLSerializer.XMLSerializer.Serialize(this, false));
            return data;
        }

        public override bool LoadData(List<XElement> data)
        {
            // Base state is restored before this object's members, in the same order as SaveData;
            // the return value reflects only the second step.
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        public override object CloneJSON()
        {
            // Copies by a JSON round trip; Results is JsonIgnore, so the clone has no results
            // until it is calculated.
            return JsonConvert.DeserializeObject<FCCUnitOperation>(JsonConvert.SerializeObject(this));
        }

        public override object CloneXML()
        {
            // Builds the copy from this object's saved XML, so it depends on the same access check
            // as SaveData.
            var clone = new FCCUnitOperation();
            clone.LoadData(this.SaveData());
            return clone;
        }

        /// <summary>
        /// Ignores typename and always returns a new default instance.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new FCCUnitOperation();
        }

        // ------------------------------------------------- standard properties

        public override string[] GetProperties(PropertyType proptype)
        {
            // The RO and WR lists leave out base-class properties; any other property type returns
            // inputs, outputs and base properties together.
            var baseProps = base.GetProperties(proptype);
            switch (proptype)
            {
                case PropertyType.RO:
                    return _outputProps;
                case PropertyType.WR:
                    return _inputProps;
                default:
                    return _inputProps.Concat(_outputProps).Concat(baseProps).ToArray();
            }
        }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su)
        {
            // su must be the Units type. Inputs come from Config and outputs from Results, so
            // every output reads 0 before a successful Calculate; yields and conversion are mass
            // fractions returned without unit conversion.
            var units = (Units)su;
            var r = Results;
            switch (prop)
            {
                case "Yield Method": return Config.YieldMethod.ToString();
                case "Reactor Temperature": return Converter.ConvertFromSI(units.temperature, Config.ReactorTemperature);
                case "Reactor Pressure": return Converter.ConvertFromSI(units.pressure, Config.ReactorPressure);
                case "Catalyst/Oil Ratio": return Config.CatalystOilRatio;
                case "Riser Residence Time (s)": return Config.RiserResidenceTime;
                case "Target Conversion": return Config.TargetConversion;

                case "Feed Mass Flow": return r != null ? Converter.ConvertFromSI(units.massflow, r.FeedMassFlow) : 0.0;
                case "Conversion": return r?.Conversion ?? 0.0;
                case "Dry Gas Yield": return r?.DryGas.MassYield ?? 0.0;
                case "LPG Yield": return r?.LPG.MassYield ?? 0.0;
                case "Gasoline Yield": return r?.Gasoline.MassYield ?? 0.0;
                case "LCO Yield": return r?.LCO.MassYield ?? 0.0;
                case "Slurry Yield": return r?.Slurry.MassYield ?? 0.0;
                // Coke yield is recomputed from the flows, and the 1e-30 floor stops a division by
                // zero feed mass.
                case "Coke Yield":
                    return r != null ? r.CokeMassFlow / Math.Max(1e-30, r.FeedMassFlow) : 0.0;
                case "Coke Mass Flow": return r != null ? Converter.ConvertFromSI(units.massflow, r.CokeMassFlow) : 0.0;
                // Stored duty is divided by 1000 before conversion, matching the value written to
                // the energy stream.
                case "Regenerator Duty": return r != null ? Converter.ConvertFromSI(units.heatflow, r.RegeneratorDuty / 1000.0) : 0.0;
                case "Ni Deposited": return r != null ? Converter.ConvertFromSI(units.massflow, r.MetalsNiDepositedKgPerS) : 0.0;
                case "V Deposited": return r != null ? Converter.ConvertFromSI(units.massflow, r.MetalsVDepositedKgPerS) : 0.0;
                // PNA fractions read 0 when the feed carried no PNA data.
                case "Feed xP": return r != null ? (r.FeedPNA?.Available == true ? r.FeedPNA.xP : 0.0) : 0.0;
                case "Feed xN": return r != null ? (r.FeedPNA?.Available == true ? r.FeedPNA.xN : 0.0) : 0.0;
                case "Feed xA": return r != null ? (r.FeedPNA?.Available == true ? r.FeedPNA.xA : 0.0) : 0.0;
                default:
                    return base.GetPropertyValue(prop, su);
            }
        }

        public override string GetPropertyUnit(string prop, IUnitsOfMeasure su)
        {
            // Only dimensional properties get a unit here; fractions, the catalyst/oil ratio and
            // the yield method fall through to the base class.
            var units = (Units)su;
            switch (prop)
            {
                case "Reactor Temperature": return units.temperature;
                case "Reactor Pressure": return units.pressure;
                case "Riser Residence Time (s)": return "s";
                case "Feed Mass Flow":
                case "Coke Mass Flow":
                case "Ni Deposited":
                case "V Deposited":
                    return units.massflow;
                case "Regenerator Duty": return units.heatflow;
                default:
                    return base.GetPropertyUnit(prop, su);
            }
        }

        public override bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su)
        {
            var units = (Units)su;
            var value = 0.0;

            // A double is taken as given and a string is parsed; a failed parse or any other type
            // leaves value at 0, and that 0 is then stored.
            if (propval is double) value = (double)propval;
            else if (propval is string s) double.TryParse(s, out value);

            switch (prop)
            {
                case "Reactor Temperature":
                    // Temperature and pressure are converted to SI from the caller's units; the
                    // other inputs are stored as plain numbers.
                    Config.ReactorTemperature = Converter.ConvertToSI(units.temperature, value);
                    return true;
                case "Reactor Pressure":
                    Config.ReactorPressure = Converter.ConvertToSI(units.pressure, value);
                    return true;
                case "Catalyst/Oil Ratio":
                    Config.CatalystOilRatio = value;
                    return true;
                case "Riser Residence Time (s)":
                    Config.RiserResidenceTime = value;
                    return true;
                case "Target Conversion":
                    Config.TargetConversion = value;
                    return true;
                case "Yield Method":
                    // Accepts only a string naming an enum member, matched case-insensitively;
                    // anything else reaches the final return false with Config unchanged.
                    if (propval is string m && Enum.TryParse(m, true, out FCCYieldMethod parsedMethod))
                    {
                        Config.YieldMethod = parsedMethod;
                        return true;
                    }
                    break;
                default:
                    return base.SetPropertyValue(prop, propval, su);
            }
            return false;
        }

        // ---------------------------------------------- flowsheet diagram

        public void CreateConnectors()
        {
            // Connector positions are absolute coordinates computed from the graphic object's
            // current bounds.
            var w = GraphicObject.Width;
            var h = GraphicObject.Height;
            var x = GraphicObject.X;
            var y = GraphicObject.Y;

            // An existing feed connector is moved and renamed rather than replaced, so the same
            // connector object is kept.
            if (GraphicObject.InputConnectors.Count == 0)
            {
                GraphicObject.InputConnectors.Add(new ConnectionPoint
                {
                    Position = new WELNOLIO.DrawingTools.Point.Point(x, y + 0.5f * h),
                    Type = ConType.ConIn,
                    Direction = ConDir.Right,
                    ConnectorName = "Feed"
                });
            }
            else
            {
                GraphicObject.InputConnectors[0].Position = new WELNOLIO.DrawingTools.Point.Point(x, y + 0.5f * h);
                GraphicObject.InputConnectors[0].ConnectorName = "Feed";
            }

            // Output connectors are padded or trimmed to exactly five, matching the five outlets
            // Calculate requires.
            while (GraphicObject.OutputConnectors.Count < 5)
            {
                GraphicObject.OutputConnectors.Add(new ConnectionPoint
                {
                    Type = ConType.ConOut,
                    Direction = ConDir.Right
                });
            }

            while (GraphicObject.OutputConnectors.Count > 5)
                GraphicObject.OutputConnectors.RemoveAt(GraphicObject.OutputConnectors.Count - 1);

            for (var i = 0; i < 5; i++)
            {
                // Outlets sit at fractions (i + 0.5)/5 of the height, that is 0.1, 0.3, 0.5, 0.7
                // and 0.9, running from dry gas at the top to slurry at the bottom.
                var frac = (i + 0.5f) / 5f;
                GraphicObject.OutputConnectors[i].Position = new WELNOLIO.DrawingTools.Point.Point(x + w, y + frac * h);
                GraphicObject.OutputConnectors[i].ConnectorName = _outletNames[i];
            }

            // The energy connector is placed at bottom centre, points down and is forced active.
            GraphicObject.EnergyConnector.Position = new WELNOLIO.DrawingTools.Point.Point(x + 0.5f * w, y + h);
            GraphicObject.EnergyConnector.Direction = ConDir.Down;
            GraphicObject.EnergyConnector.ConnectorName = "Regen. Duty";
            GraphicObject.EnergyConnector.Active = true;
        }

        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            // Draw mode 2 uses the cached bitmap, mode 1 the vector icon in silhouette style, and
            // any other value the normal vector icon.
            if (GraphicObject.DrawMode == 2) // bitmap mode
            {
                // The embedded image is saved to a temporary PNG and decoded once. If loading
                // fails for any reason, the exception is swallowed and this call draws the vector
                // icon instead, so the next draw tries again.
                if (_image is null)
                {
                    try
                    {
                        var bmp = WELNOLIO.UnitOperations.Refining.Properties.Resources.fcc;
                        if (bmp != null)
                        {
                            _imagePath = Path.GetTempFileName();
                            bmp.Save(_imagePath, System.Drawing.Imaging.ImageFormat.Png);
                            using (var stream = new FileStream(_imagePath, FileMode.Open))
                            using (var bitmap = SKBitmap.Decode(stream))
                            {
                                _image = SKImage.FromBitmap(bitmap);
                            }
                        }
                    }
                    catch { }

                    if (_image == null)
                    {
                        DrawFccIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                        return;
                    }
                }

                // Removes the temporary file on each bitmap-mode draw, ignoring any error.
                try { if (File.Exists(_imagePath)) File.Delete(_imagePath); } catch { }

                using (var paint = new SKPaint { IsAntialias = GlobalSettings.Settings.DrawingAntiAlias, FilterQuality = SKFilterQuality.High })
                {
                    canvas.DrawImage(_image, new SKRect(GraphicObject.X, GraphicObject.Y, GraphicObject.X + GraphicObject.Width, GraphicObject.Y + GraphicObject.Height), paint);
                }
            }
            else if (GraphicObject.DrawMode == 1) // silhouette mode
            {
                // SilhouetteMode is a shared static flag, so it is reset in finally to keep it
                // from leaking into other drawing if the icon code throws.
                IconDrawing.SilhouetteMode = true;
                try
                {
                    DrawFccIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
                }
                finally
                {
                    IconDrawing.SilhouetteMode = false;
                }
            }
            else
            {
                DrawFccIcon(canvas, GraphicObject.X, GraphicObject.Y, GraphicObject.Width, GraphicObject.Height);
            }
        }

        public override object GetIconBitmap()
        {
            // Renders the vector icon into a transparent 64×64 Skia bitmap and converts it to a
            // desktop bitmap.
            using (var bitmap = new SKBitmap(new SKImageInfo(64, 64)))
            using (var canvas = new SKCanvas(bitmap))
            {
                canvas.Clear(SKColors.Transparent);
                DrawFccIcon(canvas, 0, 0, 64, 64);
                return SkiaSharp.Views.Desktop.Extensions.ToBitmap(SKImage.FromBitmap(bitmap));
            }
        }

        public override byte[] GetIconBitmapBytes()
        {
            // Same 64×64 render, returned as PNG bytes encoded at quality 100.
            using (var bitmap = new SKBitmap(new SKImageInfo(64, 64)))
            using (var canvas = new SKCanvas(bitmap))
            {
                canvas.Clear(SKColors.Transparent);
                DrawFccIcon(canvas, 0, 0, 64, 64);
                using (var image = SKImage.FromBitmap(bitmap))
                using (var data = image.Encode(SKEncodedImageFormat.Png, 100))
                    return data.ToArray();
            }
        }

        /// <summary>Draws the reactor vessel with its internals and the
        /// regenerator joined by a dipleg. Coordinates (x, y, w, h) are the
        /// graphic-object bounds.</summary>
        private static void DrawFccIcon(SKCanvas canvas, float x, float y, int w, int h)
        {
            var reactorBody  = new SKColor(0xB4, 0x78, 0x5A); // #B4785A vessel fill
            var ringColor    = new SKColor(0x6E, 0x3C, 0x28); // #6E3C28 outlines

            // The margin is 5 % of the width. The reactor spans from the margin to 30 % of the
            // width at full height, and the regenerator starts at 40 % of the width and 22 % of
            // the height, so the two bodies do not overlap and the dipleg bridges the gap.
            float margin = w * 0.05f;
            var reactorRect = new SKRect(x + margin, y + margin, x + w * 0.30f, y + h - margin);

            var regenRect = new SKRect(x + w * 0.40f, y + h * 0.22f, x + w - margin, y + h - margin);

            // Shadows first, then the dipleg, behind both bodies.
            IconDrawing.DrawRoundRectShadow(canvas, reactorRect, 3, 3, ringColor, w, h);
            // The regenerator's corner radius is 22 % of its width.
            float rr = regenRect.Width * 0.22f;
            IconDrawing.DrawRoundRectShadow(canvas, regenRect, rr, rr, ringColor, w, h);
            using (var pDip = IconDrawing.CreateBorder(ringColor, 2.2f))
            using (var dip = new SKPath())
            {
                // The dipleg runs from just below the reactor's top to just below the
                // regenerator's top; both control points are raised by 10 % of the height, so the
                // curve arches over the gap.
                float px = reactorRect.MidX, py = reactorRect.Top + 4;
                float dx = regenRect.MidX, dy = regenRect.Top + 6;
                dip.MoveTo(px, py);
                dip.CubicTo(px, py - h * 0.1f, dx, dy - h * 0.1f, dx, dy);
                canvas.DrawPath(dip, pDip);
            }

            IconDrawing.DrawVesselRoundRect(canvas, regenRect, rr, rr, reactorBody, ringColor);

            // Faint inward spiral inside the regenerator.
            using (var pRing = IconDrawing.CreateBorder(ringColor.WithAlpha(170), 1.5f))
            using (var ring = new SKPath())
            {
                float cx2 = regenRect.MidX, cy2 = regenRect.MidY;
                float trx = regenRect.Width * 0.32f, tryv = regenRect.Height * 0.28f;
                ring.MoveTo(cx2, cy2);
                // Plots 36 points every 15 degrees over one and a half turns, with the radius
                // shrinking from full size to about 17 % by the last point.
                for (int deg = 0; deg < 540; deg += 15)
                {
                    float frac = deg / 540f;
                    float ang = (float)(deg * Math.PI / 180.0);
                    float scale = 1f - frac * 0.85f; // spiral in
                    float px = cx2 + (float)Math.Cos(ang) * trx * scale;
                    float py = cy2 + (float)Math.Sin(ang) * tryv * scale;
                    ring.LineTo(px, py);
                }
                canvas.DrawPath(ring, pRing);
            }

            // The reactor body is drawn after the regenerator and its spiral, so it sits on top of
            // anything reaching into its column.
            IconDrawing.DrawVesselRect(canvas, reactorRect, reactorBody, ringColor);

            // Triangular internals inside the reactor body.
            using (var coilPaint = new SKPaint { Color = SKColors.White.WithAlpha(200), Style = SKPaintStyle.Fill, IsAntialias = true })
            using (var outlinePaint = IconDrawing.CreateBorder(ringColor, 1f))
            {
                // Three triangles are spaced evenly up the reactor, the lowest with its base 6
                // units above the bottom. Each is 60 % of the reactor width wide and 6 % of the
                // icon height tall, filled and then outlined.
                int n = 3;
                for (int i = 0; i < n; i++)
                {
                    float top = reactorRect.Bottom - 6 - (reactorRect.Height - 12) * i / n;
                    float cx = reactorRect.MidX;
                    var seg = new SKPath();
                    seg.MoveTo(cx, top - h * 0.06f);
                    seg.LineTo(cx - reactorRect.Width * 0.30f, top);
                    seg.LineTo(cx + reactorRect.Width * 0.30f, top);
                    seg.Close();
                    canvas.DrawPath(seg, coilPaint);
                    canvas.DrawPath(seg, outlinePaint);
                    seg.Dispose();
                }
            }
        }

        // ------------------------------------------------- settings editor

        public override void DisplayEditForm()
        {
            // Keeps one settings window per operation: an open one is brought to the front, and a
            // missing or disposed one is recreated and shown through the flowsheet.
            if (_editorForm == null || _editorForm.IsDisposed)
            {
                _editorForm = new FormEditorFCC { SimObject = this };
                _editorForm.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(_editorForm);
            }
            else
                _editorForm.Activate();
        }

        public override void UpdateEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // UpdateInfo is marshalled onto the UI thread when called from another thread.
                if (_editorForm.InvokeRequired)
                    _editorForm.UIThreadInvoke((Action)(() => _editorForm.UpdateInfo()));
                else
                    _editorForm.UpdateInfo();
            }
        }

        public override void CloseEditForm()
        {
            if (_editorForm != null && !_editorForm.IsDisposed)
            {
                // The reference is cleared after closing, so the next DisplayEditForm creates a
                // new window.
                _editorForm.Close();
                _editorForm = null;
            }
        }

        public void PopulateEditorPanel(object ctner)
        {
            // ctner must be an Eto DynamicLayout; the number format is read once, when the panel
            // is built.
            var layout = (DynamicLayout)ctner;
            var numfmt = FlowSheet.FlowsheetOptions.NumberFormat;

            Common.CreateAndAddLabelRow(layout, "Shortcut Fluid Catalytic Cracker");
            Common.CreateAndAddDescriptionRow(layout, "Slate or Weekman 3-lump kinetics → dry gas / LPG / gasoline / LCO / slurry + coke.", false);

            Common.CreateAndAddLabelRow(layout, "Configuration");
            // Each click builds a new window from Config as it is at that moment, so several can
            // be open at once.
            Common.CreateAndAddButtonRow(layout, "FCC Parameters (All)...", null, (btn, e) =>
            {
                var editor = Shared.EtoEditorHelpers.BuildConfigLayout(Config, numfmt, FlowSheet, "FCC Parameters");
                var f = Common.GetDefaultEditorForm("FCC Parameters", 600, 640, editor);
                f.Show();
            });

            Common.CreateAndAddLabelRow(layout, "Results");
            Common.CreateAndAddButtonRow(layout, "View Results...", null, (btn, e) =>
            {
                // Results is read at click time, so this shows the last successful calculation, or
                // null before the first one.
                var editor = Shared.EtoEditorHelpers.BuildResultsLayout(Results, numfmt, "FCC Results");
                var f = Common.GetDefaultEditorForm("FCC Results", 600, 600, editor);
                f.Show();
            });
        }
    }
}
