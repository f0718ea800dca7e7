using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Newtonsoft.Json;
using WELNOLIO.Interfaces;

namespace WELNOLIO.AI.ConvergenceAssistant.Classes
{
    /// <summary>
    /// A learned flash model for one request type, property package and compound set: a network with one
    /// tanh hidden layer from the request's specifications (T or ln P and the second one, then the mole
    /// fractions) to ln K of each compound, led by the temperature (or ln P) where the flash solves for it.
    /// Inputs and outputs are standardised with the training data's means and deviations.
    /// </summary>
    public class FlashModel
    {
        public ConvergenceHelperRequestType RequestType { get; set; }
        public string ModelName { get; set; }
        public string[] Compounds { get; set; }
        public double[] InMean, InStd, OutMean, OutStd;
        public double[][] W1, W2;
        public double[] B1, B2;
        public double TrainingError { get; set; }

        public static readonly ConvergenceHelperRequestType[] Types = {
            ConvergenceHelperRequestType.TPFlash, ConvergenceHelperRequestType.PHFlash, ConvergenceHelperRequestType.PSFlash,
            ConvergenceHelperRequestType.PVFlash, ConvergenceHelperRequestType.TVFlash };

        /// <summary>Where the model of a type, package and (sorted) compound set is kept.</summary>
        public static string FileName(string home, ConvergenceHelperRequestType type, string model, IEnumerable<string> compounds)
        {
            var name = type + "_" + model + "_" + string.Join("_", compounds.OrderBy(c => c));
            foreach (var ch in Path.GetInvalidFileNameChars().Concat(new[] { ' ', '\'' })) name = name.Replace(ch, '-');
            return Path.Combine(home, "Models", name + ".json");
        }

        /// <summary>True when the flash solves for the temperature (false: for the pressure, TV flash).</summary>
        private bool SolvesForT => RequestType != ConvergenceHelperRequestType.TVFlash;

        private bool HasStateOutput => RequestType != ConvergenceHelperRequestType.TPFlash;

        /// <summary>The network's inputs for a request, its mole fractions taken in the model's compound order.</summary>
        public double[] Inputs(IConvergenceHelperRequest r)
        {
            double a, b;
            switch (RequestType)
            {
                case ConvergenceHelperRequestType.TPFlash: a = r.Temperature.Value; b = Math.Log(r.Pressure.Value); break;
                case ConvergenceHelperRequestType.PHFlash: a = Math.Log(r.Pressure.Value); b = r.MassEnthalpy.Value; break;
                case ConvergenceHelperRequestType.PSFlash: a = Math.Log(r.Pressure.Value); b = r.MassEntropy.Value; break;
                case ConvergenceHelperRequestType.PVFlash: a = Math.Log(r.Pressure.Value); b = r.VaporMolarFraction; break;
                default: a = r.Temperature.Value; b = r.VaporMolarFraction; break;
            }
            var names = r.CompoundNames.ToList();
            double n = r.MixtureMolarFlows.Sum();
            return new[] { a, b }.Concat(Compounds.Select(c => r.MixtureMolarFlows[names.IndexOf(c)] / n)).ToArray();
        }

        /// <summary>The outputs recorded for a converged flash, in the model's compound order.</summary>
        public double[] Outputs(SharedClasses.AI.ConvergenceAssistant.SolverData d)
        {
            var names = d.Request.CompoundNames.ToList();
            var lnk = Compounds.Select(c => Math.Log(d.KValuesVL1[names.IndexOf(c)]));
            if (!HasStateOutput) return lnk.ToArray();
            return new[] { SolvesForT ? d.Temperature : Math.Log(d.Pressure) }.Concat(lnk).ToArray();
        }

        private double[] Hidden(double[] xs)
        {
            var h = new double[B1.Length];
            for (int j = 0; j < h.Length; j++)
            {
                double a = B1[j];
                for (int i = 0; i < xs.Length; i++) a += xs[i] * W1[j][i];
                h[j] = Math.Tanh(a);
            }
            return h;
        }

        private double Output(double[] h, int k)
        {
            double a = B2[k];
            for (int j = 0; j < h.Length; j++) a += h[j] * W2[k][j];
            return a;
        }

        /// <summary>The state (T in K, or P in Pa; NaN for a TP flash) and the K-values in the model's compound order.</summary>
        public Tuple<double, double[]> Predict(double[] inputs)
        {
            var xs = inputs.Select((x, i) => (x - InMean[i]) / InStd[i]).ToArray();
            var h = Hidden(xs);
            var o = B2.Select((b, k) => Output(h, k) * OutStd[k] + OutMean[k]).ToArray();
            int s = HasStateOutput ? 1 : 0;
            double state = !HasStateOutput ? double.NaN : SolvesForT ? o[0] : Math.Exp(o[0]);
            return Tuple.Create(state, o.Skip(s).Select(Math.Exp).ToArray());
        }

        /// <summary>Full-batch training (Adam, squared error) over the given rows; progress from 0 to 1.</summary>
        public void Train(List<double[]> X, List<double[]> Y, int iterations, int hidden, CancellationToken token, Action<float> progress)
        {
            int ni = X[0].Length, no = Y[0].Length, m = X.Count;
            Func<List<double[]>, int, double[]> mean = (rows, n) => Enumerable.Range(0, n).Select(i => rows.Average(r => r[i])).ToArray();
            Func<List<double[]>, double[], double[]> std = (rows, mu) => mu.Select((u, i) => Math.Max(1e-8, Math.Sqrt(rows.Average(r => (r[i] - u) * (r[i] - u))))).ToArray();
            InMean = mean(X, ni); InStd = std(X, InMean); OutMean = mean(Y, no); OutStd = std(Y, OutMean);
            var xs = X.Select(r => r.Select((v, i) => (v - InMean[i]) / InStd[i]).ToArray()).ToList();
            var ys = Y.Select(r => r.Select((v, i) => (v - OutMean[i]) / OutStd[i]).ToArray()).ToList();
            var rnd = new Random(0);
            W1 = Enumerable.Range(0, hidden).Select(j => Enumerable.Range(0, ni).Select(i => (rnd.NextDouble() * 2 - 1) / Math.Sqrt(ni)).ToArray()).ToArray();
            W2 = Enumerable.Range(0, no).Select(k => Enumerable.Range(0, hidden).Select(j => (rnd.NextDouble() * 2 - 1) / Math.Sqrt(hidden)).ToArray()).ToArray();
            B1 = new double[hidden]; B2 = new double[no];
            // Parameters in one vector for Adam: W1, B1, W2, B2.
            int np = hidden * ni + hidden + no * hidden + no;
            double[] mo = new double[np], ve = new double[np];
            const double lr = 0.01, b1 = 0.9, b2 = 0.999;
            for (int it = 1; it <= iterations; it++)
            {
                var g = new double[np];
                double err = 0;
                for (int r = 0; r < m; r++)
                {
                    var h = Hidden(xs[r]);
                    for (int k = 0; k < no; k++)
                    {
                        double e = Output(h, k) - ys[r][k];
                        err += e * e;
                        int o2 = hidden * ni + hidden + k * hidden;
                        for (int j = 0; j < hidden; j++)
                        {
                            g[o2 + j] += e * h[j] / m;
                            double d = e * W2[k][j] * (1 - h[j] * h[j]) / m;
                            for (int i = 0; i < ni; i++) g[j * ni + i] += d * xs[r][i];
                            g[hidden * ni + j] += d;
                        }
                        g[np - no + k] += e / m;
                    }
                }
                TrainingError = Math.Sqrt(err / (m * no));
                int p = 0;
                Action<double[], int> step = (arr, idx) =>
                {
                    mo[p] = b1 * mo[p] + (1 - b1) * g[p];
                    ve[p] = b2 * ve[p] + (1 - b2) * g[p] * g[p];
                    arr[idx] -= lr * mo[p] / (1 - Math.Pow(b1, it)) / (Math.Sqrt(ve[p] / (1 - Math.Pow(b2, it))) + 1e-8);
                    p++;
                };
                for (int j = 0; j < hidden; j++) for (int i = 0; i < ni; i++) step(W1[j], i);
                for (int j = 0; j < hidden; j++) step(B1, j);
                for (int k = 0; k < no; k++) for (int j = 0; j < hidden; j++) step(W2[k], j);
                for (int k = 0; k < no; k++) step(B2, k);
                if (it % 100 == 0)
                {
                    token.ThrowIfCancellationRequested();
                    progress?.Invoke((float)it / iterations);
                }
            }
        }

        public void Save(string file)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllText(file, JsonConvert.SerializeObject(this));
        }

        public static FlashModel Load(string file) => JsonConvert.DeserializeObject<FlashModel>(File.ReadAllText(file));
    }
}
