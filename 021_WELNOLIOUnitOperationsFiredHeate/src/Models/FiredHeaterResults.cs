/*
 * Holds the computed results of a fired heater simulation: plant-wide totals, one results object
 * per section (combustion, radiant, optional shield, convection, draft and emissions) and a
 * temperature profile. GenerateReport turns these into a fixed-layout text report, converting
 * watts to MW and kelvin to °C as it goes. All section objects except ShieldSection are read
 * without a null check, so they must be assigned before the report is generated.
 */
using System.Collections.Generic;
using System.Text;

namespace WELNOLIO.UnitOperations.FiredHeater.Models
{
    /// <summary>
    /// Classe principal de resultados do aquecedor de combustão
    /// Contém resultados de cada seção
    /// </summary>
public class FiredHeaterResults
{
    // Propriedades principais de saída
    public double TotalDutyAbsorbed { get; set; }              // [W]
    public double TotalHeatReleased { get; set; }              // [W]
    /// <summary>
    /// GenerateReport does not print this property; it prints the efficiency from DraftAndEmissions
    /// instead.
    /// </summary>
    public double ThermalEfficiency { get; set; }              // [-]
    public double FuelConsumption { get; set; }                // [kg/s]
    
    /// <summary>
    /// Combustion, RadiantSection, ConvectionSection and DraftAndEmissions are read directly in
    /// GenerateReport, so a null here throws NullReferenceException there.
    /// </summary>
    public CombustionResults Combustion { get; set; }
    public RadiantSectionResults RadiantSection { get; set; }
    public ShieldSectionResults ShieldSection { get; set; }
    public ConvectionSectionResults ConvectionSection { get; set; }
    public DraftAndEmissionsResults DraftAndEmissions { get; set; }
    
    // Propriedades derivadas
    public double ProcessOutletTemperature { get; set; }       // [K]
    public double FlueGasOutletTemperature { get; set; }       // [K]
    /// <summary>
    /// Starts as an empty list, so a report built with no points just prints the table header.
    /// Values are stored in kelvin, and rows are printed in list order.
    /// </summary>
    public List<(string Section, double ProcessTemp, double FlueGasTemp)> TemperatureProfile { get; set; } = new List<(string Section, double ProcessTemp, double FlueGasTemp)>();
        
        /// <summary>
        /// Gera um relatório texto com todos os resultados
        /// </summary>
        public string GenerateReport()
        {
            var sb = new StringBuilder();
            
            sb.AppendLine("╔══════════════════════════════════════════════════════════════╗");
            sb.AppendLine("║            FIRED HEATER - SIMULATION REPORT                 ║");
            sb.AppendLine("╚══════════════════════════════════════════════════════════════╝");
            sb.AppendLine();
            
            // Seção de combustão
            sb.AppendLine("── COMBUSTION ─────────────────────────────────────────────────");
            // Watts are divided by 1e6 and shown with three decimals, e.g. 12,345,678 W prints as
            // 12.346 MW.
            sb.AppendLine($"  Heat released (LHV):           {TotalHeatReleased / 1e6:F3} MW");
            // Dividing the per-kilogram heating value by 1e6 gives the MJ/kg figure shown.
            sb.AppendLine($"  Fuel LHV:                      {Combustion.LHVMass / 1e6:F3} MJ/kg");
            sb.AppendLine($"  Air flow:                      {Combustion.ActualAirMassFlow:F2} kg/s");
            // Each temperature is printed in kelvin with °C in parentheses, found by subtracting
            // 273.15, e.g. 1473.15 K prints as 1473.2 K (1200.0 °C).
            sb.AppendLine($"  Adiabatic flame T:             {Combustion.AdiabaticFlameTemperature:F1} K " +
                         $"({Combustion.AdiabaticFlameTemperature - 273.15:F1} °C)");
            sb.AppendLine($"  Flue gas flow:                 {Combustion.FlueGasTotalMassFlow:F2} kg/s");
            var gasComp = Combustion.FlueGasMoleFractions;
            // Mole fractions are multiplied by 100 for percent, e.g. 0.0852 prints as 8.52%.
            sb.AppendLine($"  Composição (mol%): CO2={gasComp.CO2 * 100:F2}%  H2O={gasComp.H2O * 100:F2}%  " +
                         $"N2={gasComp.N2 * 100:F2}%  O2={gasComp.O2 * 100:F2}%");
            sb.AppendLine();
            
            // Seção radiante
            sb.AppendLine("── RADIANT SECTION ────────────────────────────────────────────");
            // FractionOfTotalDuty is a 0–1 fraction, multiplied by 100 and shown with one decimal.
            sb.AppendLine($"  Heat absorbed:                 {RadiantSection.DutyAbsorbed / 1e6:F3} MW " +
                         $"({RadiantSection.FractionOfTotalDuty * 100:F1}% of total)");
            sb.AppendLine($"  Bridgewall T:                  {RadiantSection.BridgewallTemperature:F1} K " +
                         $"({RadiantSection.BridgewallTemperature - 273.15:F1} °C)");
            // Heat fluxes are divided by 1000 to convert W/m² to kW/m², e.g. 35,000 prints as
            // 35.00.
            sb.AppendLine($"  Average heat flux:             {RadiantSection.AverageHeatFlux / 1000:F2} kW/m²");
            sb.AppendLine($"  Maximum heat flux:             {RadiantSection.MaxHeatFlux / 1000:F2} kW/m²");
            sb.AppendLine($"  Average tube skin T:           {RadiantSection.AverageTubeSkinTemperature:F1} K " +
                         $"({RadiantSection.AverageTubeSkinTemperature - 273.15:F1} °C)");
            sb.AppendLine($"  Maximum tube skin T:           {RadiantSection.MaxTubeSkinTemperature:F1} K " +
                         $"({RadiantSection.MaxTubeSkinTemperature - 273.15:F1} °C)");
            // Dimensionless radiation quantities get four decimals.
            sb.AppendLine($"  Gas emissivity:                {RadiantSection.GasEmissivity:F4}");
            sb.AppendLine($"  Exchange factor:               {RadiantSection.ExchangeFactor:F4}");
            sb.AppendLine($"  Mean beam length:              {RadiantSection.MeanBeamLength:F3} m");
            sb.AppendLine();
            
            // Seção shield (opcional)
            if (ShieldSection != null)
            {
                // This whole block is skipped when no shield results are set, so the report simply
                // has no shield heading.
                sb.AppendLine("── SHIELD SECTION ─────────────────────────────────────────────");
                sb.AppendLine($"  Heat absorbed:                 {ShieldSection.DutyAbsorbed / 1e6:F3} MW");
                sb.AppendLine($"  Gas T after shield:            {ShieldSection.GasOutletTemperature:F1} K " +
                             $"({ShieldSection.GasOutletTemperature - 273.15:F1} °C)");
                sb.AppendLine();
            }
            
            // Seção convectiva
            sb.AppendLine("── CONVECTION SECTION ─────────────────────────────────────────");
            sb.AppendLine($"  Heat absorbed:                 {ConvectionSection.DutyAbsorbed / 1e6:F3} MW");
            sb.AppendLine($"  Gas outlet T:                  {ConvectionSection.FlueGasOutletTemperature:F1} K " +
                         $"({ConvectionSection.FlueGasOutletTemperature - 273.15:F1} °C)");
            sb.AppendLine($"  Overall U:                     {ConvectionSection.OverallHeatTransferCoefficient:F2} W/(m²·K)");
            sb.AppendLine($"  External h:                    {ConvectionSection.ExternalHeatTransferCoefficient:F2} W/(m²·K)");
            sb.AppendLine($"  LMTD:                          {ConvectionSection.LMTD:F1} K");
            sb.AppendLine($"  Reynolds:                      {ConvectionSection.ReynoldsNumber:F0}");
            // The fin efficiency line appears only for values below 1.0; a value of 1.0 or more
            // suppresses it.
            if (ConvectionSection.FinEfficiency < 1.0)
            {
                sb.AppendLine($"  Fin efficiency:                {ConvectionSection.FinEfficiency:F3}");
            }
            sb.AppendLine();
            
            // Eficiência e emissões
            sb.AppendLine("── EFFICIENCY AND EMISSIONS ───────────────────────────────────");
            sb.AppendLine($"  Total duty absorbed:           {TotalDutyAbsorbed / 1e6:F3} MW");
            // Efficiency and both losses are fractions, multiplied by 100 for percent.
            sb.AppendLine($"  Thermal efficiency:            {DraftAndEmissions.ThermalEfficiency * 100:F2}%");
            sb.AppendLine($"  Stack loss:                    {DraftAndEmissions.StackLoss * 100:F2}%");
            sb.AppendLine($"  Wall loss:                     {DraftAndEmissions.WallLoss * 100:F2}%");
            sb.AppendLine($"  Stack outlet T:                {DraftAndEmissions.StackExitTemperature:F1} K " +
                         $"({DraftAndEmissions.StackExitTemperature - 273.15:F1} °C)");
            sb.AppendLine($"  Available draft:               {DraftAndEmissions.AvailableDraft:F1} Pa");
            sb.AppendLine($"  Net draft:                     {DraftAndEmissions.NetDraft:F1} Pa");
            sb.AppendLine($"  Stack velocity:                {DraftAndEmissions.StackVelocity:F2} m/s");
            // Mass flow in kg/s times 3600 gives kg/h, e.g. 0.5 kg/s prints as 1800.00 kg/h.
            sb.AppendLine($"  CO2:                           {DraftAndEmissions.CO2MassFlow * 3600:F2} kg/h");
            // Multiplying by 3600 and then 1000 converts kg/s to g/h, e.g. 0.0001 kg/s prints as
            // 360.00 g/h.
            sb.AppendLine($"  SO2:                           {DraftAndEmissions.SO2MassFlow * 3600 * 1000:F2} g/h");
            // NOx concentration is printed as stored, with no unit conversion.
            sb.AppendLine($"  NOx:                           {DraftAndEmissions.NOxConcentration:F1} mg/Nm³");
            sb.AppendLine();
            
            // Perfil de temperatura
            sb.AppendLine("── TEMPERATURE PROFILE ────────────────────────────────────────");
            // Column widths (-25 left-aligned, 15 right-aligned) match the data rows below, so
            // headers and values line up.
            sb.AppendLine($"  {"Section",-25} {"Process T [°C]",15} {"Gas T [°C]",15}");
            sb.AppendLine($"  {"─────────────────────────",-25} {"───────────────",15} {"───────────────",15}");
            
            foreach (var point in TemperatureProfile)
            {
                // Both profile temperatures are converted from kelvin to °C per row, in the same
                // column widths as the header.
                sb.AppendLine($"  {point.Section,-25} {point.ProcessTemp - 273.15,15:F1} {point.FlueGasTemp - 273.15,15:F1}");
            }
            
            sb.AppendLine();
            sb.AppendLine("══════════════════════════════════════════════════════════════");
            
            // Builds a new string on each call and changes no state, so the report can be
            // regenerated after results are updated.
            return sb.ToString();
        }
    }
}
