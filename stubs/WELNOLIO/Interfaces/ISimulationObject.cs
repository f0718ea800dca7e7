// Stand-in for the host simulator: what every flowsheet object (stream, unit operation) offers the host.
using System.Collections.Generic;
using System.Xml.Linq;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Interfaces
{
    public interface ISimulationObject : ICustomXMLSerialization
    {
        string Name { get; set; }
        IGraphicObject GraphicObject { get; set; }
        bool Calculated { get; set; }
        string ErrorMessage { get; set; }
        SimulationObjectClass ObjectClass { get; set; }
        dynamic ExtraProperties { get; set; }
        void Calculate(object args = null);
        void DeCalculate();
        IFlowsheet GetFlowsheet();
        void SetFlowsheet(IFlowsheet fs);
        string GetDisplayName();
        string GetDisplayDescription();
        string[] GetProperties(PropertyType proptype);
        object GetPropertyValue(string prop, IUnitsOfMeasure su = null);
        string GetPropertyUnit(string prop, IUnitsOfMeasure su = null);
        bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su = null);
        void DisplayEditForm();
        void CloseEditForm();
    }
}
