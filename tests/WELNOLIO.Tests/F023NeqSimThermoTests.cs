// 023: NeqSim thermo phases on the NeqSim core stand-in, and the flashes of the system stand-in
// built on them (what 019 calls), through the example program.
using System;
using System.IO;
using System.Linq;
using neqsim.thermo.phase;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F023NeqSimThermoTests
    {
        static TPhase Phase<TPhase>(double T, double P, int type, params (string name, double moles)[] components) where TPhase : Phase, new()
        {
            var phase = new TPhase();
            for (int i = 0; i < components.Length; i++)
            {
                phase.addcomponent(components[i].name, components[i].moles, components[i].moles, i);
            }
            phase.setTemperature(T);
            phase.setPressure(P);
            phase.setMixingRule(2);
            phase.init(components.Sum(c => c.moles), components.Length, 1, type, 1.0);
            return phase;
        }

        [Fact]
        public void ExampleRunsEveryJobOfItsInput()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "examples")))
            {
                dir = Path.GetDirectoryName(dir);
            }
            var output = new StringWriter();
            TextWriter console = Console.Out;
            Console.SetOut(output);
            try
            {
                NeqSimThermoExample.Program.Main(new[] { Path.Combine(dir, "examples", "023-neqsimthermo.txt") });
            }
            finally
            {
                Console.SetOut(console);
            }
            string text = output.ToString();
            Assert.DoesNotContain("failed", text);
            Assert.Contains("PhasePrEos at 300 K, 50 bar: Z 0.856", text);
            Assert.Contains("PhaseGEWilson at 360 K, 1.01325 bar: GE 1172.7", text);
            Assert.Contains("   K: methane 3.4258 n-butane 0.1362", text);   // the TP flash through the system stand-in
            Assert.Contains("SystemSrkEos bubblePointPressureFlash: T 300.000 K, P 6.12", text);
        }

        // ln phi of a pure gas is the integral of (Z - 1)/P dP: the phase's cubic constants
        // (uEOS, wEOS, delta1, delta2) and its components' a, b, alpha must describe one equation.
        [Fact]
        public void CubicPhasesGiveFugacitiesThatFitTheirVolumes()
        {
            foreach (Func<double, PhaseEos> make in new Func<double, PhaseEos>[]
            {
                p => Phase<PhasePrEos>(300, p, 1, ("methane", 1.0)),
                p => Phase<PhaseRK>(300, p, 1, ("methane", 1.0)),
                p => Phase<PhaseSrkEos>(300, p, 1, ("methane", 1.0)),
                p => Phase<PhaseSrkPenelouxEos>(300, p, 1, ("methane", 1.0)),
                p => Phase<PhaseTSTEos>(300, p, 1, ("methane", 1.0)),
            })
            {
                double integral = 0.0;
                const int steps = 400;
                for (int k = 0; k < steps; k++)
                {
                    double p = (k + 0.5) * 50.0 / steps;
                    integral += (make(p).getZ() - 1.0) / p * 50.0 / steps;
                }
                PhaseEos phase = make(50.0);
                Assert.True(Math.Abs(phase.getComponent(0).getLogFugacityCoefficient() - integral) < 1e-4, phase.GetType().Name);
                Assert.InRange(phase.getZ(), 0.88, 0.93);
            }
        }

        // The excess Gibbs energy is R T n sum x ln gamma; 1-propanol/water deviates positively.
        [Fact]
        public void ActivityPhasesSumTheirActivityCoefficients()
        {
            var liquid = new (string, double)[] { ("1-propanol", 0.3), ("water", 0.7) };
            foreach (PhaseGE phase in new PhaseGE[]
            {
                Phase<PhaseGEWilson>(360, 1.01325, 0, liquid),
                Phase<PhaseGENRTLmodifiedHV>(360, 1.01325, 0, liquid),
                Phase<PhaseGEUnifacPSRK>(360, 1.01325, 0, liquid),
            })
            {
                double sum = 0.0;
                for (int i = 0; i < 2; i++)
                {
                    Assert.InRange(phase.getActivityCoefficient(i), 1.1, 2.5);
                    sum += phase.getComponent(i).getx() * Math.Log(phase.getActivityCoefficient(i));
                }
                Assert.Equal(8.3144621 * 360 * sum, phase.getExessGibbsEnergy(phase, 2, 360, 1.01325, 0), 6);
            }

            // CO2 is salted out of 1 molal NaCl brine (Duan-Sun); Kent-Eisenberg's solvent,
            // solute and ion branches: Psat/P, Henry/P, 1e8.
            PhaseGE brine = Phase<PhaseDuanSun>(323.15, 100, 0, ("water", 55.508), ("CO2", 1.0), ("Na+", 1.0), ("Cl-", 1.0));
            Assert.InRange(brine.getActivityCoefficient(1), 1.15, 1.3);
            PhaseGE amine = Phase<PhaseKentEisenberg>(313.15, 1.01325, 0, ("water", 0.95), ("CO2", 0.04), ("Na+", 0.01));
            Assert.Equal(Math.Log(0.0738 / 1.01325), amine.getComponent(0).getLogFugacityCoefficient(), 2);
            Assert.InRange(amine.getComponent(1).getFugacityCoefficient(), 2000, 3000);
            Assert.Equal(1e8, amine.getComponent(2).getFugacityCoefficient());
        }

        // The modified-HV UNIQUAC phase adds its components as UNIQUAC does.
        [Fact]
        public void ModifiedHVUniquacPhaseBuildsTheComponentItAdds()
        {
            var phase = new PhaseGEUniquacmodifiedHV();
            phase.addcomponent("water", 1.0, 0.4, 0);
            Assert.Equal("water", phase.getComponent(0).getName());
            Assert.Equal(0.4, phase.getNumberOfMolesInPhase());
        }

        // addcomponent(name, moles, molesInPhase, n): the phase counts the moles in it, the
        // component keeps both.
        [Fact]
        public void WaxAndHydratePhasesKeepTotalAndPhaseMolesApart()
        {
            foreach (Phase phase in new Phase[] { new PhaseWax(), new PhaseHydrate() })
            {
                phase.addcomponent("methane", 1.0, 0.4, 0);
                Assert.Equal(0.4, phase.getNumberOfMolesInPhase());
                Assert.Equal(1.0, phase.getComponent(0).getNumberOfmoles());
                Assert.Equal(0.4, phase.getComponent(0).getNumberOfMolesInPhase());
            }
        }
    }
}
