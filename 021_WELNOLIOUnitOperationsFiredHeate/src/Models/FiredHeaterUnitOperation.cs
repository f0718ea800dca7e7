/*
 * Models a fired heater as a flowsheet unit operation: it reads a process stream and a fuel
 * stream, works out or takes the fuel flow, runs the combustion, radiant, shield, convection and
 * stack models, and writes the process and flue-gas outlet streams. Calculate first validates the
 * connected streams and the geometry. It then sets the duty and outlet temperature from the spec
 * mode and, for up to 50 passes, iterates the radiant share of the duty until the crossover
 * temperature settles, storing each section's result in Results. The other members serve the host:
 * a bitmap or schematic drawing whose nozzle heights match the connector positions, Eto editor
 * forms that write straight into Config and may request a solve, JSON and XML cloning and saving,
 * and a string-keyed property interface that converts between SI storage and the user's unit
 * system. Results and the four stream references are excluded from serialization and exist only
 * after a calculation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using SkiaSharp;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.DrawingTools.Point;
using WELNOLIO.ExtensionMethods;
using Eto.Forms;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.UnitOperations.FiredHeater.Models
{
    /// <summary>
    /// Unit operation the host drives through Calculate(object), Draw, CreateConnectors and
    /// PopulateEditorPanel. Config holds the geometry and operating choices, the Specified*
    /// properties hold the targets, and Results holds the last solve's output.
    /// </summary>
    public class FiredHeaterUnitOperation : UnitOpBaseClass, IExternalUnitOperation
    {
        /// <summary>
        /// Decoded bitmap for DrawMode 2. Draw builds it on its first call and reuses it
        /// afterwards, so the resource is decoded only once per instance.
        /// </summary>
        private SKImage Image;
        /// <summary>
        /// Temporary file path that Draw uses only to round-trip the bitmap resource into
        /// SkiaSharp. Draw tries to delete the file on every call.
        /// </summary>
        private string ImagePath = "";

        /// <summary>
        /// Editor window. It stays null until DisplayEditForm creates it and is never serialized.
        /// UpdateEditForm and CloseEditForm check it for null and for disposal before use.
        /// </summary>
        [NonSerialized]
        [System.Xml.Serialization.XmlIgnore]
        public Editors.FormEditorFiredHeater f;

        /// <summary>
        /// The four stream references are set on each solve by Calculate(object) and are ignored by
        /// both serializers. As a result, clones and reloaded objects have none of them until the
        /// next Calculate(object) call.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        private MaterialStream ProcessInlet { get; set; }
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        private MaterialStream FuelInlet { get; set; }
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        private MaterialStream ProcessOutlet { get; set; }
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        private MaterialStream FlueGasOutlet { get; set; }

        /// <summary>
        /// A new FiredHeaterResults is created on every Calculate(), so a failed solve can leave a
        /// partly filled object. Results stays null until the first solve, which is why the results
        /// form and the property getters check it.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [Newtonsoft.Json.JsonIgnore]
        public FiredHeaterResults Results { get; private set; }

        public bool IsPremium => true;

        public FiredHeaterConfiguration Config { get; set; } = new FiredHeaterConfiguration();

        /// <summary>
        /// These defaults are held in SI as the rest of the class uses them: a temperature in K, a
        /// duty in W and a heat-transfer coefficient in the SI unit. The editor form and
        /// SetPropertyValue convert user input into these units.
        /// </summary>
        public double SpecifiedOutletTemperature { get; set; } = 623.15;
        public double SpecifiedDuty { get; set; } = 1.0e7;
        public double InternalHeatTransferCoefficient { get; set; } = 1500;

        /// <summary>
        /// The setter ignores its value and always stores FurnacesAndExchangers, so this unit's
        /// category cannot be changed.
        /// </summary>
        public override SimulationObjectClass ObjectClass { get => SimulationObjectClass.FurnacesAndExchangers; set => base.ObjectClass = SimulationObjectClass.FurnacesAndExchangers; }

        string IExternalUnitOperation.Name => "Fired Heater";
        string IExternalUnitOperation.Description => "Fired Heater Unit Operation";

        public string Description => "Fired Heater Unit Operation";

        /// <summary>
        /// The setter discards what it is given, so the description always comes from
        /// GetDisplayDescription.
        /// </summary>
        public override string ComponentDescription { get => GetDisplayDescription(); set { } }

        public string Prefix => "FHT-";

        public override bool MobileCompatible => false;

        /// <summary>
        /// Preferred size is 50 wide by 80 tall. The schematic and the connector positions are laid
        /// out as fractions of whatever width and height the graphic object has.
        /// </summary>
        public override double GetPreferredGraphicObjectHeight() => 80;
        public override double GetPreferredGraphicObjectWidth() => 50;

        /// <summary>
        /// The host's entry: takes the streams on inlets 0 (process) and 1 (fuel) and outlets 0
        /// (process) and 1 (flue gas), then calculates.
        /// </summary>
        public override void Calculate(object args = null)
        {
            // A missing inlet leaves its property null, and ValidateInputs then throws. A missing
            // outlet also stays null, and UpdateOutputStreams simply skips it, so the heater can
            // be solved with either outlet unconnected.
            ProcessInlet = GetInletMaterialStream(0);
            FuelInlet = GetInletMaterialStream(1);
            ProcessOutlet = GetOutletMaterialStream(0);
            FlueGasOutlet = GetOutletMaterialStream(1);
            Calculate();
        }

        /// <summary>
        /// Runs the whole model on the stream properties. Those are set only by Calculate(object),
        /// so a direct call uses whatever streams the previous call left in place.
        /// </summary>
        public void Calculate()
        {
            // Validation runs before anything reads a stream or Config. This way a missing stream
            // or a bad geometry throws a clear InvalidOperationException instead of a null
            // dereference or a division by zero deep in a section model.
            ValidateInputs();
            ValidateGeometry();
            // pOut is a scratch clone of the process inlet, used only for PH flashes that turn an
            // enthalpy into a temperature. The real outlet stream is not touched until
            // UpdateOutputStreams.
            var pOut = (MaterialStream)ProcessInlet.Clone();
            Results = new FiredHeaterResults();
            Results.TemperatureProfile = new List<(string, double, double)>();

            double T_in = ProcessInlet.GetTemperature();
            double T_out;
            double Q_required;
            double fuelMolFlow;

            // Each mode must leave T_out, Q_required and fuelMolFlow set before combustion is
            // calculated. Any value other than the two named modes falls into the fuel-flow
            // branch.
            switch (Config.SpecMode)
            {
                case Enums.FurnaceSpecMode.OutletTemperature:
                    // Outlet-temperature mode takes T_out as given, computes the duty from the
                    // enthalpy difference, and then sizes the fuel with FindRequiredFuelFlow.
                    T_out = SpecifiedOutletTemperature;
                    // Duty needed to bring the inlet to the outlet spec: mass flow times the
                    // enthalpy rise (kJ/kg). Example: 10 kg/s with a 200 kJ/kg rise needs 2.0e6 W.
                    Q_required = ProcessInlet.GetMassFlow() * (ProcessInlet.GetMassEnthalpyAt(T_out, true) - ProcessInlet.GetMassEnthalpy()) * 1000;
                    fuelMolFlow = FindRequiredFuelFlow(Q_required);
                    break;
                case Enums.FurnaceSpecMode.Duty:
                    Q_required = SpecifiedDuty;
                    // The clone is given the inlet's property package before its enthalpy is set
                    // and it is flashed. The same assignment is repeated before every flash of
                    // pOut in this class.
                    pOut.PropertyPackage = ProcessInlet.PropertyPackage;
                    // Duty mode fixes the outlet enthalpy at h_in + Q/m and reads T_out from a PH
                    // flash. Example: 1.0e7 W over 20 kg/s adds 500 kJ/kg.
                    pOut.SetMassEnthalpy(ProcessInlet.GetMassEnthalpy() + Q_required / ProcessInlet.GetMassFlow() / 1000);
                    pOut.SetFlashSpec("PH");
                    pOut.AssignSelfToPP();
                    pOut.Calculate();
                    T_out = pOut.GetTemperature();
                    fuelMolFlow = FindRequiredFuelFlow(Q_required);
                    break;
                case Enums.FurnaceSpecMode.FuelFlowRate:
                default:
                    // Fuel-flow mode takes the fuel inlet's molar flow. T_out = T_in + 100 and
                    // Q_required = 0 are placeholders only; both are replaced after the combustion
                    // result is known, further down.
                    fuelMolFlow = FuelInlet.GetMolarFlow();
                    T_out = T_in + 100;
                    Q_required = 0;
                    break;
            }

            // Builds the fuel composition by pairing the i-th compound key of phase 0 with the
            // i-th overall mole fraction. The pairing relies on both collections listing the
            // compounds in the same order.
            var fuelComp = new Dictionary<string, double>();
            var fuelCompounds = FuelInlet.Phases[0].Compounds.Keys;
            var fuelMolFrac = FuelInlet.GetOverallComposition();
            for (int i = 0; i < fuelCompounds.Count; i++)
                fuelComp[fuelCompounds.ElementAt(i)] = fuelMolFrac[i];

            // Combustion is calculated for fuelMolFlow, not the inlet's own flow. In the
            // temperature and duty modes the heat released therefore reflects the fuel required,
            // while the fuel stream supplies only its composition and temperature.
            var combustion = CombustionModel.Calculate(
                fuelComp, fuelMolFlow, Config.ExcessAir, Config.Stack.AmbientTemperature,
                FuelInlet.GetTemperature());
            Results.Combustion = combustion;
            Results.TotalHeatReleased = combustion.HeatReleased;

            // Converts the molar fuel flow to mass by the fuel inlet's mass-to-mole ratio.
            // Example: an inlet of 2 kg/s at 100 mol/s gives 0.02 kg/mol, so a fuelMolFlow of 120
            // mol/s becomes 2.4 kg/s.
            Results.FuelConsumption = fuelMolFlow * FuelInlet.GetMassFlow() / FuelInlet.GetMolarFlow();

            // In fuel-flow mode the outlet temperature can only be estimated once the heat
            // released is known. The duty is then recomputed from the enthalpy rise up to that
            // temperature.
            if (Config.SpecMode == Enums.FurnaceSpecMode.FuelFlowRate)
            {
                T_out = SolveForOutletTemperature(combustion, T_in);
                Q_required = ProcessInlet.GetMassFlow() * (ProcessInlet.GetMassEnthalpyAt(T_out, true) - ProcessInlet.GetMassEnthalpy()) * 1000;
            }

            // The radiant share of the duty starts at 0.7. T_bridgewall, the process temperature
            // between the convection/shield banks and the radiant coil, starts where the banks
            // would have added 30% of the temperature rise. Example: T_in 400 K and T_out 600 K
            // give 460 K.
            double radEff = 0.7;
            double T_bridgewall = T_in + (T_out - T_in) * (1 - radEff);

            // Each pass runs the radiant, shield and convection models, derives a new radiant
            // share from their absorbed duties, and flashes for the crossover temperature. It
            // stops when both the crossover temperature and the share stop changing, or after 50
            // passes with the last values kept.
            const int maxIter = 50;
            for (int iter = 0; iter < maxIter; iter++)
            {
                // The radiant model is evaluated at the mean of the crossover and outlet
                // temperatures. Example: 460 K and 600 K give a film temperature of 530 K.
                double T_film = (T_bridgewall + T_out) / 2;
                // All the section models are called at a fixed 101325 Pa rather than at the stream
                // pressures. Each pass overwrites the section results stored in Results.
                var radResult = RadiantSectionModel.Calculate(
                    Config.RadiantSection, combustion, T_film, Config.WallHeatLossFraction, 101325);
                Results.RadiantSection = radResult;

                // The shield section gets the radiant model's BridgewallTemperature and the
                // current crossover estimate, and its GasOutletTemperature feeds the convection
                // model.
                var shieldResult = ConvectionSectionModel.CalculateShield(
                    Config.ShieldSection, combustion, radResult.BridgewallTemperature, T_bridgewall, 101325);
                Results.ShieldSection = shieldResult;

                double shieldGasOut = shieldResult.GasOutletTemperature;

                // The convection model takes the process inlet temperature, the crossover
                // estimate, the inlet's phase-0 Cp (0 if that value is absent), the process mass
                // flow and the user's internal coefficient.
                var convResult = ConvectionSectionModel.Calculate(
                    Config.ConvectionSection, combustion, shieldGasOut, T_in, T_bridgewall,
                    ProcessInlet.Phases[0].Properties.heatCapacityCp.GetValueOrDefault(),
                    ProcessInlet.GetMassFlow(), InternalHeatTransferCoefficient, 101325);
                Results.ConvectionSection = convResult;

                double totalDuty = radResult.DutyAbsorbed + shieldResult.DutyAbsorbed + convResult.DutyAbsorbed;
                // The new radiant share is the radiant duty over the sum of all three sections.
                // Example: 6.0e6 W radiant out of 1.0e7 W total gives 0.6.
                double newRadEff = radResult.DutyAbsorbed / totalDuty;

                pOut.PropertyPackage = ProcessInlet.PropertyPackage;
                // The process reaches the crossover having taken the non-radiant share of
                // Q_required in the convection and shield banks; the flash gives its temperature.
                pOut.SetMassEnthalpy(ProcessInlet.GetMassEnthalpy() + (1 - newRadEff) * Q_required / ProcessInlet.GetMassFlow() / 1000);
                pOut.SetFlashSpec("PH");
                pOut.AssignSelfToPP();
                pOut.Calculate();
                double newTout = pOut.GetTemperature();

                // Convergence needs both conditions at once: the crossover temperature within 0.5
                // K and the radiant share within 0.005 of the previous pass. The converged values
                // are taken as they stand, without damping.
                if (Math.Abs(newTout - T_bridgewall) < 0.5 && Math.Abs(newRadEff - radEff) < 0.005)
                {
                    T_bridgewall = newTout;
                    radEff = newRadEff;
                    break;
                }

                // Otherwise both values move 40% of the way to the new ones, which damps
                // oscillation between the coupled sections. Example: a current 460 K and a new 480
                // K give 468 K.
                T_bridgewall = 0.6 * T_bridgewall + 0.4 * newTout;
                radEff = 0.6 * radEff + 0.4 * newRadEff;
            }

            // The total comes from the section results of the last pass run, whether or not it
            // converged, and it is the duty that UpdateOutputStreams applies to the process
            // outlet.
            double totalDutyFinal = Results.RadiantSection.DutyAbsorbed + Results.ShieldSection.DutyAbsorbed + Results.ConvectionSection.DutyAbsorbed;

            // The stack model receives the convection flue-gas outlet temperature and the final
            // absorbed duty, and it supplies the thermal efficiency recorded in Results.
            var stackResult = DraftAndEmissionsModel.Calculate(
                Config.Stack, Config.ConvectionSection, combustion,
                Results.ConvectionSection.FlueGasOutletTemperature,
                totalDutyFinal, Config.WallHeatLossFraction, Config.DraftType);
            Results.DraftAndEmissions = stackResult;
            Results.TotalDutyAbsorbed = totalDutyFinal;
            Results.ThermalEfficiency = stackResult.ThermalEfficiency;

            // Fuel-flow mode turns its duty back into an outlet temperature with one more PH
            // flash, so the reported T_out matches the enthalpy rise of Q_required.
            if (Config.SpecMode == Enums.FurnaceSpecMode.FuelFlowRate)
            {
                pOut.PropertyPackage = ProcessInlet.PropertyPackage;
                pOut.SetMassEnthalpy(ProcessInlet.GetMassEnthalpy() + Q_required / ProcessInlet.GetMassFlow() / 1000);
                pOut.SetFlashSpec("PH");
                pOut.AssignSelfToPP();
                pOut.Calculate();
                T_out = pOut.GetTemperature();
            }

            // The flue-gas outlet temperature reported here is the convection section's, the same
            // value UpdateOutputStreams writes to the flue-gas stream.
            Results.ProcessOutletTemperature = T_out;
            Results.FlueGasOutletTemperature = Results.ConvectionSection.FlueGasOutletTemperature;

            // Each profile entry pairs a label with a process-side temperature and a gas-side
            // temperature. The two middle points both use the crossover estimate, and the last
            // pairs the outlet temperature with the adiabatic flame temperature.
            Results.TemperatureProfile.Clear();
            Results.TemperatureProfile.Add(("Conv. Inlet (Process)", T_in, Results.ConvectionSection.FlueGasOutletTemperature));
            Results.TemperatureProfile.Add(("Conv. Outlet / Shield Inlet", T_bridgewall, Results.ShieldSection.GasOutletTemperature));
            Results.TemperatureProfile.Add(("Shield Outlet / Radiant Inlet", T_bridgewall, Results.RadiantSection.BridgewallTemperature));
            Results.TemperatureProfile.Add(("Radiant Outlet (Process)", T_out, combustion.AdiabaticFlameTemperature));

            // The outlet streams are written last because UpdateOutputStreams reads
            // Results.TotalDutyAbsorbed and the convection flue-gas temperature set above.
            UpdateOutputStreams(T_out, combustion);
        }

        /// <summary>
        /// Sizes the fuel for a duty by fixed-point iteration on an estimated efficiency. The fuel
        /// flow is Q over the reference LHV times the efficiency, and the efficiency is recomputed
        /// from the stack loss the resulting flue gas would carry.
        /// </summary>
        private double FindRequiredFuelFlow(double Q_required)
        {
            double eGuess = 0.85;
            var fuelComp = new Dictionary<string, double>();
            var fuelCompounds = FuelInlet.Phases[0].Compounds.Keys;
            var fuelMolFrac = FuelInlet.GetOverallComposition();
            for (int i = 0; i < fuelCompounds.Count; i++)
                fuelComp[fuelCompounds.ElementAt(i)] = fuelMolFrac[i];

            // The reference LHV comes from a combustion run at unit fuel flow, with both
            // temperature arguments at 300.15 K. It stays fixed while only the efficiency changes.
            double lhvRef = CombustionModel.Calculate(fuelComp, 1.0, Config.ExcessAir, 300.15, 300.15).LHV;
            // First guess at 85% efficiency. Example: Q 1.0e7 and lhvRef 8.0e5 give 1.0e7 / 6.8e5
            // ≈ 14.7.
            double totalFuelNeeded = Q_required / (lhvRef * eGuess);

            for (int iter = 0; iter < 10; iter++)
            {
                var result = CombustionModel.Calculate(fuelComp, totalFuelNeeded, Config.ExcessAir, 300.15, 300.15);
                // The stack loss is estimated at a fixed 673.15 K stack temperature, not at the
                // convection outlet temperature that Calculate finds later.
                double avgStackT = 673.15;
                double avgCp = CombustionModel.CpFlueGasMean(result, avgStackT);
                // Stack loss is flue-gas molar flow times mean Cp times the rise above stack
                // ambient. Wall losses are then subtracted as a fraction of the heat released.
                double stackLoss = result.FlueGasTotalMolarFlow * avgCp * (avgStackT - Config.Stack.AmbientTemperature);
                double eApprox = 1 - stackLoss / result.HeatReleased - Config.WallHeatLossFraction;
                // The efficiency is held to 0.6–0.95, so an extreme stack estimate cannot send the
                // fuel flow to zero or make it run away. Example: 0.98 becomes 0.95.
                eApprox = Math.Max(0.6, Math.Min(eApprox, 0.95));
                double newTotalFuel = Q_required / (lhvRef * eApprox);
                double rel = Math.Abs(newTotalFuel - totalFuelNeeded) / totalFuelNeeded;
                // The loop stops once the new estimate is within 0.1% of the current one. The
                // current estimate is returned without taking the last update, and after 10 passes
                // the latest value is returned as is.
                if (rel < 0.001) break;
                totalFuelNeeded = newTotalFuel;
            }

            return totalFuelNeeded;
        }

        /// <summary>
        /// Estimates the process outlet temperature in fuel-flow mode by assuming 80% of the heat
        /// left after wall losses reaches the process, then flashing at the inlet enthalpy plus
        /// that duty per kg.
        /// </summary>
        private double SolveForOutletTemperature(CombustionResults combustion, double T_in)
        {
            // Example: 1.0e7 W released with a wall-loss fraction of 0.02 gives 1.0e7 × 0.98 × 0.8
            // = 7.84e6 W available.
            double Q_avail = combustion.HeatReleased * (1 - Config.WallHeatLossFraction) * 0.8;
            var pOut = (MaterialStream)ProcessInlet.Clone();
            pOut.PropertyPackage = ProcessInlet.PropertyPackage;
            pOut.SetMassEnthalpy(ProcessInlet.GetMassEnthalpy() + Q_avail / ProcessInlet.GetMassFlow() / 1000);
            pOut.SetFlashSpec("PH");
            pOut.AssignSelfToPP();
            pOut.Calculate();
            // The result is capped at 873.15 K, so a very large fuel flow cannot report a higher
            // outlet temperature.
            return Math.Min(pOut.GetTemperature(), 873.15);
        }

        /// <summary>
        /// Writes the results into whichever outlet streams are connected. The process side uses
        /// the total absorbed duty and a tube-side pressure drop; the flue-gas side uses the
        /// combustion flow and composition at the convection outlet temperature.
        /// </summary>
        private void UpdateOutputStreams(double T_out, CombustionResults combustion)
        {
            if (ProcessOutlet != null)
            {
                // The outlet pressure is the inlet pressure less the coil pressure drop. If the
                // drop reaches or exceeds the inlet pressure, the exception stops the solve
                // instead of writing a zero or negative pressure.
                double pDrop = CalculateProcessPressureDrop();
                double P_out = ProcessInlet.GetPressure() - pDrop;

                if (P_out <= 0)
                    throw new Exception(
                        $"Process outlet pressure is non-positive ({P_out:F0} Pa). " +
                        $"Pressure drop ({pDrop:F0} Pa) exceeds inlet pressure ({ProcessInlet.GetPressure():F0} Pa).");

                double Q_abs = Results.TotalDutyAbsorbed;
                // Specific enthalpy rise is the absorbed duty divided by process mass flow.
                // Example: 1.0e7 W over 20 kg/s adds 500 kJ/kg.
                double newH = ProcessInlet.GetMassEnthalpy() + Q_abs / ProcessInlet.GetMassFlow() / 1000;

                // Assign copies the inlet's state into the outlet; pressure and enthalpy are then
                // overwritten. With the PH flash spec, the outlet's temperature and phases follow
                // from these two values when the stream is calculated.
                ProcessOutlet.Assign(ProcessInlet);
                ProcessOutlet.SetPressure(P_out);
                ProcessOutlet.SetMassEnthalpy(newH);
                ProcessOutlet.SetFlashSpec("PH");
            }

            if (FlueGasOutlet != null)
            {
                // Both values are checked for non-positive, NaN and infinite results before they
                // are written, so a failed combustion or convection calculation surfaces as an
                // exception naming its source.
                double T_fg = Results.ConvectionSection.FlueGasOutletTemperature;
                if (T_fg <= 0 || double.IsNaN(T_fg) || double.IsInfinity(T_fg))
                    throw new Exception($"Flue gas outlet temperature is invalid ({T_fg} K). Check combustion and convection section inputs.");
                double P_ambient = Config.Stack.AmbientPressure;
                if (P_ambient <= 0 || double.IsNaN(P_ambient) || double.IsInfinity(P_ambient))
                    throw new Exception($"Ambient pressure is invalid ({P_ambient} Pa). Check stack configuration.");

                FlueGasOutlet.SetTemperature(T_fg);
                FlueGasOutlet.SetPressure(P_ambient);
                FlueGasOutlet.SetMolarFlow(combustion.FlueGasTotalMolarFlow);
                FlueGasOutlet.SetMassFlow(combustion.FlueGasTotalMassFlow);

                double n_total = combustion.FlueGasTotalMolarFlow;
                // The tuple order is CO2, H2O, N2, O2, SO2. GetPropertyValueSI reads the same
                // tuple by Item number, so a change in order must be made in both places.
                var (y_CO2, y_H2O, y_N2, y_O2, y_SO2) = combustion.FlueGasMoleFractions;
                // Only these six compounds are written, by name. The names must match compounds
                // present in the flue-gas stream's property package.
                FlueGasOutlet.SetOverallCompoundMolarFlow("Carbon dioxide", y_CO2 * n_total);
                FlueGasOutlet.SetOverallCompoundMolarFlow("Water", y_H2O * n_total);
                FlueGasOutlet.SetOverallCompoundMolarFlow("Nitrogen", y_N2 * n_total);
                FlueGasOutlet.SetOverallCompoundMolarFlow("Oxygen", y_O2 * n_total);
                FlueGasOutlet.SetOverallCompoundMolarFlow("Sulfur dioxide", y_SO2 * n_total);
                FlueGasOutlet.SetOverallCompoundMolarFlow("Argon", combustion.FlueGas_Ar);
            }
        }

        /// <summary>
        /// Estimates the process-side pressure drop with the Darcy form f·L/D·ρv²/2, using a fixed
        /// friction factor of 0.02, for the radiant coil including return bends and for the
        /// convection passes.
        /// </summary>
        private double CalculateProcessPressureDrop()
        {
            var rad = Config.RadiantSection;
            double Dt_i = rad.TubeInnerDiameter;
            int rad_n = rad.NumberOfTubes;
            int rad_np = rad.NumberOfPasses;
            double L_rad = rad.TubeEffectiveLength;

            // Flow area per pass is the tubes per pass times the bore area. The integer division
            // is exact because ValidateGeometry requires the tube count to divide evenly by the
            // passes. Example: 40 tubes in 4 passes at 0.1 m bore give 10 × 0.00785 = 0.0785 m².
            double A_rad = (rad_n / rad_np) * Math.PI / 4 * Dt_i * Dt_i;
            // Uses the inlet's phase-0 density, or 750 when that value is absent.
            double rho = ProcessInlet.Phases[0].Properties.density.GetValueOrDefault(750);
            double Vel_rad = ProcessInlet.GetMassFlow() / (rho * A_rad);

            double f = 0.02;
            double L_rad_total = L_rad * rad_np;
            // Each change of pass adds an equivalent length of 30 inner diameters. Example: 4
            // passes at 0.1 m bore add 3 × 3 = 9 m.
            double L_return = (rad_np - 1) * 30 * Dt_i;
            // Example: 4 passes of 12 m plus 9 m of bends at 0.1 m bore, with ρ 750 and v 2 m/s,
            // give 0.02 × 570 × 1500 = 17100 Pa.
            double dP_rad = f * (L_rad_total + L_return) / Dt_i * rho * Vel_rad * Vel_rad / 2;

            var conv = Config.ConvectionSection;
            int conv_np = conv.NumberOfPasses;
            double L_conv = conv.TubeEffectiveLength;

            // The convection term reuses the radiant bore and velocity, with its own tube length
            // times its pass count.
            double dP_conv = f * L_conv * conv_np / Dt_i * rho * Vel_rad * Vel_rad / 2;

            return dP_rad + dP_conv;
        }

        /// <summary>
        /// Checks that both inlets are connected and that their flows, temperatures and pressures
        /// are positive and finite. It then checks the target for the active spec mode; fuel-flow
        /// mode needs nothing beyond a positive fuel flow.
        /// </summary>
        private void ValidateInputs()
        {
            if (ProcessInlet == null)
                throw new InvalidOperationException("Process inlet stream not connected.");
            if (FuelInlet == null)
                throw new InvalidOperationException("Fuel inlet stream not connected.");

            double wP = ProcessInlet.GetMassFlow();
            if (wP <= 0 || double.IsNaN(wP) || double.IsInfinity(wP))
                throw new InvalidOperationException($"Process mass flow must be positive (got {wP} kg/s).");

            double tP = ProcessInlet.GetTemperature();
            if (tP <= 0 || double.IsNaN(tP) || double.IsInfinity(tP))
                throw new InvalidOperationException($"Process inlet temperature must be positive (got {tP} K).");

            double pP = ProcessInlet.GetPressure();
            if (pP <= 0 || double.IsNaN(pP) || double.IsInfinity(pP))
                throw new InvalidOperationException($"Process inlet pressure must be positive (got {pP} Pa).");

            double tF = FuelInlet.GetTemperature();
            if (tF <= 0 || double.IsNaN(tF) || double.IsInfinity(tF))
                throw new InvalidOperationException($"Fuel inlet temperature must be positive (got {tF} K).");

            double nF = FuelInlet.GetMolarFlow();
            if (nF <= 0 || double.IsNaN(nF) || double.IsInfinity(nF))
                throw new InvalidOperationException($"Fuel molar flow must be positive (got {nF} mol/s).");

            if (Config.SpecMode == Enums.FurnaceSpecMode.OutletTemperature)
            {
                if (SpecifiedOutletTemperature <= 0 || double.IsNaN(SpecifiedOutletTemperature) || double.IsInfinity(SpecifiedOutletTemperature))
                    throw new InvalidOperationException($"Specified outlet temperature must be positive (got {SpecifiedOutletTemperature} K).");
                // The outlet target must be above the inlet temperature, so the heater never has
                // to remove heat.
                if (SpecifiedOutletTemperature <= tP)
                    throw new InvalidOperationException($"Specified outlet temperature ({SpecifiedOutletTemperature:F2} K) must be greater than the inlet temperature ({tP:F2} K).");
            }
            if (Config.SpecMode == Enums.FurnaceSpecMode.Duty)
            {
                if (SpecifiedDuty <= 0 || double.IsNaN(SpecifiedDuty) || double.IsInfinity(SpecifiedDuty))
                    throw new InvalidOperationException($"Specified duty must be positive (got {SpecifiedDuty} W).");
            }
        }

        /// <summary>
        /// Rejects geometry the section models and the pressure drop cannot use: non-positive
        /// sizes, pitches no larger than the tube or fin diameter, tube counts that do not divide
        /// evenly, and tube layouts that do not fit the firebox or duct. Most fit checks allow 5%
        /// slack.
        /// </summary>
        private void ValidateGeometry()
        {
            var r = Config.RadiantSection;
            if (r.Length <= 0 || r.Width <= 0 || r.Height <= 0)
                throw new InvalidOperationException("Radiant section chamber dimensions (Length, Width, Height) must all be positive.");
            if (r.TubeOuterDiameter <= 0)
                throw new InvalidOperationException("Radiant section tube outer diameter must be positive.");
            if (r.TubeInnerDiameter <= 0)
                throw new InvalidOperationException(
                    $"Radiant section tube inner diameter ({r.TubeInnerDiameter:F4} m) is non-positive. " +
                    $"Wall thickness ({r.TubeWallThickness:F4} m) is too large for OD ({r.TubeOuterDiameter:F4} m).");
            if (r.TubePitch <= r.TubeOuterDiameter)
                throw new InvalidOperationException(
                    $"Radiant section tube pitch ({r.TubePitch:F4} m) must be greater than tube OD ({r.TubeOuterDiameter:F4} m).");
            if (r.NumberOfTubes <= 0)
                throw new InvalidOperationException("Radiant section number of tubes must be positive.");
            if (r.NumberOfPasses <= 0)
                throw new InvalidOperationException("Radiant section number of passes must be positive.");
            // Even division here is what makes the per-pass tube count in
            // CalculateProcessPressureDrop exact.
            if (r.NumberOfTubes % r.NumberOfPasses != 0)
                throw new InvalidOperationException(
                    $"Radiant section number of tubes ({r.NumberOfTubes}) must be divisible by number of passes ({r.NumberOfPasses}).");
            // The tubes, set at their pitch along the walls, must fit in the firebox perimeter.
            // Example: 40 tubes at 0.2 m need 8 m, which fits a 6 m by 4 m box with its 20 m
            // perimeter.
            double perimRad = 2.0 * (r.Length + r.Width);
            double wallRad = r.NumberOfTubes * r.TubePitch;
            if (wallRad > perimRad)
                throw new InvalidOperationException(
                    $"Radiant section: {r.NumberOfTubes} tubes at {r.TubePitch * 1000:F1} mm pitch " +
                    $"require {wallRad:F2} m of wall length, but the firebox perimeter is only " +
                    $"{perimRad:F2} m (L={r.Length} m, W={r.Width} m).");
            // The 5% slack means a 10 m firebox accepts tubes up to 10.5 m long.
            if (r.TubeEffectiveLength > r.Length * 1.05)
                throw new InvalidOperationException(
                    $"Radiant section tube effective length ({r.TubeEffectiveLength:F2} m) exceeds " +
                    $"firebox length ({r.Length:F2} m).");

            var c = Config.ConvectionSection;
            if (c.DuctWidth <= 0 || c.DuctHeight <= 0)
                throw new InvalidOperationException("Convection section duct dimensions (Width, Height) must both be positive.");
            if (c.TubeOuterDiameter <= 0)
                throw new InvalidOperationException("Convection section tube outer diameter must be positive.");
            if (c.TubeInnerDiameter <= 0)
                throw new InvalidOperationException(
                    $"Convection section tube inner diameter ({c.TubeInnerDiameter:F4} m) is non-positive. " +
                    $"Wall thickness ({c.TubeWallThickness:F4} m) is too large for OD ({c.TubeOuterDiameter:F4} m).");
            if (c.NumberOfTubes <= 0)
                throw new InvalidOperationException("Convection section number of tubes must be positive.");
            if (c.NumberOfRows <= 0)
                throw new InvalidOperationException("Convection section number of rows must be positive.");
            if (c.NumberOfTubes % c.NumberOfRows != 0)
                throw new InvalidOperationException(
                    $"Convection section number of tubes ({c.NumberOfTubes}) must be divisible by " +
                    $"number of rows ({c.NumberOfRows}).");
            if (c.TransversePitch <= c.TubeOuterDiameter)
                throw new InvalidOperationException(
                    $"Convection section transverse pitch ({c.TransversePitch:F4} m) must be greater than " +
                    $"tube OD ({c.TubeOuterDiameter:F4} m).");
            if (c.LongitudinalPitch <= 0)
                throw new InvalidOperationException("Convection section longitudinal pitch must be positive.");
            // Finned tubes need clearance for the fins on both sides. Example: 0.1143 m OD with
            // 0.019 m fins gives an effective 0.1523 m, which the transverse pitch must exceed.
            double finnedTubeDeff = c.TubeOuterDiameter;
            if (c.FinType != Enums.FinType.Bare)
                finnedTubeDeff = c.TubeOuterDiameter + 2.0 * c.FinHeight;
            if (c.TransversePitch <= finnedTubeDeff)
                throw new InvalidOperationException(
                    $"Convection section transverse pitch ({c.TransversePitch:F4} m) must be greater than " +
                    $"the finned tube effective OD ({finnedTubeDeff:F4} m).");
            // The transverse check uses the TubesPerRow value from the convection configuration,
            // at the given pitch against the duct width with 5% slack.
            int tubesPerRow = c.TubesPerRow;
            double transWall = tubesPerRow * c.TransversePitch;
            if (transWall > c.DuctWidth * 1.05)
                throw new InvalidOperationException(
                    $"Convection section: {tubesPerRow} tubes/row at {c.TransversePitch * 1000:F1} mm " +
                    $"transverse pitch require {transWall:F3} m, but duct width is only {c.DuctWidth:F3} m.");
            double longTotal = c.NumberOfRows * c.LongitudinalPitch;
            if (longTotal > c.DuctHeight * 1.05)
                throw new InvalidOperationException(
                    $"Convection section: {c.NumberOfRows} rows at {c.LongitudinalPitch * 1000:F1} mm " +
                    $"longitudinal pitch require {longTotal:F3} m, but duct height is only {c.DuctHeight:F3} m.");
            // Taken together, the three conditions reject a tube only when it is more than 5%
            // longer than the larger duct dimension. Example: a 2 m wide, 3 m high duct accepts
            // tubes up to 3.15 m.
            if (c.TubeEffectiveLength > c.DuctWidth * 1.05 &&
                c.TubeEffectiveLength > c.DuctHeight * 1.05 &&
                c.TubeEffectiveLength > Math.Max(c.DuctWidth, c.DuctHeight) * 1.05)
                throw new InvalidOperationException(
                    $"Convection section tube effective length ({c.TubeEffectiveLength:F2} m) exceeds " +
                    $"the duct dimensions (W={c.DuctWidth:F2} m, H={c.DuctHeight:F2} m).");
        }

        /// <summary>
        /// Always returns a new heater with default settings, whatever typename is passed.
        /// </summary>
        public object ReturnInstance(string typename)
        {
            return new FiredHeaterUnitOperation();
        }

        /// <summary>
        /// Picks one of three renderings from DrawMode: 2 draws the bundled bitmap scaled to the
        /// object's rectangle, 1 draws the schematic in grey, and any other value draws it in
        /// colour.
        /// </summary>
        public void Draw(object g)
        {
            var canvas = (SKCanvas)g;
            float x = GraphicObject.X, y = GraphicObject.Y;
            float w = GraphicObject.Width, h = GraphicObject.Height;
            bool bw = GraphicObject.DrawMode == 1;

            if (GraphicObject.DrawMode == 2)
            {
                // The resource is saved to a temporary file and decoded from there, because
                // SkiaSharp decodes from a stream. The decoded image is kept in Image so this runs
                // only once.
                if (Image == null)
                {
                    ImagePath = System.IO.Path.GetTempFileName();
                    Properties.Resources.firedheater.Save(ImagePath);
                    using var stream = new System.IO.FileStream(ImagePath, System.IO.FileMode.Open);
                    using SKBitmap bitmap = SKBitmap.Decode(stream);
                    Image = SKImage.FromBitmap(bitmap);
                }
                // The delete is attempted on every DrawMode 2 call, and any error it raises is
                // swallowed so drawing can go on.
                try { System.IO.File.Delete(ImagePath); } catch { }
                using SKPaint paint = new SKPaint()
                {
                    IsAntialias = GlobalSettings.Settings.DrawingAntiAlias,
                    FilterQuality = SKFilterQuality.High
                };
                canvas.DrawImage(Image, new SKRect(x, y, x + w, y + h), paint);
            }
            else if (bw)
            {
                DrawFiredHeaterSchematic(canvas, x, y, w, h, mono: true);
            }
            else
            {
                DrawFiredHeaterSchematic(canvas, x, y, w, h, mono: false);
            }
        }

        /// <summary>
        /// Draws a stylised heater from rectangles, gradients and paths, all placed as fractions of
        /// w and h, so it scales with the graphic object. Each colour has a grey and a coloured
        /// variant chosen by mono.
        /// </summary>
        private static void DrawFiredHeaterSchematic(SKCanvas canvas, float x, float y, float w, float h, bool mono)
        {
            bool aa = GlobalSettings.Settings.DrawingAntiAlias;

            var outlineColor = mono ? new SKColor(30, 30, 30) : new SKColor(55, 45, 40);
            var outlineLight = mono ? new SKColor(90, 90, 90) : new SKColor(115, 95, 85);
            var brickLight = mono ? new SKColor(235, 235, 235) : new SKColor(210, 180, 140);
            var brickDark = mono ? new SKColor(195, 195, 195) : new SKColor(160, 120, 85);
            var castable = mono ? new SKColor(215, 215, 215) : new SKColor(225, 200, 165);
            var duct = mono ? new SKColor(180, 180, 180) : new SKColor(135, 100, 70);
            var stackBody = mono ? new SKColor(170, 170, 170) : new SKColor(120, 125, 135);
            var stackCap = mono ? new SKColor(220, 220, 220) : new SKColor(180, 185, 195);
            var burnerBody = mono ? new SKColor(120, 120, 120) : new SKColor(235, 115, 40);
            var burnerCap = mono ? new SKColor(200, 200, 200) : new SKColor(255, 215, 80);
            var tubeWire = mono ? new SKColor(80, 80, 80) : new SKColor(90, 110, 140);
            var tubeFill = mono ? new SKColor(200, 200, 200) : new SKColor(200, 220, 245);
            var windowFrame = mono ? new SKColor(60, 60, 60) : new SKColor(70, 80, 95);

            // The stack spans 42% to 78% of the width and the top 30% of the height. The flue-gas
            // connector at 60% width therefore sits on the stack.
            float stackLeft = x + 0.42f * w;
            float stackRight = x + 0.78f * w;
            float stackTop = y;
            float stackBot = y + 0.30f * h;

            using (var paint = new SKPaint { IsAntialias = aa })
            {
                paint.Shader = SKShader.CreateLinearGradient(
                    new SKPoint(stackLeft, 0), new SKPoint(stackRight, 0),
                    new[] { stackCap, stackBody, stackCap },
                    new[] { 0.0f, 0.5f, 1.0f }, SKShaderTileMode.Clamp);
                canvas.DrawRect(new SKRect(stackLeft, stackTop, stackRight, stackBot), paint);
            }

            using (var paint = new SKPaint { Color = outlineColor, IsAntialias = aa })
            {
                float capWidth = 0.015f * w;
                canvas.DrawRect(new SKRect(stackLeft - capWidth, stackTop, stackRight + capWidth, stackTop + 0.025f * h), paint);
            }

            using (var paint = new SKPaint { Color = outlineLight, Style = SKPaintStyle.Stroke, StrokeWidth = 0.8f, IsAntialias = aa })
            {
                canvas.DrawLine(stackLeft + 2, stackTop + 0.08f * h, stackRight - 2, stackTop + 0.08f * h, paint);
            }

            using (var paint = new SKPaint { Color = outlineColor, Style = SKPaintStyle.Stroke, StrokeWidth = 1.4f, IsAntialias = aa })
            {
                canvas.DrawRect(new SKRect(stackLeft, stackTop + 0.025f * h, stackRight, stackBot), paint);
            }

            // === Radiant section wall (brick lining with horizontal bands) ===
            float wallTop = y + 0.30f * h;
            float wallBot = y + 1.0f * h;
            float wallLeft = x;
            float wallRight = x + w;
            float castableTop = wallTop;
            float castableBot = wallTop + 0.18f * h;

            using (var paint = new SKPaint { IsAntialias = aa })
            {
                paint.Shader = SKShader.CreateLinearGradient(
                    new SKPoint(0, castableTop), new SKPoint(0, castableBot),
                    new[] { duct, brickDark }, null, SKShaderTileMode.Clamp);
                canvas.DrawRect(new SKRect(wallLeft, castableTop, wallRight, castableBot), paint);
            }

            using (var paint = new SKPaint { Color = tubeWire, IsAntialias = aa })
            using (var highlight = new SKPaint { Color = tubeFill, IsAntialias = aa })
            {
                // Three staggered rows of ten circles mark brick courses in the castable band. Odd
                // rows shift by half a brick, and circles that would cross a 1% edge margin are
                // skipped.
                int brickRows = 3;
                int bricksPerRow = 10;
                float brickW = (wallRight - wallLeft - 0.04f * w) / bricksPerRow;
                float brickH = (castableBot - castableTop - 0.03f * h) / brickRows;
                float brickR = Math.Min(brickW, brickH) * 0.35f;
                for (int r = 0; r < brickRows; r++)
                {
                    float cy = castableTop + 0.015f * h + (r + 0.5f) * brickH;
                    float offset = (r % 2 == 0) ? 0 : brickW * 0.5f;
                    for (int c = 0; c < bricksPerRow; c++)
                    {
                        float cx = wallLeft + 0.02f * w + offset + (c + 0.5f) * brickW;
                        if (cx - brickR < wallLeft + 0.01f * w || cx + brickR > wallRight - 0.01f * w) continue;
                        canvas.DrawCircle(cx, cy, brickR, paint);
                        canvas.DrawCircle(cx - brickR * 0.3f, cy - brickR * 0.3f, brickR * 0.3f, highlight);
                    }
                }
            }

            float mainTop = castableBot;
            float mainBot = wallBot;
            using (var paint = new SKPaint { IsAntialias = aa })
            {
                paint.Shader = SKShader.CreateLinearGradient(
                    new SKPoint(0, mainTop), new SKPoint(0, mainBot),
                    new[] { brickLight, brickDark }, null, SKShaderTileMode.Clamp);
                canvas.DrawRect(new SKRect(wallLeft, mainTop, wallRight, mainBot), paint);
            }

            // Inner lining rectangle, inset by 2.5% of the width on every side of the lower wall.
            float inset = 0.025f * w;
            var mainRect = new SKRect(wallLeft + inset, mainTop + inset, wallRight - inset, mainBot - inset);

            using (var paint = new SKPaint { Color = castable, IsAntialias = aa })
            {
                canvas.DrawRect(mainRect, paint);
            }

            using (var stroke = new SKPaint { Color = mono ? new SKColor(180, 180, 180) : new SKColor(200, 170, 130), Style = SKPaintStyle.Stroke, StrokeWidth = 0.4f, IsAntialias = aa })
            {
                // Horizontal mortar lines run every 4% of the height. The count is truncated, and
                // the loop starts at 1, so no line is drawn on the lining's top edge.
                float bandSpacing = 0.04f * h;
                int bands = (int)((mainRect.Bottom - mainRect.Top) / bandSpacing);
                for (int b = 1; b < bands; b++)
                {
                    float yLine = mainRect.Top + b * bandSpacing;
                    canvas.DrawLine(mainRect.Left, yLine, mainRect.Right, yLine, stroke);
                }
            }

            // Draws a four-pass serpentine coil. Straight runs alternate direction, and each is
            // joined to the next by a half-circle at the alternating end.
            using (var paint = new SKPaint { Color = tubeWire, Style = SKPaintStyle.Stroke, StrokeWidth = 2.2f, IsAntialias = aa, StrokeCap = SKStrokeCap.Round })
            {
                float tubeX0 = mainRect.Left + 0.05f * w;
                float tubeX1 = mainRect.Right - 0.05f * w;
                int tubeCount = 4;
                float tubeYRange = (mainRect.Bottom - mainRect.Top) * 0.70f;
                float tubeYStart = mainRect.Top + 0.06f * h;
                // The runs are spread over 70% of the lining height, and the spacing between them
                // also sets the bend diameter. Example: a 100-unit range with 4 tubes gives about
                // 33.3.
                float bendRadius = tubeYRange / (tubeCount - 1);

                var path = new SKPath();
                path.MoveTo(tubeX0, tubeYStart);
                for (int i = 0; i < tubeCount; i++)
                {
                    float ty = tubeYStart + i * bendRadius;
                    // Even-index runs go right and bend on the right end; odd-index runs go left
                    // and bend on the left end. The last run has no bend.
                    if (i % 2 == 0)
                    {
                        path.LineTo(tubeX1, ty);
                        if (i < tubeCount - 1)
                            path.ArcTo(new SKRect(tubeX1 - bendRadius * 0.5f, ty, tubeX1 + bendRadius * 0.5f, ty + bendRadius), 0, 180, false);
                    }
                    else
                    {
                        path.LineTo(tubeX0, ty);
                        if (i < tubeCount - 1)
                            path.ArcTo(new SKRect(tubeX0 - bendRadius * 0.5f, ty, tubeX0 + bendRadius * 0.5f, ty + bendRadius), 180, 180, false);
                    }
                }
                canvas.DrawPath(path, paint);
                path.Dispose();
            }

            // Two burner windows sit at 30% and 70% of the width near the bottom, each with a
            // flame drawn above it.
            float windowY = mainBot - 0.02f * h;
            float[] winXs = { wallLeft + 0.30f * w, wallLeft + 0.70f * w };
            foreach (var wx in winXs)
            {
                var winRect = new SKRect(wx - 0.05f * w, windowY - 0.04f * h, wx + 0.05f * w, windowY + 0.015f * h);
                using (var paint = new SKPaint { Color = windowFrame, IsAntialias = aa })
                {
                    canvas.DrawRect(winRect, paint);
                }
                using (var stroke = new SKPaint { Color = outlineColor, Style = SKPaintStyle.Stroke, StrokeWidth = 0.9f, IsAntialias = aa })
                {
                    canvas.DrawRect(winRect, stroke);
                }
                using (var paint = new SKPaint { IsAntialias = aa })
                {
                    // The flame shading fades from transparent at its tip through the burner
                    // colour to the cap colour at its base, above the window.
                    paint.Shader = SKShader.CreateLinearGradient(
                        new SKPoint(wx, winRect.Top - 0.12f * h), new SKPoint(wx, winRect.Top),
                        new[] { burnerBody.WithAlpha(0), burnerBody, burnerCap },
                        null, SKShaderTileMode.Clamp);
                    using (var flame = new SKPath())
                    {
                        flame.MoveTo(wx, winRect.Top - 0.13f * h);
                        flame.CubicTo(wx + 0.045f * w, winRect.Top - 0.06f * h,
                                      wx + 0.035f * w, winRect.Top,
                                      wx, winRect.Top - 0.005f * h);
                        flame.CubicTo(wx - 0.035f * w, winRect.Top,
                                      wx - 0.045f * w, winRect.Top - 0.06f * h,
                                      wx, winRect.Top - 0.13f * h);
                        flame.Close();
                        canvas.DrawPath(flame, paint);
                    }
                }
            }

            using (var wallStroke = new SKPaint { Color = outlineColor, Style = SKPaintStyle.Stroke, StrokeWidth = 1.6f, IsAntialias = aa })
            {
                canvas.DrawRect(new SKRect(wallLeft, castableTop, wallRight, wallBot), wallStroke);
                canvas.DrawLine(wallLeft, castableBot, wallRight, castableBot, wallStroke);
                canvas.DrawLine(wallLeft, castableTop, stackLeft, stackBot, wallStroke);
                canvas.DrawLine(wallRight, castableTop, stackRight, stackBot, wallStroke);
            }

            using (var paint = new SKPaint { IsAntialias = aa })
            {
                paint.Shader = SKShader.CreateLinearGradient(
                    new SKPoint(0, castableTop), new SKPoint(0, stackBot),
                    new[] { duct, stackBody }, null, SKShaderTileMode.Clamp);
                using (var trapezoid = new SKPath())
                {
                    trapezoid.MoveTo(wallLeft, castableTop);
                    trapezoid.LineTo(wallRight, castableTop);
                    trapezoid.LineTo(stackRight, stackBot);
                    trapezoid.LineTo(stackLeft, stackBot);
                    trapezoid.Close();
                    canvas.DrawPath(trapezoid, paint);
                }
            }

            using (var stroke = new SKPaint { Color = outlineColor, Style = SKPaintStyle.Stroke, StrokeWidth = 1.2f, IsAntialias = aa })
            {
                using (var trapezoid = new SKPath())
                {
                    trapezoid.MoveTo(wallLeft, castableTop);
                    trapezoid.LineTo(wallRight, castableTop);
                    trapezoid.LineTo(stackRight, stackBot);
                    trapezoid.LineTo(stackLeft, stackBot);
                    trapezoid.Close();
                    canvas.DrawPath(trapezoid, stroke);
                }
            }

            // The nozzle stubs sit at 45%, 77% and 90% of the height, the same heights
            // CreateConnectors gives to the process inlet, process outlet and fuel inlet.
            using (var paint = new SKPaint { Color = tubeWire, Style = SKPaintStyle.Stroke, StrokeWidth = 3.0f, IsAntialias = aa, StrokeCap = SKStrokeCap.Butt })
            {
                canvas.DrawLine(x, y + 0.45f * h, wallLeft + 0.03f * w, y + 0.45f * h, paint);
                canvas.DrawLine(wallRight - 0.03f * w, y + 0.77f * h, x + w, y + 0.77f * h, paint);
                canvas.DrawLine(x, y + 0.90f * h, wallLeft + 0.03f * w, y + 0.90f * h, paint);
            }

            // Small flanges are drawn where each nozzle meets the wall, at the same three heights.
            using (var paint = new SKPaint { Color = windowFrame, IsAntialias = aa })
            {
                canvas.DrawRect(new SKRect(wallLeft - 0.015f * w, y + 0.44f * h, wallLeft + 0.015f * w, y + 0.46f * h), paint);
                canvas.DrawRect(new SKRect(wallRight - 0.015f * w, y + 0.76f * h, wallRight + 0.015f * w, y + 0.78f * h), paint);
                canvas.DrawRect(new SKRect(wallLeft - 0.015f * w, y + 0.89f * h, wallLeft + 0.015f * w, y + 0.91f * h), paint);
            }
        }

        /// <summary>
        /// Places two inputs and two outputs at the nozzle positions drawn by the schematic, with
        /// indexes matching Calculate(object): 0 for process and 1 for fuel or flue gas.
        /// </summary>
        public void CreateConnectors()
        {
            float w = GraphicObject.Width;
            float h = GraphicObject.Height;
            float xS = GraphicObject.X;
            float yS = GraphicObject.Y;

            // When two inputs already exist, as after a reload, the existing connectors are
            // repositioned and renamed instead of added, so their stream connections are kept.
            if (GraphicObject.InputConnectors.Count == 2)
            {
                GraphicObject.InputConnectors[0].Position = new Point(xS, yS + 0.45f * h);
                GraphicObject.InputConnectors[0].ConnectorName = "Process Stream In";
                GraphicObject.InputConnectors[1].Position = new Point(xS, yS + 0.90f * h);
                GraphicObject.InputConnectors[1].ConnectorName = "Fuel Stream In";
                GraphicObject.OutputConnectors[0].Position = new Point(xS + w, yS + 0.77f * h);
                GraphicObject.OutputConnectors[0].ConnectorName = "Process Stream Out";
                // The second outlet is placed on the top edge at 60% width, pointing up over the
                // stack.
                GraphicObject.OutputConnectors[1].Position = new Point(xS + 0.6f * w, yS);
                GraphicObject.OutputConnectors[1].Type = ConType.ConOut;
                GraphicObject.OutputConnectors[1].Direction = ConDir.Up;
                GraphicObject.OutputConnectors[1].ConnectorName = "Fuel Stream Out";
            }
            else
            {
                // Otherwise four connectors are added at the object's corners. A later call that
                // finds two inputs moves them to the nozzle positions.
                var ic1 = new ConnectionPoint { Position = new Point(xS, yS + h), Type = ConType.ConIn, Direction = ConDir.Right, ConnectorName = "Process Stream In" };
                GraphicObject.InputConnectors.Add(ic1);
                var ic2 = new ConnectionPoint { Position = new Point(xS, yS), Type = ConType.ConIn, Direction = ConDir.Right, ConnectorName = "Fuel Stream In" };
                GraphicObject.InputConnectors.Add(ic2);
                var oc1 = new ConnectionPoint { Position = new Point(xS + w, yS + h), Type = ConType.ConOut, Direction = ConDir.Right, ConnectorName = "Process Stream Out" };
                GraphicObject.OutputConnectors.Add(oc1);
                var oc2 = new ConnectionPoint { Position = new Point(xS + w, yS), Type = ConType.ConOut, Direction = ConDir.Right, ConnectorName = "Fuel Stream Out" };
                GraphicObject.OutputConnectors.Add(oc2);
            }
            // The heater exchanges heat only through its streams, so the energy connector is
            // turned off.
            GraphicObject.EnergyConnector.Active = false;
        }

        /// <summary>
        /// Builds the side panel. It shows only buttons; each one opens a separate form that edits
        /// Config or the specifications directly.
        /// </summary>
        public void PopulateEditorPanel(object ctner)
        {
            var container = (Eto.Forms.DynamicLayout)ctner;
            var su = FlowSheet.FlowsheetOptions.SelectedUnitSystem;
            var nf = FlowSheet.FlowsheetOptions.NumberFormat;

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Fired Heater");
            WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container,
                "Fired heater with combustion, radiant, convection, shield, and stack models. " +
                "Use the buttons below to edit each section.",
            false);

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Parameters");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "General Parameters...", null, (btn, e) =>
            {
                ShowFiredHeaterParametersForm(nf, su);
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Geometry");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Radiant Section...", null, (btn, e) =>
            {
                ShowReflectionForm("Fired Heater — Radiant Section", Config.RadiantSection, nf);
            });
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Convection Section...", null, (btn, e) =>
            {
                ShowReflectionForm("Fired Heater — Convection Section", Config.ConvectionSection, nf);
            });
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Shield Section...", null, (btn, e) =>
            {
                ShowShieldForm(nf);
            });
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "Stack...", null, (btn, e) =>
            {
                ShowReflectionForm("Fired Heater — Stack", Config.Stack, nf);
            });

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Results");
            WELNOLIO.UI.Shared.Common.CreateAndAddButtonRow(container, "View Results...", null, (btn, e) =>
            {
                ShowFiredHeaterResultsForm(nf, su);
            });
        }

        /// <summary>
        /// Asks the flowsheet to recalculate after an edit, but only when the global setting for
        /// solving on editor changes is on.
        /// </summary>
        private void CallSolverIfNeededFH()
        {
            if (WELNOLIO.GlobalSettings.Settings.CallSolverOnEditorPropertyChanged)
                FlowSheet.RequestCalculation(null, false);
        }

        /// <summary>
        /// Edits the mode choices, the operating fractions and the three specifications. Values are
        /// converted from the flowsheet's unit system into SI as they are stored.
        /// </summary>
        private void ShowFiredHeaterParametersForm(string nf, Interfaces.IUnitsOfMeasure su)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Furnace Configuration");
            // The dropdown index is cast straight to the enum, so the order of each list must
            // match the order of its enum's values.
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Furnace Type",
                new List<string> { "Vertical Cylindrical Upfired", "Box Horizontal", "Box Vertical" },
                (int)Config.FurnaceType,
                (dd, e) => { Config.FurnaceType = (Enums.FurnaceType)dd.SelectedIndex; CallSolverIfNeededFH(); }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Draft Type",
                new List<string> { "Natural", "Forced", "Induced" },
                (int)Config.DraftType,
                (dd, e) => { Config.DraftType = (Enums.DraftType)dd.SelectedIndex; CallSolverIfNeededFH(); }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, "Specification Mode",
                new List<string> { "Outlet Temperature", "Duty", "Fuel Flow Rate" },
                (int)Config.SpecMode,
                (dd, e) => { Config.SpecMode = (Enums.FurnaceSpecMode)dd.SelectedIndex; CallSolverIfNeededFH(); }, null);

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Operating Parameters");
            // Excess air and wall heat loss are typed as fractions here, while GetPropertyValue
            // and SetPropertyValue present them as percentages.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Excess Air (fraction)", Config.ExcessAir,
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { Config.ExcessAir = WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text); CallSolverIfNeededFH(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Wall Heat Loss (fraction)", Config.WallHeatLossFraction,
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { Config.WallHeatLossFraction = WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text); CallSolverIfNeededFH(); } }, null);

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Specifications");
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Specified Outlet T (" + su.temperature + ")",
                WELNOLIO.ExtensionMethods.General.ConvertFromSI(SpecifiedOutletTemperature, su.temperature),
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { SpecifiedOutletTemperature = WELNOLIO.ExtensionMethods.General.ConvertToSI(WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text), su.temperature); CallSolverIfNeededFH(); } }, null);
            // SpecifiedDuty is held in W, but the heat-flow conversion here is fed kilowatts: it
            // is divided by 1000 before display and multiplied back after parsing.
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Specified Duty (" + su.heatflow + ")",
                WELNOLIO.ExtensionMethods.General.ConvertFromSI(SpecifiedDuty / 1000, su.heatflow),
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { SpecifiedDuty = WELNOLIO.ExtensionMethods.General.ConvertToSI(WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text), su.heatflow) * 1000; CallSolverIfNeededFH(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Internal HT Coefficient (" + su.heat_transf_coeff + ")",
                WELNOLIO.ExtensionMethods.General.ConvertFromSI(InternalHeatTransferCoefficient, su.heat_transf_coeff),
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { InternalHeatTransferCoefficient = WELNOLIO.ExtensionMethods.General.ConvertToSI(WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text), su.heat_transf_coeff); CallSolverIfNeededFH(); } }, null);

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Fired Heater — Parameters", 600, 520, container).Show();
        }

        /// <summary>
        /// Builds an editor from the target's public read-write properties: checkboxes for bools,
        /// text boxes for ints and doubles, and dropdowns for enums. Values are shown and stored as
        /// held, with no unit conversion.
        /// </summary>
        private void ShowReflectionForm(string title, object target, string nf)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            if (target == null)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container, "(not initialized)", false);
                WELNOLIO.UI.Shared.Common.GetDefaultEditorForm(title, 520, 300, container).Show();
                return;
            }

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, title);
            var t = target.GetType();
            foreach (var prop in t.GetProperties().Where(p => p.CanRead && p.CanWrite
                         && (p.PropertyType == typeof(double) || p.PropertyType == typeof(int) || p.PropertyType == typeof(bool))).ToList())
            {
                // Each handler captures its own copy of the property, so every field writes to the
                // right property.
                var propRef = prop;
                if (propRef.PropertyType == typeof(bool))
                {
                    var val = (bool)propRef.GetValue(target);
                    WELNOLIO.UI.Shared.Common.CreateAndAddCheckBoxRow(container, propRef.Name, val,
                        (chk, e) => { propRef.SetValue(target, chk.Checked.GetValueOrDefault()); CallSolverIfNeededFH(); }, null);
                }
                else if (propRef.PropertyType == typeof(int))
                {
                    var val = (int)propRef.GetValue(target);
                    // Int fields parse as a double expression and are truncated. Example: 7.9 is
                    // stored as 7.
                    WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", propRef.Name, val,
                        (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { propRef.SetValue(target, (int)WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text)); CallSolverIfNeededFH(); } }, null);
                }
                else
                {
                    var val = (double)propRef.GetValue(target);
                    WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, propRef.Name, val,
                        (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { propRef.SetValue(target, WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text)); CallSolverIfNeededFH(); } }, null);
                }
            }
            foreach (var prop in t.GetProperties().Where(p => p.CanRead && p.CanWrite && p.PropertyType.IsEnum).ToList())
            {
                var propRef = prop;
                var values = Enum.GetNames(propRef.PropertyType).ToList();
                // The dropdown index is the value's position in Enum.GetValues, falling back to 0
                // if the current value is not found. The handler maps the selected index back the
                // same way.
                var val = Array.IndexOf(Enum.GetValues(propRef.PropertyType), propRef.GetValue(target));
                WELNOLIO.UI.Shared.Common.CreateAndAddDropDownRow(container, propRef.Name, values, val < 0 ? 0 : val,
                    (dd, e) => { propRef.SetValue(target, Enum.GetValues(propRef.PropertyType).GetValue(dd.SelectedIndex)); CallSolverIfNeededFH(); }, null);
            }

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm(title, 560, 560, container).Show();
        }

        /// <summary>
        /// Explicit form for the shield section, covering its enabled flag, counts, tube size and
        /// radiant fraction, with values stored as typed.
        /// </summary>
        private void ShowShieldForm(string nf)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            var s = Config.ShieldSection;
            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Shield Section");
            WELNOLIO.UI.Shared.Common.CreateAndAddCheckBoxRow(container, "Enabled", s.Enabled,
                (chk, e) => { s.Enabled = chk.Checked.GetValueOrDefault(); CallSolverIfNeededFH(); }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Number of Rows", s.NumberOfRows,
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { s.NumberOfRows = (int)WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text); CallSolverIfNeededFH(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, "N0", "Number of Tubes", s.NumberOfTubes,
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { s.NumberOfTubes = (int)WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text); CallSolverIfNeededFH(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tube Outer Diameter (m)", s.TubeOuterDiameter,
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { s.TubeOuterDiameter = WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text); CallSolverIfNeededFH(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Tube Effective Length (m)", s.TubeEffectiveLength,
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { s.TubeEffectiveLength = WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text); CallSolverIfNeededFH(); } }, null);
            WELNOLIO.UI.Shared.Common.CreateAndAddTextBoxRow(container, nf, "Radiant Fraction", s.RadiantFraction,
                (tb, e) => { if (WELNOLIO.ExtensionMethods.General.IsValidDoubleExpression(tb.Text)) { s.RadiantFraction = WELNOLIO.ExtensionMethods.General.ParseExpressionToDouble(tb.Text); CallSolverIfNeededFH(); } }, null);
            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Fired Heater — Shield Section", 520, 380, container).Show();
        }

        /// <summary>
        /// Shows the last solve's results, or a notice if none exists yet. Each section block
        /// appears only when its result object is present.
        /// </summary>
        private void ShowFiredHeaterResultsForm(string nf, Interfaces.IUnitsOfMeasure su)
        {
            var container = WELNOLIO.UI.Shared.Common.GetDefaultContainer();
            if (Results == null)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddDescriptionRow(container, "No results available. Run the simulation first.", false);
                WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Fired Heater — Results", 520, 200, container).Show();
                return;
            }

            WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Global");
            // Duties are divided by 1000 before the heat-flow conversion, matching how duties are
            // handled in the other forms.
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Total Duty Absorbed",
                WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.TotalDutyAbsorbed / 1000, su.heatflow).ToString(nf) + " " + su.heatflow);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Total Heat Released",
                WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.TotalHeatReleased / 1000, su.heatflow).ToString(nf) + " " + su.heatflow);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Thermal Efficiency (%)",
                (Results.ThermalEfficiency * 100).ToString(nf));
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Fuel Consumption",
                WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.FuelConsumption, su.massflow).ToString(nf) + " " + su.massflow);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Process Outlet T",
                WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.ProcessOutletTemperature, su.temperature).ToString(nf) + " " + su.temperature);
            WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Flue Gas Outlet T",
                WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.FlueGasOutletTemperature, su.temperature).ToString(nf) + " " + su.temperature);

            if (Results.RadiantSection != null)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Radiant Section");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Duty Absorbed",
                    WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.RadiantSection.DutyAbsorbed / 1000, su.heatflow).ToString(nf) + " " + su.heatflow);
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Bridgewall T",
                    WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.RadiantSection.BridgewallTemperature, su.temperature).ToString(nf) + " " + su.temperature);
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Max Tube Skin T",
                    WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.RadiantSection.MaxTubeSkinTemperature, su.temperature).ToString(nf) + " " + su.temperature);
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Max Heat Flux (kW/m²)",
                    (Results.RadiantSection.MaxHeatFlux / 1000.0).ToString(nf));
            }

            if (Results.ConvectionSection != null)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Convection Section");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Duty Absorbed",
                    WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.ConvectionSection.DutyAbsorbed / 1000, su.heatflow).ToString(nf) + " " + su.heatflow);
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Gas Outlet T",
                    WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.ConvectionSection.FlueGasOutletTemperature, su.temperature).ToString(nf) + " " + su.temperature);
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Overall U (W/m²K)",
                    Results.ConvectionSection.OverallHeatTransferCoefficient.ToString(nf));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "LMTD",
                    WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.ConvectionSection.LMTD, su.deltaT).ToString(nf) + " " + su.deltaT);
            }

            if (Results.DraftAndEmissions != null)
            {
                WELNOLIO.UI.Shared.Common.CreateAndAddLabelRow(container, "Draft & Emissions");
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Stack Exit T",
                    WELNOLIO.ExtensionMethods.General.ConvertFromSI(Results.DraftAndEmissions.StackExitTemperature, su.temperature).ToString(nf) + " " + su.temperature);
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "Net Draft (Pa)",
                    Results.DraftAndEmissions.NetDraft.ToString(nf));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "CO2 (kg/h)",
                    (Results.DraftAndEmissions.CO2MassFlow * 3600).ToString(nf));
                WELNOLIO.UI.Shared.Common.CreateAndAddTwoLabelsRow(container, "NOx (mg/Nm³)",
                    Results.DraftAndEmissions.NOxConcentration.ToString(nf));
            }

            WELNOLIO.UI.Shared.Common.GetDefaultEditorForm("Fired Heater — Results", 620, 640, container).Show();
        }

        public override string GetDisplayName() => "Fired Heater";
        public override string GetDisplayDescription() => Description;
        public override object GetIconBitmap() => Properties.Resources.fired_heater_icon_64px;

        /// <summary>
        /// Returns the 64 px icon encoded as PNG bytes.
        /// </summary>
        public override byte[] GetIconBitmapBytes()
        {
            using (var ms = new System.IO.MemoryStream())
            {
                Properties.Resources.fired_heater_icon_64px.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                return ms.ToArray();
            }
        }

        /// <summary>
        /// Opens the editor window, or brings it to the front. A disposed window is replaced with a
        /// new one bound to this object.
        /// </summary>
        public override void DisplayEditForm()
        {
            if (f == null)
            {
                f = new Editors.FormEditorFiredHeater() { SimObject = this };
                f.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(f);
            }
            else if (f.IsDisposed)
            {
                f = new Editors.FormEditorFiredHeater() { SimObject = this };
                f.Tag = "ObjectEditor";
                FlowSheet.DisplayForm(f);
            }
            else
                f.Activate();
        }

        /// <summary>
        /// Refreshes the open editor, marshalling to the UI thread when called from another thread.
        /// </summary>
        public override void UpdateEditForm()
        {
            if (f != null && !f.IsDisposed)
            {
                if (f.InvokeRequired)
                    WELNOLIO.ExtensionMethods.General.UIThreadInvoke(f, f.UpdateInfo);
                else
                    f.UpdateInfo();
            }
        }

        /// <summary>
        /// Closes the editor and drops the reference, so the next DisplayEditForm builds a fresh
        /// one.
        /// </summary>
        public override void CloseEditForm()
        {
            if (f != null && !f.IsDisposed)
            {
                f.Close();
                f = null;
            }
        }

        /// <summary>
        /// Clones through a JSON round trip. Results and the stream references are ignored by JSON,
        /// so the copy has no results until it is solved.
        /// </summary>
        public override object CloneJSON()
        {
            return Newtonsoft.Json.JsonConvert.DeserializeObject<FiredHeaterUnitOperation>(
                Newtonsoft.Json.JsonConvert.SerializeObject(this));
        }

        /// <summary>
        /// Clones through SaveData and LoadData, so the clone is subject to the same access-level
        /// check as saving.
        /// </summary>
        public override object CloneXML()
        {
            var obj = new FiredHeaterUnitOperation();
            ((ICustomXMLSerialization)obj).LoadData(SaveData());
            return obj;
        }

        /// <summary>
        /// Saving throws unless the access level is at least 3. Otherwise the base elements come
        /// first, followed by this object's serialized properties.
        /// </summary>
        public override List<XElement> SaveData()
        {
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 3)
                throw new Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.");

            List<XElement> elements = base.SaveData();
            elements.AddRange(XMLSerializer.XMLSerializer.Serialize(this));
            return elements;
        }

        /// <summary>
        /// Loads the base data first and then this object's properties from the same elements. The
        /// result of the latter is returned.
        /// </summary>
        public override bool LoadData(List<XElement> data)
        {
            base.LoadData(data);
            return XMLSerializer.XMLSerializer.Deserialize(this, data);
        }

        private static double ConvFromSI(string unit, double value)
            => WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertFromSI(unit, value);
        private static double ConvToSI(string unit, double value)
            => WELNOLIO.SharedClasses.SystemsOfUnits.Converter.ConvertToSI(unit, value);

        /// <summary>
        /// Names of the writable properties exposed to the host. Each one needs matching cases in
        /// GetPropertyValueSI, GetPropertyUnit and SetPropertyValue.
        /// </summary>
        private static readonly string[] _inputProps = {
            "Furnace Type", "Draft Type", "Specification Mode",
            "Specified Outlet Temperature", "Specified Duty",
            "Internal Heat Transfer Coefficient", "Excess Air", "Wall Heat Loss Fraction",
            "Radiant Chamber Length", "Radiant Chamber Width", "Radiant Chamber Height",
            "Radiant Tube Outer Diameter", "Radiant Tube Wall Thickness",
            "Radiant Tube Effective Length", "Radiant Number of Tubes",
            "Radiant Number of Passes", "Radiant Tube Pitch", "Radiant Tube-to-Wall Distance",
            "Radiant Tube Thermal Conductivity", "Radiant Tube Emissivity",
            "Radiant Refractory Emissivity", "Radiant Refractory Thickness", "Radiant Refractory Conductivity",
            "Convection Tube Outer Diameter", "Convection Tube Wall Thickness",
            "Convection Tube Effective Length", "Convection Number of Tubes",
            "Convection Number of Rows", "Convection Number of Passes",
            "Convection Transverse Pitch", "Convection Longitudinal Pitch",
            "Convection Tube Thermal Conductivity", "Convection Tube Arrangement",
            "Convection Fin Type", "Convection Fin Height", "Convection Fin Thickness",
            "Convection Fin Density", "Convection Fin Thermal Conductivity",
            "Convection Duct Width", "Convection Duct Height",
            "Shield Section Enabled", "Shield Number of Rows", "Shield Number of Tubes",
            "Shield Tube Outer Diameter", "Shield Tube Effective Length", "Shield Radiant Fraction",
            "Stack Height", "Stack Inner Diameter", "Stack Ambient Temperature",
            "Stack Ambient Pressure", "Stack Ambient Relative Humidity"
        };

        /// <summary>
        /// Names of the read-only result properties. They are served by the nested results switch
        /// in GetPropertyValueSI.
        /// </summary>
        private static readonly string[] _outputProps = {
            "Total Duty Absorbed", "Total Heat Released", "Thermal Efficiency",
            "Fuel Consumption", "Process Outlet Temperature", "Flue Gas Outlet Temperature",
            "Adiabatic Flame Temperature", "Fuel LHV (mass)", "Air Mass Flow",
            "Flue Gas Total Mass Flow", "Flue Gas CO2 Mole Fraction",
            "Flue Gas H2O Mole Fraction", "Flue Gas O2 Mole Fraction",
            "Flue Gas N2 Mole Fraction",
            "Radiant Duty Absorbed", "Radiant Fraction of Total Duty", "Bridgewall Temperature",
            "Radiant Average Heat Flux", "Radiant Maximum Heat Flux",
            "Average Tube Skin Temperature", "Maximum Tube Skin Temperature",
            "Gas Emissivity", "Exchange Factor", "Mean Beam Length",
            "Shield Duty Absorbed", "Shield Gas Outlet Temperature",
            "Convection Duty Absorbed", "Convection LMTD",
            "Overall Heat Transfer Coefficient", "External Heat Transfer Coefficient",
            "Convection Reynolds Number", "Fin Efficiency",
            "Stack Exit Temperature", "Available Draft", "Net Draft",
            "Stack Velocity", "Stack Loss Fraction", "Stack Volumetric Flow",
            "CO2 Mass Flow", "SO2 Mass Flow", "NOx Concentration", "NOx Mass Flow"
        };

        /// <summary>
        /// Read-only and writable requests return only this class's lists; only the all-properties
        /// request adds the base class's names.
        /// </summary>
        public override string[] GetProperties(Interfaces.Enums.PropertyType proptype)
        {
            var baseProperties = base.GetProperties(proptype);

            switch (proptype)
            {
                case Interfaces.Enums.PropertyType.RO:
                    return _outputProps;
                case Interfaces.Enums.PropertyType.WR:
                    return _inputProps;
                default:
                    return _inputProps.Concat(_outputProps).Concat(baseProperties).ToArray();
            }
        }

        /// <summary>
        /// Uses the caller's unit system when it is a Units instance, and otherwise falls back to
        /// the flowsheet's selected system.
        /// </summary>
        private Units ResolveUnits(Interfaces.IUnitsOfMeasure su)
            => su as Units ?? FlowSheet?.FlowsheetOptions?.SelectedUnitSystem as Units;

        /// <summary>
        /// Properties the switches below return and store in SI as held; Get/SetPropertyValue
        /// convert them with the unit GetPropertyUnit gives.
        /// </summary>
        private static readonly HashSet<string> _siProps = new HashSet<string> {
            "Internal Heat Transfer Coefficient", "Radiant Chamber Length", "Radiant Chamber Width", "Radiant Chamber Height",
            "Radiant Tube Outer Diameter", "Radiant Tube Wall Thickness", "Radiant Tube Effective Length", "Radiant Tube Pitch",
            "Radiant Tube-to-Wall Distance", "Radiant Tube Thermal Conductivity", "Radiant Refractory Thickness",
            "Radiant Refractory Conductivity", "Convection Tube Outer Diameter", "Convection Tube Wall Thickness",
            "Convection Tube Effective Length", "Convection Transverse Pitch", "Convection Longitudinal Pitch",
            "Convection Tube Thermal Conductivity", "Convection Fin Height", "Convection Fin Thickness",
            "Convection Fin Thermal Conductivity", "Convection Duct Width", "Convection Duct Height",
            "Shield Tube Outer Diameter", "Shield Tube Effective Length", "Stack Height", "Stack Inner Diameter",
            "Mean Beam Length", "Convection LMTD", "Overall Heat Transfer Coefficient", "External Heat Transfer Coefficient",
            "Stack Velocity", "Stack Volumetric Flow"
        };

        /// <summary>
        /// Gets the SI value, then converts it only when it is a double listed in _siProps, using
        /// the unit GetPropertyUnit reports. Other values arrive already in display units.
        /// </summary>
        public override object GetPropertyValue(string prop, Interfaces.IUnitsOfMeasure su = null)
        {
            var v = GetPropertyValueSI(prop, su);
            return v is double d && _siProps.Contains(prop) ? d.ConvertFromSI(GetPropertyUnit(prop, su)) : v;
        }

        /// <summary>
        /// Returns each input straight from Config or the specifications. Results are returned only
        /// once a solve exists. Some cases convert here, so they are left out of _siProps to avoid
        /// converting twice.
        /// </summary>
        private object GetPropertyValueSI(string prop, Interfaces.IUnitsOfMeasure su)
        {
            var u = ResolveUnits(su);
            var cfg = Config;
            var r = Results;
            switch (prop)
            {
                // === Mode + Design Inputs ===
                case "Furnace Type": return cfg.FurnaceType.ToString();
                case "Draft Type": return cfg.DraftType.ToString();
                case "Specification Mode": return cfg.SpecMode.ToString();
                // Temperatures, duties and pressures convert here with the resolved unit system
                // rather than through _siProps.
                case "Specified Outlet Temperature": return SpecifiedOutletTemperature.ConvertFromSI(u.temperature);
                case "Specified Duty": return (SpecifiedDuty / 1000).ConvertFromSI(u.heatflow);
                case "Internal Heat Transfer Coefficient": return InternalHeatTransferCoefficient;
                // Fractions are shown as percentages. Example: an excess air of 0.15 reads as 15.
                case "Excess Air": return cfg.ExcessAir * 100;
                case "Wall Heat Loss Fraction": return cfg.WallHeatLossFraction * 100;
                // Radiant Section
                case "Radiant Chamber Length": return cfg.RadiantSection.Length;
                case "Radiant Chamber Width": return cfg.RadiantSection.Width;
                case "Radiant Chamber Height": return cfg.RadiantSection.Height;
                case "Radiant Tube Outer Diameter": return cfg.RadiantSection.TubeOuterDiameter;
                case "Radiant Tube Wall Thickness": return cfg.RadiantSection.TubeWallThickness;
                case "Radiant Tube Effective Length": return cfg.RadiantSection.TubeEffectiveLength;
                // Integer counts are returned as doubles, which gives callers a numeric value like
                // the other geometry fields.
                case "Radiant Number of Tubes": return (double)cfg.RadiantSection.NumberOfTubes;
                case "Radiant Number of Passes": return (double)cfg.RadiantSection.NumberOfPasses;
                case "Radiant Tube Pitch": return cfg.RadiantSection.TubePitch;
                case "Radiant Tube-to-Wall Distance": return cfg.RadiantSection.TubeToWallDistance;
                case "Radiant Tube Thermal Conductivity": return cfg.RadiantSection.TubeThermalConductivity;
                case "Radiant Tube Emissivity": return cfg.RadiantSection.TubeEmissivity;
                case "Radiant Refractory Emissivity": return cfg.RadiantSection.RefractoryEmissivity;
                case "Radiant Refractory Thickness": return cfg.RadiantSection.RefractoryThickness;
                case "Radiant Refractory Conductivity": return cfg.RadiantSection.RefractoryConductivity;
                // Convection Section
                case "Convection Tube Outer Diameter": return cfg.ConvectionSection.TubeOuterDiameter;
                case "Convection Tube Wall Thickness": return cfg.ConvectionSection.TubeWallThickness;
                case "Convection Tube Effective Length": return cfg.ConvectionSection.TubeEffectiveLength;
                case "Convection Number of Tubes": return (double)cfg.ConvectionSection.NumberOfTubes;
                case "Convection Number of Rows": return (double)cfg.ConvectionSection.NumberOfRows;
                case "Convection Number of Passes": return (double)cfg.ConvectionSection.NumberOfPasses;
                case "Convection Transverse Pitch": return cfg.ConvectionSection.TransversePitch;
                case "Convection Longitudinal Pitch": return cfg.ConvectionSection.LongitudinalPitch;
                case "Convection Tube Thermal Conductivity": return cfg.ConvectionSection.TubeThermalConductivity;
                case "Convection Tube Arrangement": return cfg.ConvectionSection.Arrangement.ToString();
                case "Convection Fin Type": return cfg.ConvectionSection.FinType.ToString();
                case "Convection Fin Height": return cfg.ConvectionSection.FinHeight;
                case "Convection Fin Thickness": return cfg.ConvectionSection.FinThickness;
                case "Convection Fin Density": return cfg.ConvectionSection.FinDensity;
                case "Convection Fin Thermal Conductivity": return cfg.ConvectionSection.FinThermalConductivity;
                case "Convection Duct Width": return cfg.ConvectionSection.DuctWidth;
                case "Convection Duct Height": return cfg.ConvectionSection.DuctHeight;
                // Shield Section
                case "Shield Section Enabled": return cfg.ShieldSection.Enabled ? "Yes" : "No";
                case "Shield Number of Rows": return (double)cfg.ShieldSection.NumberOfRows;
                case "Shield Number of Tubes": return (double)cfg.ShieldSection.NumberOfTubes;
                case "Shield Tube Outer Diameter": return cfg.ShieldSection.TubeOuterDiameter;
                case "Shield Tube Effective Length": return cfg.ShieldSection.TubeEffectiveLength;
                case "Shield Radiant Fraction": return cfg.ShieldSection.RadiantFraction;
                // Stack
                case "Stack Height": return cfg.Stack.Height;
                case "Stack Inner Diameter": return cfg.Stack.InnerDiameter;
                case "Stack Ambient Temperature": return cfg.Stack.AmbientTemperature.ConvertFromSI(u.temperature);
                case "Stack Ambient Pressure": return cfg.Stack.AmbientPressure.ConvertFromSI(u.pressure);
                case "Stack Ambient Relative Humidity": return cfg.Stack.AmbientRelativeHumidity * 100;
                // === Results ===
                default:
                    // With no results, every name not matched above returns 0.0, including names
                    // the base class would serve.
                    if (r == null) return 0.0;
                    switch (prop)
                    {
                        case "Total Duty Absorbed": return (r.TotalDutyAbsorbed / 1000).ConvertFromSI(u.heatflow);
                        case "Total Heat Released": return (r.TotalHeatReleased / 1000).ConvertFromSI(u.heatflow);
                        case "Thermal Efficiency": return r.ThermalEfficiency * 100;
                        case "Fuel Consumption": return r.FuelConsumption.ConvertFromSI(u.massflow);
                        case "Process Outlet Temperature": return r.ProcessOutletTemperature.ConvertFromSI(u.temperature);
                        case "Flue Gas Outlet Temperature": return r.FlueGasOutletTemperature.ConvertFromSI(u.temperature);
                        case "Adiabatic Flame Temperature": return r.Combustion != null ? r.Combustion.AdiabaticFlameTemperature.ConvertFromSI(u.temperature) : 0.0;
                        // Divided by 1e6 to MJ/kg, the unit GetPropertyUnit gives.
                        case "Fuel LHV (mass)": return (r.Combustion?.LHVMass ?? 0) / 1e6;
                        case "Air Mass Flow": return r.Combustion != null ? r.Combustion.ActualAirMassFlow.ConvertFromSI(u.massflow) : 0.0;
                        case "Flue Gas Total Mass Flow": return r.Combustion != null ? r.Combustion.FlueGasTotalMassFlow.ConvertFromSI(u.massflow) : 0.0;
                        // The tuple order is CO2, H2O, N2, O2, SO2, so N2 is Item3 and O2 is
                        // Item4.
                        case "Flue Gas CO2 Mole Fraction": return (r.Combustion?.FlueGasMoleFractions.Item1 ?? 0) * 100;
                        case "Flue Gas H2O Mole Fraction": return (r.Combustion?.FlueGasMoleFractions.Item2 ?? 0) * 100;
                        case "Flue Gas O2 Mole Fraction": return (r.Combustion?.FlueGasMoleFractions.Item4 ?? 0) * 100;
                        case "Flue Gas N2 Mole Fraction": return (r.Combustion?.FlueGasMoleFractions.Item3 ?? 0) * 100;
                        // Radiant results
                        case "Radiant Duty Absorbed": return r.RadiantSection != null ? (r.RadiantSection.DutyAbsorbed / 1000).ConvertFromSI(u.heatflow) : 0.0;
                        case "Radiant Fraction of Total Duty": return (r.RadiantSection?.FractionOfTotalDuty ?? 0) * 100;
                        case "Bridgewall Temperature": return r.RadiantSection != null ? r.RadiantSection.BridgewallTemperature.ConvertFromSI(u.temperature) : 0.0;
                        case "Radiant Average Heat Flux": return r.RadiantSection?.AverageHeatFlux ?? 0;
                        case "Radiant Maximum Heat Flux": return r.RadiantSection?.MaxHeatFlux ?? 0;
                        case "Average Tube Skin Temperature": return r.RadiantSection != null ? r.RadiantSection.AverageTubeSkinTemperature.ConvertFromSI(u.temperature) : 0.0;
                        case "Maximum Tube Skin Temperature": return r.RadiantSection != null ? r.RadiantSection.MaxTubeSkinTemperature.ConvertFromSI(u.temperature) : 0.0;
                        case "Gas Emissivity": return r.RadiantSection?.GasEmissivity ?? 0;
                        case "Exchange Factor": return r.RadiantSection?.ExchangeFactor ?? 0;
                        case "Mean Beam Length": return r.RadiantSection?.MeanBeamLength ?? 0;
                        // Shield results
                        case "Shield Duty Absorbed": return r.ShieldSection != null ? (r.ShieldSection.DutyAbsorbed / 1000).ConvertFromSI(u.heatflow) : 0.0;
                        case "Shield Gas Outlet Temperature": return r.ShieldSection != null ? r.ShieldSection.GasOutletTemperature.ConvertFromSI(u.temperature) : 0.0;
                        // Convection results
                        case "Convection Duty Absorbed": return r.ConvectionSection != null ? (r.ConvectionSection.DutyAbsorbed / 1000).ConvertFromSI(u.heatflow) : 0.0;
                        case "Convection LMTD": return r.ConvectionSection?.LMTD ?? 0;
                        case "Overall Heat Transfer Coefficient": return r.ConvectionSection?.OverallHeatTransferCoefficient ?? 0;
                        case "External Heat Transfer Coefficient": return r.ConvectionSection?.ExternalHeatTransferCoefficient ?? 0;
                        case "Convection Reynolds Number": return r.ConvectionSection?.ReynoldsNumber ?? 0;
                        case "Fin Efficiency": return r.ConvectionSection?.FinEfficiency ?? 0;
                        // Stack results
                        case "Stack Exit Temperature": return r.DraftAndEmissions != null ? r.DraftAndEmissions.StackExitTemperature.ConvertFromSI(u.temperature) : 0.0;
                        case "Available Draft": return r.DraftAndEmissions != null ? r.DraftAndEmissions.AvailableDraft.ConvertFromSI(u.pressure) : 0.0;
                        case "Net Draft": return r.DraftAndEmissions != null ? r.DraftAndEmissions.NetDraft.ConvertFromSI(u.pressure) : 0.0;
                        case "Stack Velocity": return r.DraftAndEmissions?.StackVelocity ?? 0;
                        case "Stack Loss Fraction": return (r.DraftAndEmissions?.StackLoss ?? 0) * 100;
                        case "Stack Volumetric Flow": return r.DraftAndEmissions?.StackVolumetricFlow ?? 0;
                        // Emissions
                        case "CO2 Mass Flow": return r.DraftAndEmissions != null ? r.DraftAndEmissions.CO2MassFlow.ConvertFromSI(u.massflow) : 0.0;
                        case "SO2 Mass Flow": return r.DraftAndEmissions != null ? r.DraftAndEmissions.SO2MassFlow.ConvertFromSI(u.massflow) : 0.0;
                        case "NOx Concentration": return r.DraftAndEmissions?.NOxConcentration ?? 0;
                        case "NOx Mass Flow": return r.DraftAndEmissions != null ? r.DraftAndEmissions.NOxMassFlow.ConvertFromSI(u.massflow) : 0.0;
                        default: return base.GetPropertyValue(prop, su);
                    }
            }
        }

        /// <summary>
        /// Reports the display unit for each name. The geometry and coefficient units listed here
        /// are the ones GetPropertyValue and SetPropertyValue use to convert the _siProps entries,
        /// so the two must agree.
        /// </summary>
        public override string GetPropertyUnit(string prop, Interfaces.IUnitsOfMeasure su = null)
        {
            var u = ResolveUnits(su);
            switch (prop)
            {
                case "Furnace Type": case "Draft Type": case "Specification Mode":
                case "Convection Tube Arrangement": case "Convection Fin Type":
                case "Shield Section Enabled":
                    return "";
                case "Specified Outlet Temperature": return u.temperature;
                case "Stack Ambient Temperature": return u.temperature;
                case "Specified Duty": return u.heatflow;
                case "Radiant Tube Thermal Conductivity":
                case "Radiant Refractory Conductivity":
                case "Convection Tube Thermal Conductivity":
                case "Convection Fin Thermal Conductivity":
                    return u.thermalConductivity;
                case "Excess Air":
                case "Stack Ambient Relative Humidity":
                case "Wall Heat Loss Fraction":
                    return "%";
                case "Stack Height":
                case "Radiant Tube Pitch":
                case "Convection Transverse Pitch":
                case "Radiant Chamber Length":
                case "Radiant Chamber Height":
                case "Convection Duct Height":
                case "Shield Tube Effective Length":
                case "Radiant Chamber Width":
                case "Convection Fin Height":
                case "Convection Duct Width":
                case "Radiant Tube Effective Length":
                case "Radiant Tube-to-Wall Distance":
                case "Convection Longitudinal Pitch":
                case "Convection Tube Effective Length":
                case "Mean Beam Length":
                    return u.distance;
                case "Radiant Tube Wall Thickness":
                case "Radiant Refractory Thickness":
                case "Convection Fin Thickness":
                case "Convection Tube Wall Thickness":
                    return u.thickness;
                case "Radiant Tube Outer Diameter":
                case "Convection Tube Outer Diameter":
                case "Shield Tube Outer Diameter":
                case "Stack Inner Diameter":
                    return u.diameter;
                case "Convection Number of Passes":
                case "Shield Number of Tubes":
                case "Convection Number of Rows":
                case "Radiant Number of Tubes":
                case "Shield Number of Rows":
                case "Radiant Number of Passes":
                case "Convection Number of Tubes":
                case "Shield Radiant Fraction":
                    return "";
                case "Convection Fin Density": return "fins/m";
                case "Stack Ambient Pressure": return u.pressure;
                case "Total Duty Absorbed": case "Total Heat Released":
                case "Radiant Duty Absorbed": case "Convection Duty Absorbed":
                case "Shield Duty Absorbed":
                    return u.heatflow;
                case "Thermal Efficiency": case "Stack Loss Fraction":
                case "Flue Gas O2 Mole Fraction": case "Flue Gas N2 Mole Fraction":
                case "Radiant Fraction of Total Duty":
                case "Flue Gas CO2 Mole Fraction": case "Flue Gas H2O Mole Fraction":
                    return "%";
                case "Fuel Consumption": case "Flue Gas Total Mass Flow": case "Air Mass Flow":
                case "CO2 Mass Flow": case "SO2 Mass Flow": case "NOx Mass Flow":
                    return u.massflow;
                case "Adiabatic Flame Temperature": case "Flue Gas Outlet Temperature":
                case "Bridgewall Temperature": case "Stack Exit Temperature":
                case "Average Tube Skin Temperature": case "Maximum Tube Skin Temperature":
                case "Shield Gas Outlet Temperature": case "Process Outlet Temperature":
                    return u.temperature;
                case "Fuel LHV (mass)":
                    return "MJ/kg";
                case "Radiant Average Heat Flux": return "W/m²";
                case "Radiant Maximum Heat Flux": return "W/m²";
                case "Overall Heat Transfer Coefficient":
                case "Internal Heat Transfer Coefficient":
                    return u.heat_transf_coeff;
                case "External Heat Transfer Coefficient":
                    return u.heat_transf_coeff;
                case "Convection LMTD": return u.deltaT;
                case "Convection Reynolds Number": return "";
                case "Fin Efficiency": return "";
                case "Gas Emissivity": return "";
                case "Exchange Factor": return "";
                case "Available Draft": case "Net Draft": return u.pressure;
                case "Stack Velocity": return u.velocity;
                case "Stack Volumetric Flow": return u.volumetricFlow;
                case "NOx Concentration": return "mg/Nm³";
                default: return base.GetPropertyUnit(prop, su);
            }
        }

        /// <summary>
        /// Parses the value, converts _siProps entries to SI, and stores it. Enum and flag cases
        /// parse the raw text instead. Names not handled here go to the base class.
        /// </summary>
        public override bool SetPropertyValue(string prop, object propval, Interfaces.IUnitsOfMeasure su = null)
        {
            var u = ResolveUnits(su);
            var cfg = Config;
            double d = 0;
            // The number is parsed with the invariant culture. Text that does not parse leaves d
            // at 0, which numeric cases then store.
            double.TryParse(propval?.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out d);
            // The conversion runs before the switch, so cases for _siProps names assign d as it
            // stands.
            if (_siProps.Contains(prop)) d = d.ConvertToSI(GetPropertyUnit(prop, su));

            switch (prop)
            {
                case "Furnace Type":
                    // Enum cases return true even when parsing fails; the setting is then left
                    // unchanged.
                    if (Enum.TryParse<Enums.FurnaceType>(propval?.ToString(), out var ft)) cfg.FurnaceType = ft; return true;
                case "Draft Type":
                    if (Enum.TryParse<Enums.DraftType>(propval?.ToString(), out var dr)) cfg.DraftType = dr; return true;
                case "Specification Mode":
                    if (Enum.TryParse<Enums.FurnaceSpecMode>(propval?.ToString(), out var sm)) cfg.SpecMode = sm; return true;
                case "Convection Tube Arrangement":
                    if (Enum.TryParse<Enums.TubeArrangement>(propval?.ToString(), out var at)) cfg.ConvectionSection.Arrangement = at; return true;
                case "Convection Fin Type":
                    if (Enum.TryParse<Enums.FinType>(propval?.ToString(), out var ft2)) cfg.ConvectionSection.FinType = ft2; return true;
                case "Shield Section Enabled":
                    // Yes or True, in any letter case, enables the shield; any other value
                    // disables it.
                    cfg.ShieldSection.Enabled = propval?.ToString()?.Equals("Yes", StringComparison.OrdinalIgnoreCase) == true
                        || propval?.ToString()?.Equals("True", StringComparison.OrdinalIgnoreCase) == true; return true;
                // Temperatures, the duty and the ambient pressure convert here through the
                // resolved units. The duty is multiplied by 1000 to be stored in W.
                case "Specified Outlet Temperature": SpecifiedOutletTemperature = d.ConvertToSI(u.temperature); return true;
                case "Specified Duty": SpecifiedDuty = d.ConvertToSI(u.heatflow) * 1000; return true;
                case "Stack Ambient Temperature": cfg.Stack.AmbientTemperature = d.ConvertToSI(u.temperature); return true;
                case "Stack Ambient Pressure": cfg.Stack.AmbientPressure = d.ConvertToSI(u.pressure); return true;
                case "Internal Heat Transfer Coefficient": InternalHeatTransferCoefficient = d; return true;
                // Percentages become fractions. Example: 15 is stored as 0.15.
                case "Excess Air": cfg.ExcessAir = d / 100; return true;
                case "Wall Heat Loss Fraction": cfg.WallHeatLossFraction = d / 100; return true;
                // Geometry values arrive converted to SI (_siProps).
                case "Radiant Chamber Length": cfg.RadiantSection.Length = d; return true;
                case "Radiant Chamber Width": cfg.RadiantSection.Width = d; return true;
                case "Radiant Chamber Height": cfg.RadiantSection.Height = d; return true;
                case "Radiant Tube Outer Diameter": cfg.RadiantSection.TubeOuterDiameter = d; return true;
                case "Radiant Tube Wall Thickness": cfg.RadiantSection.TubeWallThickness = d; return true;
                case "Radiant Tube Effective Length": cfg.RadiantSection.TubeEffectiveLength = d; return true;
                // Counts are truncated toward zero when cast to int.
                case "Radiant Number of Tubes": cfg.RadiantSection.NumberOfTubes = (int)d; return true;
                case "Radiant Number of Passes": cfg.RadiantSection.NumberOfPasses = (int)d; return true;
                case "Radiant Tube Pitch": cfg.RadiantSection.TubePitch = d; return true;
                case "Radiant Tube-to-Wall Distance": cfg.RadiantSection.TubeToWallDistance = d; return true;
                case "Radiant Tube Thermal Conductivity": cfg.RadiantSection.TubeThermalConductivity = d; return true;
                case "Radiant Tube Emissivity": cfg.RadiantSection.TubeEmissivity = d; return true;
                case "Radiant Refractory Emissivity": cfg.RadiantSection.RefractoryEmissivity = d; return true;
                case "Radiant Refractory Thickness": cfg.RadiantSection.RefractoryThickness = d; return true;
                case "Radiant Refractory Conductivity": cfg.RadiantSection.RefractoryConductivity = d; return true;
                case "Convection Tube Outer Diameter": cfg.ConvectionSection.TubeOuterDiameter = d; return true;
                case "Convection Tube Wall Thickness": cfg.ConvectionSection.TubeWallThickness = d; return true;
                case "Convection Tube Effective Length": cfg.ConvectionSection.TubeEffectiveLength = d; return true;
                case "Convection Number of Tubes": cfg.ConvectionSection.NumberOfTubes = (int)d; return true;
                case "Convection Number of Rows": cfg.ConvectionSection.NumberOfRows = (int)d; return true;
                case "Convection Number of Passes": cfg.ConvectionSection.NumberOfPasses = (int)d; return true;
                case "Convection Transverse Pitch": cfg.ConvectionSection.TransversePitch = d; return true;
                case "Convection Longitudinal Pitch": cfg.ConvectionSection.LongitudinalPitch = d; return true;
                case "Convection Tube Thermal Conductivity": cfg.ConvectionSection.TubeThermalConductivity = d; return true;
                case "Convection Fin Height": cfg.ConvectionSection.FinHeight = d; return true;
                case "Convection Fin Thickness": cfg.ConvectionSection.FinThickness = d; return true;
                case "Convection Fin Density": cfg.ConvectionSection.FinDensity = d; return true;
                case "Convection Fin Thermal Conductivity": cfg.ConvectionSection.FinThermalConductivity = d; return true;
                case "Convection Duct Width": cfg.ConvectionSection.DuctWidth = d; return true;
                case "Convection Duct Height": cfg.ConvectionSection.DuctHeight = d; return true;
                case "Shield Number of Rows": cfg.ShieldSection.NumberOfRows = (int)d; return true;
                case "Shield Number of Tubes": cfg.ShieldSection.NumberOfTubes = (int)d; return true;
                case "Shield Tube Outer Diameter": cfg.ShieldSection.TubeOuterDiameter = d; return true;
                case "Shield Tube Effective Length": cfg.ShieldSection.TubeEffectiveLength = d; return true;
                case "Shield Radiant Fraction": cfg.ShieldSection.RadiantFraction = d; return true;
                case "Stack Height": cfg.Stack.Height = d; return true;
                case "Stack Inner Diameter": cfg.Stack.InnerDiameter = d; return true;
                case "Stack Ambient Relative Humidity": cfg.Stack.AmbientRelativeHumidity = d / 100; return true;
                default:
                    return base.SetPropertyValue(prop, propval, su);
            }
        }
    }
}
