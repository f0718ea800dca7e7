/*
 * Checks the fired-heater unit operation by running whole Host flowsheets written as XML. A 150
 * bar water feed and a natural-gas fuel enter the heater, a heated outlet and a flue stream leave
 * it, and each test adds its own properties and steps. Run assembles and executes that XML in the
 * temp folder, and Fh and S fetch the heater and the streams by name from the finished flowsheet.
 * Tests cover the OutletTemperature, Duty and FuelFlowRate modes and their balances, convection
 * rows, draft, a geometry error, unit conversion, saving and loading, drawing and the editor.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SkiaSharp;
using WELNOLIO.Host;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.FiredHeater.Enums;
using WELNOLIO.UnitOperations.FiredHeater.Models;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F021FiredHeaterTests
    {
        /// <summary>Natural gas fires the heater that heats water at 150 bar, as in examples/021-….xml, plus steps.</summary>
        static HostRun Run(string props, string steps = "<Calculate/>")
        {
            // The Plugin element loads the assembly holding FiredHeaterUnitOperation so its type
            // name resolves. Ports 0 carry the process side (In to Out) and ports 1 the combustion
            // side (Fuel to Flue).
            var xml = "<Host><Plugin>" + typeof(FiredHeaterUnitOperation).Assembly.Location + "</Plugin>" +
                      "<Compounds>Water, Methane, Ethane, Nitrogen, Carbon dioxide, Hydrogen sulfide, Oxygen, Sulfur dioxide, Argon</Compounds>" +
                      "<PropertyPackage name='Ideal'/>" +
                      "<MaterialStream name='In' T='473.15' P='15000000' massflow='20' composition='Water:1'/>" +
                      "<MaterialStream name='Fuel' T='300' P='300000' molarflow='15' composition='Methane:0.92, Ethane:0.05, Carbon dioxide:0.02, Hydrogen sulfide:0.01'/>" +
                      "<MaterialStream name='Out'/><MaterialStream name='Flue'/>" +
                      "<UnitOperation name='FHT' type='FiredHeaterUnitOperation'>" + props + "</UnitOperation>" +
                      "<Connect from='In' to='FHT' toPort='0'/><Connect from='Fuel' to='FHT' toPort='1'/>" +
                      "<Connect from='FHT' to='Out' fromPort='0'/><Connect from='FHT' to='Flue' fromPort='1'/>" + steps + "</Host>";
            // The temp folder serves as the run's directory, and the run's text output goes to a
            // StringWriter that is never read.
            return Program.Run(xml, Path.GetTempPath(), new StringWriter());
        }

        /// <summary>
        /// Sets 48 convection tubes of 3 m effective length; without this the default 10 m tubes
        /// fail the duct check, as the geometry-error test shows.
        /// </summary>
        const string Geometry = "<Property name='Convection Tube Effective Length' value='3'/><Property name='Convection Number of Tubes' value='48'/>" +
                                "<Property name='Convection Fin Type' value='SolidFin'/>";

        /// <summary>
        /// Mode only adds the mode property, so the caller appends the matching spec, such as the
        /// outlet temperature or the duty.
        /// </summary>
        static string Mode(string mode) => Geometry + "<Property name='Specification Mode' value='" + mode + "'/>";

        static FiredHeaterUnitOperation Fh(HostRun r) => (FiredHeaterUnitOperation)r.Flowsheet.SimulationObjects["FHT"];
        static MaterialStream S(HostRun r, string n) => (MaterialStream)r.Flowsheet.SimulationObjects[n];

        [Fact]
        public void CalculatesEachSpecModeFromTheFeedsAndGeometry()
        {
            // The outlet temperature spec is 573.15 K on 20 kg/s of water.
            var r = Run(Mode("OutletTemperature") + "<Property name='Specified Outlet Temperature' value='573.15'/>");
            // Errors checks how many errors the run reported, here none.
            F004LifeCycleAssessmentTests.Errors(0, r);
            var res = Fh(r).Results;
            // The sections absorb about the duty the outlet spec asks for; the outlet stream carries the inlet's flow and water.
            Assert.InRange(S(r, "Out").GetTemperature(), 578, 582);
            Assert.Equal(20, S(r, "Out").GetMassFlow(), 9);
            Assert.Equal(1, S(r, "Out").Phases[0].Compounds["Water"].MoleFraction.Value, 9);
            // TotalDutyAbsorbed over 1000 gives kW, which must equal 20 kg/s times the rise in
            // mass enthalpy.
            Assert.Equal(res.TotalDutyAbsorbed / 1000, 20 * (S(r, "Out").GetMassEnthalpy() - S(r, "In").GetMassEnthalpy()), 2);
            // Fuel in kg/s is the fuel's moles (heat released over the molar LHV) times its molar mass.
            double n = res.TotalHeatReleased / res.Combustion.LHV, fuelKgPerMol = S(r, "Fuel").GetMassFlow() / 15;
            Assert.Equal(n * fuelKgPerMol, res.FuelConsumption, 9);
            // The crossover lies between the process inlet and outlet.
            Assert.InRange(res.TemperatureProfile[1].ProcessTemp, 480, 560);
            // Flue gas: every compound written (argon included, the fuel's CO2 passed on, H2S burnt to SO2).
            var flue = S(r, "Flue");
            Assert.Equal(res.Combustion.FlueGasTotalMolarFlow, flue.GetMolarFlow(), 6);
            Assert.Equal(res.Combustion.FlueGas_Ar, flue.Phases[0].Compounds["Argon"].MolarFlow.Value, 9);
            // Each methane gives one CO2, each ethane two, and the fuel's own CO2 passes through:
            // n × (0.92 + 2 × 0.05 + 0.02) = 1.04 n.
            Assert.Equal(n * (0.92 + 2 * 0.05 + 0.02), flue.Phases[0].Compounds["Carbon dioxide"].MolarFlow.Value, 6);
            // Each H2S gives one SO2, so n × 0.01 mol/s times 0.06406 kg/mol is the SO2 mass flow.
            Assert.Equal(n * 0.01 * 0.06406, res.DraftAndEmissions.SO2MassFlow, 9);
            // CO2 moles times 0.04401 kg/mol give the CO2 mass flow.
            Assert.Equal(res.Combustion.FlueGas_CO2 * 0.04401, res.DraftAndEmissions.CO2MassFlow, 9);
            // The flue stream leaves at the convection section's flue-gas outlet temperature.
            Assert.Equal(res.ConvectionSection.FlueGasOutletTemperature, flue.GetTemperature(), 6);
            Assert.True(res.DraftAndEmissions.NetDraft > 0 && res.DraftAndEmissions.NOxMassFlow > 0 && res.ThermalEfficiency > 0.7);

            // The duty spec of 6000 is read in kW, that is 6e6 W, as the unit test below shows for
            // 5000.
            r = Run(Mode("Duty") + "<Property name='Specified Duty' value='6000'/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            res = Fh(r).Results;
            // T_out from h_in + Q/m; the fuel is sized for the spec with the estimated efficiency.
            double hOut = S(r, "In").GetMassEnthalpyAt(res.ProcessOutletTemperature, true);
            // Worked example: 6000 kW over 20 kg/s adds 300 kJ/kg to the inlet enthalpy.
            Assert.Equal(S(r, "In").GetMassEnthalpy() + 6000 / 20.0, hOut, 1);
            // The absorbed duty must lie within 5 % of 6e6 W.
            Assert.InRange(res.TotalDutyAbsorbed, 5.7e6, 6.3e6);

            r = Run(Mode("FuelFlowRate"));
            F004LifeCycleAssessmentTests.Errors(0, r);
            res = Fh(r).Results;
            // The fuel stream's own flow burns: 15 mol/s of it.
            Assert.Equal(S(r, "Fuel").GetMassFlow(), res.FuelConsumption, 9);
            // The heat released is 15 mol/s times each burnable compound's fraction and per-mole
            // value; carbon dioxide's 0.02 adds no term.
            Assert.Equal(15 * (0.92 * 802300 + 0.05 * 1427800 + 0.01 * 518000), res.TotalHeatReleased, 3);
            // With the whole fuel stream burnt, the water leaves above 600 K.
            Assert.True(S(r, "Out").GetTemperature() > 600);
        }

        [Fact]
        public void SixConvectionRowsTransferAtLeastAsWellAsFive()
        {
            // Same 8 tubes per row: a sixth row must not lower the tube-bank film coefficient.
            string Rows(int n) => Mode("FuelFlowRate").Replace("value='48'", "value='" + 8 * n + "'") + "<Property name='Convection Number of Rows' value='" + n + "'/>";
            // Rows(n) replaces the 48 tubes with 8 n, so 5 rows hold 40 tubes and 6 rows hold 48,
            // keeping 8 per row.
            double h5 = Fh(Run(Rows(5))).Results.ConvectionSection.ExternalHeatTransferCoefficient;
            double h6 = Fh(Run(Rows(6))).Results.ConvectionSection.ExternalHeatTransferCoefficient;
            // Allows a 2 % drop; on failure the message prints both coefficients.
            Assert.True(h6 >= 0.98 * h5, h5 + " -> " + h6);
        }

        [Fact]
        public void NaturalDraftIsTheStackDraftLessTheLosses()
        {
            var d = Fh(Run(Mode("FuelFlowRate") + "<Property name='Draft Type' value='Natural'/>")).Results.DraftAndEmissions;
            // The net draft is exactly the available draft less the convection, radiant and stack
            // drops, to 9 decimals.
            Assert.Equal(d.AvailableDraft - d.ConvectionPressureDrop - d.RadiantPressureDrop - d.StackPressureDrop, d.NetDraft, 9);
            // Without a Draft Type property the net draft is exactly 50.
            Assert.Equal(50, Fh(Run(Mode("FuelFlowRate"))).Results.DraftAndEmissions.NetDraft);
        }

        [Fact]
        public void InvalidGeometryGivesTheCodesOwnMessage()
        {
            // The default convection tubes (10 m) do not fit the default 3 m x 1.5 m duct.
            var r = Run("");
            // The run must report exactly one error.
            F004LifeCycleAssessmentTests.Errors(1, r);
            Assert.Equal("Convection section tube effective length (10.00 m) exceeds the duct dimensions (W=3.00 m, H=1.50 m).", Fh(r).ErrorMessage);
            // When the heater fails, its outlet is left uncalculated.
            Assert.False(S(r, "Out").Calculated);
        }

        [Fact]
        public void PropertiesConvertToTheUnitSystem()
        {
            // Only the geometry is set here; the test reads and writes properties and does not
            // check balances.
            var fh = Fh(Run(Geometry));
            var en = new English();
            Assert.Equal(51 + 42, fh.GetProperties(PropertyType.ALL).Length);
            Assert.Equal("ft", fh.GetPropertyUnit("Radiant Chamber Length", en));
            Assert.True(fh.SetPropertyValue("Radiant Chamber Length", "40", en));
            // 40 ft × 0.3048 gives the 12.192 m stored.
            Assert.Equal(12.192, fh.Config.RadiantSection.Length, 9);
            // Read in English units, the stored diameter returns 4.5.
            Assert.Equal(4.5, (double)fh.GetPropertyValue("Radiant Tube Outer Diameter", en), 9);
            Assert.True(fh.SetPropertyValue("Specified Duty", "5000", new SI()));
            // 5000 kW given in SI is stored as 5e6 W.
            Assert.Equal(5e6, fh.SpecifiedDuty);
            Assert.Equal(fh.Results.TotalDutyAbsorbed / 1000, (double)fh.GetPropertyValue("Total Duty Absorbed", new SI()), 6);
            // Without a unit system, the mass LHV comes back as the stored value divided by 1e6.
            Assert.Equal(fh.Results.Combustion.LHVMass / 1e6, (double)fh.GetPropertyValue("Fuel LHV (mass)"), 9);
            Assert.True(fh.SetPropertyValue("Excess Air", "20") && fh.SetPropertyValue("Draft Type", "Forced"));
            // An excess air of 20 is stored as the fraction 0.2.
            Assert.Equal(0.2, fh.Config.ExcessAir, 12);
            // The enum property reads back as its name.
            Assert.Equal("Forced", fh.GetPropertyValue("Draft Type"));
        }

        [Fact]
        public void SaveRefusesAndSerializedConfigurationLoadsThroughTheHost()
        {
            var fh = Fh(Run(Mode("FuelFlowRate") + "<Property name='Excess Air' value='25'/>"));
            // SaveData and CloneXML both throw, and the message names the higher subscription
            // level required.
            var ex = Assert.Throws<Exception>(() => fh.SaveData());
            Assert.Contains("higher level WELNOLIO Patreon subscription", ex.Message);
            Assert.Throws<Exception>(() => fh.CloneXML());

            // The file name is fixed in the temp folder, so each run overwrites it.
            var file = Path.Combine(Path.GetTempPath(), "f021-config.xml");
            // Serialize works where SaveData refuses. Its elements, wrapped in a Data root, form
            // the file the Load step reads.
            new XElement("Data", WELNOLIO.XMLSerializer.XMLSerializer.Serialize(fh)).Save(file);
            // No properties are given, so all configuration checked below comes from the file,
            // which is loaded before Calculate.
            var r = Run("", "<Load object='FHT' file='" + file + "'/><Calculate/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            Assert.Equal(FurnaceSpecMode.FuelFlowRate, Fh(r).Config.SpecMode);
            Assert.Equal(FinType.SolidFin, Fh(r).Config.ConvectionSection.FinType);
            Assert.Equal(0.25, Fh(r).Config.ExcessAir);
            // The reloaded heater's duty matches the original's to 3 decimals.
            Assert.Equal(fh.Results.TotalDutyAbsorbed, Fh(r).Results.TotalDutyAbsorbed, 3);

            // CloneJSON copies the configuration, the 3 m tube length included, but leaves Results
            // null.
            var clone = (FiredHeaterUnitOperation)fh.CloneJSON();
            Assert.Equal(3, clone.Config.ConvectionSection.TubeEffectiveLength);
            Assert.Null(clone.Results);
        }

        [Fact]
        public void IconDrawsAndGivesImages()
        {
            // There is no Calculate step, because drawing needs no results.
            var fh = Fh(Run("", ""));
            var go = fh.GraphicObject;
            using (var surface = SKSurface.Create(new SKImageInfo(go.Width, go.Height)))
            {
                surface.Canvas.Clear(SKColors.White);
                // Draws in modes 2, 1 and 0 over one canvas.
                foreach (var mode in new[] { 2, 1, 0 }) { go.DrawMode = mode; fh.Draw(surface.Canvas); }
                // A pixel with red below 128 shows that something darker than the white background
                // was drawn.
                using (var bmp = SKBitmap.FromImage(surface.Snapshot()))
                    Assert.Contains(bmp.Pixels, p => p.Red < 128);
            }
            // The icon bitmap is 64 px wide.
            Assert.Equal(64, ((System.Drawing.Bitmap)fh.GetIconBitmap()).Width);
            // The bytes start with the first four bytes of the PNG signature.
            Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, fh.GetIconBitmapBytes().Take(4));
        }

        [Fact]
        public void EditorOpensAndAnEditChangesTheResult()
        {
            var png = Path.Combine(Path.GetTempPath(), "f021-editor.png");
            // The editor opens after a calculation, saves a PNG and stays open so the EditorInput
            // step can set the grid row to 590 before CloseEditors.
            var r = Run(Mode("OutletTemperature"), "<Calculate/><Editor object='FHT' png='" + png + "' keepOpen='true'/>" +
                        "<EditorInput control='gridInput' row='Specified Outlet Temperature' value='590'/><CloseEditors/>");
            F004LifeCycleAssessmentTests.Errors(0, r);
            // More than 1000 bytes means an image was actually written.
            Assert.True(new FileInfo(png).Length > 1000);
            Assert.Equal(590, Fh(r).SpecifiedOutletTemperature);
            // The result shows that the edit both changed the property and led to a recalculation
            // that used it.
            Assert.Equal(590, Fh(r).Results.ProcessOutletTemperature);
            Assert.True(S(r, "Out").GetTemperature() > 580);
        }
    }
}
