/*
 * Estimates the pressure balance through the heater and stack, the stack emissions and the thermal
 * efficiency from one combustion result and a stack gas temperature. Buoyancy draft, from ambient
 * versus stack gas density, is set against the convection, radiant and stack friction losses.
 * Emissions come from the flue gas flows and the flame temperature. Efficiency comes from the
 * stack and wall losses and is capped by the absorbed duty.
 */
using System;
using WELNOLIO.UnitOperations.FiredHeater.Enums;

namespace WELNOLIO.UnitOperations.FiredHeater.Models
{
    public class DraftAndEmissionsResults
    {
        public double AvailableDraft { get; set; }
        public double ConvectionPressureDrop { get; set; }
        public double RadiantPressureDrop { get; set; }
        public double StackPressureDrop { get; set; }
        public double NetDraft { get; set; }
        public double StackVelocity { get; set; }
        public double CO2MassFlow { get; set; }
        public double SO2MassFlow { get; set; }
        public double NOxConcentration { get; set; }
        public double NOxMassFlow { get; set; }
        public double StackExitTemperature { get; set; }
        public double StackVolumetricFlow { get; set; }
        public double ThermalEfficiency { get; set; }
        public double StackLoss { get; set; }
        public double WallLoss { get; set; }
    }

    public static class DraftAndEmissionsModel
    {
        private const double g = 9.81;

        public static DraftAndEmissionsResults Calculate(
            StackGeometry stack,
            ConvectionSectionGeometry convGeometry,
            CombustionResults combustion,
            double stackGasTemperature,
            double totalDutyAbsorbed,
            double wallLossFraction,
            DraftType draftType)
        {
            var results = new DraftAndEmissionsResults();

            double T_stack = stackGasTemperature;
            double T_amb = stack.AmbientTemperature;
            double P_amb = stack.AmbientPressure;

            // Ideal-gas density of ambient air with molar mass 0.02896 kg/mol; at 101325 Pa and
            // 300.15 K this is about 1.176 kg/m³.
            double rho_amb = P_amb * 0.02896 / (8.314 * T_amb);
            double rho_stack = FlueGasProperties.Density(combustion, T_stack, P_amb);

            double H = stack.Height;
            // Buoyancy draft g·H·Δρ. For example, a 30 m stack with stack gas at 0.5 kg/m³ gives
            // 9.81 × 30 × 0.676 ≈ 199 Pa.
            double availableDraft = g * H * (rho_amb - rho_stack);
            results.AvailableDraft = availableDraft;

            // Convection bank gas density is taken at 200 K above the stack temperature. Its free
            // area uses only the bare tube diameter, even for finned tubes.
            double rho_conv = FlueGasProperties.Density(combustion, T_stack + 200, P_amb);
            double gapBack = (convGeometry.DuctWidth - convGeometry.TubesPerRow * convGeometry.TubeOuterDiameter) * convGeometry.TubeEffectiveLength;
            gapBack = Math.Max(gapBack, 0.1);
            double vConv = combustion.FlueGasTotalMassFlow / gapBack / rho_conv;

            double kConv = (convGeometry.Arrangement == TubeArrangement.Staggered) ? 1.0 : 0.7;
            // A loss of kConv velocity heads per tube row: 1.0 for staggered, 0.7 for inline.
            double convDeltaP = kConv * convGeometry.NumberOfRows * rho_conv * vConv * vConv / 2;
            results.ConvectionPressureDrop = convDeltaP;

            double radiantDeltaP = 5.0;
            results.RadiantPressureDrop = radiantDeltaP;

            double stackArea = Math.PI / 4 * stack.InnerDiameter * stack.InnerDiameter;
            double v_stack = combustion.FlueGasTotalMassFlow / (rho_stack * stackArea);
            results.StackVelocity = v_stack;
            results.StackVolumetricFlow = v_stack * stackArea;

            double fFric = 0.02;
            // Darcy friction with f = 0.02 over H/D velocity heads.
            double stackDeltaP = fFric * (H / stack.InnerDiameter) * rho_stack * v_stack * v_stack / 2;
            results.StackPressureDrop = stackDeltaP;

            double totalDraftLoss = convDeltaP + radiantDeltaP + stackDeltaP;
            // For natural draft, the losses are taken from the stack draft. Every other draft type
            // reports a fixed 50 Pa.
            if (draftType == DraftType.Natural)
            {
                results.NetDraft = availableDraft - totalDraftLoss;
            }
            else
            {
                results.NetDraft = 50.0;
            }

            results.CO2MassFlow = combustion.FlueGas_CO2 * 0.04401;
            results.SO2MassFlow = combustion.FlueGas_SO2 * 0.06406;

            double Tflame = combustion.AdiabaticFlameTemperature;
            // Percent O2 in the flue gas, fed to the NOx estimate.
            double O2moleFrac = combustion.FlueGasMoleFractions.O2 * 100;
            // O2 enters as a percentage, and the result is clamped to 20–500 mg/Nm³.
            double noxConc = 4e-8 * Math.Exp(0.01 * Tflame) * Math.Sqrt(O2moleFrac);
            noxConc = Math.Max(20, Math.Min(noxConc, 500));
            results.NOxConcentration = noxConc;

            // 0.02241 m³/mol is the molar volume at normal conditions, so flowVol is in Nm³ per
            // unit of the molar flow's time base. Multiplying mg/Nm³ by 1e-6 gives kg.
            double flowVol = combustion.FlueGasTotalMolarFlow * 0.02241;
            double noxMassFlow = noxConc * 1e-6 * flowVol;
            results.NOxMassFlow = noxMassFlow;

            results.StackExitTemperature = T_stack;

            double heatInput = combustion.HeatReleased;
            double cpGas = CombustionModel.CpFlueGasMean(combustion, T_stack);
            // Sensible heat carried out above ambient, as a fraction of the heat released. A zero
            // heat release divides by zero here.
            double stackLossMolar = combustion.FlueGasTotalMolarFlow * cpGas * (T_stack - T_amb);
            double stackLossFraction = stackLossMolar / heatInput;
            results.StackLoss = stackLossFraction;
            results.WallLoss = wallLossFraction;

            results.ThermalEfficiency = 1.0 - stackLossFraction - wallLossFraction;
            double dutyFrac = totalDutyAbsorbed / heatInput;
            // The efficiency is capped by the share of heat actually absorbed. For example, 1 −
            // 0.12 − 0.02 = 0.86, but if the absorbed duty is 0.84 of the heat released the result
            // is 0.84.
            results.ThermalEfficiency = Math.Min(results.ThermalEfficiency, dutyFrac);

            return results;
        }
    }
}
