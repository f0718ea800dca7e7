using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.Streams;
using XMLSerializer;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    #region Configuration

    /// <summary>
    /// Configuration for the Neutralization Reactor unit operation.
    /// This reactor neutralizes electrolyte streams (acids and bases) 
    /// in an aqueous environment.
    /// </summary>
    public class NeutralizationReactorConfig
    {
        /// <summary>
        /// Thermal operation mode: Isothermal or Adiabatic
        /// </summary>
        public NeutralizationThermalMode ThermalMode { get; set; } = NeutralizationThermalMode.Isothermal;

        /// <summary>
        /// Outlet temperature in Kelvin (used only in Isothermal mode)
        /// </summary>
        public double OutletTemperature { get; set; } = 298.15;

        /// <summary>
        /// Whether to use the pressure from the inlet stream or a fixed pressure
        /// </summary>
        public bool UseInletPressure { get; set; } = true;

        /// <summary>
        /// Fixed outlet pressure in Pascals (used only when UseInletPressure is false)
        /// </summary>
        public double FixedPressure { get; set; } = 101325;

        /// <summary>
        /// Number of inlet stream connections to configure
        /// </summary>
        public int NumberOfInlets { get; set; } = 2;

        /// <summary>
        /// Serializes the configuration to XML elements.
        /// </summary>
        public List<XElement> SaveData()
        {
            // LoadData passes the same false flag; change both calls together so saved elements
            // still read back.
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        /// <summary>
        /// Deserializes the configuration from XML elements.
        /// </summary>
        public bool LoadData(List<XElement> data)
        {
            // Returns the serializer's success flag; properties absent from the data keep their
            // current values.
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        /// <summary>
        /// Creates a deep clone of this configuration instance.
        /// </summary>
        public NeutralizationReactorConfig Clone()
        {
            // Copies by round-tripping through the XML serializer, so the clone carries only what
            // SaveData writes; a property the serializer skips keeps its default in the copy.
            var clone = new NeutralizationReactorConfig();
            clone.LoadData(SaveData());
            return clone;
        }
    }

    #endregion

    #region Results

    /// <summary>
    /// Results and diagnostics from the last calculation of the Neutralization Reactor.
    /// </summary>
    public class NeutralizationReactorResults
    {
        /// <summary>
        /// Number of active (flowing) inlet streams
        /// </summary>
        public int ActiveInlets { get; set; } = 0;

        /// <summary>
        /// Outlet temperature in Kelvin
        /// </summary>
        public double OutletTemperature { get; set; } = double.NaN;

        /// <summary>
        /// Outlet pressure in Pascals
        /// </summary>
        public double OutletPressure { get; set; } = double.NaN;

        /// <summary>
        /// Outlet total molar flow in mol/s
        /// </summary>
        public double OutletMolarFlow { get; set; } = double.NaN;

        /// <summary>
        /// Outlet total mass flow in kg/s
        /// </summary>
        public double OutletMassFlow { get; set; } = double.NaN;

        /// <summary>
        /// Estimated pH of the outlet stream
        /// </summary>
        public double EstimatedPH { get; set; } = double.NaN;

        /// <summary>
        /// Net charge excess/deficiency in the outlet (meq/L)
        /// </summary>
        public double NetChargeExcess { get; set; } = double.NaN;

        /// <summary>
        /// Heat duty in Watts
        /// </summary>
        public double HeatDuty { get; set; } = double.NaN;

        /// <summary>
        /// Generates a formatted report of the calculation results.
        /// </summary>
        public string GenerateReport()
        {
            var sb = new StringBuilder();
            sb.AppendLine("=== Neutralization Reactor Results ===");
            sb.AppendLine();
            sb.AppendLine($"  Active inlets    : {ActiveInlets}");
            // Stored in Kelvin and shown in Celsius, e.g. 298.15 K prints as 25.00 °C.
            sb.AppendLine($"  Outlet T         : {OutletTemperature - 273.15:F2} °C");
            // Stored in Pa and shown in bar, e.g. 150000 Pa prints as 1.5000 bar.
            sb.AppendLine($"  Outlet P         : {OutletPressure / 100000.0:F4} bar");
            sb.AppendLine($"  Outlet molar flow: {OutletMolarFlow:G4} mol/s");
            // Stored in kg/s and shown in kg/h, e.g. 0.5 kg/s prints as 1800 kg/h.
            sb.AppendLine($"  Outlet mass flow : {OutletMassFlow * 3600.0:G4} kg/h");
            sb.AppendLine();
            // Only pH, charge excess and duty are skipped while NaN; the lines above print NaN
            // as-is when the outlet fields were never set.
            if (!double.IsNaN(EstimatedPH))
                sb.AppendLine($"  Estimated pH     : {EstimatedPH:F2}");
            if (!double.IsNaN(NetChargeExcess))
                sb.AppendLine($"  Net charge excess: {NetChargeExcess:G4} meq/L");
            if (!double.IsNaN(HeatDuty))
                sb.AppendLine($"  Heat duty        : {HeatDuty / 1000.0:F2} kW");
            return sb.ToString();
        }
    }

    #endregion
}
