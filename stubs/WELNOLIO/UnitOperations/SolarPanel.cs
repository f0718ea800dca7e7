// Stand-in for the host simulator: the solar panel array, with the members plug-ins read after the host
// calculated it (irradiation kW/m2, area per panel m2, efficiency %, generated power kW) and its
// "Equipment Subtype" property (the panel technology).
using System;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class SolarPanel : HostUnitOperation
    {
        protected override ObjectType HostObjectType => ObjectType.SolarPanel;

        public string EquipmentSubtype { get; set; } = "";
        public double ActualSolarIrradiation_kW_m2 { get; set; }
        public double PanelArea { get; set; }
        public double PanelEfficiency { get; set; }
        public int NumberOfPanels { get; set; } = 1;
        public double GeneratedPower { get; set; }

        public override object GetPropertyValue(string prop, IUnitsOfMeasure su = null) =>
            prop == "Equipment Subtype" ? EquipmentSubtype : base.GetPropertyValue(prop, su);
    }
}
