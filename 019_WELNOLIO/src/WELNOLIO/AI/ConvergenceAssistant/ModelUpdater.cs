/*
 * Retrains the saved flash models in one background task. UpdateAll pairs each property package
 * with each flash type and copies the matching solver records out of Manager.Database. For each
 * pair with enough records it trains a fresh FlashModel and writes it to the path that
 * AISolutionProvider reads, replacing any earlier file. Progress1 follows the model being trained,
 * Progress2 tracks the share of pairs done, and StatusUpdate carries text. Failures are logged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using WELNOLIO.AI.ConvergenceAssistant.Classes;
using WELNOLIO.Interfaces;
using WELNOLIO.Logging;
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;

namespace WELNOLIO.AI.ConvergenceAssistant
{
    /// <summary>
    /// Trains the learned flash models from the solver data the Manager recorded: one model per flash type and
    /// property package for the flowsheet's compound set, where the records reach the type's training
    /// threshold. Runs in the background; callbacks come from a worker thread.
    /// </summary>
    public static class ModelUpdater
    {
        public static Action<float> Progress1;
        public static Action<float> Progress2;
        public static Action<string> StatusUpdate;
        /// <summary>
        /// Called once when the task ends, whether it finished, failed or was cancelled. A
        /// cancellation is not logged, because a cancelled task has no Exception.
        /// </summary>
        public static Action JobFinished;

        /// <summary>Neurons in the hidden layer of every model.</summary>
        private const int HiddenNeurons = 12;

        public static void UpdateAll(CancellationTokenSource tokensource, List<string> compounds, List<string> ppNames)
        {
            Task.Run(() =>
            {
                var settings = Manager.Settings;
                var sorted = compounds.OrderBy(c => c).ToArray();
                // Two packages give ten jobs, one for each package and each of the five types.
                var jobs = ppNames.SelectMany(pp => FlashModel.Types.Select(t => Tuple.Create(pp, t))).ToList();
                for (int n = 0; n < jobs.Count; n++)
                {
                    var pp = jobs[n].Item1;
                    var type = jobs[n].Item2;
                    List<SolverData> rows;
                    // Rows are copied under the lock, so training works on a snapshot. K must be
                    // positive and finite (NaN fails k > 0) because Outputs takes its logarithm.
                    lock (Manager.Database)
                        rows = Manager.Database.Where(d => d.Request.RequestType == type && d.Request.ModelName == pp &&
                            d.Request.CompoundNames.OrderBy(c => c).SequenceEqual(sorted) && d.KValuesVL1.All(k => k > 0 && !double.IsInfinity(k))).ToList();
                    Progress2?.Invoke((float)n / jobs.Count);
                    // The zero-row check still applies when a threshold is 0 or below, since Train
                    // reads the first row.
                    if (rows.Count == 0 || rows.Count < Threshold(settings, type)) continue;
                    StatusUpdate?.Invoke(string.Format("[{0}/{1}] Training {2} model for {3} ({4} points)...", n + 1, jobs.Count, type, pp, rows.Count));
                    var model = new FlashModel { RequestType = type, ModelName = pp, Compounds = sorted };
                    model.Train(rows.Select(d => model.Inputs(d.Request)).ToList(), rows.Select(model.Outputs).ToList(),
                        settings.ModelTrainingIterations, HiddenNeurons, tokensource.Token, Progress1);
                    model.Save(FlashModel.FileName(settings.HomeDirectory, type, pp, sorted));
                    StatusUpdate?.Invoke(string.Format("{0} model for {1}: rms error {2:G3} (standardised)", type, pp, model.TrainingError));
                }
                Progress2?.Invoke(1);
            }, tokensource.Token).ContinueWith(t =>
            {
                if (t.Exception != null) Logger.LogError("[ACE Error] Model Training", t.Exception);
                JobFinished?.Invoke();
            });
        }

        private static int Threshold(IManagerSettings s, ConvergenceHelperRequestType type)
        {
            switch (type)
            {
                case ConvergenceHelperRequestType.TPFlash: return s.PTFlashTrainThreshold;
                case ConvergenceHelperRequestType.PHFlash: return s.PHFlashTrainThreshold;
                case ConvergenceHelperRequestType.PSFlash: return s.PSFlashTrainThreshold;
                case ConvergenceHelperRequestType.PVFlash: return s.PVFlashTrainThreshold;
                default: return s.TVFlashTrainThreshold;
            }
        }
    }
}
