// Stand-in for the host simulator: a unit system: the unit string of each quantity (see
// SharedClasses.SystemsOfUnits.Units and Converter).
namespace WELNOLIO.Interfaces
{
    public interface IUnitsOfMeasure
    {
        string Name { get; }
        string temperature { get; set; }
        string pressure { get; set; }
        string deltaP { get; set; }
        string deltaT { get; set; }
        string massflow { get; set; }
        string molarflow { get; set; }
        string volumetricFlow { get; set; }
        string mass { get; set; }
        string density { get; set; }
        string molecularWeight { get; set; }
        string molar_conc { get; set; }
        string distance { get; set; }
        string diameter { get; set; }
        string thickness { get; set; }
        string area { get; set; }
        string volume { get; set; }
        string velocity { get; set; }
        string time { get; set; }
        string heatflow { get; set; }
        string enthalpy { get; set; }
        string entropy { get; set; }
        string heatCapacityCp { get; set; }
        string molar_enthalpy { get; set; }
        string molar_entropy { get; set; }
        string heat_transf_coeff { get; set; }
        string foulingfactor { get; set; }
        string thermalConductivity { get; set; }
        string viscosity { get; set; }
    }
}
