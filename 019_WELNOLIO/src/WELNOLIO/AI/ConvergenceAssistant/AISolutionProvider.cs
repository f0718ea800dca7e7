/*
 * Gives the solver a starting point for a flash. GetSolutionEstimate loads the model that
 * ModelUpdater saved under the home directory for the request's type, package and compounds. It
 * predicts K-values and, except for a TP flash, the unknown temperature or pressure, then splits
 * the feed into vapour and liquid flows. The file is read again on every call. GetPhaseEnvelope
 * gives no estimate.
 */
using System;
using System.IO;
using System.Linq;
using WELNOLIO.AI.ConvergenceAssistant.Classes;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms;

namespace WELNOLIO.AI.ConvergenceAssistant
{
    /// <summary>
    /// Estimates from the learned flash models that ModelUpdater trained: the K-values (and the temperature or
    /// pressure the flash solves for), with the phase split from the Rachford-Rice equation (or the requested
    /// vapour fraction). Null when no model fits the request's type, package and compounds.
    /// </summary>
    public class AISolutionProvider : IAIAssistedSolutionProvider
    {
        public IPhaseEnvelopeResult GetPhaseEnvelope(IPhaseEnvelopeRequest request)
        {
            return null;
        }

        public IConvergenceHelperResponse GetSolutionEstimate(IConvergenceHelperRequest request)
        {
            if (!FlashModel.Types.Contains(request.RequestType)) return null;
            var file = FlashModel.FileName(Manager.Settings.HomeDirectory, request.RequestType, request.ModelName, request.CompoundNames);
            var model = File.Exists(file) ? FlashModel.Load(file) : null;
            // A missing file, or a model whose sorted compound names differ from the request's,
            // gives no estimate.
            if (model == null || !model.Compounds.OrderBy(c => c).SequenceEqual(request.CompoundNames.OrderBy(c => c))) return null;

            var prediction = model.Predict(model.Inputs(request));
            var names = model.Compounds.ToList();
            // K comes back in the model's sorted order, so each request compound is looked up by
            // name to put K[i] beside MixtureMolarFlows[i].
            var K = request.CompoundNames.Select(c => prediction.Item2[names.IndexOf(c)]).ToArray();
            double n = request.MixtureMolarFlows.Sum();
            var z = request.MixtureMolarFlows.Select(f => f / n).ToArray();
            bool vfGiven = request.RequestType == ConvergenceHelperRequestType.PVFlash || request.RequestType == ConvergenceHelperRequestType.TVFlash;
            double beta = vfGiven ? request.VaporMolarFraction : FlashAlgorithm.RachfordRice(z, K);
            // Here x_i = z_i / (1 + beta(K_i − 1)) and y_i = K_i·x_i. For example, z = 0.5, K = 2
            // and beta = 0.5 give x = 0.333 and y = 0.667.
            var x = z.Select((zi, i) => zi / (1 + beta * (K[i] - 1))).ToArray();
            var y = x.Select((xi, i) => xi * K[i]).ToArray();
            // Predicted K and a given beta need not make x and y sum to 1. Each is normalised
            // before it is scaled to beta·n or (1 − beta)·n, so the flows total n.
            double sx = x.Sum(), sy = y.Sum();

            var response = new ConvergenceHelperResponse
            {
                VaporMolarFlows = y.Select(v => v / sy * beta * n).ToArray(),
                Liquid1MolarFlows = x.Select(v => v / sx * (1 - beta) * n).ToArray(),
                KValuesVL1 = K,
                Temperature = request.Temperature.GetValueOrDefault(),
                Pressure = request.Pressure.GetValueOrDefault(),
            };
            // The prediction fills in pressure for a TV flash and temperature for PH, PS and PV
            // flashes. A TP flash keeps both request values, and an unset value becomes 0.
            if (request.RequestType == ConvergenceHelperRequestType.TVFlash) response.Pressure = prediction.Item1;
            else if (request.RequestType != ConvergenceHelperRequestType.TPFlash) response.Temperature = prediction.Item1;
            return response;
        }
    }
}
