/*
 * Computes flash estimates and phase envelopes with the NeqSim library, translating between the
 * host's request objects and NeqSim fluid systems. Each method builds a fresh system from the
 * request's model name and compound list and runs one NeqSim operation. It then copies phase
 * flows, K-values, temperature or pressure into the host's result types. Pressures are divided by
 * 100000 on the way in and multiplied by 100000 on the way out. Any exception is logged and turned
 * into a null result, which callers treat as no estimate.
 */
using System;
using System.Collections.Generic;
using WELNOLIO.AI.ConvergenceAssistant.Classes;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.AI.ConvergenceAssistant
{
    public class NeqSimSolutionProvider : WELNOLIO.Interfaces.IAIAssistedSolutionProvider
    {
        /// <summary>
        /// Constructs and discards one SystemPrEos1978 instance and keeps nothing;
        /// MainSolutionProvider runs it on a background task from its constructor.
        /// </summary>
        public static void Initialize()
        {
            var testSystem = new neqsim.thermo.system.SystemPrEos1978();
        }

        public WELNOLIO.Interfaces.IPhaseEnvelopeResult GetPhaseEnvelope(WELNOLIO.Interfaces.IPhaseEnvelopeRequest request)
        {
            WELNOLIO.Interfaces.IPhaseEnvelopeResult result = null;

            // The result object exists before the try so that the catch can replace it with null;
            // callers get either a fully filled envelope or null.
            result = new PhaseEnvelopeResult();

            try
            {
                // Create an empty fluid system (thermodynamic system with no components).
                neqsim.thermo.system.SystemInterface thermoSystem = null;

                // Matching is by substring in this order, so a name containing both "pr" and "srk"
                // gets Peng-Robinson. A name that matches none leaves thermoSystem null, the first
                // addComponent throws, and the catch turns this into a null result.
                if (request.ModelName.ToLower().Contains("pr"))
                {
                    thermoSystem = new neqsim.thermo.system.SystemPrEos1978();
                }
                else if (request.ModelName.ToLower().Contains("srk"))
                {
                    thermoSystem = new neqsim.thermo.system.SystemSrkEos();
                }
                else if (request.ModelName.ToLower().Contains("nrtl"))
                {
                    thermoSystem = new neqsim.thermo.system.SystemNRTL();
                }

                // CompoundNames and MolarComposition are paired by index, so they must share one
                // order and MolarComposition needs at least as many entries. Names are lowercased
                // before NeqSim looks them up.
                var i = 0;
                foreach (var c in request.CompoundNames)
                {
                    thermoSystem.addComponent(c.ToLower(), request.MolarComposition[i], "mole/sec");
                    i++;
                }

                // Create a thermodynamic operations object and assign the thermodynamic system.
                neqsim.thermodynamicOperations.ThermodynamicOperations thermoOps = new neqsim.thermodynamicOperations.ThermodynamicOperations(thermoSystem);

                // Do the phasesaturation flash
                thermoOps.calcPTphaseEnvelope(true);

                // As read here, rows 0 and 1 are bubble-point temperatures and pressures, and rows
                // 2 and 3 are dew-point temperatures and pressures. The pressure rows go through
                // MultiplyConstY with 100000, the inverse of the division this class applies to
                // request pressures.
                double[][] data = thermoOps.getData();

                (result as PhaseEnvelopeResult).BubblePressures = data[1].MultiplyConstY(100000);
                (result as PhaseEnvelopeResult).BubbleTemperatures = data[0];
                (result as PhaseEnvelopeResult).DewPressures = data[3].MultiplyConstY(100000);
                (result as PhaseEnvelopeResult).DewTemperatures = data[2];

                return result;

            }
            catch (Exception ex)
            {
                WELNOLIO.Logging.Logger.LogError("[ACE Error] Get NeqSim Phase Envelope Estimate", ex);
                result = null;
            }

            return result;
        }

        public WELNOLIO.Interfaces.IConvergenceHelperResponse GetSolutionEstimate(WELNOLIO.Interfaces.IConvergenceHelperRequest request)
        {
            WELNOLIO.Interfaces.IConvergenceHelperResponse result = null;

            // The response is created up front so every case can fill it; a caught exception or an
            // unsupported request type replaces it with null.
            result = new ConvergenceHelperResponse();

            List<double> kfactors = new List<double>();
            int i = 0;

            // Create an empty fluid system (thermodynamic system with no components).
            neqsim.thermo.system.SystemInterface thermoSystem = null;
            neqsim.thermo.phase.PhaseInterface vapor = null;
            neqsim.thermo.phase.PhaseInterface liquid = null;
            neqsim.thermodynamicOperations.ThermodynamicOperations thermoOps = null;

            // Only TP, PV and TV flashes are handled here. Every other type, including PH and PS
            // flashes and all reactor types, reaches the default and returns null.
            switch (request.RequestType)
            {
                case Interfaces.ConvergenceHelperRequestType.TPFlash:
                    // Create the flash calculation inputs
                    try
                    {
                        // Model selection works by substring as in GetPhaseEnvelope; an unmatched
                        // name makes the following addComponent throw, and the catch returns null.
                        if (request.ModelName.ToLower().Contains("pr"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemPrEos1978();
                        }
                        else if (request.ModelName.ToLower().Contains("srk"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemSrkEos();
                        }
                        else if (request.ModelName.ToLower().Contains("nrtl"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemNRTL();
                        }

                        i = 0;
                        foreach (var c in request.CompoundNames)
                        {
                            // Here the component amounts come from MixtureMolarFlows, paired with
                            // CompoundNames by index.
                            thermoSystem.addComponent(c.ToLower(), request.MixtureMolarFlows[i], "mole/sec");
                            i++;
                        }

                        // Pressure is divided by 100000 before NeqSim sees it, while temperature
                        // is passed unchanged. For example, a request pressure of 500000 is set as
                        // 5, and a temperature of 300 stays 300.
                        thermoSystem.setPressure(request.Pressure.GetValueOrDefault() / 100000);
                        thermoSystem.setTemperature(request.Temperature.GetValueOrDefault());


                        thermoOps = new neqsim.thermodynamicOperations.ThermodynamicOperations(thermoSystem);

                        thermoOps.TPflash();

                        // Either phase may be absent after the flash. Each missing phase gets an
                        // all-zero array the length of CompoundNames, so this case always returns
                        // both flow arrays.
                        vapor = thermoSystem.getGasPhase();
                        liquid = thermoSystem.getLiquidPhase();

                        if (vapor != null)
                        {
                            (result as ConvergenceHelperResponse).VaporMolarFlows = vapor.getMolarComposition().MultiplyConstY(vapor.getFlowRate("mole/sec"));
                        }
                        else
                        {
                            (result as ConvergenceHelperResponse).VaporMolarFlows = new double[request.CompoundNames.Length];
                        }

                        if (liquid != null)
                        {
                            (result as ConvergenceHelperResponse).Liquid1MolarFlows = liquid.getMolarComposition().MultiplyConstY(liquid.getFlowRate("mole/sec"));
                        }
                        else
                        {
                            (result as ConvergenceHelperResponse).Liquid1MolarFlows = new double[request.CompoundNames.Length];
                        }

                        // K-values are liquid over vapor fugacity coefficients, K = phiL / phiV,
                        // which equals y/x at equilibrium; phiL 2.0 and phiV 0.5 give K = 4.
                        // Components are read by the same index that was used when adding them.
                        if (vapor != null && liquid != null)
                        {
                            for (i = 0; i < request.CompoundNames.Length; i++)
                            {
                                kfactors.Add(liquid.getComponent(i).getFugacityCoefficient() / vapor.getComponent(i).getFugacityCoefficient());
                            }

                            (result as ConvergenceHelperResponse).KValuesVL1 = kfactors.ToArray();
                        }
                        else
                        {
                            (result as ConvergenceHelperResponse).KValuesVL1 = new double[request.CompoundNames.Length];
                        }
                    }
                    catch (Exception ex)
                    {
                        WELNOLIO.Logging.Logger.LogError("[ACE Error] Get NeqSim Solution Estimate", ex);
                        result = null;
                    }
                    break;

                // Only phase boundaries are computed here. A vapor fraction strictly between 0 and
                // 1 returns null before any NeqSim work; 0 runs a bubble-point temperature flash
                // and 1 a dew-point temperature flash at the requested pressure.
                case Interfaces.ConvergenceHelperRequestType.PVFlash:

                    // Check the vapor molar fraction, if its 0 or 1 do the flash
                    if (request.VaporMolarFraction > 0 && request.VaporMolarFraction < 1)
                    {
                        // Its a mixture, do nothing and return null
                        return null;
                    }

                    try
                    {
                        if (request.ModelName.ToLower().Contains("pr"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemPrEos1978();
                        }
                        else if (request.ModelName.ToLower().Contains("srk"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemSrkEos();
                        }
                        else if (request.ModelName.ToLower().Contains("nrtl"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemNRTL();
                        }

                        i = 0;
                        foreach (var c in request.CompoundNames)
                        {
                            thermoSystem.addComponent(c.ToLower(), request.MixtureMolarFlows[i], "mole/sec");
                            i++;
                        }

                        // Only pressure is set; the flash solves for temperature, which is read
                        // back from the system and returned without scaling.
                        thermoSystem.setPressure(request.Pressure.GetValueOrDefault() / 100000);

                        thermoOps = new neqsim.thermodynamicOperations.ThermodynamicOperations(thermoSystem);

                        if (request.VaporMolarFraction == 0)
                        {
                            thermoOps.bubblePointTemperatureFlash();
                        }
                        else if (request.VaporMolarFraction == 1)
                        {
                            thermoOps.dewPointTemperatureFlash();
                        }

                        vapor = thermoSystem.getGasPhase();
                        liquid = thermoSystem.getLiquidPhase();

                        (result as ConvergenceHelperResponse).Temperature = thermoSystem.getTemperature();

                        // Unlike the TP case, a missing phase leaves its flow array unset rather
                        // than zero-filled, though the K-values below still fall back to zeros.
                        if (vapor != null)
                        {
                            (result as ConvergenceHelperResponse).VaporMolarFlows = vapor.getMolarComposition().MultiplyConstY(vapor.getFlowRate("mole/sec"));
                        }

                        if (liquid != null)
                        {
                            (result as ConvergenceHelperResponse).Liquid1MolarFlows = liquid.getMolarComposition().MultiplyConstY(liquid.getFlowRate("mole/sec"));
                        }

                        kfactors = new List<double>();

                        if (vapor != null && liquid != null)
                        {
                            for (i = 0; i < request.CompoundNames.Length; i++)
                            {
                                kfactors.Add(liquid.getComponent(i).getFugacityCoefficient() / vapor.getComponent(i).getFugacityCoefficient());
                            }

                            (result as ConvergenceHelperResponse).KValuesVL1 = kfactors.ToArray();
                        }
                        else
                        {
                            (result as ConvergenceHelperResponse).KValuesVL1 = new double[request.CompoundNames.Length];
                        }
                    }
                    catch (Exception ex)
                    {
                        WELNOLIO.Logging.Logger.LogError("[ACE Error] Get NeqSim Solution Estimate", ex);
                        result = null;
                    }
                    break;

                // This mirrors the PV case with the roles swapped: temperature is fixed, and a
                // bubble-point (fraction 0) or dew-point (fraction 1) pressure flash solves for
                // pressure.
                case Interfaces.ConvergenceHelperRequestType.TVFlash:

                    // Check the vapor molar fraction, if its 0 or 1 do the flash
                    if (request.VaporMolarFraction > 0 && request.VaporMolarFraction < 1)
                    {
                        // Its a mixture, do nothing and return null
                        return null;
                    }

                    try
                    {
                        if (request.ModelName.ToLower().Contains("pr"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemPrEos1978();
                        }
                        else if (request.ModelName.ToLower().Contains("srk"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemSrkEos();
                        }
                        else if (request.ModelName.ToLower().Contains("nrtl"))
                        {
                            thermoSystem = new neqsim.thermo.system.SystemNRTL();
                        }

                        i = 0;
                        foreach (var c in request.CompoundNames)
                        {
                            thermoSystem.addComponent(c.ToLower(), request.MixtureMolarFlows[i], "mole/sec");
                            i++;
                        }

                        thermoSystem.setTemperature(request.Temperature.GetValueOrDefault());

                        thermoOps = new neqsim.thermodynamicOperations.ThermodynamicOperations(thermoSystem);

                        if (request.VaporMolarFraction == 0)
                        {
                            thermoOps.bubblePointPressureFlash();
                        }
                        else if (request.VaporMolarFraction == 1)
                        {
                            thermoOps.dewPointPressureFlash();
                        }

                        // The solved pressure is multiplied by 100000 on return, undoing the
                        // division applied to inputs, so 5 from NeqSim is reported as 500000.
                        vapor = thermoSystem.getGasPhase();
                        liquid = thermoSystem.getLiquidPhase();

                        (result as ConvergenceHelperResponse).Pressure = thermoSystem.getPressure() * 100000;

                        if (vapor != null)
                        {
                            (result as ConvergenceHelperResponse).VaporMolarFlows = vapor.getMolarComposition().MultiplyConstY(vapor.getFlowRate("mole/sec"));
                        }

                        if (liquid != null)
                        {
                            (result as ConvergenceHelperResponse).Liquid1MolarFlows = liquid.getMolarComposition().MultiplyConstY(liquid.getFlowRate("mole/sec"));
                        }

                        kfactors = new List<double>();

                        if (vapor != null && liquid != null)
                        {
                            for (i = 0; i < request.CompoundNames.Length; i++)
                            {
                                kfactors.Add(liquid.getComponent(i).getFugacityCoefficient() / vapor.getComponent(i).getFugacityCoefficient());
                            }
                            (result as ConvergenceHelperResponse).KValuesVL1 = kfactors.ToArray();
                        }
                        else
                        {
                            (result as ConvergenceHelperResponse).KValuesVL1 = new double[request.CompoundNames.Length];
                        }

                    }
                    catch (Exception ex)
                    {
                        WELNOLIO.Logging.Logger.LogError("[ACE Error] Get NeqSim Solution Estimate", ex);
                        result = null;
                    }
                    break;

                // Any other request type gives null, so MainSolutionProvider moves on to the next
                // enabled provider.
                default:
                    result = null;
                    break;
            }

            return result;
        }
    }
}
