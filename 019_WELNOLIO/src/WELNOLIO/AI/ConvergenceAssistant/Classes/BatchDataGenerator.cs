/*
 * Generates training data for the convergence assistant by sweeping each feed stream's
 * temperature, pressure and per-compound mass flow over a grid, then re-solving flowsheet copies
 * at every grid point. The grid is first built as a flat list of (stream name, T, P, compound,
 * flow) tuples and split round-robin into one set per worker. Each set runs on its own flowsheet
 * loaded from saved XML, so parallel solves share no flowsheet state. Callers subscribe to the
 * delegates before calling BatchGenerateDataComps, which returns at once while the work runs on a
 * background task.
 */
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.AI.ConvergenceAssistant;
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UI.Shared;
using Newtonsoft.Json;
using WELNOLIO.UI.Desktop.Extras;
using Eto.Forms;
using Python.Runtime;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using WELNOLIO.Logging;

namespace WELNOLIO.AI.ConvergenceAssistant.Classes
{
    public class BatchDataGenerator
    {
        /// <summary>
        /// Per-point indicator, raised with 1 before each solve and 0 after it; during setup it
        /// carries the fraction of flowsheet copies prepared.
        /// </summary>
        public Action<float> Progress1;
        /// <summary>
        /// Overall fraction of grid points finished, from 0 to 1.
        /// </summary>
        public Action<float> Progress2;
        public Action<string> StatusUpdate;
        public Action JobFinished;

        /// <summary>
        /// Makes sure the shared convergence-assistant Manager is initialized before any generation
        /// runs.
        /// </summary>
        public BatchDataGenerator()
        {
            if (!SharedClasses.AI.ConvergenceAssistant.Manager.Initialized)
            {
                SharedClasses.AI.ConvergenceAssistant.Manager.Initialize();
            }
        }

        public void BatchGenerateDataComps(WELNOLIO.Interfaces.IFlowsheet Flowsheet, CancellationTokenSource tokensource)
        {

            Task.Run(() =>
            {

                // Steps per axis: each compound of each feed stream yields this number cubed
                // points.
                var delta_num = Manager.GetInstance().Settings.ProcessDataNumberOfPoints;
                var pp = Flowsheet.GetSnapshot(WELNOLIO.Interfaces.Enums.SnapshotType.ThermodynamicProperties);
                // Only material streams with an unattached inlet connector, that is flowsheet
                // feeds, are varied.
                var streams = Flowsheet.SimulationObjects.Values.Where(o => o.GraphicObject.ObjectType == WELNOLIO.Interfaces.Enums.GraphicObjects.ObjectType.MaterialStream && o.GraphicObject.InputConnectors[0].IsAttached == false).ToArray();

                var data = new List<Tuple<string, double, double, string, double>>();

                foreach (WELNOLIO.Thermodynamics.Streams.MaterialStream stream in streams)
                {

                    // Compounds with zero or missing mass flow are skipped, so a stream with none
                    // adds no points.
                    var comps = stream.Phases[0].Compounds.Values.Where(c => c.MassFlow.GetValueOrDefault() > 0).Select(c => c.Name).ToList();
                    var T = stream.GetTemperature();
                    var P = stream.GetPressure();
                    var W = stream.GetMassFlow();

                    // Temperature spans plus and minus the percentage, while pressure goes only
                    // upward by twice it. For example, with T = 300, percentage 10 and 5 steps:
                    // minT 270, maxT 330, deltaT 12, giving 270, 282, 294, 306, 318. The upper end
                    // is never reached because the loops stop before delta_num.
                    var maxT = T * (100 + Manager.GetInstance().Settings.ProcessDataDeltaPercentage) / 100;
                    var minT = T * (100 - Manager.GetInstance().Settings.ProcessDataDeltaPercentage) / 100;
                    var maxP = P * (100 + 2*Manager.GetInstance().Settings.ProcessDataDeltaPercentage) / 100;
                    var minP = P;
                    var maxW = W * (100 + 2*Manager.GetInstance().Settings.ProcessDataDeltaPercentage) / 100;
                    var minW = W;

                    var deltaT = (maxT - minT) / delta_num;
                    var deltaP = (maxP - minP) / delta_num;

                    for (var c = 0; c < comps.Count(); c++)
                    {
                        // Compound mass flow sweeps from 90% up to, but not including, 110% of its
                        // current value.
                        minW = 0.9*stream.Phases[0].Compounds[comps[c]].MassFlow.GetValueOrDefault();
                        var deltaW = (1.1*stream.Phases[0].Compounds[comps[c]].MassFlow.GetValueOrDefault() - minW) / delta_num;
                        for (var i = 0; i < delta_num; i++)
                        {
                            for (var j = 0; j < delta_num; j++)
                            {
                                for (var k = 0; k < delta_num; k++)
                                {
                                    T = minT + i * deltaT;
                                    P = minP + j * deltaP;
                                    W = minW + k * deltaW;
                                    data.Add(new Tuple<string, double, double, string, double>(stream.Name, T, P, comps[c], W));
                                }

                            }
                        }
                    }
                }

                // Half the logical processors, at least one, sets the number of workers and
                // flowsheet copies.
                var cores = Math.Max(1, Environment.ProcessorCount / 2);

                // Point n goes to set n mod cores, so there can be fewer sets than cores when
                // there are few points; set i always pairs with copy i.
                var sets = data.Select((x, i) => new { Index = i, Value = x }).GroupBy(x => x.Index % cores).Select(x => x.Select(v => v.Value).ToList()).ToList();
                var fileContent = Flowsheet.SaveToXML();

                var fsinstances = new List<Flowsheet3>();

                for (var i = 0; i < cores; i++)
                {
                    Progress1?.Invoke((float)(i + 1) / cores);
                    StatusUpdate?.Invoke(string.Format("[{0}/{1}] Preparing tasks...", i + 1, cores));
                    // Each copy is an independent flowsheet rebuilt from the XML saved above.
                    var fs = new Flowsheet3();
                    fs.Init();
                    fs.LoadFromXML(fileContent);
                    fsinstances.Add(fs);
                    if (tokensource.IsCancellationRequested) throw new OperationCanceledException();
                }

                var progress = 0;
                Parallel.For(0, sets.Count, i =>
                {

                    if (tokensource.IsCancellationRequested) throw new OperationCanceledException();

                    foreach (var set in sets[i])
                    {

                        if (tokensource.IsCancellationRequested) throw new OperationCanceledException();

                        // The stream is looked up by name in this worker's own copy, so the change
                        // affects only that copy.
                        var stream = (WELNOLIO.Thermodynamics.Streams.MaterialStream)fsinstances[i].SimulationObjects[set.Item1];
                        stream.SetTemperature(set.Item2);
                        stream.SetPressure(set.Item3);
                        stream.SetOverallCompoundMassFlow(set.Item4, set.Item5);

                        // A solve that throws is ignored, and the loop moves on to the next point.
                        try
                        {
                            Progress1?.Invoke(1);
                            fsinstances[i].SolveFlowsheet3(tokensource.Token, 60);
                        }
                        catch
                        {

                        }

                        Progress1?.Invoke(0);
                        // Interlocked keeps the shared counter correct across workers; converting
                        // it to float makes the division yield a fraction.
                        float corrected_progress = Interlocked.Increment(ref progress);
                        Progress2?.Invoke(corrected_progress / data.Count());
                        StatusUpdate?.Invoke(string.Format("[{0}/{1}] Generating data...", corrected_progress, data.Count()));

                    }

                });

            }, tokensource.Token).ContinueWith((t) =>
           {
               // The continuation runs however the task ended, including cancellation or error, so
               // the database is saved and JobFinished fires in every case.
               StatusUpdate?.Invoke(string.Format("Saving generated data into local database file...", 100, 100));
               SharedClasses.AI.ConvergenceAssistant.Manager.SaveDatabaseToFile();
               if(t.Exception != null) Logger.LogError("[ACE Error] Batch Data Generation", t.Exception);
               JobFinished?.Invoke();
           });

        }
    }
}
