/*
 * Exercises four electrolyte unit operations (ion exchange, neutralization, precipitation and
 * reverse osmosis) through the host. Run builds one flowsheet holding all four, with their feeds
 * and outlets, then appends test-specific steps. Ions builds a second flowsheet aimed at matching
 * ions by formula. Balance compares summed compound molar flows and total mass flow across chosen
 * streams. Editor tests drive WinForms editors left open by keepOpen, reach private controls by
 * reflection and close the forms in finally blocks with a separate host run.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using SkiaSharp;
using WELNOLIO.Host;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.ElectrolyteOps;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F013ElectrolyteOpsTests
    {
        /// <summary>The flowsheet of examples/013-….xml (softener, neutralization, gypsum, brackish RO), plus steps.</summary>
        static HostRun Run(string steps = "<Calculate/>", bool regenerant = true)
        {
            // Each unit's outlets use fromPort 0 for the main product and fromPort 1 for the
            // second stream (spent regenerant, sludge, concentrate). The regenerant flag decides
            // whether Brine is wired into the ion exchanger's second inlet.
            var xml = "<Host><Plugin>" + typeof(IonExchangeUnitOperation).Assembly.Location + "</Plugin>" +
                      "<Compounds>Water, Sodium ion, Chloride ion, Hydrogen ion, Hydroxide ion, Calcium ion, SO4-2</Compounds><PropertyPackage name='Ideal'/>" +
                      "<MaterialStream name='Hard' T='298.15' P='300000' massflow='5' composition='Water:1, Calcium ion:4.5e-5, SO4-2:2.7e-5, Sodium ion:3.6e-5, Chloride ion:5.4e-5'/>" +
                      "<MaterialStream name='Brine' T='298.15' P='300000' massflow='0.5' composition='Water:1, Sodium ion:0.018, Chloride ion:0.018'/>" +
                      "<MaterialStream name='Soft'/><MaterialStream name='Spent'/><UnitOperation name='IX' type='IonExchangeUnitOperation'>" +
                      "<Property name='Bed Volume' value='1.5'/><Property name='Resin Capacity' value='2'/></UnitOperation>" +
                      "<Connect from='Hard' to='IX'/>" + (regenerant ? "<Connect from='Brine' to='IX' toPort='1'/>" : "") +
                      "<Connect from='IX' to='Soft'/><Connect from='IX' to='Spent' fromPort='1'/>" +
                      "<MaterialStream name='Acid' T='298.15' P='200000' molarflow='10' composition='Water:0.9964, Hydrogen ion:0.0018, Chloride ion:0.0018'/>" +
                      "<MaterialStream name='Base' T='308.15' P='150000' molarflow='12' composition='Water:0.9964, Sodium ion:0.0018, Hydroxide ion:0.0018'/>" +
                      "<MaterialStream name='Neutral'/><UnitOperation name='NR' type='NeutralizationReactorUnitOperation'><Property name='Outlet Temperature' value='300'/></UnitOperation>" +
                      "<Connect from='Acid' to='NR'/><Connect from='Base' to='NR' toPort='1'/><Connect from='NR' to='Neutral'/>" +
                      "<MaterialStream name='CaBrine' T='298.15' P='101325' molarflow='10' composition='Water:0.9946, Calcium ion:0.0018, Chloride ion:0.0036'/>" +
                      "<MaterialStream name='Sulfate' T='298.15' P='101325' molarflow='10' composition='Water:0.9946, Sodium ion:0.0036, SO4-2:0.0018'/>" +
                      "<MaterialStream name='Clear'/><MaterialStream name='Sludge'/><UnitOperation name='PR' type='PrecipitationReactorUnitOperation'/>" +
                      "<Connect from='CaBrine' to='PR'/><Connect from='Sulfate' to='PR' toPort='1'/><Connect from='PR' to='Clear'/><Connect from='PR' to='Sludge' fromPort='1'/>" +
                      "<MaterialStream name='Feed' T='298.15' P='1600000' massflow='1' composition='Water:0.9982, Sodium ion:0.0009, Chloride ion:0.0009'/>" +
                      "<MaterialStream name='Perm'/><MaterialStream name='Conc'/><UnitOperation name='RO' type='ReverseOsmosisUnitOperation'/>" +
                      "<Connect from='Feed' to='RO'/><Connect from='RO' to='Perm'/><Connect from='RO' to='Conc' fromPort='1'/>" + steps + "</Host>";
            return Program.Run(xml, Path.GetTempPath(), new StringWriter());
        }

        static T U<T>(HostRun r, string n) => (T)r.Flowsheet.SimulationObjects[n];
        static MaterialStream S(HostRun r, string n) => (MaterialStream)r.Flowsheet.SimulationObjects[n];
        /// <summary>
        /// Molar flow of one compound in the first phase of the named stream.
        /// </summary>
        static double N(HostRun r, string s, string c) => S(r, s).Phases[0].Compounds[c].MolarFlow.Value;
        /// <summary>
        /// Mirrors Run's compound list; Balance looks up every name here, so it only suits streams
        /// from Run's flowsheet.
        /// </summary>
        static readonly string[] Compounds = { "Water", "Sodium ion", "Chloride ion", "Hydrogen ion", "Hydroxide ion", "Calcium ion", "SO4-2" };

        static void Balance(HostRun r, string[] ins, string[] outs)
        {
            // Each compound must balance to 9 decimals, then the total mass flow is checked as
            // well.
            foreach (var c in Compounds) Assert.Equal(ins.Sum(s => N(r, s, c)), outs.Sum(s => N(r, s, c)), 9);
            Assert.Equal(ins.Sum(s => S(r, s).GetMassFlow()), outs.Sum(s => S(r, s).GetMassFlow()), 9);
        }

        [Fact]
        public void IonExchangeTreatsTheFeedAndSendsWhatItTakesToTheSpentRegenerant()
        {
            var r = Run();
            F004LifeCycleAssessmentTests.Errors(0, r);
            var ix = U<IonExchangeUnitOperation>(r, "IX");
            var res = ix.Results;
            // Hardness as CaCO3 from the feed's calcium per litre; the fresh bed softens it completely.
            Assert.Equal(100 * N(r, "Hard", "Calcium ion") / S(r, "Hard").GetVolumetricFlow(), res.FeedTotalHardness, 6);
            Assert.Equal(0, res.EffluentTotalHardness);
            Assert.Equal(0, N(r, "Soft", "Calcium ion"));
            // The spent regenerant is the brine plus what the resin took: every compound balances.
            Balance(r, new[] { "Hard", "Brine" }, new[] { "Soft", "Spent" });
            // Breakthrough: capacity (meq/L) over the feed load, times the selectivity-weighted share.
            double load = res.IonResults.Sum(i => i.FeedConcentration);
            double share = res.IonResults.Sum(i => i.SolutionEquivFraction * ix.Config.GetSelectivity(S(r, "Hard").Phases[0].Compounds[i.IonName].ConstantProperties.Formula));
            // 2000 is the Resin Capacity of 2 set in the flowsheet, times 1000.
            Assert.Equal(2000 / load * share, res.BedVolumesToBreakthrough, 6);
            // The saturation fraction must land between 5 % and 100 %.
            Assert.InRange(res.ResinSaturationFraction, 0.05, 1);

            // A small bed in counter-current stages takes part of the ions; without a regenerant inlet the
            // spent stream is 10 % of the feed plus what was taken.
            r = Run("<Property object='IX' name='Operation Mode' value='1'/><Property object='IX' name='Bed Volume' value='0.004'/><Calculate/>", false);
            F004LifeCycleAssessmentTests.Errors(0, r);
            res = U<IonExchangeUnitOperation>(r, "IX").Results;
            // Removal is only partial: effluent hardness stays at least 1 above zero and at least
            // 1 below the feed's.
            Assert.InRange(res.EffluentTotalHardness, 1, res.FeedTotalHardness - 1);
            double caFeed = N(r, "Hard", "Calcium ion"), caSoft = N(r, "Soft", "Calcium ion");
            // Spent calcium is 10 % of the feed's calcium plus the calcium removed from the
            // softened stream, checked to 12 decimals.
            Assert.Equal(0.1 * caFeed + caFeed - caSoft, N(r, "Spent", "Calcium ion"), 12);
            Assert.Equal(0.1 * N(r, "Hard", "Water"), N(r, "Spent", "Water"), 9);
        }

        [Fact]
        public void NeutralizationGivesPHReagentDemandAndTheMixedOutlet()
        {
            var r = Run();
            F004LifeCycleAssessmentTests.Errors(0, r);
            var res = U<NeutralizationReactorUnitOperation>(r, "NR").Results;
            var o = S(r, "Neutral");
            // Acid and base must balance exactly into the single outlet.
            Balance(r, new[] { "Acid", "Base" }, new[] { "Neutral" });
            Assert.Equal(300, o.GetTemperature(), 9);
            // The outlet takes 150000, the lower of the two inlet pressures (acid 200000, base
            // 150000).
            Assert.Equal(150000, o.GetPressure());
            // Excess base: Na over Cl per litre of the mixed water is the acid still needed (meq/L).
            double litres = S(r, "Acid").GetMassFlow() + S(r, "Base").GetMassFlow();
            // Base gives 12 × 0.0018 = 0.0216 mol hydroxide against 10 × 0.0018 = 0.018 mol acid,
            // leaving 0.0036. Over roughly 0.396 kg that is about 9.1 meq/L.
            Assert.Equal((12 - 10) * 0.0018 / litres * 1000, res.NetChargeExcess, 6);
            // pH = pKw(300 K, 13.93) - pOH.
            Assert.Equal(13.93 + Math.Log10(res.NetChargeExcess / 1000), res.EstimatedPH, 2);
            // Duty to bring the mixed feeds (303.6 K) to 300 K: the outlet's enthalpy against the inlets'.
            double hIn = S(r, "Acid").GetMassFlow() * S(r, "Acid").GetMassEnthalpy() + S(r, "Base").GetMassFlow() * S(r, "Base").GetMassEnthalpy();
            // Outlet enthalpy flow minus inlet enthalpy flow equals the duty divided by 1000.
            Assert.Equal(litres * o.GetMassEnthalpy() - hIn, res.HeatDuty / 1000, 3);
            // The duty is negative because the mix is cooled to 300 K.
            Assert.InRange(res.HeatDuty, -7000, -6000);

            // Acid in excess gives an acidic outlet; adiabatic mode flashes the outlet at the inlets' enthalpy.
            r = Run("<Property object='Acid' name='Molar Flow' value='16'/><Property object='NR' name='Thermal Mode' value='2'/><Calculate/>");
            res = U<NeutralizationReactorUnitOperation>(r, "NR").Results;
            Assert.True(res.NetChargeExcess < 0);
            Assert.Equal(-Math.Log10(-res.NetChargeExcess / 1000), res.EstimatedPH, 3);
            // With no duty, the outlet lies between the acid's 298.15 K and the base's 308.15 K.
            Assert.InRange(S(r, "Neutral").GetTemperature(), 302, 304);
        }

        [Fact]
        public void PrecipitationSettlesGypsumAndClarifiesTheLiquidToKsp()
        {
            // Activity coefficient model 0, so the 4.93e-5 product below applies to plain
            // molarities.
            var r = Run("<Property object='PR' name='Activity Coefficient Model' value='0'/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            var res = U<PrecipitationReactorUnitOperation>(r, "PR").Results;
            // Single requires exactly one salt flagged as precipitating.
            var gypsum = res.PrecipitateResults.Single(p => p.Precipitates);
            Assert.Equal("CaSO4", gypsum.Formula);
            Assert.True(gypsum.Precipitates && gypsum.SupersaturationRatio > 1);
            // The sludge carries the precipitated calcium and sulfate, one of each per CaSO4.
            Assert.Equal(gypsum.PrecipitatedMoles, N(r, "Sludge", "Calcium ion"), 12);
            Assert.Equal(gypsum.PrecipitatedMoles, N(r, "Sludge", "SO4-2"), 12);
            // 40.078 + 96.063 = 136.141 g per mole of CaSO4, divided by 1000 for kilograms.
            Assert.Equal(gypsum.PrecipitatedMoles * (40.078 + 96.063) / 1000, res.OutletSolidMassFlow, 12);
            Balance(r, new[] { "CaBrine", "Sulfate" }, new[] { "Clear", "Sludge" });
            // The clarified liquid is saturated: [Ca][SO4] = Ksp(25 °C) per litre of the mixed water.
            double litres = S(r, "CaBrine").GetMassFlow() + S(r, "Sulfate").GetMassFlow();
            // The calcium and sulfate molarities left in the clear liquid multiply to Ksp, to 9
            // decimals.
            Assert.Equal(4.93e-5, N(r, "Clear", "Calcium ion") / litres * N(r, "Clear", "SO4-2") / litres, 9);
            Assert.Equal(7.0, res.EstimatedPH, 2);
        }

        /// <summary>Gypsum brines into a precipitation reactor and a carbonate water into an ion exchanger, "Carbonate ion" listed before "Calcium ion".</summary>
        static HostRun Ions(string steps, string calciumBrine = "Water:0.9919, Calcium ion:0.0027, Chloride ion:0.0054") => Program.Run("<Host><Plugin>" + typeof(IonExchangeUnitOperation).Assembly.Location + "</Plugin>" +
            "<Compounds>Water, Carbonate ion, Calcium ion, Chloride ion, Sodium ion, SO4-2, Calcium carbonate</Compounds><PropertyPackage name='Ideal'/>" +
            "<MaterialStream name='CaB' T='298.15' P='150000' molarflow='12' composition='" + calciumBrine + "'/>" +
            "<MaterialStream name='SB' T='298.15' P='120000' molarflow='8' composition='Water:0.99325, Sodium ion:0.0045, SO4-2:0.00225'/>" +
            "<MaterialStream name='C'/><MaterialStream name='Sl'/><UnitOperation name='PR' type='PrecipitationReactorUnitOperation'/>" +
            "<Connect from='CaB' to='PR'/><Connect from='SB' to='PR' toPort='1'/><Connect from='PR' to='C'/><Connect from='PR' to='Sl' fromPort='1'/>" +
            "<MaterialStream name='Cw' T='298.15' P='150000' molarflow='10' composition='Water:0.997, Sodium ion:0.002, Chloride ion:0.0005, Carbonate ion:0.00075'/>" +
            "<MaterialStream name='Sw'/><UnitOperation name='IX' type='IonExchangeUnitOperation'/><Connect from='Cw' to='IX'/><Connect from='IX' to='Sw'/>" +
            steps + "</Host>", Path.GetTempPath(), new StringWriter());

        [Fact]
        public void IonsAreMatchedByFormulaNotByNameFragments()
        {
            // The precipitation reactor here gets the default calcium brine with no carbonate.
            var r = Ions("<Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            // Gypsum takes calcium (not the carbonate listed first) and sulfate, one of each.
            var gypsum = U<PrecipitationReactorUnitOperation>(r, "PR").Results.PrecipitateResults.Single(p => p.Precipitates);
            Assert.Equal("CaSO4", gypsum.Formula);
            Assert.Equal(gypsum.PrecipitatedMoles, N(r, "Sl", "Calcium ion"), 12);
            Assert.Equal(gypsum.PrecipitatedMoles, N(r, "Sl", "SO4-2"), 12);
            // Carbonate listed first must not be mistaken for calcium by a name match.
            Assert.Equal(0, N(r, "Sl", "Carbonate ion"));
            // Carbonate is no hardness, and Na+, Cl- and CO3-2 each take their own selectivity (1.0), not H+'s or Ca's.
            var ix = U<IonExchangeUnitOperation>(r, "IX").Results;
            Assert.Equal(0, ix.FeedTotalHardness);
            // With every selectivity 1.0, breakthrough depends only on capacity over the summed
            // feed concentrations.
            Assert.Equal(1800 / ix.IonResults.Sum(i => i.FeedConcentration), ix.BedVolumesToBreakthrough, 9);
        }

        [Fact]
        public void SaltsSharingCalciumEachReportTheCalciumTheyTook()
        {
            // Adding carbonate to the calcium brine lets calcite form alongside gypsum.
            var r = Ions("<Calculate/>", "Water:0.9924, Calcium ion:0.0027, Chloride ion:0.0044, Carbonate ion:0.0005");
            F004LifeCycleAssessmentTests.Errors(0, r);
            var res = U<PrecipitationReactorUnitOperation>(r, "PR").Results;
            // Calcite and gypsum both form: each reports only its own share of the calcium, as the solid holds it.
            Assert.Equal(N(r, "Sl", "Carbonate ion"), res.PrecipitateResults.Single(p => p.Formula == "CaCO3").PrecipitatedMoles, 12);
            Assert.Equal(N(r, "Sl", "SO4-2"), res.PrecipitateResults.Single(p => p.Formula == "CaSO4").PrecipitatedMoles, 12);
            // Reported solid mass flow equals the sludge stream's mass flow.
            Assert.Equal(S(r, "Sl").GetMassFlow(), res.OutletSolidMassFlow, 9);
        }

        [Fact]
        public void PrecipitationFormsOnlyTheListedSolids()
        {
            // Adding Calcium carbonate restricts the candidate solids. Gypsum is then not
            // considered, and with no carbonate in the brine nothing forms.
            var r = Ions("<Invoke object='PR' path='Config.SolidCompoundNames' method='Add'><Arg>Calcium carbonate</Arg></Invoke><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.Equal("CaCO3", U<PrecipitationReactorUnitOperation>(r, "PR").Results.PrecipitateResults.Single().Formula);
            Assert.Equal(0, S(r, "Sl").GetMolarFlow());
        }

        [Fact]
        public void PrecipitationWritesAnEmptySolidOutletWhenNothingPrecipitates()
        {
            // At a sulfate brine flow of 0.01, nothing precipitates.
            var r = Ions("<Property object='SB' name='Molar Flow' value='0.01'/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.Equal(0, S(r, "Sl").GetMolarFlow());
            Assert.Equal(S(r, "C").GetTemperature(), S(r, "Sl").GetTemperature());
            // Even an empty sludge stream takes the clear liquid's temperature and 120000, the
            // lower inlet pressure.
            Assert.Equal(120000, S(r, "Sl").GetPressure());
        }

        [Fact]
        public void NeutralizationOffersAsManyFeedPortsAsItsNumberOfInlets()
        {
            // N4 gets four inlets through its editor and N3 three through a property. Wiring W to
            // port 3 (the fourth, zero-based) must then succeed without errors.
            var r = Run("<UnitOperation name='N4' type='NeutralizationReactorUnitOperation'/><UnitOperation name='N3' type='NeutralizationReactorUnitOperation'>" +
                        "<Property name='Number of Inlets' value='3'/></UnitOperation><Editor object='N4' keepOpen='true'/><EditorInput control='tabControl1' value='Parameters'/>" +
                        "<EditorInput control='gridInput' row='Number of Inlets' value='4'/><CloseEditors/><MaterialStream name='W' T='298.15' P='200000' molarflow='1' composition='Water:1'/><Connect from='W' to='N4' toPort='3'/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.Equal(4, U<NeutralizationReactorUnitOperation>(r, "N4").GraphicObject.InputConnectors.Count);
            Assert.Equal(3, U<NeutralizationReactorUnitOperation>(r, "N3").GraphicObject.InputConnectors.Count);
        }

        [Fact]
        public void ListedOutputsReadTheirValuesAndYesNoInputsTakeText()
        {
            // Thermal mode 2 is adiabatic.
            var r = Run("<Property object='NR' name='Thermal Mode' value='2'/><Calculate/>");
            var metric = new Metric();
            var nr = U<NeutralizationReactorUnitOperation>(r, "NR");
            var pr = U<PrecipitationReactorUnitOperation>(r, "PR");
            foreach (var u in new UnitOperations.UnitOperations.UnitOpBaseClass[] { nr, pr })
                foreach (var p in u.GetProperties(Interfaces.Enums.PropertyType.RO)) Assert.NotNull(u.GetPropertyValue(p, metric));
            // Adiabatic: the outlet is not at the set 300 K.
            Assert.Equal(S(r, "Neutral").GetTemperature() - 273.15, (double)nr.GetPropertyValue("Outlet Temperature", metric), 1);
            // 1.5 bar is the base's 150000 Pa inlet pressure.
            Assert.Equal(1.5, (double)nr.GetPropertyValue("Outlet Pressure", metric), 9);
            // Solid mass flow is reported per hour, i.e. kg/s × 3600.
            Assert.Equal(S(r, "Sludge").GetMassFlow() * 3600, (double)pr.GetPropertyValue("Solid Mass Flow", metric), 9);
            // Yes/no inputs accept the text "false".
            Assert.True(nr.SetPropertyValue("Use Inlet Pressure", "false", metric) && pr.SetPropertyValue("Use Inlet Temperature", "false", metric));
            Assert.False(nr.Config.UseInletPressure || pr.Config.UseInletTemperature);
        }

        [Fact]
        public void ReverseOsmosisSplitsTheFeedInEachPressureMode()
        {
            // Both pressure specs run with the same 2e6 feed pressure and a 0.9 sodium rejection.
            foreach (var spec in new[] { "FixedTransmembrane", "FixedFeedPressure" })
            {
                var r = Run("<Set object='RO' path='Config.PressureSpec' value='" + spec + "'/><Set object='RO' path='Config.FeedPressure' value='2000000'/>" +
                            "<Invoke object='RO' path='Config.SpecificRejections' method='Add'><Arg>Sodium ion</Arg><Arg>0.9</Arg></Invoke><Calculate/>");
                F004LifeCycleAssessmentTests.Errors(0, r);
                var res = U<ReverseOsmosisUnitOperation>(r, "RO").Results;
                Balance(r, new[] { "Feed" }, new[] { "Perm", "Conc" });
                // Fixed feed pressure gives a transmembrane pressure of 2000000 − 101325 = 1898675
                // Pa; otherwise it is 1.5e6.
                double tmp = spec == "FixedFeedPressure" ? 2000000 - 101325 : 1.5e6;
                Assert.Equal(101325, S(r, "Perm").GetPressure());
                // In the fixed-TMP case the concentrate sits at 101325 + 750000 = 851325 Pa.
                Assert.Equal(spec == "FixedFeedPressure" ? 2000000 : 101325 + tmp / 2, S(r, "Conc").GetPressure(), 6);
                // Van't Hoff feed osmotic pressure; net driving pressure on the polarized (x1.1) feed.
                double vdot = S(r, "Feed").GetVolumetricFlow(), ions = N(r, "Feed", "Sodium ion") + N(r, "Feed", "Chloride ion");
                // π = RT × ion moles per m3 of feed.
                Assert.Equal(8.314 * 298.15 * ions / vdot, res.FeedOsmoticPressure, 3);
                Assert.Equal(tmp - 1.1 * res.FeedOsmoticPressure + res.PermeateOsmoticPressure, res.NetDrivingPressure, 3);
                // Recovery is the permeate's share of the feed volume: the water passes, each ion at 1 - R.
                Assert.Equal(res.PermeateFlow / vdot, res.Recovery, 12);
                Assert.Equal(res.Recovery * N(r, "Feed", "Water"), N(r, "Perm", "Water"), 9);
                // With R = 0.9, sodium passes at 0.1 of its share of the recovered flow; chloride
                // passes at 0.01.
                Assert.Equal(0.1 * res.Recovery * N(r, "Feed", "Sodium ion"), N(r, "Perm", "Sodium ion"), 12);
                Assert.Equal(0.01 * res.Recovery * N(r, "Feed", "Chloride ion"), N(r, "Perm", "Chloride ion"), 12);
                // Sodium and chloride flows are equal, so salt passage is the mean of 0.1 and
                // 0.01, i.e. 0.055.
                Assert.Equal(0.055, res.SaltPassage, 9);
                // Energy is the feed volumetric flow times the transmembrane pressure.
                Assert.Equal(vdot * tmp, res.EnergyConsumption, 6);
            }
        }

        [Fact]
        public void EditorsOpenConnectFeedRowsAndTheirEditsChangeTheResults()
        {
            // The unit's name is appended to this prefix to give each editor's PNG path.
            var png = Path.Combine(Path.GetTempPath(), "f013-");
            // Builds the steps that open a unit's editor with a PNG, switch to Parameters, set one
            // grid row and close.
            string Edit(string unit, string row, string value) =>
                "<Editor object='" + unit + "' png='" + png + unit + ".png' keepOpen='true'/><EditorInput control='tabControl1' value='Parameters'/>" +
                "<EditorInput control='gridInput' row='" + row + "' value='" + value + "'/><CloseEditors/>";
            // The regenerant is chosen in the editor's second feed row (inlet 1).
            var r = Run("<Calculate/><Editor object='IX' keepOpen='true'/><EditorInput control='gridFeeds' row='1' column='2' value='Brine'/><CloseEditors/>" +
                        Edit("IX", "Bed Volume", "0.00001") + Edit("NR", "Outlet Temperature", "310") +
                        Edit("PR", "Activity Coefficient Model", "Ideal") + Edit("RO", "Membrane Area", "50") + "<Calculate/>", false);
            F004LifeCycleAssessmentTests.Errors(0, r);
            foreach (var u in new[] { "IX", "NR", "PR", "RO" }) Assert.True(new FileInfo(png + u + ".png").Length > 1000);
            // Spent sodium minus the sodium taken from the feed equals the brine's sodium, which
            // proves Brine was connected.
            Assert.Equal(N(r, "Brine", "Sodium ion"), N(r, "Spent", "Sodium ion") - (N(r, "Hard", "Sodium ion") - N(r, "Soft", "Sodium ion")), 12);
            Assert.True(U<IonExchangeUnitOperation>(r, "IX").Results.EffluentTotalHardness > 100);
            Assert.Equal(310, S(r, "Neutral").GetTemperature(), 9);
            // Raising the set outlet temperature to 310 K turns the duty positive.
            Assert.True(U<NeutralizationReactorUnitOperation>(r, "NR").Results.HeatDuty > 0);
            Assert.Equal(ActivityCoefficientModel.Ideal, U<PrecipitationReactorUnitOperation>(r, "PR").Config.ActivityModel);
            Assert.Equal(0.0155, U<PrecipitationReactorUnitOperation>(r, "PR").Results.PrecipitateResults[0].PrecipitatedMoles, 4);
            Assert.Equal(0.215, U<ReverseOsmosisUnitOperation>(r, "RO").Results.Recovery, 3);
        }

        [Theory]
        [InlineData("PR", "Use Inlet Temperature", "No")]
        [InlineData("RO", "Pressure Spec", "Fixed Feed Pressure")]
        [InlineData("IX", "Operation Mode", "Staged Countercurrent")]
        [InlineData("NR", "Use Inlet Pressure", "No")]
        public void AComboPickedInAnEditorRebuildsItsParameterRows(string unit, string row, string value)
        {
            // The user picks the other item, then moves to another row, which commits the pick.
            Run("<Editor object='" + unit + "' keepOpen='true'/><EditorInput control='tabControl1' value='Parameters'/>");
            try
            {
                // Takes the most recently opened editor form.
                var form = Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name.StartsWith("FormEditor"));
                var grid = (DataGridView)form.GetType().GetField("gridInput", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                // Finds the row by its label in column 0 each time, because picking a combo item
                // rebuilds the rows.
                DataGridViewCell Cell() => grid.Rows.Cast<DataGridViewRow>().First(x => (string)x.Cells[0].Value == row).Cells[1];
                grid.CurrentCell = Cell();
                // BeginEdit creates the combo box that EditingControl returns.
                grid.BeginEdit(false);
                ((ComboBox)grid.EditingControl).SelectedItem = value;
                // Moving to row 1, or row 0 if already on row 0, commits the pick.
                grid.CurrentCell = grid.Rows[grid.CurrentCell.RowIndex == 0 ? 1 : 0].Cells[1];
                // Processes pending messages so the commit and rebuild take place before the
                // check.
                Application.DoEvents();
                Assert.Equal(value, Cell().Value);
            }
            finally { Program.Run("<Host><CloseEditors/></Host>", Path.GetTempPath(), new StringWriter()); }
        }

        [Fact]
        public void WithoutSelectivitiesEachIonTakesOneAndATypedRowStartsTheTable()
        {
            var r = Run("<Editor object='IX' keepOpen='true'/>");
            try
            {
                var ix = U<IonExchangeUnitOperation>(r, "IX");
                // With the table cleared, each ion falls back to a selectivity of 1.0.
                ix.Config.SelectivityCoefficients = null;
                ix.Calculate();
                Assert.Equal(1.0, ix.Config.GetSelectivity("Ca+2"));
                var form = Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name.StartsWith("FormEditor"));
                var grid = (DataGridView)form.GetType().GetField("gridSelectivity", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                // Typing a "Ca" row in the selectivity grid restarts the table in the
                // configuration, and it then answers for "Ca+2".
                var row = grid.Rows[grid.Rows.Add()];
                row.Cells[0].Value = "Ca";
                row.Cells[1].Value = "2.2";
                Assert.Equal(2.2, ix.Config.GetSelectivity("Ca+2"));
            }
            finally { Program.Run("<Host><CloseEditors/></Host>", Path.GetTempPath(), new StringWriter()); }
        }

        [Fact]
        public void PropertiesReadAndWriteInTheUnitSystem()
        {
            var r = Run();
            var metric = new Metric();
            var ix = U<IonExchangeUnitOperation>(r, "IX");
            // 4.7 stages is stored as 4.
            Assert.True(ix.SetPropertyValue("Number of Stages", 4.7, metric));
            Assert.Equal(4, ix.Config.NumberOfStages);
            Assert.Equal(ix.Results.BedVolumesToBreakthrough, ix.GetPropertyValue("Bed Volumes to Breakthrough", metric));
            // Effluent molar flow in metric is the stored value times 3.6.
            Assert.Equal(ix.Results.EffluentMolarFlow * 3.6, (double)ix.GetPropertyValue("Effluent Molar Flow", metric), 9);
            var nr = U<NeutralizationReactorUnitOperation>(r, "NR");
            Assert.True(nr.SetPropertyValue("Outlet Temperature", 40.0, metric));
            Assert.Equal(313.15, nr.Config.OutletTemperature, 9);
            // Heat duty in SI is reported in kW, the watt value divided by 1000.
            Assert.Equal(nr.Results.HeatDuty / 1000, (double)nr.GetPropertyValue("Heat Duty", new SI()), 9);
            Assert.Equal("kW", nr.GetPropertyUnit("Heat Duty", new SI()));
            var pr = U<PrecipitationReactorUnitOperation>(r, "PR");
            Assert.True(pr.SetPropertyValue("Activity Coefficient Model", 1, metric));
            Assert.Equal(ActivityCoefficientModel.DebyeHuckel, pr.Config.ActivityModel);
            Assert.Equal(pr.Results.IonicStrength, pr.GetPropertyValue("Ionic Strength", metric));
            var ro = U<ReverseOsmosisUnitOperation>(r, "RO");
            // 20 bar of TMP is 2e6 Pa, and spec index 1 is fixed feed pressure.
            Assert.True(ro.SetPropertyValue("TMP", 20.0, metric) && ro.SetPropertyValue("Pressure Spec", 1, metric));
            Assert.Equal(2e6, ro.Config.TransmembranePressure, 6);
            Assert.Equal(ROPressureSpec.FixedFeedPressure, ro.Config.PressureSpec);
            Assert.Equal(ro.Results.EnergyConsumption / 1000, (double)ro.GetPropertyValue("Energy Consumption", new SI()), 9);
            Assert.Equal(1.26, (double)ro.GetPropertyValue("Water Permeability", metric), 9);
            Assert.Equal("bar", ro.GetPropertyUnit("Feed Osmotic Pressure", metric));
        }

        [Fact]
        public void SaveRefusesAndSerializedConfigurationsLoadThroughTheHost()
        {
            // Each unit gets a non-default setting so the loaded copy can be told apart from
            // defaults.
            var r = Run("<Set object='IX' path='Config.OperationMode' value='StagedCountercurrent'/>" +
                        "<Invoke object='IX' path='Config.SelectivityCoefficients' method='Remove'><Arg>h</Arg></Invoke>" +
                        "<Set object='NR' path='Config.ThermalMode' value='Adiabatic'/>" +
                        "<Invoke object='PR' path='Config.SolidCompoundNames' method='Add'><Arg>Gypsum</Arg></Invoke>" +
                        "<Set object='RO' path='Config.PressureSpec' value='FixedFeedPressure'/>" +
                        "<Invoke object='RO' path='Config.SpecificRejections' method='Add'><Arg>Sodium ion</Arg><Arg>0.9</Arg></Invoke><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            var units = new[] { "IX", "NR", "PR", "RO" };
            var load = "";
            // Every unit refuses SaveData and CloneXML, yet its serialized configuration is
            // written to a file and queued as a Load step.
            foreach (var u in units)
            {
                var uo = U<UnitOperations.UnitOperations.UnitOpBaseClass>(r, u);
                Assert.Contains("higher level WELNOLIO Patreon subscription", Assert.Throws<Exception>(() => uo.SaveData()).Message);
                Assert.Throws<Exception>(() => uo.CloneXML());
                var file = Path.Combine(Path.GetTempPath(), "f013-" + u + ".xml");
                new XElement("Data", WELNOLIO.XMLSerializer.XMLSerializer.Serialize(uo)).Save(file);
                load += "<Load object='" + u + "' file='" + file + "'/>";
            }
            // A fresh flowsheet loads all four files and recalculates.
            var l = Run(load + "<Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, l);
            Assert.Equal(IXOperationMode.StagedCountercurrent, U<IonExchangeUnitOperation>(l, "IX").Config.OperationMode);
            Assert.Equal(14, U<IonExchangeUnitOperation>(l, "IX").Config.SelectivityCoefficients.Count);
            Assert.Equal(NeutralizationThermalMode.Adiabatic, U<NeutralizationReactorUnitOperation>(l, "NR").Config.ThermalMode);
            Assert.Equal(new[] { "Gypsum" }, U<PrecipitationReactorUnitOperation>(l, "PR").Config.SolidCompoundNames);
            Assert.Equal(0.9, U<ReverseOsmosisUnitOperation>(l, "RO").Config.SpecificRejections["Sodium ion"]);
            // The loaded flowsheet reproduces each product stream's molar flow to 9 decimals.
            foreach (var s in new[] { "Soft", "Neutral", "Clear", "Perm" })
                Assert.Equal(S(r, s).GetMolarFlow(), S(l, s).GetMolarFlow(), 9);
            var clone = (ReverseOsmosisUnitOperation)U<ReverseOsmosisUnitOperation>(r, "RO").CloneJSON();
            Assert.Equal(ROPressureSpec.FixedFeedPressure, clone.Config.PressureSpec);
            // The JSON clone keeps the configuration but carries no results.
            Assert.Null(clone.Results);
        }

        [Fact]
        public void IconsDrawInEachModeAndGiveImages()
        {
            var r = Run("");
            foreach (var u in new[] { "IX", "NR", "PR", "RO" })
            {
                var uo = U<UnitOperations.UnitOperations.UnitOpBaseClass>(r, u);
                var go = uo.GraphicObject;
                using (var surface = SKSurface.Create(new SKImageInfo(go.Width, go.Height)))
                {
                    surface.Canvas.Clear(SKColors.White);
                    // Shifts the canvas by the graphic object's position so it draws onto the
                    // surface.
                    surface.Canvas.Translate(-go.X, -go.Y);
                    // All three modes draw onto one canvas with no clearing in between.
                    foreach (var mode in new[] { 2, 1, 0 }) { go.DrawMode = mode; ((Interfaces.IExternalUnitOperation)uo).Draw(surface.Canvas); }
                    using (var bmp = SKBitmap.FromImage(surface.Snapshot()))
                        Assert.Contains(bmp.Pixels, p => p.Red < 128);
                }
                Assert.Equal(64, ((System.Drawing.Bitmap)uo.GetIconBitmap()).Width);
                Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, uo.GetIconBitmapBytes().Take(4));
            }
        }
    }
}
