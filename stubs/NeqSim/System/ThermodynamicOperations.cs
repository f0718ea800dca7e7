// Stand-in for NeqSim's ThermodynamicOperations: two-phase TP flash (successive substitution
// on K = phi_liquid/phi_gas with Rachford-Rice), bubble and dew points in pressure or
// temperature, and a P-T phase envelope traced from them. The phase equilibria come from the
// system's phases (023's classes).
using System;
using System.Collections.Generic;
using System.Linq;
using neqsim.thermo.system;

namespace neqsim.thermodynamicOperations
{
    public class ThermodynamicOperations
    {
        private const int MaxIterations = 500;
        private readonly SystemThermo system;
        private double[][] data;

        public ThermodynamicOperations(SystemInterface system)
        {
            this.system = (SystemThermo)system;
        }

        /// <summary>Flash at the system's T and P; a single phase is gas when all moles go to the gas side, else liquid.</summary>
        public void TPflash()
        {
            double[] z = system.getFeed();
            double[] K = wilsonK(system.getTemperature(), system.getPressure());
            for (int iteration = 0; iteration < MaxIterations; iteration++)
            {
                double beta = rachfordRice(z, K);
                double[] x = new double[z.Length];
                double[] y = new double[z.Length];
                for (int i = 0; i < z.Length; i++)
                {
                    x[i] = z[i] / (1.0 + beta * (K[i] - 1.0));
                    y[i] = K[i] * x[i];
                }
                system.setPhases(beta, normalize(y), normalize(x), beta > 0.0, beta < 1.0);
                double change = 0.0;
                for (int i = 0; i < z.Length; i++)
                {
                    double k = kValue(i);
                    change = Math.Max(change, Math.Abs(Math.Log(k / K[i])));
                    K[i] = k;
                }
                if (change < 1.0e-10)
                {
                    return;
                }
            }
            throw new neqsim.util.exception.TooManyIterationsException("TP flash did not converge");
        }

        /// <summary>Pressure at which the feed, all liquid, forms its first bubble (at the system's T).</summary>
        public void bubblePointPressureFlash() => saturation(true, true);

        public void dewPointPressureFlash() => saturation(false, true);

        /// <summary>Temperature at which the feed, all liquid, forms its first bubble (at the system's P).</summary>
        public void bubblePointTemperatureFlash() => saturation(true, false);

        public void dewPointTemperatureFlash() => saturation(false, false);

        /// <summary>
        /// Bubble and dew temperatures from 1 bar upward in 5 % pressure steps until a point
        /// fails or the two meet near the critical point. getData: bubble T (K), bubble P (bar),
        /// dew T, dew P.
        /// </summary>
        public void calcPTphaseEnvelope(bool bubfirst)
        {
            var bubbleT = new List<double>();
            var bubbleP = new List<double>();
            var dewT = new List<double>();
            var dewP = new List<double>();
            double temperature = system.getTemperature();
            double pressure = system.getPressure();
            for (double p = 1.0; p < 1000.0; p *= 1.05)
            {
                try
                {
                    system.setPressure(p);
                    bubblePointTemperatureFlash();
                    double tb = system.getTemperature();
                    dewPointTemperatureFlash();
                    double td = system.getTemperature();
                    if (Math.Abs(td - tb) < 0.01 && bubbleT.Count > 0)
                    {
                        break;
                    }
                    bubbleT.Add(tb);
                    bubbleP.Add(p);
                    dewT.Add(td);
                    dewP.Add(p);
                }
                catch (Exception)
                {
                    break;
                }
            }
            system.setTemperature(temperature);
            system.setPressure(pressure);
            data = new[] { bubbleT.ToArray(), bubbleP.ToArray(), dewT.ToArray(), dewP.ToArray() };
        }

        public double[][] getData() => data;

        private double kValue(int i) => system.getPhase(1).getComponent(i).getFugacityCoefficient() / system.getPhase(0).getComponent(i).getFugacityCoefficient();

        /// <summary>Wilson's estimate K = Pc/P exp(5.373 (1 + omega)(1 - Tc/T)).</summary>
        private double[] wilsonK(double temperature, double pressure)
        {
            double[] K = new double[system.getNumberOfComponents()];
            for (int i = 0; i < K.Length; i++)
            {
                var c = system.getPhase(0).getComponent(i);
                K[i] = c.getPC() / pressure * Math.Exp(5.373 * (1.0 + c.getAcentricFactor()) * (1.0 - c.getTC() / temperature));
            }
            return K;
        }

        /// <summary>Gas fraction from sum z (K-1)/(1 + beta (K-1)) = 0, held to [0, 1].</summary>
        private static double rachfordRice(double[] z, double[] K)
        {
            Func<double, double> f = b =>
            {
                double s = 0.0;
                for (int i = 0; i < z.Length; i++)
                {
                    s += z[i] * (K[i] - 1.0) / (1.0 + b * (K[i] - 1.0));
                }
                return s;
            };
            if (f(0.0) <= 0.0)
            {
                return 0.0;
            }
            if (f(1.0) >= 0.0)
            {
                return 1.0;
            }
            double low = 0.0;
            double high = 1.0;
            for (int i = 0; i < 200 && high - low > 1.0e-14; i++)
            {
                double mid = 0.5 * (low + high);
                if (f(mid) > 0.0)
                {
                    low = mid;
                }
                else
                {
                    high = mid;
                }
            }
            return 0.5 * (low + high);
        }

        private static double[] normalize(double[] v)
        {
            double s = v.Sum();
            return v.Select(e => e / s).ToArray();
        }

        /// <summary>
        /// Solves ln S = 0, S = sum z K (bubble) or sum z/K (dew), with the incipient phase's
        /// composition updated at each step, by Newton's method in ln P or 1/T (the slope taken
        /// at the step's starting composition).
        /// </summary>
        private void saturation(bool bubble, bool inPressure)
        {
            double[] z = system.getFeed();
            double variable;
            if (inPressure)
            {
                // Start from Wilson's saturation pressure.
                double s = weights(bubble, z, wilsonK(system.getTemperature(), 1.0)).Sum();
                variable = Math.Log(bubble ? s : 1.0 / s);
            }
            else
            {
                // Start from Wilson's saturation temperature (bisection, 20 to 2000 K).
                double low = 20.0;
                double high = 2000.0;
                for (int i = 0; i < 100; i++)
                {
                    double t = 0.5 * (low + high);
                    if (bubble == weights(bubble, z, wilsonK(t, system.getPressure())).Sum() > 1.0)
                    {
                        high = t;
                    }
                    else
                    {
                        low = t;
                    }
                }
                variable = 2.0 / (low + high);
            }
            set(inPressure, variable);
            double[] incipient = normalize(weights(bubble, z, wilsonK(system.getTemperature(), system.getPressure())));
            for (int iteration = 0; iteration < MaxIterations; iteration++)
            {
                double[] trial = (double[])incipient.Clone();
                double lnS = lnSum(bubble, inPressure, variable, z, ref incipient);
                if (Math.Abs(lnS) < 1.0e-10)
                {
                    set(inPressure, variable);
                    system.setPhases(bubble ? 0.0 : 1.0, bubble ? incipient : z, bubble ? z : incipient, true, true);
                    trivialCheck(z.Length);
                    return;
                }
                double h = inPressure ? 1.0e-6 : 1.0e-6 * variable;
                double slope = (lnSum(bubble, inPressure, variable + h, z, ref trial) - lnS) / h;
                double step = -lnS / slope;
                double limit = inPressure ? 0.5 : 0.1 * variable;
                variable += Math.Max(-limit, Math.Min(limit, step));
            }
            throw new neqsim.util.exception.TooManyIterationsException("saturation point did not converge");
        }

        private double lnSum(bool bubble, bool inPressure, double variable, double[] z, ref double[] incipient)
        {
            set(inPressure, variable);
            system.setPhases(bubble ? 0.0 : 1.0, bubble ? incipient : z, bubble ? z : incipient, true, true);
            double[] K = new double[z.Length];
            for (int i = 0; i < z.Length; i++)
            {
                K[i] = kValue(i);
            }
            double[] w = weights(bubble, z, K);
            incipient = normalize(w);
            return Math.Log(w.Sum());
        }

        private void set(bool inPressure, double variable)
        {
            if (inPressure)
            {
                system.setPressure(Math.Exp(variable));
            }
            else
            {
                system.setTemperature(1.0 / variable);
            }
        }

        /// <summary>The incipient phase's amounts: z K for a bubble point, z/K for a dew point.</summary>
        private static double[] weights(bool bubble, double[] z, double[] K) => z.Select((zi, i) => bubble ? zi * K[i] : zi / K[i]).ToArray();

        /// <summary>Both phases the same (all K = 1) is no saturation point.</summary>
        private void trivialCheck(int n)
        {
            for (int i = 0; i < n; i++)
            {
                if (Math.Abs(Math.Log(kValue(i))) > 1.0e-4)
                {
                    return;
                }
            }
            throw new InvalidOperationException("saturation point went to the trivial solution");
        }
    }
}
