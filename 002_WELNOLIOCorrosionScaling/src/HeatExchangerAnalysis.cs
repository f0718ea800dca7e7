/*
 * Splits a heat exchanger into a line of segments, each with its own fluid temperature, wall
 * temperature and pressure, and rates corrosion and mineral scaling in every segment. The two
 * unit-operation entry points first pick the stream with more water. They derive its dissolved-ion
 * molalities and CO₂/H₂S partial pressures, build temperature profiles and an equivalent pipe
 * (diameter, roughness, velocity), and then call the shared segment engine. A third entry point
 * takes explicit inlet and outlet temperatures instead and only returns the result. After the
 * engine returns, the unit-operation paths replace the thermal figures with the unit's own values.
 * They then store summary values and a Markdown report in the unit's extra properties and finally
 * post flowsheet warnings, in that order.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using WELNOLIO.CorrosionScaling.Models;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.CorrosionScaling
{
    /// <summary>
    /// Analyses a WELNOLIO heat-exchanger unit operation (or an arbitrary fluid/wall temperature
    /// profile) segment by segment for CO₂/H₂S corrosion and CaCO₃ / sulfate / siderite / barite
    /// scaling.  Returns a <see cref="HeatExchangerAnalysisResult"/>; for unit operations the results
    /// and a rendered Markdown report are also written to the unit operation's extra properties.
    /// </summary>
    public static class HeatExchangerAnalysis
    {
        /// <summary>
        /// Analyse an exchanger from inlet/outlet fluid and wall temperatures, using linearly
        /// interpolated profiles over <paramref name="nSegments"/> segments.
        /// </summary>
        /// <param name="spec_inlet">Inlet speciation result; its molalities are used for every segment.</param>
        /// <param name="P_Pa">Representative pressure [Pa].</param>
        /// <param name="equip">Base equipment parameters for the whole exchanger (tube material, dimensions).</param>
        /// <param name="nSegments">Number of segments along the exchanger.</param>
        public static HeatExchangerAnalysisResult Analyze(
            SpeciationResult spec_inlet,
            double           T_fluid_in_K,
            double           T_fluid_out_K,
            double           T_wall_in_K,
            double           T_wall_out_K,
            double           P_Pa,
            double           pCO2_bar,
            double           pH2S_kPa,
            double           O2_ppb,
            EquipmentParameters equip,
            int              nSegments = 20)
        {
            // Build linearly interpolated temperature profiles.
            var T_fluid = new double[nSegments];
            var T_wall  = new double[nSegments];
            for (int s = 0; s < nSegments; s++)
            {
                // Fraction of exchanger length for segment s, running from 0 at the first segment
                // to 1 at the last. Math.Max keeps a single segment from dividing by zero, which
                // gives xi = 0. With 20 segments, s = 19 gives 19/19 = 1, so the last entry equals
                // the outlet temperature.
                double xi = (double)s / Math.Max(nSegments - 1, 1);
                // Fluid and wall temperatures are each interpolated between their own inlet and
                // outlet values; for example, fluid 300 K to 340 K over 5 segments gives 300, 310,
                // 320, 330, 340.
                T_fluid[s] = T_fluid_in_K  + xi * (T_fluid_out_K  - T_fluid_in_K);
                T_wall[s]  = T_wall_in_K   + xi * (T_wall_out_K   - T_wall_in_K);
            }

            // Convert spec inlet to ionic dictionary
            var inlet_ionic = RebuildIonicFromSpec(spec_inlet);

            // Passes a per-segment pressure drop of zero, so every segment is speciated at P_Pa.
            // The ionic totals come from re-summing the inlet speciation, so every segment starts
            // from the same totals.
            return AnalyzeSegments(spec_inlet, T_fluid, T_wall, P_Pa, 0.0,
                                   pCO2_bar, pH2S_kPa, O2_ppb, equip, inlet_ionic);
        }

        /// <summary>
        /// Full analysis of a WELNOLIO HeatExchanger UO.
        /// Inspects HX exposed results (UA, LMTD, area) and temperature profiles when available.
        /// </summary>
        public static HeatExchangerAnalysisResult AnalyzeHXUO(
            WELNOLIO.UnitOperations.UnitOperations.HeatExchanger hxuo)
        {
            // Returns an empty result rather than throwing when the unit, its graphic object or
            // its connector list is missing, or fewer than two inlets exist.
            var gobj = hxuo?.GraphicObject;
            if (gobj?.InputConnectors == null || gobj.InputConnectors.Count < 2)
                return new HeatExchangerAnalysisResult();

            // ── Identify the two inlet streams ──────────────────────────────────────
            var cpHot  = gobj.InputConnectors[0]; // inlet 1
            // Inlet 1 and inlet 2 are only connector positions here; which stream is actually
            // hotter is decided further down from the measured temperatures.
            var cpCold = gobj.InputConnectors[1]; // inlet 2

            // Each inlet stream is found by following the connector to its upstream owner.
            // Anything that is not a MaterialStream gives null and leads to an empty result below.
            var hotStream = cpHot?.AttachedConnector?.AttachedFrom?.Owner  as MaterialStream;
            var coldStream = cpCold?.AttachedConnector?.AttachedFrom?.Owner as MaterialStream;

            if (hotStream == null || coldStream == null) return new HeatExchangerAnalysisResult();

            // Determine which inlet is colder
            double hotIn  = hotStream.GetTemperature();
            double coldIn = coldStream.GetTemperature();
            MaterialStream hotInStream, coldInStream;
            // Orders the two inlets so that coldInStream is whichever is colder. On equal inlet
            // temperatures, inlet 1 is taken as the cold one.
            if (hotIn <= coldIn) { coldInStream = hotStream;  hotInStream = coldStream; }
            else                 { coldInStream = coldStream; hotInStream = hotStream;  }

            // Re-reads the temperatures from the reordered streams, so hotInK and coldInK always
            // refer to the hotter and the colder inlet.
            double hotInK  = hotInStream.GetTemperature();
            double coldInK = coldInStream.GetTemperature();
            double coldOutK = hxuo.ColdSideOutletTemperature;
            double hotOutK  = hxuo.HotSideOutletTemperature;

            // Outlet temperatures below 200 K, zero and negative values included, are replaced by
            // that side's inlet temperature, which flattens that side's linear profile.
            if (coldOutK <= 0 || coldOutK < 200) coldOutK = coldInK;
            if (hotOutK  <= 0 || hotOutK  < 200) hotOutK  = hotInK;

            // Pressure drop of each side; the value for the analysed side is later spread evenly
            // over the segments.
            double dpColdSide = hxuo.ColdSidePressureDrop;
            double dpHotSide  = hxuo.HotSidePressureDrop;

            // ── Build per-segment inlet speciations ────────────────────────────────

            var hotPhaseComp  = hotStream.GetOverallComposition();
            // Overall compositions are paired with phase-0 compound order in the water test;
            // GetWaterMoleFraction matches entries purely by position.
            var coldPhaseComp = coldStream.GetOverallComposition();

            Dictionary<string, ICompound> hotCompounds  = hotStream.Phases[0].Compounds;
            Dictionary<string, ICompound> coldCompounds = coldStream.Phases[0].Compounds;

            // Select the aqueous / water-rich stream for corrosion/scaling analysis.
            // On equal water content, inlet 1 is analysed.
            double hotWaterMol  = GetWaterMoleFraction(hotCompounds,  hotPhaseComp);
            double coldWaterMol = GetWaterMoleFraction(coldCompounds, coldPhaseComp);

            // Analysis stream: choose the one with more water
            bool analyseCold = hotWaterMol >= coldWaterMol
                ? coldInStream == hotStream
                : coldInStream == coldStream;

            // analyseCold is true when the water-richer inlet is also the colder one. Example:
            // inlet 1 holds 0.9 water at 320 K and inlet 2 holds 0.1 at 400 K. Inlet 1 wins the
            // water test and is coldInStream, so the cold side is analysed. On equal water
            // fractions, inlet 1 is taken.
            MaterialStream analysisStream  = analyseCold ? coldInStream : hotInStream;
            double anTK   = analysisStream.GetTemperature();
            double anOutK = analyseCold ? coldOutK : hotOutK;
            // The analysed stream's inlet pressure becomes the segment-0 pressure; anOutK is that
            // same side's outlet temperature after the 200 K fallback above.
            double anPa   = analysisStream.GetPressure();
            double anDP   = analyseCold ? dpColdSide : dpHotSide;

            // Extract ionic from analysis stream
            var anPC = analysisStream.Phases[0].Compounds;
            var anComp = analysisStream.GetOverallComposition();
            // Compound order comes from phase 0 while the fractions come from the liquid phase.
            // The carbonate and sulfide totals are added inside HXExtractIonicComposition.
            var ionic = HXExtractIonicComposition(analysisStream, anPC, analysisStream.GetPhaseComposition(1)); // dissolved: liquid only

            // CO₂ and H₂S partial pressures from analysis stream vapour
            double co2_bar = HXPartialPressure_bar(analysisStream, anPC, anComp, anPa, "CO2", "Carbon dioxide");
            // The helper returns bar, and multiplying by 100 converts to kPa, so 0.02 bar becomes
            // 2 kPa. The second name in each call catches compounds named in words rather than by
            // formula.
            double h2s_kPa = HXPartialPressure_bar(analysisStream, anPC, anComp, anPa, "H2S", "Hydrogen sulfide") * 100;

            // Speciation at inlet temperature and pressure. The segment engine receives it, but
            // each segment is re-speciated from the same ionic totals at its own temperature and
            // pressure.
            var specInlet = ElectrolyteSpeciation.Compute(
                anTK, anPa,
                ionic.GetValueOrDefault("CT_carbonate", 0.0),
                ionic.GetValueOrDefault("CT_sulfide", 0.0),
                ionic.GetValueOrDefault("SO42-", 0.0),
                ionic.GetValueOrDefault("Ca2+", 0.0),
                ionic.GetValueOrDefault("Mg2+", 0.0),
                ionic.GetValueOrDefault("Ba2+", 0.0),
                ionic.GetValueOrDefault("Sr2+", 0.0),
                ionic.GetValueOrDefault("Na+", 0.0),
                ionic.GetValueOrDefault("K+", 0.0),
                ionic.GetValueOrDefault("Cl-", 0.0),
                ionic.GetValueOrDefault("Fe2+", 0.0),
                co2_bar);

            // ── Build temperature profiles across exchanger ──────────────────────────
            // If the HX has temperature profiles, use them.
            double[] T_fluid_prof = analyseCold ? hxuo.TemperatureProfileCold : hxuo.TemperatureProfileHot;
            // The opposite side's fluid profile stands in for the wall side; the wall temperature
            // is later taken as the mean of the two fluids at the same position.
            double[] T_wall_prof  = analyseCold ? hxuo.TemperatureProfileHot  : hxuo.TemperatureProfileCold;
            // Profiles are used only when both exist with at least two points each; otherwise both
            // temperature series are built linearly from inlet and outlet values.
            bool hasProfiles = T_fluid_prof != null && T_fluid_prof.Length >= 2
                            && T_wall_prof != null && T_wall_prof.Length >= 2;

            // Hot-side analysis: reverse both profiles.
            if (!analyseCold && hasProfiles)
            {
                // Both arrays are reversed together so that positions in the fluid and
                // opposite-side profiles stay paired; only the walking direction for hot-side
                // analysis changes.
                T_fluid_prof = T_fluid_prof.Reverse().ToArray();
                T_wall_prof  = T_wall_prof.Reverse().ToArray();
            }

            // With profiles, the point count follows the fluid profile's length; without them, 20
            // points are used, matching the default of Analyze.
            int nPts = hasProfiles ? T_fluid_prof.Length : 20;
            // Resample/interpolate to nPts points
            var tf = new double[nPts];
            var tw = new double[nPts];
            for (int s = 0; s < nPts; s++)
            {
                // Because xi = s/(nPts−1) and nPts equals the fluid profile length, interpolating
                // the fluid profile lands exactly on its stored points. The opposite-side profile
                // may differ in length and is truly interpolated.
                double xi = (double)s / Math.Max(nPts - 1, 1);
                if (hasProfiles)
                {
                    tf[s] = InterpProfile(T_fluid_prof, xi);
                    // wall temp estimated as average of both sides at same position
                    double twOtherAt = InterpProfile(T_wall_prof, xi);
                    // The wall estimate is the mean of the two fluid temperatures: fluid at 40 °C
                    // against 100 °C on the other side gives 70 °C.
                    tw[s] = (tf[s] + twOtherAt) / 2.0;
                }
                else
                {
                    // Linear fallback between the inlet and the possibly defaulted outlet of the
                    // analysed side. The opposite side runs from its own inlet to its own outlet
                    // along the same xi.
                    tf[s] = anTK + xi * (anOutK - anTK);
                    // wall: linear between analysis-stream-side and outer temperature average
                    double outerK = analyseCold
                        ? (hotInK + xi * (hotOutK - hotInK))
                        : (coldInK + xi * (coldOutK - coldInK));
                    // Same mean-of-both-sides wall estimate as in the profile branch.
                    tw[s] = (tf[s] + outerK) / 2.0;
                }
            }

            // ── Equipment parameters from HX geometry ────────────────────────────────
            double innerD   = 0.020;   // default 20 mm
            double roughness = 0.0000460;
            double velocity  = 1.0;

            // The geometry branch runs only when the unit is set to use shell-and-tube data and
            // that data object exists.
            if (hxuo.UseShellAndTubeGeometryInformation && hxuo.STProperties != null)
            {
                var sth = hxuo.STProperties;
                // The tube carries the analysed stream when Tube_Fluid is 0 and the cold side is
                // analysed, or when Tube_Fluid is non-zero and the hot side is analysed. The code
                // thus treats Tube_Fluid 0 as the tube side holding the cold fluid.
                bool tubeIsProcess = (sth.Tube_Fluid == 0) == analyseCold;

                if (tubeIsProcess)
                {
                    // Tube bore and roughness are read in millimetres and converted to metres.
                    innerD    = sth.Tube_Di * 0.001;   // mm → m
                    roughness = sth.Tube_Roughness * 0.001;
                    // Flow is split over every tube in every shell in series, with at least one
                    // tube. Example: a 16 mm bore with 100 tubes × 2 shells gives 200 tubes and a
                    // total area of 200 × 2.011e-4 = 0.0402 m²; 0.02 m³/s then gives about 0.50
                    // m/s.
                    int nTubes = Math.Max(sth.Tube_NumberPerShell * sth.Shell_NumberOfShellsInSeries, 1);
                    double A_tube = Math.PI * innerD * innerD / 4.0;
                    velocity = analysisStream.GetVolumetricFlow() / Math.Max(nTubes * A_tube, 1e-8);
                }
                else
                {
                    // Shell-side analysis: use shell Di and shell baffle velocity
                    double Ds_m  = sth.Shell_Di * 0.001;
                    // The free area is the shell cross-section minus the tube cross-sections. The
                    // equivalent diameter is 4·area divided by a wetted perimeter made of the
                    // shell wall plus all tube outsides. Example: a 500 mm shell with 100 tubes of
                    // 20 mm gives 0.1963 − 0.0314 = 0.1649 m² and a perimeter of π·(0.5 + 2.0) =
                    // 7.854 m, so the diameter is 0.084 m; 0.05 m³/s then gives 0.30 m/s.
                    double Do_m  = sth.Tube_De  * 0.001;
                    // Only tubes per shell count here, unlike the tube-side branch, which
                    // multiplies by the number of shells in series.
                    int    nTubes = Math.Max(sth.Tube_NumberPerShell, 1);
                    double A_shell = Math.PI * Ds_m * Ds_m / 4.0;
                    double A_tubes = nTubes * Math.PI * Do_m * Do_m / 4.0;
                    // The floors keep zero dimensions or tubes filling the shell from producing a
                    // zero or negative area or diameter.
                    double A_flow  = Math.Max(A_shell - A_tubes, 1e-6);
                    double wet_perim = Math.PI * (Ds_m + nTubes * Do_m);
                    innerD   = 4.0 * A_flow / Math.Max(wet_perim, 1e-4);
                    roughness = sth.Shell_Roughness * 0.001;
                    velocity = analysisStream.GetVolumetricFlow() / A_flow;
                }
                // Geometry-derived velocity is clamped to 0.01–15 m/s; it is capped again at 10
                // m/s when the equipment record is built.
                velocity = Math.Max(0.01, Math.Min(velocity, 15.0));
            }
            else
            {
                // Fallback: estimate from volumetric flow through the default diameter
                double A_typical_m2 = Math.PI * innerD * innerD / 4.0;
                double vol_flow = analysisStream.GetVolumetricFlow(); // m³/s
                // Without geometry, the flow goes through one 20 mm bore of 3.14e-4 m², so 0.001
                // m³/s gives about 3.2 m/s. A floor of 0.1 m/s applies, and the only upper limit
                // is the 10 m/s cap below.
                velocity = Math.Max(0.1, vol_flow / Math.Max(A_typical_m2, 1e-8));
            }

            // Record handed to the engine: diameter floored at 5 mm, material fixed to carbon
            // steel, velocity capped at 10 m/s. Stress and hardness are not set here and are
            // copied as they are into each segment's record.
            var equip = new EquipmentParameters
            {
                InnerDiameter_m  = Math.Max(innerD, 0.005),
                Roughness_m      = roughness,
                Material         = SteelGrade.CarbonSteel,
                FluidVelocity_ms = Math.Min(velocity, 10.0)
            };

            // ── Per-segment analysis ─────────────────────────────────────────────────
            // Approximate pressure drop per segment
            double dP_per_seg = anDP / Math.Max(nPts, 1);

            // The side's pressure drop is split evenly over the points: 50 kPa over 20 points is
            // 2.5 kPa each, so the last segment sits 47.5 kPa below the inlet. Oxygen is passed as
            // 0 ppb on this path.
            var result = AnalyzeSegments(
                specInlet, tf, tw, anPa, dP_per_seg,
                co2_bar, h2s_kPa, 0.0, equip, ionic);

            // Overwrite with actual HX results where available
            result.Area_m2 = hxuo.Area ?? 0;
            // Thermal fields come from the unit itself. A null area or coefficient counts as 0,
            // and UA is their product, so a missing area gives UA = 0.
            result.OverallU_Wm2K = hxuo.OverallCoefficient ?? 0;
            result.UA_W_per_K = (hxuo.OverallCoefficient ?? 0) * (hxuo.Area ?? 0);
            result.LMTD_K = hxuo.LMTD;
            result.HeatDuty_kW = hxuo.HeatDuty;
            result.IsProcessColdSide = analyseCold;
            result.ProcessSideLabel = analyseCold ? "Cold side" : "Hot side";
            // Fouling risk is the largest LSI, barite SI or gypsum SI over all segments, so a
            // single strongly supersaturated segment sets it; with no segments it is 0.
            result.FoulingRiskIndex = result.Segments.Count > 0
                ? result.Segments.Max(s => Math.Max(s.Scaling.LSI, Math.Max(s.Scaling.SI_Barite, s.Scaling.SI_Gypsum)))
                : 0.0;

            // Results and the report are stored on the unit before warnings are posted; both steps
            // read only the finished result.
            WriteHXAnalysisResults(hxuo, result, analyseCold, analysisStream.Phases[0].Name ?? "");
            EmitHXWarningsBase(hxuo, result);

            return result;
        }

        /// <summary>Full analysis of an Advanced Multipass / S&T HX UO.</summary>
        public static HeatExchangerAnalysisResult AnalyzeAdvancedHXUO(
            WELNOLIO.UnitOperations.AdvancedHeatExchanger.AdvancedHeatExchanger hxuo)
        {
            // Same early exits as AnalyzeHXUO: a missing unit, graphic object or fewer than two
            // inlet connectors gives an empty result.
            var gobj = hxuo?.GraphicObject;
            if (gobj?.InputConnectors == null || gobj.InputConnectors.Count < 2)
                return new HeatExchangerAnalysisResult();

            var cpHot   = gobj.InputConnectors[0];
            var cpCold  = gobj.InputConnectors[1];
            var hotStream  = cpHot?.AttachedConnector?.AttachedFrom?.Owner  as MaterialStream;
            var coldStream = cpCold?.AttachedConnector?.AttachedFrom?.Owner as MaterialStream;

            if (hotStream == null || coldStream == null)
                return new HeatExchangerAnalysisResult();

            // Here inlet 2 is taken as the cold stream by position; the two inlet temperatures are
            // not compared as they are in AnalyzeHXUO.
            double hotTin   = hotStream.GetTemperature();
            double coldTin  = coldStream.GetTemperature();
            double hotTout  = hxuo.HotSideOutletTemperature;
            double coldTout = hxuo.ColdSideOutletTemperature;
            // Outlet temperatures below 200 K fall back to that stream's inlet temperature.
            if (hotTout  < 200 || hotTout  <= 0) hotTout  = hotTin;
            if (coldTout < 200 || coldTout <= 0) coldTout = coldTin;

            var hcomp  = hotStream.GetOverallComposition();
            var ccomp  = coldStream.GetOverallComposition();
            double hWater  = GetWaterMoleFraction(hotStream.Phases[0].Compounds, hcomp);
            double cWater  = GetWaterMoleFraction(coldStream.Phases[0].Compounds, ccomp);
            // The stream with more water is analysed, and on a tie inlet 2 wins. aOutStrm is the
            // opposite stream and is used only for its inlet temperature in the linear wall
            // estimate.
            bool analyseCold = (cWater >= hWater);
            var  aStream  = analyseCold ? coldStream : hotStream;
            var  aOutStrm = analyseCold ? hotStream  : coldStream;
            double aInK   = aStream.GetTemperature();
            double aOutK  = analyseCold ? coldTout  : hotTout;
            double aOtherInK  = aOutStrm.GetTemperature();
            double aOtherOutK = analyseCold ? hotTout : coldTout;

            double aPa = aStream.GetPressure();
            var STProp = hxuo.STProperties;
            // Shell side carries the analysis stream (cold: Shell_Fluid==1, hot: Shell_Fluid==0)
            bool shellIsAnalysis = STProp != null ? (analyseCold ? STProp.Shell_Fluid == 1 : STProp.Shell_Fluid == 0) : true;
            double aDP = shellIsAnalysis ? hxuo.ShellSidePressureDrop : hxuo.TubeSidePressureDrop;

            var aComp = aStream.GetOverallComposition();
            var aPC   = aStream.Phases[0].Compounds;
            // Same extraction as for the basic exchanger: liquid composition in phase-0 compound
            // order, and partial pressures in bar with H₂S scaled to kPa.
            var ionic  = HXExtractIonicComposition(aStream, aPC, aStream.GetPhaseComposition(1)); // dissolved: liquid only
            double co2 = HXPartialPressure_bar(aStream, aPC, aComp, aPa, "CO2", "Carbon dioxide");
            double h2s = HXPartialPressure_bar(aStream, aPC, aComp, aPa, "H2S", "Hydrogen sulfide") * 100;

            var specInlet = ElectrolyteSpeciation.Compute(
                aInK, aPa,
                ionic.GetValueOrDefault("CT_carbonate", 0.0),
                ionic.GetValueOrDefault("CT_sulfide", 0.0),
                ionic.GetValueOrDefault("SO42-", 0.0),
                ionic.GetValueOrDefault("Ca2+", 0.0),
                ionic.GetValueOrDefault("Mg2+", 0.0),
                ionic.GetValueOrDefault("Ba2+", 0.0),
                ionic.GetValueOrDefault("Sr2+", 0.0),
                ionic.GetValueOrDefault("Na+", 0.0),
                ionic.GetValueOrDefault("K+", 0.0),
                ionic.GetValueOrDefault("Cl-", 0.0),
                ionic.GetValueOrDefault("Fe2+", 0.0),
                co2);

            // Profiles of the analysis side (fluid) and the opposite side (wall estimate)
            double[] T_fluid_prof = analyseCold ? hxuo.TemperatureProfileCold : hxuo.TemperatureProfileHot;
            // The fluid profile and the opposite-side profile are reversed together for hot-side
            // analysis, exactly as in AnalyzeHXUO.
            double[] T_wall_prof  = analyseCold ? hxuo.TemperatureProfileHot  : hxuo.TemperatureProfileCold;
            bool hasProfiles = T_fluid_prof != null && T_fluid_prof.Length >= 2
                            && T_wall_prof != null && T_wall_prof.Length >= 2;

            // Hot-side analysis: reverse both profiles.
            if (!analyseCold && hasProfiles)
            {
                T_fluid_prof = T_fluid_prof.Reverse().ToArray();
                T_wall_prof  = T_wall_prof.Reverse().ToArray();
            }

            // Without profiles, the point count is the unit's increments plus one, so 10
            // increments give 11 points at xi = 0, 0.1, …, 1; zero increments give a single point
            // at the inlet.
            int nPts = hasProfiles ? T_fluid_prof.Length : hxuo.NumberOfIncrements + 1;
            var tf = new double[nPts];
            var tw = new double[nPts];
            for (int s = 0; s < nPts; s++)
            {
                double xi = (double)s / Math.Max(nPts - 1, 1);
                if (hasProfiles)
                {
                    tf[s] = InterpProfile(T_fluid_prof, xi);
                    double wAt = InterpProfile(T_wall_prof, xi);
                    tw[s] = (tf[s] + wAt) / 2.0;
                }
                else
                {
                    // Linear interpolation: analysis inlet → analysis outlet
                    // Wall = average of analysis-side and opposite-side temperatures
                    tf[s] = aInK + xi * (aOutK - aInK);
                    // The wall estimate is the mean of the analysed fluid and the opposite stream,
                    // each interpolated linearly from its inlet to its outlet at the same xi.
                    tw[s] = (tf[s] + (aOtherInK + xi * (aOtherOutK - aOtherInK))) / 2.0;
                }
            }

            // UA / HXUO geometry → EquipmentParameters
            double innerD   = 0.02;
            double roughness = 0.000046;
            double velocity  = 1.0;
            if (STProp != null)
            {
                // Tube side: the flow is divided over tubes per shell times shells in series, with
                // bore and roughness converted from mm.
                if (!shellIsAnalysis)
                {
                    innerD    = STProp.Tube_Di * 0.001;
                    roughness = STProp.Tube_Roughness * 0.001;
                    int nT = Math.Max(STProp.Tube_NumberPerShell * STProp.Shell_NumberOfShellsInSeries, 1);
                    double A = Math.PI * innerD * innerD / 4.0;
                    velocity = aStream.GetVolumetricFlow() / Math.Max(nT * A, 1e-8);
                }
                else
                {
                    // Shell side uses the same free-area and 4·area/perimeter equivalent diameter
                    // as AnalyzeHXUO; roughness keeps its default in this branch.
                    double Ds = STProp.Shell_Di * 0.001;
                    double Do = STProp.Tube_De  * 0.001;
                    int nT = Math.Max(STProp.Tube_NumberPerShell, 1);
                    double A_shell = Math.PI * Ds * Ds / 4.0;
                    double A_t     = nT * Math.PI * Do * Do / 4.0;
                    double A_flow  = Math.Max(A_shell - A_t, 1e-6);
                    innerD  = 4.0 * A_flow / Math.Max(Math.PI * (Ds + nT * Do), 1e-4);
                    velocity = aStream.GetVolumetricFlow() / A_flow;
                }
                // Clamped to 0.01–15 m/s here, then capped at 10 m/s in the equipment record.
                velocity = Math.Max(0.01, Math.Min(velocity, 15.0));
            }

            var equip = new EquipmentParameters
            {
                InnerDiameter_m  = Math.Max(innerD, 0.005),
                Roughness_m      = roughness,
                Material         = SteelGrade.CarbonSteel,
                FluidVelocity_ms = Math.Min(velocity, 10.0)
            };

            // The pressure drop of the side chosen by shellIsAnalysis is split evenly over the
            // points.
            double dP_per_seg = aDP / Math.Max(nPts, 1);

            var result = AnalyzeSegments(
                specInlet, tf, tw, aPa, dP_per_seg,
                co2, h2s, 0.0, equip, ionic);

            // HX-specific overrides
            result.Area_m2          = hxuo.Area;
            // The calculated overall coefficient is used. Q is divided by 1000 to fill the kW
            // field, while area and LMTD are copied as given.
            result.OverallU_Wm2K    = hxuo.OverallCoefficientCalc;
            result.UA_W_per_K       = hxuo.OverallCoefficientCalc * hxuo.Area;
            result.LMTD_K           = hxuo.LMTD;
            result.HeatDuty_kW      = hxuo.Q / 1000.0;
            result.IsProcessColdSide = analyseCold;
            result.ProcessSideLabel = analyseCold ? "Cold side" : "Hot side";
            // Same fouling index as for the basic exchanger: the largest of LSI, barite SI and
            // gypsum SI over all segments, or 0 with no segments.
            result.FoulingRiskIndex = result.Segments.Count > 0
                ? result.Segments.Max(s => Math.Max(s.Scaling.LSI, Math.Max(s.Scaling.SI_Barite, s.Scaling.SI_Gypsum)))
                : 0.0;

            // Advanced-HX specific properties
            result.ShellSideCoefficient_Wm2K = hxuo.ShellSideCoefficient;
            result.TubeSideCoefficient_Wm2K  = hxuo.TubeSideCoefficient;
            result.OverallFoulingFactor_m2KW = hxuo.OverallFoulingFactor;
            result.AdvHXVibrationWarnings    = hxuo.VibrationWarnings ?? new List<string>();
            result.TEMA_Type     = STProp?.Shell_TEMA_Type ?? "";
            result.TubeLayout    = STProp?.Tube_Layout.ToString() ?? "";

            // Results and the advanced report are written before warnings. Vibration warnings
            // appear only in the report and are not posted to the flowsheet.
            WriteAdvancedHXAnalysisResults(hxuo, result, analyseCold);
            EmitHXWarningsBase(hxuo, result);

            return result;
        }

        // ══════════════════════════════════════════════════════════════════════════════
        //  Shared internal engine
        // ══════════════════════════════════════════════════════════════════════════════

        private static HeatExchangerAnalysisResult AnalyzeSegments(
            SpeciationResult        specInlet,
            double[]                T_fluid_K,
            double[]                T_wall_K,
            double                  P_Pa,
            double                  dP_per_seg_Pa,
            double                  pCO2_bar,
            double                  pH2S_kPa,
            double                  O2_ppb,
            EquipmentParameters     equip,
            Dictionary<string,double> ionic)
        {
            // Engine shared by all entry points. For each position it re-speciates the fixed ionic
            // totals at the segment's fluid temperature and pressure, then computes corrosion
            // using the segment's wall temperature and scaling from the speciation. It also tracks
            // the worst segments. The fluid array sets the segment count, so the wall array must
            // be at least as long.
            var result = new HeatExchangerAnalysisResult();
            int n = T_fluid_K.Length;

            // Because maxCR starts at 0, WorstCorrosionSegment stays null when every rate is 0 or
            // less. Because maxLSI starts at −∞, the first segment always becomes the worst
            // scaling segment, and with no segments MaxLSI stays −∞.
            double maxCR = 0, maxLSI = double.NegativeInfinity;

            for (int s = 0; s < n; s++)
            {
                // Same position formula used to build the profiles, so segment s is reported at
                // s/(n−1) of the exchanger length.
                double xi_hx = (double)s / Math.Max(n - 1, 1);
                double T     = T_fluid_K[s];
                double T_wall= T_wall_K[s];
                // Pressure falls by dP_per_seg_Pa per index, and a segment that would drop below 1
                // kPa uses the inlet pressure instead. Example: with a 200 kPa inlet and 20 kPa
                // per segment, segment 10 would be at 0 Pa, so it is analysed at 200 kPa.
                double P     = P_Pa - s * dP_per_seg_Pa;
                if (P < 1000.0) P = P_Pa; // guard

                // The segment's own temperature and pressure drive the speciation, while the
                // totals in ionic stay the same along the whole exchanger, so nothing removed in
                // one segment is subtracted for the next.
                var spec = ElectrolyteSpeciation.Compute(
                    T, P,
                    ionic.GetValueOrDefault("CT_carbonate", 0.0),
                    ionic.GetValueOrDefault("CT_sulfide", 0.0),
                    ionic.GetValueOrDefault("SO42-", 0.0),
                    ionic.GetValueOrDefault("Ca2+", 0.0),
                    ionic.GetValueOrDefault("Mg2+", 0.0),
                    ionic.GetValueOrDefault("Ba2+", 0.0),
                    ionic.GetValueOrDefault("Sr2+", 0.0),
                    ionic.GetValueOrDefault("Na+", 0.0),
                    ionic.GetValueOrDefault("K+", 0.0),
                    ionic.GetValueOrDefault("Cl-", 0.0),
                    ionic.GetValueOrDefault("Fe2+", 0.0),
                    pCO2_bar);

                // Equipment at this segment — use wall temp
                var segEquip = new EquipmentParameters
                {
                    InnerDiameter_m  = equip.InnerDiameter_m,
                    Roughness_m      = equip.Roughness_m,
                    Material         = equip.Material,
                    WallTemperature_K = T_wall,
                    WorkingStress_MPa = equip.WorkingStress_MPa,
                    Hardness_HB      = equip.Hardness_HB,
                    FluidVelocity_ms = equip.FluidVelocity_ms
                };

                // A fresh record per segment carries that segment's wall temperature, so the
                // shared equip is never changed. Velocity defaults to 1 m/s when the record has
                // none.
                var cr = CorrosionModels.Calculate(spec, equip.FluidVelocity_ms ?? 1.0,
                                                   pCO2_bar, pH2S_kPa, O2_ppb, segEquip);
                // Scaling is rated from the fluid-temperature speciation only; the wall
                // temperature does not enter it.
                var sci = ScalingModels.Calculate(spec);

                // Temperatures are stored in °C, the unit used by the report, the warnings and the
                // extra properties.
                var seg = new HeatExchangerSegment
                {
                    SegmentIndex       = s,
                    RelativePosition   = xi_hx,
                    FluidTemperature_C = T - 273.15,
                    WallTemperature_C  = T_wall - 273.15,
                    Corrosion          = cr,
                    Scaling            = sci
                };
                result.Segments.Add(seg);

                // Strict greater-than keeps the earliest segment on ties, for both the corrosion
                // maximum and the LSI maximum.
                if (cr.CR_Total_mmyr > maxCR)
                {
                    maxCR = cr.CR_Total_mmyr;
                    result.WorstCorrosionSegment = seg;
                }
                if (sci.LSI > maxLSI)
                {
                    maxLSI = sci.LSI;
                    result.WorstScalingSegment = seg;
                }
            }

            result.MaxCorrosionRate_mmyr = maxCR;
            result.MaxLSI                = maxLSI;
            // The front description scans the finished list in order, so it relies on segments
            // being added by ascending position, as this loop does.
            result.ScalingFrontDescription = DescribeScalingFront(result.Segments);

            return result;
        }

        // ── WELNOLIO HX result writers ────────────────────────────────────────────────

        private static void WriteHXAnalysisResults(
            WELNOLIO.UnitOperations.UnitOperations.HeatExchanger hxuo,
            HeatExchangerAnalysisResult r,
            bool analyseCold,
            string phaseName)
        {
            // Writes the shared summary keys, then stores the generic report under
            // CSA_MarkdownReport, replacing any report from an earlier run.
            WriteHXResultsCore(hxuo, r, analyseCold);
            ((IDictionary<string, object>)hxuo.ExtraProperties)["CSA_MarkdownReport"] = BuildHXReportBase(hxuo, r, analyseCold);
        }

        /// <summary>
        /// Adds advanced-exchanger keys on top of the shared summary. Nullable coefficients and the
        /// fouling factor are written only when present; keys for absent values are left as they
        /// were rather than cleared.
        /// </summary>
        private static void WriteAdvancedHXAnalysisResults(
            WELNOLIO.UnitOperations.AdvancedHeatExchanger.AdvancedHeatExchanger hxuo,
            HeatExchangerAnalysisResult r,
            bool analyseCold)
        {
            WriteHXResultsCore(hxuo, r, analyseCold);
            IDictionary<string, object> ep = hxuo.ExtraProperties;
            if (r.ShellSideCoefficient_Wm2K.HasValue)
                ep["CSA_ShellSideCoeff_Wm2K"] = r.ShellSideCoefficient_Wm2K.Value;
            if (r.TubeSideCoefficient_Wm2K.HasValue)
                ep["CSA_TubeSideCoeff_Wm2K"] = r.TubeSideCoefficient_Wm2K.Value;
            if (r.OverallFoulingFactor_m2KW.HasValue)
                ep["CSA_OverallFouling_m2KW"] = r.OverallFoulingFactor_m2KW.Value;
            ep["CSA_TEMA_Type"]  = r.TEMA_Type ?? "";
            ep["CSA_TubeLayout"] = r.TubeLayout ?? "";
            ep["CSA_MarkdownReport"] = BuildAdvancedHXReport(hxuo, r, analyseCold);
        }

        /// <summary>
        /// Writes the summary into the unit's extra-properties dictionary, with flags stored as 1.0
        /// or 0.0 rather than booleans. The maximum barite and gypsum SI fall back to 0 when there
        /// are no segments.
        /// </summary>
        private static void WriteHXResultsCore(
            WELNOLIO.UnitOperations.UnitOperations.UnitOpBaseClass uo,
            HeatExchangerAnalysisResult r,
            bool analyseCold)
        {
            IDictionary<string, object> ep = uo.ExtraProperties;
            ep["CSA_ProcessSide"]         = analyseCold ? "Cold" : "Hot";
            ep["CSA_MaxCR_mmyr"]          = r.MaxCorrosionRate_mmyr;
            ep["CSA_MaxLSI"]              = r.MaxLSI;
            ep["CSA_MaxSI_Barite"]        = r.Segments.Count > 0 ? r.Segments.Max(s => s.Scaling.SI_Barite) : 0.0;
            ep["CSA_MaxSI_Gypsum"]        = r.Segments.Count > 0 ? r.Segments.Max(s => s.Scaling.SI_Gypsum) : 0.0;
            ep["CSA_FoulingRisk"]         = r.FoulingRiskIndex;
            ep["CSA_HasSSCRisk"]          = r.Segments.Any(s => s.Corrosion.SSC_Risk) ? 1.0 : 0.0;
            ep["CSA_SegmentCount"]        = r.Segments.Count;
            ep["CSA_UA_WperK"]            = r.UA_W_per_K;
            ep["CSA_LMTD_K"]              = r.LMTD_K;
            ep["CSA_HeatDuty_kW"]         = r.HeatDuty_kW;
            ep["CSA_ScalingFront"]        = r.ScalingFrontDescription;
            // Worst-corrosion keys are written only when such a segment exists; when every rate is
            // 0, none of the WorstCR keys is set.
            if (r.WorstCorrosionSegment != null)
            {
                var wc = r.WorstCorrosionSegment;
                ep["CSA_WorstCR_Position"]    = wc.RelativePosition;
                ep["CSA_WorstCR_T_C"]         = wc.FluidTemperature_C;
                ep["CSA_WorstCR_Twall_C"]     = wc.WallTemperature_C;
                ep["CSA_WorstCR_CR_CO2"]      = wc.Corrosion.CR_CO2_mmyr;
                ep["CSA_WorstCR_CR_H2S"]      = wc.Corrosion.CR_H2S_mmyr;
                ep["CSA_WorstCR_CR_O2"]       = wc.Corrosion.CR_O2_mmyr;
                ep["CSA_WorstCR_pH"]          = wc.Corrosion.pH;
                ep["CSA_WorstCR_Mech"]        = wc.Corrosion.DominantMechanism ?? "";
                ep["CSA_WorstCR_RiskLevel"]   = wc.Corrosion.RiskLevel.ToString();
                ep["CSA_WorstCR_SSC"]         = wc.Corrosion.SSC_Risk ? 1.0 : 0.0;
            }
            // The worst scaling segment is chosen by LSI alone, so the barite, gypsum and siderite
            // values here belong to that segment and need not be their maxima.
            if (r.WorstScalingSegment != null)
            {
                var ws = r.WorstScalingSegment;
                ep["CSA_WorstLSI_Position"]   = ws.RelativePosition;
                ep["CSA_WorstLSI_T_C"]        = ws.FluidTemperature_C;
                ep["CSA_WorstLSI_Twall_C"]    = ws.WallTemperature_C;
                ep["CSA_WorstLSI_LSI"]        = ws.Scaling.LSI;
                ep["CSA_WorstLSI_RSI"]        = ws.Scaling.RSI;
                ep["CSA_WorstLSI_SDI"]        = ws.Scaling.SDI;
                ep["CSA_WorstLSI_Barite"]     = ws.Scaling.SI_Barite;
                ep["CSA_WorstLSI_Gypsum"]     = ws.Scaling.SI_Gypsum;
                ep["CSA_WorstLSI_Siderite"]   = ws.Scaling.SI_Siderite;
                ep["CSA_WorstLSI_CaCO3Risk"]  = ws.Scaling.CaCO3Risk.ToString();
            }
        }

        /// <summary>
        /// Posts messages to the owning flowsheet and does nothing if there is none. Each distinct
        /// model warning is posted once, however many segments raised it. Summary alerts follow for
        /// a rate above 0.5 mm/yr, any SSC flag, a maximum LSI above 1.0 and a maximum barite SI
        /// above 0.5.
        /// </summary>
        private static void EmitHXWarningsBase(
            WELNOLIO.UnitOperations.UnitOperations.UnitOpBaseClass hxuo,
            HeatExchangerAnalysisResult r)
        {
            var fs = hxuo.GetFlowsheet();
            if (fs == null) return;
            // Messages are prefixed with the graphic tag, or the unit name when there is no
            // graphic object or tag.
            string tag = hxuo.GraphicObject?.Tag ?? hxuo.Name;

            foreach (var fwarn in r.Segments.SelectMany(s =>
                (s.Corrosion.Warnings ?? Enumerable.Empty<string>())
                .Concat(s.Scaling.Warnings ?? Enumerable.Empty<string>())).Distinct())
                fs.ShowMessage($"[HX Analysis — {tag}] {fwarn}",
                               WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");

            // Worst-segment details use null-conditional access. A maximum rate above 0.5 means
            // the engine recorded a worst segment, so they are filled whenever this message is
            // shown.
            if (r.MaxCorrosionRate_mmyr > 0.5)
                fs.ShowMessage($"[HX Analysis — {tag}] ⚠ CRITICAL CR = {r.MaxCorrosionRate_mmyr:F3} mm/yr " +
                    $"({r.WorstCorrosionSegment?.Corrosion.DominantMechanism}) " +
                    $"at {r.WorstCorrosionSegment?.FluidTemperature_C:F1} °C, " +
                    $"{r.WorstCorrosionSegment?.RelativePosition*100:F0}% exchanger length.",
                    WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
            if (r.Segments.Any(s => s.Corrosion.SSC_Risk))
                fs.ShowMessage($"[HX Analysis — {tag}] 🔴 SSC RISK detected. " +
                    "Verify NACE MR0175 material compliance.",
                    WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
            // The +0.00;-0.00 format always prints a sign, for example LSI 1.234 prints as +1.23.
            if (r.MaxLSI > 1.0)
                fs.ShowMessage($"[HX Analysis — {tag}] ⚠ High CaCO₃ scaling risk " +
                    $"(max LSI={r.MaxLSI:+0.00;-0.00}). {r.ScalingFrontDescription}",
                    WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
            double maxSIBar = r.Segments.Count > 0
                ? r.Segments.Max(s => s.Scaling.SI_Barite) : 0.0;
            if (maxSIBar > 0.5)
                fs.ShowMessage($"[HX Analysis — {tag}] 🔴 Barite (BaSO₄) supersaturated " +
                    $"(SI={maxSIBar:+0.000;-0.000}). High fouling risk.",
                    WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
        }

        // ── Markdown report builders ───────────────────────────────────────────────

        private static string BuildHXReportBase(
            WELNOLIO.UnitOperations.UnitOperations.UnitOpBaseClass hxuo,
            HeatExchangerAnalysisResult r,
            bool analyseCold)
        {
            // Builds the Markdown report: a header line with thermal figures and maxima, three
            // mermaid xychart blocks when there are at least two segments, then the per-segment,
            // corrosion and scaling tables, the scaling-front note and the deduplicated warnings.
            string tag  = hxuo.GraphicObject?.Tag ?? hxuo.Name;
            string side = analyseCold ? "Cold" : "Hot";
            int    n    = r.Segments.Count;
            var    ic   = CultureInfo.InvariantCulture;

            // Status marks: corrosion red above 0.5 mm/yr and orange above 0.1; LSI red above 1.5,
            // orange above 0.5 and blue below −0.5; other SIs red above 0.5 and orange above 0.
            // Example: LSI −0.8 gives blue, and 0.7 gives orange.
            string CrSt(double v) => v > 0.5 ? "🔴" : v > 0.1 ? "🟠" : "🟢";
            string LsiSt(double v) => v > 1.5 ? "🔴" : v > 0.5 ? "🟠" : v < -0.5 ? "🔵" : "🟢";
            string SiSt(double v) => v > 0.5 ? "🔴" : v > 0.0 ? "🟠" : "🟢";

            double mCR  = r.MaxCorrosionRate_mmyr;
            double mLSI = r.MaxLSI;

            var sb = new StringBuilder();
            sb.AppendLine($"# 🔥 Heat Exchanger Corrosion & Scaling — {tag}");
            sb.AppendLine();
            sb.Append($"**Process side:** {side}  |  **Segments:** {n}  |  " +
                      $"**U·A:** {r.UA_W_per_K:F0} W/K  |  **LMTD:** {r.LMTD_K:F1} K  |  " +
                      $"**Duty:** {r.HeatDuty_kW:F1} kW");
            sb.Append($"  |  **Max CR:** {CrSt(mCR)} {mCR:F3} mm/yr  |  " +
                      $"**Max LSI:** {LsiSt(mLSI)} {mLSI:+0.00;-0.00}");
            if (r.Segments.Any(s => s.Corrosion.SSC_Risk)) sb.Append("  |  ⚠ **SSC RISK**");
            sb.AppendLine();
            sb.AppendLine();

            // Charts are emitted only for two or more segments; with one segment the x axis would
            // run from 0 to 0.
            if (n > 1)
            {
                // Chart series use invariant culture so decimals use a dot and the commas stay
                // list separators; the table cells below are formatted with the current culture.
                string crV = string.Join(", ", r.Segments.Select(s => s.Corrosion.CR_Total_mmyr.ToString("F3", ic)));
                // The y axis top is 30% above the maximum rate with a 0.01 floor, so 0.2 mm/yr
                // gives 0.26.
                double crTop = Math.Max(mCR * 1.3, 0.01);
                string lsV = string.Join(", ", r.Segments.Select(s => s.Scaling.LSI.ToString("F2", ic)));
                // The LSI axis is padded by 0.3 each way and always spans at least −0.3 to +0.3,
                // so LSI values from 0.1 to 0.8 give an axis from −0.30 to 1.10.
                double ymin = Math.Min(r.Segments.Min(s => s.Scaling.LSI) - 0.3, -0.3);
                double ymax = Math.Max(r.Segments.Max(s => s.Scaling.LSI) + 0.3,  0.3);
                string tV   = string.Join(", ", r.Segments.Select(s => s.FluidTemperature_C.ToString("F1", ic)));
                double tmn  = r.Segments.Min(s => s.FluidTemperature_C);
                double tmx  = r.Segments.Max(s => s.FluidTemperature_C);

                sb.AppendLine("## Corrosion Rate Profile");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("    title \"Corrosion Rate Along Exchanger [mm/yr]\"");
                sb.AppendLine($"    x-axis \"Segment\" 0 --> {n - 1}");
                sb.AppendLine($"    y-axis \"CR [mm/yr]\" 0 --> {crTop.ToString("F3", ic)}");
                sb.AppendLine($"    line [{crV}]");
                sb.AppendLine("```");
                sb.AppendLine();
                sb.AppendLine("## Scaling Index (LSI) Profile");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("    title \"LSI Along Exchanger\"");
                sb.AppendLine($"    x-axis \"Segment\" 0 --> {n - 1}");
                sb.AppendLine($"    y-axis \"LSI\" {ymin.ToString("F2", ic)} --> {ymax.ToString("F2", ic)}");
                sb.AppendLine($"    line [{lsV}]");
                sb.AppendLine("```");
                sb.AppendLine();
                sb.AppendLine("## Fluid Temperature Profile");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("    title \"Fluid Temperature Along Exchanger [°C]\"");
                sb.AppendLine($"    x-axis \"Segment\" 0 --> {n - 1}");
                // The temperature axis is the fluid range widened by 5 °C on each side and printed
                // in whole degrees.
                sb.AppendLine($"    y-axis \"T [°C]\" {(tmn - 5).ToString("F0", ic)} --> {(tmx + 5).ToString("F0", ic)}");
                sb.AppendLine($"    line [{tV}]");
                sb.AppendLine("```");
                sb.AppendLine();
            }

            sb.AppendLine("## 1. Per-Segment Summary");
            sb.AppendLine();
            // Each header row must keep the same column count as the rows appended in its loop, or
            // the Markdown table no longer lines up.
            sb.AppendLine("| Seg | Pos [%] | T fluid [°C] | T wall [°C] | CR total [mm/yr] | LSI | SI Barite | pH | Mechanism | SSC |");
            sb.AppendLine("|-----|--------|------------|-----------|----------------|-----|---------|-----|-----------|-----|");
            foreach (var seg in r.Segments)
            {
                sb.AppendLine($"| {seg.SegmentIndex} | {seg.RelativePosition*100:F0} " +
                    $"| {seg.FluidTemperature_C:F1} | {seg.WallTemperature_C:F1} " +
                    $"| {CrSt(seg.Corrosion.CR_Total_mmyr)} {seg.Corrosion.CR_Total_mmyr:F3} " +
                    $"| {LsiSt(seg.Scaling.LSI)} {seg.Scaling.LSI:+0.00;-0.00} " +
                    $"| {SiSt(seg.Scaling.SI_Barite)} {seg.Scaling.SI_Barite:+0.000;-0.000} " +
                    $"| {seg.Corrosion.pH:F2} | {seg.Corrosion.DominantMechanism ?? "-"} " +
                    $"| {(seg.Corrosion.SSC_Risk ? "⚠ YES" : "No")} |");
            }
            sb.AppendLine();

            sb.AppendLine("## 2. Corrosion Rate Breakdown [mm/yr]");
            sb.AppendLine();
            sb.AppendLine("| Seg | T fluid [°C] | T wall [°C] | CR CO₂ | CR H₂S | CR O₂ | CR Total | Risk | pCO₂ [bar] | pH₂S [kPa] |");
            sb.AppendLine("|-----|------------|-----------|-------|-------|------|---------|------|-----------|-----------|");
            foreach (var seg in r.Segments)
            {
                sb.AppendLine($"| {seg.SegmentIndex} | {seg.FluidTemperature_C:F1} | {seg.WallTemperature_C:F1} " +
                    $"| {seg.Corrosion.CR_CO2_mmyr:F4} | {seg.Corrosion.CR_H2S_mmyr:F4} " +
                    $"| {seg.Corrosion.CR_O2_mmyr:F5} " +
                    $"| {CrSt(seg.Corrosion.CR_Total_mmyr)} **{seg.Corrosion.CR_Total_mmyr:F3}** " +
                    $"| {seg.Corrosion.RiskLevel} " +
                    $"| {seg.Corrosion.pCO2_bar:F3} | {seg.Corrosion.pH2S_kPa:F3} |");
            }
            sb.AppendLine();

            sb.AppendLine("## 3. Scaling Indices");
            sb.AppendLine();
            sb.AppendLine("| Seg | T fluid [°C] | T wall [°C] | LSI | RSI | SDI | SI Barite | SI Gypsum | SI Siderite | CaCO₃ Risk | Precipitating |");
            sb.AppendLine("|-----|------------|-----------|-----|-----|-----|---------|---------|-----------|-----------|--------------|");
            foreach (var seg in r.Segments)
            {
                // Precipitating species are joined with commas, and a null or empty list prints a
                // dash.
                string prec = seg.Scaling.PrecipitatingSpecies?.Count > 0
                    ? string.Join(", ", seg.Scaling.PrecipitatingSpecies) : "—";
                sb.AppendLine($"| {seg.SegmentIndex} | {seg.FluidTemperature_C:F1} | {seg.WallTemperature_C:F1} " +
                    $"| {LsiSt(seg.Scaling.LSI)} **{seg.Scaling.LSI:+0.00;-0.00}** " +
                    $"| {seg.Scaling.RSI:F2} | {seg.Scaling.SDI:+0.00;-0.00} " +
                    $"| {SiSt(seg.Scaling.SI_Barite)} {seg.Scaling.SI_Barite:+0.000;-0.000} " +
                    $"| {SiSt(seg.Scaling.SI_Gypsum)} {seg.Scaling.SI_Gypsum:+0.000;-0.000} " +
                    $"| {SiSt(seg.Scaling.SI_Siderite)} {seg.Scaling.SI_Siderite:+0.000;-0.000} " +
                    $"| {seg.Scaling.CaCO3Risk} | {prec} |");
            }
            sb.AppendLine();

            sb.AppendLine("## 4. Scaling Front Analysis");
            sb.AppendLine();
            sb.AppendLine("> " + r.ScalingFrontDescription);
            sb.AppendLine();

            // Warnings from all segments are merged and deduplicated in first-seen order, giving
            // the same set that is posted to the flowsheet.
            var hxWarn = r.Segments
                .SelectMany(s => (s.Corrosion.Warnings ?? Enumerable.Empty<string>())
                                   .Concat(s.Scaling.Warnings ?? Enumerable.Empty<string>()))
                .Distinct().ToList();
            if (hxWarn.Count > 0)
            {
                sb.AppendLine("## 5. Warnings & Recommendations");
                sb.AppendLine();
                foreach (var hw in hxWarn) sb.AppendLine("> ⚠ " + hw);
            }
            else
            {
                // The all-clear line has no section heading of its own, so in that case the report
                // ends after section 4.
                sb.AppendLine("> ✅ No critical warnings.");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Produces the same header, charts, tables and front note as BuildHXReportBase, followed
        /// by a design-data table, an optional vibration section and the warnings section. Changes
        /// to the shared parts have to be made in both builders.
        /// </summary>
        private static string BuildAdvancedHXReport(
            WELNOLIO.UnitOperations.AdvancedHeatExchanger.AdvancedHeatExchanger hxuo,
            HeatExchangerAnalysisResult r,
            bool analyseCold)
        {
            string tag  = hxuo.GraphicObject?.Tag ?? hxuo.Name;
            string side = analyseCold ? "Cold" : "Hot";
            int    n    = r.Segments.Count;
            var    ic   = CultureInfo.InvariantCulture;

            string CrSt(double v) => v > 0.5 ? "🔴" : v > 0.1 ? "🟠" : "🟢";
            string LsiSt(double v) => v > 1.5 ? "🔴" : v > 0.5 ? "🟠" : v < -0.5 ? "🔵" : "🟢";
            string SiSt(double v) => v > 0.5 ? "🔴" : v > 0.0 ? "🟠" : "🟢";

            double mCR  = r.MaxCorrosionRate_mmyr;
            double mLSI = r.MaxLSI;

            var sb = new StringBuilder();
            sb.AppendLine($"# 🔥 Advanced S&T HX Corrosion & Scaling — {tag}");
            sb.AppendLine();
            sb.Append($"**Process side:** {side}  |  **Segments:** {n}  |  " +
                      $"**U·A:** {r.UA_W_per_K:F0} W/K  |  **LMTD:** {r.LMTD_K:F1} K  |  " +
                      $"**Duty:** {r.HeatDuty_kW:F1} kW");
            sb.Append($"  |  **Max CR:** {CrSt(mCR)} {mCR:F3} mm/yr  |  " +
                      $"**Max LSI:** {LsiSt(mLSI)} {mLSI:+0.00;-0.00}");
            if (r.Segments.Any(s => s.Corrosion.SSC_Risk)) sb.Append("  |  ⚠ **SSC RISK**");
            sb.AppendLine();
            sb.AppendLine();

            if (n > 1)
            {
                string crV = string.Join(", ", r.Segments.Select(s => s.Corrosion.CR_Total_mmyr.ToString("F3", ic)));
                double crTop = Math.Max(mCR * 1.3, 0.01);
                string lsV = string.Join(", ", r.Segments.Select(s => s.Scaling.LSI.ToString("F2", ic)));
                double ymin = Math.Min(r.Segments.Min(s => s.Scaling.LSI) - 0.3, -0.3);
                double ymax = Math.Max(r.Segments.Max(s => s.Scaling.LSI) + 0.3,  0.3);
                string tV   = string.Join(", ", r.Segments.Select(s => s.FluidTemperature_C.ToString("F1", ic)));
                double tmn  = r.Segments.Min(s => s.FluidTemperature_C);
                double tmx  = r.Segments.Max(s => s.FluidTemperature_C);
                sb.AppendLine("## Corrosion Rate Profile");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("    title \"Corrosion Rate Along Exchanger [mm/yr]\"");
                sb.AppendLine($"    x-axis \"Segment\" 0 --> {n - 1}");
                sb.AppendLine($"    y-axis \"CR [mm/yr]\" 0 --> {crTop.ToString("F3", ic)}");
                sb.AppendLine($"    line [{crV}]");
                sb.AppendLine("```");
                sb.AppendLine();
                sb.AppendLine("## Scaling Index (LSI) Profile");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("    title \"LSI Along Exchanger\"");
                sb.AppendLine($"    x-axis \"Segment\" 0 --> {n - 1}");
                sb.AppendLine($"    y-axis \"LSI\" {ymin.ToString("F2", ic)} --> {ymax.ToString("F2", ic)}");
                sb.AppendLine($"    line [{lsV}]");
                sb.AppendLine("```");
                sb.AppendLine();
                sb.AppendLine("## Fluid Temperature Profile");
                sb.AppendLine();
                sb.AppendLine("```mermaid");
                sb.AppendLine("xychart-beta");
                sb.AppendLine("    title \"Fluid Temperature Along Exchanger [°C]\"");
                sb.AppendLine($"    x-axis \"Segment\" 0 --> {n - 1}");
                sb.AppendLine($"    y-axis \"T [°C]\" {(tmn - 5).ToString("F0", ic)} --> {(tmx + 5).ToString("F0", ic)}");
                sb.AppendLine($"    line [{tV}]");
                sb.AppendLine("```");
                sb.AppendLine();
            }

            // §1 Per-segment
            sb.AppendLine("## 1. Per-Segment Summary");
            sb.AppendLine();
            sb.AppendLine("| Seg | Pos [%] | T fluid [°C] | T wall [°C] | CR total [mm/yr] | LSI | SI Barite | pH | Mechanism | SSC |");
            sb.AppendLine("|-----|--------|------------|-----------|----------------|-----|---------|-----|-----------|-----|");
            foreach (var seg in r.Segments)
            {
                sb.AppendLine($"| {seg.SegmentIndex} | {seg.RelativePosition*100:F0} " +
                    $"| {seg.FluidTemperature_C:F1} | {seg.WallTemperature_C:F1} " +
                    $"| {CrSt(seg.Corrosion.CR_Total_mmyr)} {seg.Corrosion.CR_Total_mmyr:F3} " +
                    $"| {LsiSt(seg.Scaling.LSI)} {seg.Scaling.LSI:+0.00;-0.00} " +
                    $"| {SiSt(seg.Scaling.SI_Barite)} {seg.Scaling.SI_Barite:+0.000;-0.000} " +
                    $"| {seg.Corrosion.pH:F2} | {seg.Corrosion.DominantMechanism ?? "-"} " +
                    $"| {(seg.Corrosion.SSC_Risk ? "⚠ YES" : "No")} |");
            }
            sb.AppendLine();

            // §2 Corrosion rate breakdown
            sb.AppendLine("## 2. Corrosion Rate Breakdown [mm/yr]");
            sb.AppendLine();
            sb.AppendLine("| Seg | T fluid [°C] | T wall [°C] | CR CO₂ | CR H₂S | CR O₂ | CR Total | Risk | pCO₂ [bar] | pH₂S [kPa] |");
            sb.AppendLine("|-----|------------|-----------|-------|-------|------|---------|------|-----------|-----------|");
            foreach (var seg in r.Segments)
            {
                sb.AppendLine($"| {seg.SegmentIndex} | {seg.FluidTemperature_C:F1} | {seg.WallTemperature_C:F1} " +
                    $"| {seg.Corrosion.CR_CO2_mmyr:F4} | {seg.Corrosion.CR_H2S_mmyr:F4} " +
                    $"| {seg.Corrosion.CR_O2_mmyr:F5} " +
                    $"| {CrSt(seg.Corrosion.CR_Total_mmyr)} **{seg.Corrosion.CR_Total_mmyr:F3}** " +
                    $"| {seg.Corrosion.RiskLevel} " +
                    $"| {seg.Corrosion.pCO2_bar:F3} | {seg.Corrosion.pH2S_kPa:F3} |");
            }
            sb.AppendLine();

            // §3 Scaling indices
            sb.AppendLine("## 3. Scaling Indices");
            sb.AppendLine();
            sb.AppendLine("| Seg | T fluid [°C] | T wall [°C] | LSI | RSI | SDI | SI Barite | SI Gypsum | SI Siderite | CaCO₃ Risk | Precipitating |");
            sb.AppendLine("|-----|------------|-----------|-----|-----|-----|---------|---------|-----------|-----------|--------------|");
            foreach (var seg in r.Segments)
            {
                string prec = seg.Scaling.PrecipitatingSpecies?.Count > 0
                    ? string.Join(", ", seg.Scaling.PrecipitatingSpecies) : "—";
                sb.AppendLine($"| {seg.SegmentIndex} | {seg.FluidTemperature_C:F1} | {seg.WallTemperature_C:F1} " +
                    $"| {LsiSt(seg.Scaling.LSI)} **{seg.Scaling.LSI:+0.00;-0.00}** " +
                    $"| {seg.Scaling.RSI:F2} | {seg.Scaling.SDI:+0.00;-0.00} " +
                    $"| {SiSt(seg.Scaling.SI_Barite)} {seg.Scaling.SI_Barite:+0.000;-0.000} " +
                    $"| {SiSt(seg.Scaling.SI_Gypsum)} {seg.Scaling.SI_Gypsum:+0.000;-0.000} " +
                    $"| {SiSt(seg.Scaling.SI_Siderite)} {seg.Scaling.SI_Siderite:+0.000;-0.000} " +
                    $"| {seg.Scaling.CaCO3Risk} | {prec} |");
            }
            sb.AppendLine();

            // §4 Scaling front
            sb.AppendLine("## 4. Scaling Front Analysis");
            sb.AppendLine();
            sb.AppendLine("> " + r.ScalingFrontDescription);
            sb.AppendLine();

            // §5 Advanced HX design data
            sb.AppendLine("## 5. Advanced HX Design Data (Bell-Delaware)");
            sb.AppendLine();
            sb.AppendLine("| Parameter | Value |");
            sb.AppendLine("|-----------|-------|");
            // Design rows appear only for values that are present, while all shell-and-tube rows
            // are written whenever that data exists.
            if (!string.IsNullOrEmpty(r.TEMA_Type))
                sb.AppendLine($"| TEMA Type | {r.TEMA_Type} |");
            if (!string.IsNullOrEmpty(r.TubeLayout))
                sb.AppendLine($"| Tube Layout | {r.TubeLayout} |");
            if (r.ShellSideCoefficient_Wm2K.HasValue)
                sb.AppendLine($"| Shell-Side Coefficient h₀ | {r.ShellSideCoefficient_Wm2K.Value:F1} W/(m·K) |");
            if (r.TubeSideCoefficient_Wm2K.HasValue)
                sb.AppendLine($"| Tube-Side Coefficient hᴵ | {r.TubeSideCoefficient_Wm2K.Value:F1} W/(m·K) |");
            if (r.OverallFoulingFactor_m2KW.HasValue)
                sb.AppendLine($"| Overall Fouling Factor | {r.OverallFoulingFactor_m2KW.Value * 10000:F4} ×10⁻⁴ m²K/W |");

            var stp = hxuo.STProperties;
            if (stp != null)
            {
                sb.AppendLine($"| Shell Di | {stp.Shell_Di:F1} mm |");
                sb.AppendLine($"| Tube De / Di | {stp.Tube_De:F2} / {stp.Tube_Di:F2} mm |");
                sb.AppendLine($"| Tube Length | {stp.Tube_Length:F3} m |");
                sb.AppendLine($"| No. of Tubes | {stp.Tube_NumberPerShell} |");
                sb.AppendLine($"| Tube Passes | {stp.Tube_PassesPerShell} |");
                // Baffle spacing is multiplied by 1000 for display in mm, while diameters are
                // printed as stored.
                sb.AppendLine($"| Baffle Spacing | {stp.Shell_BaffleSpacing * 1000:F0} mm |");
                sb.AppendLine($"| Baffle Cut | {stp.Shell_BaffleCut:F1} % |");
                sb.AppendLine($"| Shell Fouling | {stp.Shell_Fouling * 10000:F4} ×10⁻⁴ m²K/W |");
                sb.AppendLine($"| Tube Fouling | {stp.Tube_Fouling * 10000:F4} ×10⁻⁴ m²K/W |");
            }
            sb.AppendLine();

            // Vibration warnings
            if (r.AdvHXVibrationWarnings != null && r.AdvHXVibrationWarnings.Count > 0)
            {
                sb.AppendLine("## 6. Tube Bundle Vibration Warnings");
                sb.AppendLine();
                foreach (var vw in r.AdvHXVibrationWarnings)
                    sb.AppendLine("> ⚠ " + vw);
                sb.AppendLine();
            }

            // Corrosion / scaling warnings
            var allWarn = r.Segments
                .SelectMany(s => (s.Corrosion.Warnings ?? Enumerable.Empty<string>())
                                    .Concat(s.Scaling.Warnings ?? Enumerable.Empty<string>()))
                .Distinct().ToList();
            // The warnings heading is numbered 7 when a vibration section 6 was written, and 6
            // otherwise.
            int sec = (r.AdvHXVibrationWarnings?.Count > 0) ? 7 : 6;
            if (allWarn.Count > 0)
            {
                sb.AppendLine($"## {sec}. Warnings & Recommendations");
                sb.AppendLine();
                foreach (var aw in allWarn) sb.AppendLine("> ⚠ " + aw);
            }
            else
            {
                sb.AppendLine("> ✅ No critical corrosion/scaling warnings.");
            }

            return sb.ToString();
        }

        // ══════════════════════════════════════════════════════════════════════════════
        //  Thermodynamic helpers
        // ══════════════════════════════════════════════════════════════════════════════

        private static double GetWaterMoleFraction(Dictionary<string, ICompound> compounds, double[] composition)
        {
            // Finds water by the name Water or H2O in any case and returns the composition entry
            // at the same position in the compound enumeration. The first match wins, and 0 comes
            // back when there is none, so a stream without water loses to any stream that has
            // some.
            int i = 0;
            foreach (var c in compounds.Values)
            {
                string n = c.Name ?? "";
                if (n.Equals("Water", StringComparison.OrdinalIgnoreCase) || n.Equals("H2O", StringComparison.OrdinalIgnoreCase))
                    return composition[i];
                i++;
            }
            return 0.0;
        }

        /// <summary>
        /// Linear interpolation at relative position xi in [0, 1] over evenly spaced points; a null
        /// or empty array gives 0, and a single point gives that point. Example: five points at xi
        /// = 0.3 give x = 1.2, lo = 1, hi = 2, t = 0.2, so the result is 0.8·p[1] + 0.2·p[2]. At xi
        /// = 1, hi is clamped to the last index, so nothing is read past the end.
        /// </summary>
        private static double InterpProfile(double[] profile, double xi)
        {
            if (profile == null || profile.Length == 0) return 0.0;
            if (profile.Length == 1) return profile[0];
            double x = xi * (profile.Length - 1);
            int    lo = (int)x;
            int    hi = Math.Min(lo + 1, profile.Length - 1);
            double t  = x - lo;
            return profile[lo] * (1.0 - t) + profile[hi] * t;
        }

        /// <summary>
        /// Rebuilds the ionic input dictionary from a finished speciation so it can be re-speciated
        /// at each segment temperature. The sulfide total here sums H2Saq, HS- and S2-.
        /// </summary>
        private static Dictionary<string, double> RebuildIonicFromSpec(SpeciationResult spec)
        {
            // The carbonate total adds HCO3-, CO32- and CO2aq. Species missing from the molality
            // table count as 0, and the keys match those read by AnalyzeSegments.
            var m = spec.Molalities;
            return new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase)
            {
                ["CT_carbonate"] = m.GetValueOrDefault("HCO3-", 0.0) + m.GetValueOrDefault("CO32-", 0.0) + m.GetValueOrDefault("CO2aq", 0.0),
                ["CT_sulfide"]   = m.GetValueOrDefault("H2Saq", 0.0) + m.GetValueOrDefault("HS-", 0.0) + m.GetValueOrDefault("S2-", 0.0),
                ["SO42-"]        = m.GetValueOrDefault("SO42-", 0.0),
                ["Ca2+"]         = m.GetValueOrDefault("Ca2+", 0.0),
                ["Mg2+"]         = m.GetValueOrDefault("Mg2+", 0.0),
                ["Ba2+"]         = m.GetValueOrDefault("Ba2+", 0.0),
                ["Sr2+"]         = m.GetValueOrDefault("Sr2+", 0.0),
                ["Na+"]          = m.GetValueOrDefault("Na+", 0.0),
                ["K+"]           = m.GetValueOrDefault("K+", 0.0),
                ["Cl-"]          = m.GetValueOrDefault("Cl-", 0.0),
                ["Fe2+"]         = m.GetValueOrDefault("Fe2+", 0.0),
            };
        }

        /// <summary>
        /// Converts the stream's liquid composition into molalities (mol per kg water), keyed by
        /// the ion names the speciation uses. Compounds are matched by exact name through the map
        /// below; unmapped compounds are ignored. The dictionary is case-insensitive, so "co2" and
        /// "CO2" map alike.
        /// </summary>
        private static Dictionary<string, double> HXExtractIonicComposition(
            MaterialStream stream,
            Dictionary<string, ICompound> compounds,
            double[] overallComposition)
        {
            var ionic = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
            // The stream's molar flow times each fraction gives mol/s per compound. Every value is
            // later divided by the water flow worked out the same way, so the molar flow cancels
            // out of the molality.
            double molFlow = stream.GetMolarFlow(); // mol/s
            double waterMol = 0;

            // Keys are compound names and values are the ion names used by the speciation, with
            // __water__ marking water so its flow is kept apart from the ions. Several names map
            // to one ion, for example CO2 and Carbon dioxide both map to CO2aq, and their flows
            // are added together.
            var nameMap = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                ["Calcium"]="Ca2+", ["Calcium Ion"]="Ca2+",
                ["Magnesium"]="Mg2+", ["Magnesium Ion"]="Mg2+",
                ["Barium"]="Ba2+", ["Barium Ion"]="Ba2+",
                ["Strontium"]="Sr2+", ["Strontium Ion"]="Sr2+",
                ["Sodium"]="Na+", ["Sodium Ion"]="Na+",
                ["Potassium"]="K+", ["Potassium Ion"]="K+",
                ["Ferrous Ion"]="Fe2+", ["Iron(II)"]="Fe2+",
                ["Chloride"]="Cl-", ["Chloride Ion"]="Cl-",
                ["Sulfate"]="SO42-", ["Sulfate Ion"]="SO42-",
                ["Bicarbonate"]="HCO3-", ["Bicarbonate Ion"]="HCO3-",
                ["Carbonate"]="CO32-", ["Carbonate Ion"]="CO32-",
                ["Bisulfide"]="HS-", ["Bisulfide Ion"]="HS-",
                ["Carbonic Acid"]="CO2aq", ["CO2"]="CO2aq",
                ["H2S"]="H2Saq", ["Water"]="__water__",
                ["Carbon dioxide"]="CO2aq", ["Hydrogen sulfide"]="H2Saq"
            };

            int idx = 0;
            foreach (var comp in compounds.Values)
            {
                // Composition entries are consumed in the compound dictionary's order, so the
                // array must follow that same order.
                double molFrac = overallComposition[idx++];
                double moles_sec = molFlow * molFrac; // mol/s for this compound
                string welnolioN = comp.Name ?? "";
                if (!nameMap.TryGetValue(welnolioN, out var ionicKey)) continue;
                // Only a compound named Water sets the water flow here; unlike
                // GetWaterMoleFraction, H2O is not in the map.
                if (ionicKey == "__water__") { waterMol = moles_sec; continue; }
                if (!ionic.ContainsKey(ionicKey)) ionic[ionicKey] = 0.0;
                ionic[ionicKey] += moles_sec;
            }

            // Convert mol/s → molality (mol/kg water): divide by water mass flow [kg/s]
            // water_kg/s = waterMol * 0.01802 kg/mol
            double waterKgPerSec = waterMol * 0.01802;

            // 0.01802 kg/mol is the molar mass of water. Example: 100 mol/s of water is 1.802
            // kg/s, so 0.5 mol/s of Ca2+ becomes 0.2775 mol/kg. With no water the division is
            // skipped and the values stay in mol/s.
            if (waterKgPerSec > 0)
            {
                // The keys are copied to a list first because a dictionary cannot be changed while
                // it is being enumerated.
                foreach (var key in new List<string>(ionic.Keys))
                    ionic[key] /= waterKgPerSec;
            }

            // CT aggregates in mol/kg
            double ctCarbonate = ionic.GetValueOrDefault("CO2aq", 0.0) + ionic.GetValueOrDefault("HCO3-", 0.0) + ionic.GetValueOrDefault("CO32-", 0.0);
            // The sulfide total sums H2Saq and HS- only, since no S2- name is mapped here, whereas
            // RebuildIonicFromSpec also adds S2-.
            double ctSulfide   = ionic.GetValueOrDefault("H2Saq", 0.0) + ionic.GetValueOrDefault("HS-", 0.0);
            ionic["CT_carbonate"] = ctCarbonate;
            ionic["CT_sulfide"]   = ctSulfide;

            return ionic;
        }

        /// <summary>
        /// Partial pressure in bar: the summed vapour mole fraction of every compound whose name
        /// contains any of the given strings, times total pressure. Matching is by substring in any
        /// case. Returns 0 when the stream has no vapour. Example: y = 0.05 at 20 bar gives 1 bar.
        /// </summary>
        private static double HXPartialPressure_bar(MaterialStream stream, Dictionary<string, ICompound> compounds,
                                                     double[] composition, double P_Pa, params string[] names)
        {
            double P_bar = P_Pa / 1e5;
            double vapMolFrac = stream.GetPhaseMolarFraction("Vapor");
            if (vapMolFrac <= 0) return 0.0;

            // Vapour composition is read as phase index 2, in the same compound order as the
            // dictionary being walked.
            double[] vapComp = stream.GetPhaseComposition(2);
            double yi = 0;
            int idx = 0;
            foreach (var comp in compounds.Values)
            {
                if (names.Any(n => comp.Name != null && comp.Name.IndexOf(n, StringComparison.OrdinalIgnoreCase) >= 0))
                    yi += vapComp != null ? vapComp[idx] : composition[idx];
                idx++;
            }
            return yi * P_bar;
        }

        /// <summary>
        /// Reports the first segment where LSI moves from ≤ 0 to &gt; 0, scanning in order. Example
        /// with 20 segments and LSI values −0.2, −0.05, 0.1, …: the front is at segment 2, or 2/19
        /// ≈ 11% of the length. A crossing takes precedence. If there is none and the first segment
        /// is already positive, the whole exchanger is described as supersaturated, even if later
        /// segments fall below 0.
        /// </summary>
        private static string DescribeScalingFront(List<HeatExchangerSegment> segs)
        {
            for (int i = 1; i < segs.Count; i++)
            {
                double prevLSI = segs[i - 1].Scaling.LSI;
                double curLSI  = segs[i].Scaling.LSI;
                if (prevLSI <= 0 && curLSI > 0)
                {
                    double rp = segs[i].RelativePosition;
                    return $"CaCO₃ precipitation front at {rp * 100:F0}% " +
                           $"of exchanger length (T ≈ {segs[i].FluidTemperature_C:F1} °C).";
                }
            }
            if (segs.Count > 0 && segs[0].Scaling.LSI > 0)
                return "The entire exchanger operates under CaCO₃ supersaturated conditions.";
            // Returned for an empty list, and for any profile that starts at or below 0 and never
            // crosses above it.
            return "No CaCO₃ precipitation front detected in the exchanger.";
        }
    }
}
