// Stand-in for the host simulator: the base class of every unit operation, the plug-ins' ones included.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using Newtonsoft.Json;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses.UnitOperations;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public abstract class UnitOpBaseClass : BaseClass, IUnitOperation
    {
        [NonSerialized] private IPropertyPackage _pp;

        /// <summary>The package set on this object, else the flowsheet's first one.</summary>
        [XmlIgnore, JsonIgnore]
        public IPropertyPackage PropertyPackage
        {
            get => _pp ?? FlowSheet?.PropertyPackages.Values.FirstOrDefault();
            set => _pp = value;
        }

        public virtual bool MobileCompatible => false;
        public virtual string Prefix => "";
        public virtual bool IsPremium => false;

        /// <summary>Clears what a previous calculation left (a new object on the flowsheet).</summary>
        public void CreateNew()
        {
            Calculated = false;
            ErrorMessage = "";
            LastUpdated = DateTime.Now;
        }

        public virtual void Validate() { }

        public virtual void PerformPostCalcValidation() { }

        /// <summary>The Windows Forms editor docked in the host's window, where the object has one.</summary>
        public virtual System.Windows.Forms.Form GetEditingForm() => null;

        public virtual double GetPreferredGraphicObjectWidth() => 40;
        public virtual double GetPreferredGraphicObjectHeight() => 40;

        public virtual object GetIconBitmap() => null;
        public virtual byte[] GetIconBitmapBytes() => null;

        public virtual object CloneJSON()
        {
            return JsonConvert.DeserializeObject(JsonConvert.SerializeObject(this), GetType());
        }

        public virtual object CloneXML()
        {
            var copy = (UnitOpBaseClass)Activator.CreateInstance(GetType());
            copy.LoadData(SaveData());
            return copy;
        }

        public MaterialStream GetInletMaterialStream(int index) => Attached(GraphicObject.InputConnectors, index, true) as MaterialStream;
        public MaterialStream GetOutletMaterialStream(int index) => Attached(GraphicObject.OutputConnectors, index, false) as MaterialStream;
        public EnergyStream GetInletEnergyStream(int index) => Attached(GraphicObject.InputConnectors, index, true) as EnergyStream;
        public EnergyStream GetOutletEnergyStream(int index) => Attached(GraphicObject.OutputConnectors, index, false) as EnergyStream;

        /// <summary>The energy stream on the energy connector, whichever way it is joined; null if none.</summary>
        public EnergyStream GetEnergyStream()
        {
            var ec = GraphicObject.EnergyConnector;
            if (ec == null || !ec.IsAttached) return null;
            var other = ec.AttachedConnector.AttachedFrom == GraphicObject ? ec.AttachedConnector.AttachedTo : ec.AttachedConnector.AttachedFrom;
            return FlowSheet.SimulationObjects[other.Name] as EnergyStream;
        }

        private ISimulationObject Attached(List<IConnectionPoint> cons, int index, bool inlet)
        {
            if (index >= cons.Count || !cons[index].IsAttached) return null;
            var other = inlet ? cons[index].AttachedConnector.AttachedFrom : cons[index].AttachedConnector.AttachedTo;
            return FlowSheet.SimulationObjects[other.Name];
        }
    }
}
