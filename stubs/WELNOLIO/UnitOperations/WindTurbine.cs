// Stand-in for the host simulator: the wind turbine farm, with the members plug-ins read after the host
// calculated it (wind m/s, air kg/m3, disk area m2, efficiency %, powers kW) and its "Equipment Subtype"
// property (onshore/offshore).
using System;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class WindTurbine : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.WindTurbine;

        public string EquipmentSubtype { get; set; } = "";
        public double ActualWindSpeed { get; set; }
        public double AirDensity { get; set; } = 1.225;
        public double DiskArea { get; set; }
        public double Efficiency { get; set; }
        public int NumberOfTurbines { get; set; } = 1;
        public double GeneratedPower { get; set; }
        public double MaximumTheoreticalPower { get; set; }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su = null) =>
            prop == "Equipment Subtype" ? EquipmentSubtype : base.GetPropertyValue(prop, su);
    }
}
