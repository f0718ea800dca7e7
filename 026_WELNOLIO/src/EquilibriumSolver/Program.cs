/*
 * Console demo that builds chemical-equilibrium systems, solves them and prints the results. Each
 * builder creates an EquilibriumSystem with model, T and P, adds the species, then loads both
 * eNRTL τ values and Extended UNIQUAC interactions before adding the reactions. Because both
 * parameter sets are always loaded, the same builder serves either activity model. Main runs four
 * cases: the carbonate system under eNRTL and under Extended UNIQUAC at 298.15 K, an acetate
 * buffer at 298.15 K, and the carbonate system at 353.15 K.
 */
using System;

namespace EquilibriumSolver
{
    class Program
    {
        static void Main()
        {
            // The report uses box-drawing characters, subscripts, Greek letters and accented
            // Portuguese text, which need UTF-8 output to display.
            Console.OutputEncoding = System.Text.Encoding.UTF8;
            // ════════════════════════════════════════════════════════
            // EXEMPLO 1: CO₂–H₂O–CaCO₃ (precipitação de calcita) a 298.15 K
            // ════════════════════════════════════════════════════════
            Console.WriteLine("DEMO 1: CO₂–H₂O–CaCO₃ com eNRTL  (298.15 K, 1 bar)");
            // Arguments are positional: T = 298.15 K, P = 1.013 bar, then the starting CO₂(aq) and
            // Ca²⁺ amounts of 0.01 each.
            var sys1 = BuildCarbonateSystem(ActivityModel.ENRTL, 298.15, 1.013, 0.01, 0.01);
            var res1 = sys1.Solve();
            res1.Print();

            // ── Mesmo sistema, agora com Extended UNIQUAC ─────────────────
            Console.WriteLine("DEMO 2: CO₂–H₂O–CaCO₃ com Extended UNIQUAC  (298.15 K, 1 bar)");
            // Same inputs as sys1, with only the activity model changed, so differences between
            // the two reports come from the model alone.
            var sys2 = BuildCarbonateSystem(ActivityModel.ExtendedUNIQUAC, 298.15, 1.013, 0.01, 0.01);
            var res2 = sys2.Solve();
            res2.Print();

            // ════════════════════════════════════════════════════════
            // EXEMPLO 2: Tampão acetato — Extended UNIQUAC
            // ════════════════════════════════════════════════════════
            Console.WriteLine("DEMO 3: Buffer acetato com Extended UNIQUAC  (298.15 K)");
            // mHAc = 0.1 and mNaOH = 0.05 start the system with 0.1 acetic acid, 0.05 acetate and
            // 0.05 Na⁺.
            var sys3 = BuildAcetateSystem(ActivityModel.ExtendedUNIQUAC,
                                           298.15, 1.013, 0.1, 0.05);
            var res3 = sys3.Solve();
            res3.Print();

            // ════════════════════════════════════════════════════════
            // EXEMPLO 3: Mesmo carbonato, 80 °C com Extended UNIQUAC
            // (demonstra a dependência-T explícita)
            // ════════════════════════════════════════════════════════
            Console.WriteLine("DEMO 4: CO₂–H₂O–CaCO₃ com Extended UNIQUAC  (353.15 K / 80 °C)");
            // 353.15 K is 80 °C; only the temperature differs from the DEMO 2 system.
            var sys4 = BuildCarbonateSystem(ActivityModel.ExtendedUNIQUAC,
                                             353.15, 1.013, 0.01, 0.01);
            var res4 = sys4.Solve();
            res4.Print();
        }

        // ════════════════════════════════════════════════════════════
        // Helpers
        // ════════════════════════════════════════════════════════════

        static void SetUNIQUAC(ChemSpecies sp, double r, double q)
        {
            // The r and q values are stored on the species itself, so this must run before the
            // Extended UNIQUAC engine uses that species.
            sp.UNIQUAC_r = r;
            sp.UNIQUAC_q = q;
        }

        /// <summary>
        /// Called only by BuildCarbonateSystem. It also sets pairs for Na⁺, K⁺, NH₄⁺, Cl⁻, SO₄²⁻
        /// and NO₃⁻, which the carbonate builder does not add. BuildAcetateSystem keeps its own
        /// smaller table inline instead.
        /// </summary>
        static void AddUNIQUACInteractions(ExtendedUNIQUACEngine eu)
        {
            // p is the engine's interaction table itself, so each Set below writes straight into
            // eu.
            var p = eu.Interactions;

            // ── Água com cátions e ânions ─────────────────────────────────────────
            p.Set("H2O", "H+", 923.7, -1.1945);
            p.Set("H2O", "OH-", 398.0, -0.71);
            p.Set("H2O", "Na+", 179.0, -0.6062);
            p.Set("H2O", "K+", 266.9, -0.5789);
            p.Set("H2O", "NH4+", 358.0, -0.96);
            p.Set("H2O", "Ca+2", 290.0, -0.48);
            p.Set("H2O", "Cl-", -111.2, 0.27);
            p.Set("H2O", "SO4-2", 285.0, -0.512);
            p.Set("H2O", "HCO3-", 362.0, -0.59);
            p.Set("H2O", "CO3-2", 495.0, -0.82);
            p.Set("H2O", "NO3-", -18.0, 0.025);

            // ── Cátions com ânions ────────────────────────────────────────────────
            p.Set("H+", "Cl-", -136.9, 0.2171);
            p.Set("H+", "SO4-2", 426.8, -0.4318);
            p.Set("H+", "NO3-", -63.4, 0.0);
            // The acetate builder repeats this H⁺/OH⁻ pair with the same two values, so an edit
            // here should be mirrored there.
            p.Set("H+", "OH-", -1024.5, 0.5012);
            p.Set("H+", "HCO3-", -50.0, 0.0);
            p.Set("H+", "CO3-2", -800.0, 0.0);
            p.Set("Na+", "Cl-", 71.4, -0.1118);
            p.Set("Na+", "SO4-2", 371.0, -0.7299);
            p.Set("Na+", "NO3-", 47.1, -0.04);
            p.Set("Na+", "OH-", 353.5, -0.4930);
            p.Set("Na+", "HCO3-", 359.4, -0.594);
            p.Set("Na+", "CO3-2", 480.0, -0.75);
            p.Set("K+", "Cl-", -8.4, 0.0182);
            p.Set("K+", "SO4-2", 432.1, -0.744);
            p.Set("K+", "NO3-", -77.7, 0.106);
            p.Set("K+", "OH-", 353.6, -0.49);
            p.Set("K+", "HCO3-", 300.0, -0.5);
            p.Set("K+", "CO3-2", 430.0, -0.7);
            p.Set("NH4+", "Cl-", 75.7, -0.21);
            p.Set("NH4+", "SO4-2", 458.0, -0.81);
            p.Set("NH4+", "NO3-", 18.2, -0.08);

            // ── Ca com ânions ─────────────────────────────────────────────────────
            p.Set("Ca+2", "HCO3-", 350.0, -0.55);
            p.Set("Ca+2", "CO3-2", 450.0, -0.72);
            p.Set("Ca+2", "Cl-", 80.0, -0.15);
            p.Set("Ca+2", "OH-", 360.0, -0.50);

            // ── Par neutro aparente ───────────────────────────────────────────────
            p.Set("H2O", "CaHCO3+", 300.0, -0.48);
        }

        // ════════════════════════════════════════════════════════════
        // Construtor: sistema CO₂–H₂O–CaCO₃
        // ════════════════════════════════════════════════════════════
        static EquilibriumSystem BuildCarbonateSystem(
            ActivityModel model,
            double T, double P,
            double mCO2, double mCa)
        {
            // Verbose is on here, so the solver may print progress for the carbonate runs, while
            // the acetate builder turns it off.
            var sys = new EquilibriumSystem
            {
                ActivityModel = model,
                Temperature = T,
                Pressure = P,
                Verbose = true
            };

            // Espécies da fase aquosa
            var h2o = new ChemSpecies("H2O", SpeciesType.Solvent, Phase.Aqueous, 0, 18.015, -237180)
            { Amount = 55.50929780738274 };

            // The water above starts at 55.50929780738274 mol, which is 1000 / 18.015, the moles
            // in one kilogram at the molar mass passed. This gives the other Amounts a 1 kg water
            // basis. H⁺ and OH⁻ start at a small 1e-7 each.
            var hp = new ChemSpecies("H+", SpeciesType.Cation, Phase.Aqueous, +1, 1.008, 0)
            { Amount = 1e-7 };

            var oh = new ChemSpecies("OH-", SpeciesType.Anion, Phase.Aqueous, -1, 17.008, -157300)
            { Amount = 1e-7 };

            // CO₂(aq) and CO₂(g) are given the same HenryKH value of 29.41.
            var co2aq = new ChemSpecies("CO2(aq)", SpeciesType.Neutral, Phase.Aqueous, 0, 44.010, -385980)
            { Amount = mCO2, HenryKH = 29.41 };

            var hco3 = new ChemSpecies("HCO3-", SpeciesType.Anion, Phase.Aqueous, -1, 61.017, -586940)
            { Amount = 1e-4 };

            var co3 = new ChemSpecies("CO3-2", SpeciesType.Anion, Phase.Aqueous, -2, 60.009, -527810)
            { Amount = 1e-7 };

            var ca = new ChemSpecies("Ca+2", SpeciesType.Cation, Phase.Aqueous, +2, 40.078, -553580)
            { Amount = mCa };

            var caHCO3 = new ChemSpecies("CaHCO3+", SpeciesType.Cation, Phase.Aqueous, +1, 101.095, -1146040)
            { Amount = 1e-5 };

            // Fase sólida
            var caco3 = new ChemSpecies("CaCO3(s)", SpeciesType.Solid, Phase.Solid, 0, 100.087, -1128800)
            { Amount = 0.0, Present = false };
            // Fase gasosa
            var co2g = new ChemSpecies("CO2(g)", SpeciesType.Gas, Phase.Gas, 0, 44.010, -394400)
            { Amount = 4e-4, HenryKH = 29.41, AntoineA = 5.24677, AntoineB = 1301.679, AntoineC = -3.494 };

            // UNIQUAC parameters
            SetUNIQUAC(h2o, 0.9200, 1.4000);
            // H⁺ gets a near-zero q of 1e-10 rather than exactly zero.
            SetUNIQUAC(hp, 0.1363, 0.0000000001);
            SetUNIQUAC(oh, 9.3973, 8.8290);
            SetUNIQUAC(co2aq, 2.4521, 2.2280);
            SetUNIQUAC(hco3, 5.5088, 5.0250);
            SetUNIQUAC(co3, 5.5088, 5.0250);
            SetUNIQUAC(ca, 2.0000, 1.8000);
            SetUNIQUAC(caHCO3, 5.8000, 5.4000);
            SetUNIQUAC(co2g, 2.4521, 2.2280);

            // All ten species are added, so one system spans aqueous, solid and gas phases.
            // CaCO₃(s) is the only one without UNIQUAC r and q. The reactions below refer to
            // species by these name strings, so the names must match exactly.
            foreach (var sp in new[] { h2o, hp, oh, co2aq, hco3, co3, ca, caHCO3, caco3, co2g })
                sys.AddSpecies(sp);

            // Parâmetros eNRTL — água vs ânions e cátions
            // Água-eletrólito: tipicamente τ_aw (do íon para água) > τ_wa (água para íon)
            sys.ENRTL.SetTau("H2O", "H+", +8.0);    // tau(H2O,H+) = +8.0
            // Each water–ion pair is set in both orders as separate entries: the water-to-ion τ is
            // positive and the ion-to-water τ is negative.
            sys.ENRTL.SetTau("H+", "H2O", -4.0);    // tau(H+,H2O) = -4.0
            sys.ENRTL.SetTau("H2O", "OH-", +8.0);    // tau(H2O,OH-) = +8.0
            sys.ENRTL.SetTau("OH-", "H2O", -4.0);    // tau(OH-,H2O) = -4.0
            sys.ENRTL.SetTau("H2O", "HCO3-", +7.5);    // tau(H2O,HCO3-) = +7.5
            sys.ENRTL.SetTau("HCO3-", "H2O", -3.80);    // tau(HCO3-,H2O) = -3.8
            sys.ENRTL.SetTau("H2O", "CO3-2", +9.00);    // tau(H2O,CO3-2) = +9.0
            sys.ENRTL.SetTau("CO3-2", "H2O", -5.00);    // tau(CO3-2,H2O) = -5.0
            sys.ENRTL.SetTau("H2O", "Ca+2", +9.50);    // tau(H2O,Ca+2) = +9.5
            sys.ENRTL.SetTau("Ca+2", "H2O", -5.20);    // tau(Ca+2,H2O) = -5.2
            sys.ENRTL.SetTau("H2O", "CaHCO3+", +8.20);    // tau(H2O,CaHCO3+) = +8.2
            sys.ENRTL.SetTau("CaHCO3+", "H2O", -4.10);    // tau(CaHCO3+,H2O) = -4.1

            // Parâmetros Extended UNIQUAC
            AddUNIQUACInteractions(sys.ExtUNIQUAC);

            // Reações de dissociação no equilíbrio
            // Reação 1: H₂O ⇌ H⁺ + OH⁻
            sys.AddReaction(new Reaction("Kw", ReactionType.AcidBase, -14.000, +55835.0)
            {
                Stoich = { ["H+"] = +1, ["OH-"] = +1, ["H2O"] = -1 }
            });
            // Reação 2: CO₂(aq) + H₂O ⇌ H⁺ + HCO₃⁻
            sys.AddReaction(new Reaction("Ka1-CO2", ReactionType.AcidBase, -6.35, +9900.0)
            {
                Stoich = { ["H+"] = +1, ["HCO3-"] = +1, ["CO2(aq)"] = -1, ["H2O"] = -1 }
            });
            // Reação 3: HCO₃⁻ ⇌ H⁺ + CO₃²⁻
            sys.AddReaction(new Reaction("Ka2-HCO3", ReactionType.AcidBase, -10.33, +14900.0)
            {
                Stoich = { ["H+"] = +1, ["CO3-2"] = +1, ["HCO3-"] = -1 }
            });
            // Reação 4: CaCO₃(s) ⇌ Ca²⁺ + CO₃²⁻ (precipitação)
            sys.AddReaction(new Reaction("Ksp-CaCO3", ReactionType.Precipitation, -8.48, -11000.0)
            {
                Stoich = { ["CaCO3(s)"] = -1, ["Ca+2"] = +1, ["CO3-2"] = +1 }
            });
            // Reação 5: Ca²⁺ + HCO₃⁻ ⇌ CaHCO₃⁺ (complexação)
            sys.AddReaction(new Reaction("Kf-CaHCO3", ReactionType.Complexation, +1.26, -5000.0)
            {
                Stoich = { ["CaHCO3+"] = +1, ["Ca+2"] = -1, ["HCO3-"] = -1 }
            });
            // Reação 6: CO₂(g) ⇌ CO₂(aq) (dissolução — VLE)
            sys.AddReaction(new Reaction("KH-CO2", ReactionType.VLE, 0.0, 0.0)
            {
                Stoich = { ["CO2(g)"] = +1, ["CO2(aq)"] = -1 }
            });

            // The system is returned unsolved; the caller must call Solve to get an
            // EquilibriumResult.
            return sys;
        }

        // ════════════════════════════════════════════════════════════
        // Construtor: sistema acetato (buffer)
        // ════════════════════════════════════════════════════════════
        static EquilibriumSystem BuildAcetateSystem(
            ActivityModel model,
            double T, double P,
            double mHAc, double mNaOH)
        {
            // Buffer monofásico (apenas fase aquosa).
            var sys = new EquilibriumSystem
            {
                ActivityModel = model,
                Temperature = T,
                Pressure = P,
                Verbose = false
            };

            // Water again starts at 1000 / 18.015 mol, keeping the 1 kg basis used by the
            // carbonate builder.
            var h2o = new ChemSpecies("H2O", SpeciesType.Solvent, Phase.Aqueous, 0, 18.015, -237180)
            { Amount = 55.50929780738274 };

            var hp = new ChemSpecies("H+", SpeciesType.Cation, Phase.Aqueous, +1, 1.008, 0)
            { Amount = 1e-7 };

            var oh = new ChemSpecies("OH-", SpeciesType.Anion, Phase.Aqueous, -1, 17.008, -157300)
            { Amount = 1e-7 };

            var hac = new ChemSpecies("CH3COOH", SpeciesType.Neutral, Phase.Aqueous, 0, 60.052, -396610)
            { Amount = mHAc };

            // Acetate and Na⁺ both start at mNaOH, so the added cation and anion balance in charge
            // from the first step.
            var ac = new ChemSpecies("CH3COO-", SpeciesType.Anion, Phase.Aqueous, -1, 59.044, -369310)
            { Amount = mNaOH };

            var na = new ChemSpecies("Na+", SpeciesType.Cation, Phase.Aqueous, +1, 22.99, -261880)
            { Amount = mNaOH };

            SetUNIQUAC(h2o, 0.9200, 1.4000);
            SetUNIQUAC(hp, 0.1363, 0.0000000001);
            SetUNIQUAC(oh, 9.3973, 8.8290);
            SetUNIQUAC(hac, 2.2024, 2.0720);
            SetUNIQUAC(ac, 2.0000, 1.8500);
            SetUNIQUAC(na, 1.4034, 1.1990);

            // Only aqueous species are added: there is no solid or gas phase, and there are six
            // species.
            foreach (var sp in new[] { h2o, hp, oh, hac, ac, na })
                sys.AddSpecies(sp);

            // Parâmetros eNRTL — CH₃COOH/CH₃COO⁻ + Na⁺
            sys.ENRTL.SetTau("H2O", "H+", +8.0);    // tau(H2O,H+) = +8.0
            sys.ENRTL.SetTau("H+", "H2O", -4.0);    // tau(H+,H2O) = -4.0
            sys.ENRTL.SetTau("H2O", "OH-", +8.0);    // tau(H2O,OH-) = +8.0
            sys.ENRTL.SetTau("OH-", "H2O", -4.0);    // tau(OH-,H2O) = -4.0
            // Na⁺ appears only in this system's eNRTL table; the carbonate builder sets no Na⁺ τ.
            sys.ENRTL.SetTau("H2O", "Na+", +8.90);    // tau(H2O,Na+) = +8.9
            sys.ENRTL.SetTau("Na+", "H2O", -4.50);    // tau(Na+,H2O) = -4.5
            sys.ENRTL.SetTau("H2O", "CH3COO-", +7.20);    // tau(H2O,CH3COO-) = +7.2
            sys.ENRTL.SetTau("CH3COO-", "H2O", -3.60);    // tau(CH3COO-,H2O) = -3.6

            // Parâmetros Extended UNIQUAC
            var eu = sys.ExtUNIQUAC;
            // This table holds only the pairs this system needs, including the CH₃COO⁻ entries
            // that AddUNIQUACInteractions lacks.
            var p = eu.Interactions;
            p.Set("H2O", "H+", 923.7, -1.1945);
            p.Set("H2O", "OH-", 398.0, -0.71);
            p.Set("H2O", "Na+", 179.0, -0.6062);
            p.Set("H2O", "CH3COO-", 250.0, -0.45);
            p.Set("Na+", "OH-", 353.5, -0.4930);
            p.Set("Na+", "CH3COO-", 180.0, -0.30);
            p.Set("H+", "OH-", -1024.5, 0.5012);
            p.Set("H+", "CH3COO-", -80.0, 0.0);

            // Reação 1: H₂O ⇌ H⁺ + OH⁻
            sys.AddReaction(new Reaction("Kw", ReactionType.AcidBase, -14.000, +55835.0)
            {
                Stoich = { ["H+"] = +1, ["OH-"] = +1, ["H2O"] = -1 }
            });
            // Reação 2: CH₃COOH ⇌ CH₃COO⁻ + H⁺  (pKa = 4.756)
            sys.AddReaction(new Reaction("Ka-HAc", ReactionType.AcidBase, -4.756, -460.0)
            {
                Stoich = { ["H+"] = +1, ["CH3COO-"] = +1, ["CH3COOH"] = -1 }
            });

            // As with the carbonate builder, the system is returned unsolved, with only the Kw and
            // Ka-HAc reactions.
            return sys;
        }
    }
}
