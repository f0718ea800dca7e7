/*
 * Tests the electrolyte packages and their programs at three levels. Some tests call the
 * calculators directly: amine pH, HCl Pitzer, glycol parameters, extended UNIQUAC, eNRTL and the
 * equilibrium solver. Others build Host flowsheets from an XML string in Flowsheet, or run
 * examples through Example, and read numbers back with After. RunProgram starts the compiled 026
 * programs under mono and checks their printed lines, so a change in print format or spacing
 * breaks these checks. The editor tests show a Windows Forms editor, press its Apply button under
 * a comma-decimal culture and read back what the package stored.
 */
using System;
using System.IO;
using System.Linq;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Glycol;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.HCl;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages;
using WELNOLIO.Host;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F026ElectrolytesTests
    {
        /// <summary>Starts a 026 program from its own bin folder, as its start command does, and returns what it printed.</summary>
        static string RunProgram(string folder, string exe)
        {
            var dir = ProgramDir(folder);
            // Runs the built exe through mono with its own bin folder as the working directory, so
            // files the program opens by relative path resolve as they do from its start command.
            var psi = new System.Diagnostics.ProcessStartInfo("mono", Path.Combine(dir, exe + ".exe"))
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true, WorkingDirectory = dir };
            using (var p = System.Diagnostics.Process.Start(psi))
            {
                // Closing standard input first means a program that reads input gets end of stream
                // instead of waiting for a key forever.
                p.StandardInput.Close();
                // All output is read before WaitForExit; waiting first could stall if the child
                // filled the redirected pipe and blocked on writing.
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        static string ProgramDir(string folder)
        {
            var dir = Path.GetDirectoryName(typeof(F026ElectrolytesTests).Assembly.Location);
            // The test's own bin folder name (for example Debug or Release) is reused, so the
            // program is looked up in the same build configuration.
            string config = Path.GetFileName(dir);
            while (!Directory.Exists(Path.Combine(dir, "026_WELNOLIO"))) dir = Path.GetDirectoryName(dir);
            return Path.Combine(dir, "026_WELNOLIO", "src", folder, "bin", config);
        }

        [Fact]
        public void AmineProgramSolvesThePh()
        {
            var calc = new AmineGasEquilibrium.AmineEquilibriumCalculator();
            var r = calc.Calculate(40.0, AmineGasEquilibrium.AmineType.MEA, 30.0, 0.10, 0.0, AmineGasEquilibrium.AcidGasType.CO2);
            Assert.InRange(r.pH, 8.0, 10.0);
            Assert.NotEqual(9.000, Math.Round(r.pH, 3));
            // Charge balance at the solution: H+ + AmineH+ = OH- + HCO3- + 2 CO3= + carbamate.
            var s = r.Species;
            double pos = s["H+"] + s["AmineH+"], neg = s["OH-"] + s["HCO3-"] + 2 * s["CO3(2-)"] + s["Carbamate"];
            // The imbalance must be below one part per million of the positive charge; a zero pos
            // makes the ratio NaN or infinite and the assert fails.
            Assert.True(Math.Abs(pos - neg) / pos < 1e-6);
            // Sampled at three increasing values of the last argument, the second item of each
            // point must rise strictly.
            var curve = calc.EquilibriumCurve(40.0, AmineGasEquilibrium.AmineType.MEA, 30.0, AmineGasEquilibrium.AcidGasType.CO2, new[] { 0.01, 0.1, 1.0 });
            Assert.True(curve[0].Item2 < curve[1].Item2 && curve[1].Item2 < curve[2].Item2);
            // With both acid gases the values must be positive and still rise between the two
            // points.
            var both = calc.EquilibriumCurve(40.0, AmineGasEquilibrium.AmineType.MEA, 30.0, AmineGasEquilibrium.AcidGasType.Both, new[] { 0.01, 0.1 });
            Assert.True(0 < both[0].Item2 && both[0].Item2 < both[1].Item2);
        }

        [Fact]
        public void PitzerHClMatchesRobinsonStokes()
        {
            // HCl(aq) at 25 °C: γ± 0.796 (0.1 m), 0.809 (1 m), 1.316 (3 m).
            Assert.Equal(0.796, PitzerHCl.MeanActivityCoefficient(0.1, 298.15), 2);
            Assert.Equal(0.809, PitzerHCl.MeanActivityCoefficient(1.0, 298.15), 2);
            // The 3 m case is compared to one decimal only, i.e. 1.3 against the rounded result.
            Assert.Equal(1.316, PitzerHCl.MeanActivityCoefficient(3.0, 298.15), 1);
            Assert.InRange(PitzerHCl.HClPartialPressure(1.0, 298.15), 0.01, 0.1); // Pa
        }

        [Fact]
        public void GlycolRecordsApplyInTheWrittenOrder()
        {
            // Key(Water, TEG): tau(Water→TEG) = -0.7681 + 271.14/T.
            var p = GlycolBIPDatabase.GetParameters(GlycolBIPDatabase.Water, GlycolBIPDatabase.TEG, 300.0);
            // At 300 K the expected tau is -0.7681 + 271.14/300 = -0.7681 + 0.90380 = 0.13570,
            // compared to nine places.
            Assert.Equal(-0.7681 + 271.14 / 300.0, p.Tau_ij, 9);
            var q = GlycolBIPDatabase.GetParameters(GlycolBIPDatabase.TEG, GlycolBIPDatabase.Water, 300.0);
            // Asking for the pair in the reverse order must return the same Water→TEG value in the
            // Tau_ji slot, so the lookup swaps i and j consistently.
            Assert.Equal(p.Tau_ij, q.Tau_ji, 12);
        }

        [Fact]
        public void ExUNIQUACAbsentIonHasTheLimitOfATraceOne()
        {
            // 0.5 mol/kg NaCl: ln gamma of K+ at x = 0 and at x = 1e-12 agree.
            var model = ExtendedUNIQUAC.Thomsen1997Parameters.Build();
            int Index(string name) => model.Species.FindIndex(s => s.Name == name);
            double LnGammaK(double xK)
            {
                var x = new double[model.Species.Count];
                // 0.0089 each of Na+ and Cl- is about 0.5 mol in 55.51 mol water plus 1 mol ions;
                // water takes the rest so the fractions sum to 1.
                x[Index("Na+")] = x[Index("Cl-")] = 0.0089;
                x[Index("K+")] = xK;
                x[Index("H2O")] = 1 - 0.0178 - xK;
                // The model works on mole fractions of the full species list, zeros included for
                // every species not set here.
                return model.Calculate(x, 298.15).LnGamma(Index("K+"));
            }
            // A K+ fraction of exactly zero must give the same ln gamma to six places as 1e-12, so
            // the zero case cannot yield NaN or an infinite log term.
            Assert.Equal(LnGammaK(1e-12), LnGammaK(0), 6);
        }

        [Theory]
        [InlineData("ExtendedUNIQUAC", "ExtendedUNIQUACDemo", "Mean ionic activity coefficient γ± = 0.6572")]
        [InlineData("AmineGasEquilibrium", "AmineGasEquilibrium", "pH                                  8.887")]
        [InlineData("ENRTLData", "ENRTLData", "NaCl       | tau(w,ca)=  8.8850  tau(ca,w)= -4.5490")]
        [InlineData("ElectrolyteNRTL", "ElectrolyteNRTL", "1.0            0.03478      -0.4326      0.6488         0.657")]
        [InlineData("EquilibriumSolver", "EquilibriumSolver", "Ksp-CaCO3           : SI = +0.000  (em equilíbrio)")]
        public void ProgramsPrintTheirTables(string folder, string exe, string line)
        {
            // Each case passes only if the whole line, spacing included, appears in standard
            // output; several contain non-ASCII characters, which must survive the redirected
            // stream's decoding.
            Assert.Contains(line, RunProgram(folder, exe));
        }

        [Fact]
        public void ENRTLModelTakesTheCompositionItIsGiven()
        {
            // 1 mol/kg NaCl handed in Vx with its species list; the model's own Species is unset.
            ElectrolyteNRTL.ENRTLModel NaCl()
            {
                var m = new ElectrolyteNRTL.ENRTLModel();
                // Both ions get the same water–ion and ion–water tau, making the model a symmetric
                // 1:1 salt.
                foreach (var ion in new[] { "Na+", "Cl-" }) { m.SetTau("H2O", ion, 8.885); m.SetTau(ion, "H2O", -4.549); }
                return m;
            }
            var species = new System.Collections.Generic.List<ElectrolyteNRTL.Species> { new ElectrolyteNRTL.Species("H2O", ElectrolyteNRTL.SpeciesType.Solvent, 0),
                new ElectrolyteNRTL.Species("Na+", ElectrolyteNRTL.SpeciesType.Cation, 1), new ElectrolyteNRTL.Species("Cl-", ElectrolyteNRTL.SpeciesType.Anion, -1) };
            // For 1 mol/kg NaCl: 1/(55.51 + 2) = 0.01739 for each ion, and water 55.51/57.51 =
            // 0.96522.
            var x = new[] { 0.96522, 0.01739, 0.01739 };
            var expected = NaCl();
            // The reference model receives the composition through its Species list, while the
            // model under test gets it only through x and the species passed in the call.
            expected.Species = species.Select((s, i) => new ElectrolyteNRTL.Species(s.Name, s.Type, s.Charge, x[i])).ToList();
            var g = (double[])NaCl().CalcActivityCoefficients(298.15, x, species);
            // The reference dictionary value is exponentiated, so it is read as ln gamma, while
            // the returned array holds gamma itself; Na+ sits at index 1 of the list.
            Assert.Equal(Math.Exp(expected.CalculateActivityCoefficients(298.15)["Na+"]), g[1], 9);
        }

        [Fact]
        public void EquilibriumSolverKeepsTheWeakAcidTotal()
        {
            // 0.1 mol acetic acid in 1 kg water: HAc + Ac- stays 0.1 mol and the pH is near 2.88.
            var sys = new EquilibriumSolver.EquilibriumSystem { ActivityModel = EquilibriumSolver.ActivityModel.ENRTL, Verbose = false };
            // 55.50929780738274 mol is 1000 g divided by 18.015 g/mol, one kilogram of water.
            sys.AddSpecies(new EquilibriumSolver.ChemSpecies("H2O", EquilibriumSolver.SpeciesType.Solvent, EquilibriumSolver.Phase.Aqueous, 0, 18.015) { Amount = 55.50929780738274 });
            // H+, OH- and acetate start at a trace 1e-7 mol so the solver begins from nonzero
            // amounts.
            sys.AddSpecies(new EquilibriumSolver.ChemSpecies("H+", EquilibriumSolver.SpeciesType.Cation, EquilibriumSolver.Phase.Aqueous, 1, 1.008) { Amount = 1e-7 });
            sys.AddSpecies(new EquilibriumSolver.ChemSpecies("OH-", EquilibriumSolver.SpeciesType.Anion, EquilibriumSolver.Phase.Aqueous, -1, 17.008) { Amount = 1e-7 });
            sys.AddSpecies(new EquilibriumSolver.ChemSpecies("CH3COOH", EquilibriumSolver.SpeciesType.Neutral, EquilibriumSolver.Phase.Aqueous, 0, 60.052) { Amount = 0.1 });
            sys.AddSpecies(new EquilibriumSolver.ChemSpecies("CH3COO-", EquilibriumSolver.SpeciesType.Anion, EquilibriumSolver.Phase.Aqueous, -1, 59.044) { Amount = 1e-7 });
            // The third argument is log10 K (-14 for water, -4.756 for acetic acid); reactants
            // carry negative stoichiometry.
            sys.AddReaction(new EquilibriumSolver.Reaction("Kw", EquilibriumSolver.ReactionType.AcidBase, -14.0) { Stoich = { ["H+"] = 1, ["OH-"] = 1, ["H2O"] = -1 } });
            sys.AddReaction(new EquilibriumSolver.Reaction("Ka", EquilibriumSolver.ReactionType.AcidBase, -4.756) { Stoich = { ["H+"] = 1, ["CH3COO-"] = 1, ["CH3COOH"] = -1 } });
            var r = sys.Solve();
            Assert.Equal(0.1, r.Species["CH3COOH"].Amount + r.Species["CH3COO-"].Amount, 6);
            // For a weak acid pH ≈ (pKa - log10 c)/2 = (4.756 + 1)/2 = 2.878, inside the 2.8–2.95
            // window.
            Assert.InRange(r.pH, 2.8, 2.95);
        }

        [Fact]
        public void ENRTLDataProgramTakesTheLibrarysClasses()
        {
            var exe = System.Reflection.Assembly.LoadFile(Path.Combine(ProgramDir("ENRTLData"), "ENRTLData.exe"));
            // The program must not define its own ENRTLDatabase type; it has to use the library's.
            Assert.Null(exe.GetType("ENRTLData.ENRTLDatabase"));
            // The program must reference the assembly that holds ElectrolyteNRTLPropertyPackage.
            Assert.Contains(exe.GetReferencedAssemblies(), a => a.Name == typeof(ElectrolyteNRTLPropertyPackage).Assembly.GetName().Name);
        }

        [Fact]
        public void TauDictionarySkipsAPairSaltMissingFromTheWaterTable()
        {
            // NaCl and LiCl requested; a NaCl–LiCl pair is listed but LiCl has no water pair.
            var db = ENRTLData.ENRTLDatabase.LoadFromJson("{'water_electrolyte_pairs':[{'id':'nacl','salt':'NaCl','cation':'Na+','anion':'Cl-','tau_w_ca':8.885,'tau_ca_w':-4.549}]," +
                "'electrolyte_electrolyte_pairs':[{'salt1':'NaCl','salt2':'LiCl','tau_ca_c2a2':0.1}]}");
            // LiCl has no water pair, so building the dictionary must skip the NaCl–LiCl pair
            // without throwing and still give the NaCl water–cation tau.
            var tau = db.BuildTauDictionary(new[] { "NaCl", "LiCl" });
            Assert.Equal(8.885, tau[("H2O", "Na+")]);
        }

        /// <summary>
        /// Builds one Host document: the plug-in from the built library assembly, the compounds, a
        /// package named PP, a stream S at molar flow 10, then the steps, run in the temp folder
        /// with output kept in memory. By default the stream is 0.0145 each of Na+ and Cl- with
        /// 0.001 CO2 in water at 298.15 K and 101325 Pa.
        /// </summary>
        static HostRun Flowsheet(string package, string steps, string compounds = "Water, Sodium ion, Chloride ion, Carbon dioxide",
            string composition = "Water:0.97, Sodium ion:0.0145, Chloride ion:0.0145, Carbon dioxide:0.001", string tp = "T='298.15' P='101325'") =>
            Program.Run("<Host><Plugin>" + typeof(ElectrolyteNRTLPropertyPackage).Assembly.Location + "</Plugin>" +
                "<Compounds>" + compounds + "</Compounds>" +
                "<PropertyPackage name='PP' type='" + package + "'/>" +
                "<MaterialStream name='S' " + tp + " molarflow='10' composition='" + composition + "'/>" +
                steps + "</Host>", Path.GetTempPath(), new StringWriter());

        [Fact]
        public void ENRTLFugacityTakesOnlyTheSaltsPresent()
        {
            // NaCl 4 mol/kg with K+ listed but not in the stream: the liquid fugacity gives the flash's water gamma.
            var run = Flowsheet("ElectrolyteNRTLPropertyPackage", "<Calculate object='S'/>", "Water, Sodium ion, Potassium ion, Chloride ion",
                "Water:0.87403419, Sodium ion:0.0629829, Chloride ion:0.0629829");
            var pp = (ElectrolyteNRTLPropertyPackage)run.Flowsheet.PropertyPackages["PP"];
            // The stream's phase at index 3 is the one whose compounds this test reads as the
            // liquid.
            var liq = ((WELNOLIO.Thermodynamics.Streams.MaterialStream)run.Flowsheet.SimulationObjects["S"]).Phases[3].Compounds.Values.ToList();
            // A compound with no mole fraction is passed as 0, so absent K+ enters the fugacity
            // call at zero.
            var phi = pp.DW_CalcFugCoeff(liq.Select(c => c.MoleFraction.GetValueOrDefault()).ToArray(), 298.15, 101325, WELNOLIO.Thermodynamics.PropertyPackages.State.Liquid);
            // Water's phi·P/Psat must equal the flash's water activity coefficient to three
            // places, since the liquid fugacity x·gamma·Psat equals x·phi·P.
            Assert.Equal(liq[0].ActivityCoeff.Value, phi[0] * 101325 / pp.AUX_PVAPi(0, 298.15), 3);
        }

        [Theory]
        [InlineData("Ammonia", "Water:0.99820174, Ammonia:0.00179826", 9.65)]                              // 0.1 mol/kg, Kb by +3.6 kJ/mol
        [InlineData("Hydrogen sulfide", "Water:0.99910006, Hydrogen sulfide:0.00089994", 3.85)]            // 0.05 mol/kg, Ka1 by +22.1 kJ/mol
        public void SourWaterPhAt80C(string solute, string composition, double pH)
        {
            // 0.1 mol/kg NH3 is 0.1/55.61 = 0.0017983 mole fraction, flashed at 353.15 K and
            // 500000 Pa.
            var run = Flowsheet("SourWaterPropertyPackage", "<Calculate object='S'/><Print object='S'/>", "Water, " + solute, composition, "T='353.15' P='500000'");
            // Reads the first number after "pH" in the PT step's block and allows ±0.05 around the
            // expected pH.
            Assert.InRange(After(run.Out.ToString(), "PT", "pH"), pH - 0.05, pH + 0.05);
        }

        [Fact]
        public void SourWaterVaporFractionFlashesNeedNoEstimate()
        {
            // 0.1 mol/kg NH3: 20 % vapour at 1.2 bar and 10 % vapour at 80 C, with an estimate and with none (0).
            var run = Flowsheet("SourWaterPropertyPackage", "<Calculate object='S'/>", "Water, Ammonia", "Water:0.99820174, Ammonia:0.00179826", "T='353.15' P='120000'");
            var pp = (SourWaterPropertyPackage)run.Flowsheet.PropertyPackages["PP"];
            double T(double estimate) => pp.CalculateEquilibrium2(WELNOLIO.Interfaces.Enums.FlashCalculationType.PressureVaporFraction, 120000, 0.2, estimate).CalculatedTemperature.Value;
            double P(double estimate) => pp.CalculateEquilibrium2(WELNOLIO.Interfaces.Enums.FlashCalculationType.TemperatureVaporFraction, 353.15, 0.1, estimate).CalculatedPressure.Value;
            // Passing 0 as the estimate must land within 0.01 K of the run given 373.15 K.
            Assert.Equal(T(373.15), T(0), 0.01);
            // The pressure runs must agree within 0.1 % of the value found from the 50000 Pa
            // estimate.
            Assert.Equal(P(50000), P(0), 0.001 * P(50000));
        }

        /// <summary>Runs examples/NAME on the Host as its start command does; returns the error count and the print.</summary>
        static (int Errors, string Output) Example(string name)
        {
            var dir = Path.GetDirectoryName(typeof(F026ElectrolytesTests).Assembly.Location);
            while (!Directory.Exists(Path.Combine(dir, "examples"))) dir = Path.GetDirectoryName(dir);
            var output = new StringWriter();
            // Returns the Host's error count together with everything the run printed.
            return (Program.RunFile(Path.Combine(dir, "examples", name), output).Errors, output.ToString());
        }

        /// <summary>The first number after a regex's match in the output of the step whose stream spec is given.</summary>
        static double After(string output, string spec, string pattern)
        {
            // If the step's header is missing, IndexOf gives -1 and Substring throws, so a missing
            // step fails the test.
            var block = output.Substring(output.IndexOf("spec " + spec + ")"));
            // Captures the token of digits, signs, dots and E after the pattern and one space,
            // parsed with the invariant culture; no match gives an empty string and Parse throws.
            return double.Parse(System.Text.RegularExpressions.Regex.Match(block, pattern + @" ([-0-9.E+]+)").Groups[1].Value,
                System.Globalization.CultureInfo.InvariantCulture);
        }

        [Fact]
        public void ENRTLExampleRunsEveryFlashSpec()
        {
            var (errors, output) = Example("026-electrolyte-nrtl.xml");
            // The full print is the assert message, so a failing run shows what the Host reported.
            Assert.True(errors == 0, output);
            Assert.InRange(After(output, "PH", "Temperature ="), 298.0, 298.3);   // the PT flash's enthalpy gives its T back
            Assert.InRange(After(output, "PS", "Temperature ="), 298.0, 298.3);
            Assert.InRange(After(output, "TVF", "Pressure ="), 5e3, 5e4);     // bubble point of the brine with its CO2
            Assert.InRange(After(output, "PT", "pH"), 5.5, 6.5);              // CO2/HCO3- at 3:2
        }

        [Theory]
        [InlineData("026-extended-uniquac.xml", "PT", "pH", 9.3, 9.9)]                     // carbonate/bicarbonate 1:1 at I = 1
        [InlineData("026-hcl.xml", "PVF", "Temperature =", 374.0, 380.0)]                 // 10 wt% HCl boils near 104 C
        [InlineData("026-sour-water.xml", "PT", "pH", 7.2, 8.0)]                          // NH3-rich sour water at 100 C (pKa NH4+ 7.4)
        [InlineData("026-glycol.xml", "PT", @"Vapor: [^\n]*\n    x: Water", 1e-5, 2e-4)] // water left in the gas
        public void PackageExamplesFlashOnTheHost(string example, string spec, string pattern, double lo, double hi)
        {
            var (errors, output) = Example(example);
            Assert.True(errors == 0, output);
            // The glycol pattern spans the Vapor line and the next, so the number read is water's
            // fraction in the vapour.
            Assert.InRange(After(output, spec, pattern), lo, hi);
        }

        [Fact]
        public void SaveRefusedCloneAndParametersWork()
        {
            var run = Flowsheet("ExtendedUNIQUACPropertyPackage", "<Calculate object='S'/>");
            var pp = (ExtendedUNIQUACPropertyPackage)run.Flowsheet.PropertyPackages["PP"];
            // Assert.Throws demands exactly System.Exception, not a subclass, and its message must
            // mention a subscription.
            var e = Assert.Throws<Exception>(() => pp.SaveData());
            Assert.Contains("subscription", e.Message);
            // The interaction is set and applied before cloning, so the clone must carry the
            // custom value.
            pp.Parameters().SetInteraction("Na+", "Cl-", 80.0, -0.1).Apply();
            var clone = (ExtendedUNIQUACPropertyPackage)pp.Clone();
            // The clone gets a new UniqueID but keeps the custom-parameter flag and the Na+–Cl- u0
            // of 80.
            Assert.NotEqual(pp.UniqueID, clone.UniqueID);
            Assert.True(clone.UseCustomParameters);
            Assert.Equal(80.0, clone.Parameters().GetInteraction("Na+", "Cl-").U0);
        }

        /// <summary>Shows the editor under de-DE and presses its Apply.</summary>
        static void ApplyUnderACommaCulture(System.Windows.Forms.Form editor)
        {
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // de-DE writes decimals with a comma, so any number the editor formats or parses with
            // the current culture is exercised there.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                using (editor)
                {
                    editor.Show();
                    // DoEvents lets the form's load handlers fill its controls before Apply is
                    // clicked.
                    System.Windows.Forms.Application.DoEvents();
                    ((System.Windows.Forms.Button)editor.Controls.Find("btnApply", true).Single()).PerformClick();
                    editor.Close();
                }
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void ENRTLEditorAppliesItsNumbersUnderACommaCulture()
        {
            var pp = new ElectrolyteNRTLPropertyPackage();
            ApplyUnderACommaCulture(new WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms.FormENRTLEditor { PropertyPackage = pp });
            // The default file's NaCl pair (Chen et al. 1982) comes back as loaded.
            var nacl = Newtonsoft.Json.JsonConvert.DeserializeObject<ENRTLData.ENRTLDatabaseRoot>(pp.CustomParametersJson).WaterElectrolytePairs.Single(p => p.Salt == "NaCl");
            // Values with decimals, 0.2 and 8.885, must come back unchanged after the editor
            // applied them under the comma culture.
            Assert.Equal(0.2, nacl.Alpha);
            Assert.Equal(8.885, nacl.TauWaterCa);
        }

        [Fact]
        public void ExUNIQUACEditorAppliesItsNumbersUnderACommaCulture()
        {
            var pp = new ExtendedUNIQUACPropertyPackage();
            ApplyUnderACommaCulture(new WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms.FormExUNIQUACEditor { PropertyPackage = pp });
            // H+ keeps r = 0.1363 after Apply under de-DE.
            Assert.Equal(0.1363, pp.Parameters().GetSpecies("H+").R);
        }

        [Fact]
        public void ExUNIQUACEditorLoadsAndAppliesParameters()
        {
            var pp = new ExtendedUNIQUACPropertyPackage();
            using (var f = new WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms.FormExUNIQUACEditor { PropertyPackage = pp })
            {
                f.Show();
                System.Windows.Forms.Application.DoEvents();
                // Twelve species are in the package's parameters as soon as the form has been
                // shown.
                Assert.Equal(12, pp.Parameters().Species.Count);
                var grid = (System.Windows.Forms.DataGridView)f.Controls.Find("dgvSpecies", true).Single();
                Assert.Equal(12, grid.Rows.Count);   // the Thomsen (1997) species of ExtendedUNIQUAC_Parameters.json
                // PerformClick is not on Control, so it is found by reflection on the control's
                // runtime type and invoked there.
                f.Controls.Find("btnApply", true).Single().GetType().GetMethod("PerformClick").Invoke(f.Controls.Find("btnApply", true).Single(), null);
                f.Close();
            }
            // Apply switches the package to its custom parameters and keeps H+ at r = 0.1363.
            Assert.True(pp.UseCustomParameters);
            Assert.Equal(0.1363, pp.Parameters().GetSpecies("H+").R);
        }
    }
}
