/*
 * Routes convergence and phase-envelope requests from the host to a chain of estimate providers,
 * gated by Manager.Settings and a supporter-status check. GetSolutionEstimate first validates the
 * request's state variables and mixture flows and applies the per-request-type settings gate. It
 * then asks the online, AI, NeqSim and ThermoPack providers in that order and returns the first
 * non-null answer. GetPhaseEnvelope asks ThermoPack first and NeqSim second. The constructor
 * starts the NeqSim and ThermoPack static warm-up on a background task that is not awaited, so
 * requests can arrive before it finishes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.AI.ConvergenceAssistant.Classes;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;

namespace WELNOLIO.AI.ConvergenceAssistant
{
    public class MainSolutionProvider : WELNOLIO.Interfaces.IAIAssistedSolutionProvider
    {
        /// <summary>
        /// One instance of each provider is created per MainSolutionProvider, and these fields are
        /// only read after construction.
        /// </summary>
        private OnlineServerSolutionProvider _OnlineServerSolutionProvider = new OnlineServerSolutionProvider();

        private AISolutionProvider _AISolutionProvider = new AISolutionProvider();

        private NeqSimSolutionProvider _NeqSimSolutionProvider = new NeqSimSolutionProvider();

        private ThermoPackSolutionProvider _ThermoPackSolutionProvider = new ThermoPackSolutionProvider();

        /// <summary>
        /// This static switch is shared by every instance. When it is false, GetSolutionEstimate
        /// returns null, but only after the settings, subscription and validation checks have all
        /// passed.
        /// </summary>
        public static bool Enabled { get; set; } = true;

        public MainSolutionProvider()
        {
            Initialize();
        }

        public void Initialize()
        {
            // The task is neither stored nor awaited, so an exception from either warm-up is not
            // observed here. The two warm-ups run one after the other on a pool thread.
            System.Threading.Tasks.Task.Run(() =>
            {
                NeqSimSolutionProvider.Initialize();
                ThermoPackSolutionProvider.Initialize();
            });
        }

        public WELNOLIO.Interfaces.IPhaseEnvelopeResult GetPhaseEnvelope(WELNOLIO.Interfaces.IPhaseEnvelopeRequest request)
        {
            var settings = Manager.Settings;

            // Both the global assistance level and the phase-envelope flag must allow the request;
            // a null return tells the caller that no envelope was produced.
            if (settings.AssistanceLevel == Interfaces.IManagerSettings.AssistanceLevels.Off || !settings.EnablePhaseEnvelopeEnhancements)
            {
                return null;
            }

            {
                // we're on the free mode, disable this addon
                if (!WELNOLIO.Support.Initialization.GetSupportStatus())
                {
                    // Unlike the settings checks, a missing subscription throws instead of
                    // returning null, so callers must be ready to catch it.
                    throw new Exception("AI Convergence Assistant: Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");
                }
            }

            WELNOLIO.Interfaces.IPhaseEnvelopeResult result = null;

            // ThermoPack is tried first, and NeqSim is only consulted when ThermoPack returns
            // null. NeqSim itself returns null after logging any failure.
            result = _ThermoPackSolutionProvider.GetPhaseEnvelope(request);

            if (result == null)
            {
                result = _NeqSimSolutionProvider.GetPhaseEnvelope(request);
            }

            return result;
        }

        public WELNOLIO.Interfaces.IConvergenceHelperResponse GetSolutionEstimate(WELNOLIO.Interfaces.IConvergenceHelperRequest request)
        {
            WELNOLIO.Interfaces.IManagerSettings settings = Manager.Settings;

            if (settings.AssistanceLevel == WELNOLIO.Interfaces.IManagerSettings.AssistanceLevels.Off)
            {
                return null;
            }

            {
                // we're on the free mode, disable this addon
                if (!WELNOLIO.Support.Initialization.GetSupportStatus())
                {
                    throw new Exception("AI Convergence Assistant: Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.");
                }
            }

            // GetValueOrDefault turns a missing value into 0, so only an explicit NaN rejects the
            // request; a null temperature passes as 0, and the same holds for the three checks
            // below.
            if (double.IsNaN(request.Temperature.GetValueOrDefault()))
            {
                return null;
            }

            if (double.IsNaN(request.Pressure.GetValueOrDefault()))
            {
                return null;
            }

            if (double.IsNaN(request.MassEnthalpy.GetValueOrDefault()))
            {
                return null;
            }

            if (double.IsNaN(request.MassEntropy.GetValueOrDefault()))
            {
                return null;
            }

            // The flows must sum to more than zero and at most 1.05, so they act as mole fractions
            // with a small tolerance. For example, flows of 0.5 and 0.6 sum to 1.1 and are
            // rejected.
            if (!request.MixtureMolarFlows.IsValid() || request.MixtureMolarFlows.Sum() == 0 || request.MixtureMolarFlows.Sum() > 1.05)
            {
                return null;
            }

            // Each listed type returns null when its own setting is off; Gibbs and Yields share
            // one flag, as do the conversion and equilibrium reactors. Types not listed here skip
            // this gate and go straight to the providers.
            switch (request.RequestType)
            {
                case Interfaces.ConvergenceHelperRequestType.TPFlash:

                    // Handle TP (Temperature-Pressure) flash specific logic or calculations here
                    if (!settings.PTFlashEnable)
                    {
                        return null;
                    }

                    break;

                case Interfaces.ConvergenceHelperRequestType.PHFlash:

                    // Handle PH (Pressure-Enthalpy) flash specific logic or calculations here
                    if (!settings.PHFlashEnable)
                    {
                        return null;
                    }

                    break;

                case Interfaces.ConvergenceHelperRequestType.PVFlash:

                    // Handle PV (Pressure-Volume) flash specific logic or calculations here
                    if (!settings.PVFlashEnable)
                    {
                        return null;
                    }

                    break;

                case Interfaces.ConvergenceHelperRequestType.TVFlash:

                    // Handle TV (Temperature-Volume) flash specific logic or calculations here
                    if (!settings.TVFlashEnable)
                    {
                        return null;
                    }

                    break;

                case Interfaces.ConvergenceHelperRequestType.PSFlash:

                    // Handle PS (Pressure-Entropy) flash specific logic or calculations here
                    if (!settings.PSFlashEnable)
                    {
                        return null;
                    }

                    break;

                case Interfaces.ConvergenceHelperRequestType.Gibbs:
                case Interfaces.ConvergenceHelperRequestType.Yields:

                    // Handle Gibbs reactor specific logic or calculations here
                    if (!settings.GibbsReactorEnable)
                    {
                        return null;
                    }

                    break;

                case Interfaces.ConvergenceHelperRequestType.ConversionReactor:
                case Interfaces.ConvergenceHelperRequestType.EquilibriumReactor:

                    // Handle Equilibrium reactor specific logic or calculations here
                    if (!settings.EquilibriumReactorEnable)
                    {
                        return null;
                    }

                    break;
            }

            WELNOLIO.Interfaces.IConvergenceHelperResponse result = null;

            // Providers are asked in the order 4, 1, 2, 3, and each runs only if its flag is set
            // and every earlier one gave null. The online provider, as shown, returns a response
            // object even when it sends nothing or the server answers with an error, so with flag
            // 4 on the later providers are not reached.
            if (Enabled)
            {
                if (settings.EnableSolutionProvider4)
                {
                    result = _OnlineServerSolutionProvider.GetSolutionEstimate(request);
                }

                if (result is null)
                {
                    if (settings.EnableSolutionProvider1)
                    {
                        result = _AISolutionProvider.GetSolutionEstimate(request);
                    }

                    if (result is null)
                    {
                        if (settings.EnableSolutionProvider2)
                        {
                            result = _NeqSimSolutionProvider.GetSolutionEstimate(request);
                        }

                        if (result is null)
                        {
                            if (settings.EnableSolutionProvider3)
                            {
                                result = _ThermoPackSolutionProvider.GetSolutionEstimate(request);
                            }
                        }
                    }
                }

                return result;
            }

            return null;
        }
    }
}
