/*
 * Computes phase envelopes and flash-based starting estimates for a mixture by passing the work to
 * the ThermoPack Python package through an embedded Python interpreter. Both public methods first
 * map each compound name to a ThermoPack identifier. The lookup table for that comes from an
 * embedded tab-separated resource, is loaded once into a static dictionary, and is shared by both
 * methods. Each method then builds a Peng-Robinson or Soave-Redlich-Kwong model while holding the
 * Python GIL, calls one ThermoPack routine and copies the returned arrays into a response object.
 * An unmappable compound gives an empty response, while an exception raised inside the Python
 * block is logged and gives null.
 */
using WELNOLIO.AI.ConvergenceAssistant.Classes;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces;
using WELNOLIO.Logging;
using WELNOLIO.SharedClasses;
using Python.Runtime;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace WELNOLIO.AI.ConvergenceAssistant
{
    public class ThermoPackSolutionProvider : IAIAssistedSolutionProvider
    {

        #region Compound Name Conversion

        /// <summary>
        /// Maps a lower-cased compound name to its ThermoPack identifier record. It stays null
        /// until the first call of either public method fills it, and the filled table is then
        /// reused by later calls.
        /// </summary>
        private static Dictionary<string, ThermoPackFluidIdentifier> FluidIdentifiers = null;

        #endregion

        /// <summary>
        /// Has an empty body; the lookup table is instead loaded lazily by the public methods.
        /// </summary>
        public static void Initialize()
        {
        }

        /// <summary>
        /// Returns bubble and dew curves plus one critical point for the requested mixture. It
        /// returns an empty result when a compound cannot be mapped. It returns null when the model
        /// name matches neither cubic model or when any Python call throws.
        /// </summary>
        public IPhaseEnvelopeResult GetPhaseEnvelope(IPhaseEnvelopeRequest request)
        {

            // Created up front, so an unmappable compound list returns this empty object; its
            // fields are filled only after every ThermoPack call has succeeded.
            var response = new Classes.PhaseEnvelopeResult();

            if (FluidIdentifiers == null) {
                FluidIdentifiers = new Dictionary<string, ThermoPackFluidIdentifier>();
                // The resource's first line is a header and is skipped; each later line holds
                // name, CASID and ThermoPack identifier, separated by tabs. A repeated name makes
                // Dictionary.Add throw, and so does a line with fewer than three fields. This code
                // sits outside the try block, so those exceptions reach the caller.
                using (var stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("WELNOLIO.Extensions.AI.ConvergenceAssistant.Data.ThermoPackFluidIdentifiers.txt")) {
                    using (var sr = new StreamReader(stream)) {
                        sr.ReadLine();
                        while (!sr.EndOfStream) {
                            var row = sr.ReadLine().Split('\t');
                            FluidIdentifiers.Add(row[0].ToLower(), new ThermoPackFluidIdentifier() { CASID = row[1], FluidName = row[0], FluidIdentifier = row[2] });
                        }
                    }
                }
            }

            // Builds ThermoPack's comma-separated component list, e.g. "C1,C2,C3". A name with no
            // entry becomes an empty item, so it appears as ",," between its neighbours; at either end the
            // trim drops it, leaving fewer items than compounds.
            var compounds = request.CompoundNames.Select(c => FluidIdentifiers.ContainsKey(c.ToLower()) ? FluidIdentifiers[c.ToLower()].FluidIdentifier : "").ToArray().ToArrayString().Trim('{', '}', ' ', ',').Replace(" ", string.Empty);
            // A failed lookup therefore shows up either as ",," or as a count mismatch, and the
            // method returns the still-empty result. Example: for names A, B and C, an unknown B
            // gives "a,,c", while an unknown C gives "a,b", which is two items for three names.
            if (compounds.Contains(",,") || compounds.Split(',').Length != request.CompoundNames.Count())
            {
                return response;
            }

            // Runs before Py.GIL below, so the embedded interpreter is prepared before any Python
            // object is touched.
            WELNOLIO.GlobalSettings.Settings.InitializePythonEnvironment("");

            using (Py.GIL())
            {
                try
                {
                    dynamic sys = Py.Import("sys");
                    dynamic os = Py.Import("os");
                    // The ThermoPack package and its native library sit beside this assembly.
                    // os.add_dll_directory is needed because Python 3.8+ on Windows no longer
                    // looks up dependent DLLs through PATH; it exists only on Windows.
                    var path = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "ThermoPack");
                    sys.path.append(path);
                    if (Environment.OSVersion.Platform == PlatformID.Win32NT) os.add_dll_directory(path);

                    dynamic model = null;
                    // This is a substring test on the lower-cased name, and "pr" is checked first,
                    // so a name containing both "pr" and "srk" selects Peng-Robinson. If neither
                    // matches, model stays null and the first call on it throws; the catch then
                    // logs the error and returns null.
                    if ((request.ModelName.ToLower().Contains("pr")))
                    {
                        dynamic cubic = Py.Import("thermopack.cubic");
                        model = cubic.PengRobinson78(compounds);
                    }
                    else if ((request.ModelName.ToLower().Contains("srk")))
                    {
                        dynamic cubic = Py.Import("thermopack.cubic");
                        model = cubic.SoaveRedlichKwong(compounds);
                    }

                    // Traces the two-phase envelope starting from a pressure of 100000 Pa; res[0]
                    // holds the temperatures and res[1] the matching pressures.
                    var res = model.get_envelope_twophase(100000.0, request.MolarComposition);

                    // ThermoPack returns the critical point in the order (T, V, P). The
                    // CriticalPoints entry below reorders it to (T, P, V).
                    var crit = model.critical(request.MolarComposition);

                    double Tini, Tfim, Tc, Vc, Pc;
                    double[] Tarr, Parr;

                    Tarr = res[0];
                    Parr = res[1];

                    Tini = Tarr.First();
                    Tfim = Tarr.Last();

                    Tc = crit[0];
                    Vc = crit[1];
                    Pc = crit[2];

                    var bubbleT = new List<double>();
                    var bubbleP = new List<double>();
                    var dewT = new List<double>();
                    var dewP = new List<double>();

                    // The split below expects the trace to start on its colder end. Both arrays
                    // are therefore reversed together when the first point is hotter than the
                    // last, which keeps each temperature paired with its pressure.
                    if (Tini > Tfim)
                    {
                        Tarr = Tarr.Reverse().ToArray();
                        Parr = Parr.Reverse().ToArray();
                    }

                    // Points go to the bubble curve while they stay below the critical
                    // temperature. The first point at or above Tc sets dewBranch for good, so
                    // every later point goes to the dew curve even if it falls below Tc again.
                    // Example: T = 200, 250, 300, 280 with Tc = 290 gives bubble 200, 250 and dew
                    // 300, 280.
                    bool dewBranch = false;
                    for (int i = 0; i < Tarr.Length; i++)
                    {
                        if (Tarr[i] < Tc && !dewBranch)
                        {
                            bubbleT.Add(Tarr[i]);
                            bubbleP.Add(Parr[i]);
                        }
                        else
                        {
                            dewBranch = true;
                            dewT.Add(Tarr[i]);
                            dewP.Add(Parr[i]);
                        }
                    }

                    response.BubblePressures = bubbleP.ToArray();
                    response.BubbleTemperatures = bubbleT.ToArray();
                    response.DewPressures = dewP.ToArray();
                    response.DewTemperatures = dewT.ToArray();
                    response.CriticalPoints = new List<double[]>() { new double[] { Tc, Pc, Vc } };

                }
                catch (Exception ex)
                {
                    Logger.LogError("[ACE Error] Get ThermoPack Phase Envelope", ex);
                    // A failure inside Python yields null, unlike the empty object returned for
                    // unknown compounds.
                    response = null;
                }
            }

            return response;
        }

        /// <summary>
        /// Produces a starting estimate chosen by RequestType: a TP flash, or a bubble or dew point
        /// at fixed pressure or at fixed temperature. Errors, unsupported request types and vapor
        /// fractions other than exactly 0 or 1 all give null. Compounds that cannot be mapped give
        /// an empty response.
        /// </summary>
        public IConvergenceHelperResponse GetSolutionEstimate(IConvergenceHelperRequest request)
        {

            // Same lazy load as in GetPhaseEnvelope, filling the same static dictionary, so
            // whichever method runs first does the loading.
            if (FluidIdentifiers == null)
            {
                FluidIdentifiers = new Dictionary<string, ThermoPackFluidIdentifier>();
                using (var stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("WELNOLIO.Extensions.AI.ConvergenceAssistant.Data.ThermoPackFluidIdentifiers.txt"))
                {
                    using (var sr = new StreamReader(stream))
                    {
                        sr.ReadLine();
                        while (!sr.EndOfStream)
                        {
                            var row = sr.ReadLine().Split('\t');
                            FluidIdentifiers.Add(row[0].ToLower(), new ThermoPackFluidIdentifier() { CASID = row[1], FluidName = row[0], FluidIdentifier = row[2] });
                        }
                    }
                }
            }

            var response = new Classes.ConvergenceHelperResponse();

            var compounds = request.CompoundNames.Select(c => FluidIdentifiers.ContainsKey(c.ToLower()) ? FluidIdentifiers[c.ToLower()].FluidIdentifier : "").ToArray().ToArrayString().Trim('{', '}', ' ', ',').Replace(" ", string.Empty);
            // Same compound check as in GetPhaseEnvelope, here compared against the array's
            // Length.
            if (compounds.Contains(",,") || compounds.Split(',').Length != request.CompoundNames.Length) {
                return response;
            }

            WELNOLIO.GlobalSettings.Settings.InitializePythonEnvironment("");

            switch (request.RequestType)
            {
                case ConvergenceHelperRequestType.TwoPhaseTPVFEstimate:
                    using (Py.GIL())
                    {
                        try
                        {
                            dynamic sys = Py.Import("sys");
                            dynamic os = Py.Import("os");
                            var path = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "ThermoPack");
                            sys.path.append(path);
                            if (Environment.OSVersion.Platform == PlatformID.Win32NT) os.add_dll_directory(path);

                            dynamic model = null;
                            if ((request.ModelName.ToLower().Contains("pr")))
                            {
                                dynamic cubic = Py.Import("thermopack.cubic");
                                model = cubic.PengRobinson78(compounds);
                            }
                            else if ((request.ModelName.ToLower().Contains("srk")))
                            {
                                dynamic cubic = Py.Import("thermopack.cubic");
                                model = cubic.SoaveRedlichKwong(compounds);
                            }

                            // Flashes the feed at the requested temperature and pressure. betaV
                            // and betaL are the vapor and liquid phase fractions, and y and x are
                            // the vapor and liquid compositions.
                            var res = model.two_phase_tpflash(request.Temperature, request.Pressure, request.MixtureMolarFlows);

                            double betaV = res.betaV;
                            double betaL = res.betaL;
                            double[] xl = res.x;
                            double[] yv = res.y;

                            // Each phase composition is combined with its phase fraction, and the
                            // K-values are formed from vapor against liquid composition per
                            // component. Example: betaV = 0.4 with y = 0.7, 0.3 gives 0.28, 0.12;
                            // with x = 0.35, 0.65 the K-values come to 2.0 and about 0.46.
                            response.VaporMolarFlows = yv.MultiplyConstY(betaV);
                            response.Liquid1MolarFlows = xl.MultiplyConstY(betaL);
                            response.KValuesVL1 = yv.DivideY(xl);

                        }
                        catch (Exception ex)
                        {
                            Logger.LogError("[ACE Error] Get ThermoPack Solution Estimate", ex);
                            response = null;
                        }
                    }
                    break;
                case ConvergenceHelperRequestType.VaporTPFEstimate:
                    using (Py.GIL())
                    {
                        try
                        {
                            dynamic sys = Py.Import("sys");
                            dynamic os = Py.Import("os");
                            var path = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "ThermoPack");
                            sys.path.append(path);
                            if (Environment.OSVersion.Platform == PlatformID.Win32NT) os.add_dll_directory(path);

                            dynamic model = null;
                            if ((request.ModelName.ToLower().Contains("pr")))
                            {
                                dynamic cubic = Py.Import("thermopack.cubic");
                                model = cubic.PengRobinson78(compounds);
                            }
                            else if ((request.ModelName.ToLower().Contains("srk")))
                            {
                                dynamic cubic = Py.Import("thermopack.cubic");
                                model = cubic.SoaveRedlichKwong(compounds);
                            }

                            // The exact comparisons mean only a vapor fraction of precisely 0
                            // (bubble point) or 1 (dew point) is handled; any other value, such as
                            // 0.5, reaches the else branch and returns null. At the bubble point
                            // the whole feed is the liquid, and ThermoPack returns the temperature
                            // together with the incipient vapor composition.
                            if (request.VaporMolarFraction == 0.0)
                            {
                                var res = model.bubble_temperature(request.Pressure, request.MixtureMolarFlows);
                                response.VaporMolarFlows = res[1];
                                response.Temperature = res[0];
                                response.Liquid1MolarFlows = request.MixtureMolarFlows;
                                response.KValuesVL1 = response.VaporMolarFlows.DivideY(response.Liquid1MolarFlows);
                            }
                            else if (request.VaporMolarFraction == 1.0)
                            {
                                // At the dew point the roles swap: the feed is all vapor and
                                // res[1] is the incipient liquid composition. The K-values are
                                // still taken as vapor over liquid.
                                var res = model.dew_temperature(request.Pressure, request.MixtureMolarFlows);
                                response.Liquid1MolarFlows = res[1];
                                response.Temperature = res[0];
                                response.VaporMolarFlows = request.MixtureMolarFlows;
                                response.KValuesVL1 = response.VaporMolarFlows.DivideY(response.Liquid1MolarFlows);
                            }
                            else
                            {
                                response = null;
                            }

                        }
                        catch (Exception ex)
                        {
                            Logger.LogError("[ACE Error] Get ThermoPack Solution Estimate", ex);
                            response = null;
                        }
                    }
                    break;
                case ConvergenceHelperRequestType.VaporPFEstimate:
                    using (Py.GIL())
                    {
                        try
                        {
                            dynamic sys = Py.Import("sys");
                            dynamic os = Py.Import("os");
                            var path = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "ThermoPack");
                            sys.path.append(path);
                            if (Environment.OSVersion.Platform == PlatformID.Win32NT) os.add_dll_directory(path);

                            dynamic model = null;
                            if ((request.ModelName.ToLower().Contains("pr")))
                            {
                                dynamic cubic = Py.Import("thermopack.cubic");
                                model = cubic.PengRobinson78(compounds);
                            }
                            else if ((request.ModelName.ToLower().Contains("srk")))
                            {
                                dynamic cubic = Py.Import("thermopack.cubic");
                                model = cubic.SoaveRedlichKwong(compounds);
                            }

                            // Mirrors the VaporTPFEstimate case, but temperature is fixed and the
                            // bubble or dew pressure is solved for instead.
                            if (request.VaporMolarFraction == 0.0)
                            {
                                var res = model.bubble_pressure(request.Temperature, request.MixtureMolarFlows);
                                response.VaporMolarFlows = res[1];
                                response.Pressure = res[0];
                                response.Liquid1MolarFlows = request.MixtureMolarFlows;
                                response.KValuesVL1 = response.VaporMolarFlows.DivideY(response.Liquid1MolarFlows);
                            }
                            else if (request.VaporMolarFraction == 1.0)
                            {
                                var res = model.dew_pressure(request.Temperature, request.MixtureMolarFlows);
                                response.Liquid1MolarFlows = res[1];
                                response.Pressure = res[0];
                                response.VaporMolarFlows = request.MixtureMolarFlows;
                                response.KValuesVL1 = response.VaporMolarFlows.DivideY(response.Liquid1MolarFlows);
                            }
                            else
                            {
                                response = null;
                            }

                        }
                        catch (Exception ex)
                        {
                            Logger.LogError("[ACE Error] Get ThermoPack Solution Estimate", ex);
                            response = null;
                        }
                    }
                    break;
                // Request types without a case here get null, the same as a failed calculation.
                default:
                    response = null;
                    break;
            }

            return response;

        }

    }
}
