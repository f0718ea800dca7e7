// Stand-in for the host simulator: what every flowsheet object (stream or unit operation) shares.
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using System.Xml.Serialization;
using Newtonsoft.Json;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.SharedClasses.UnitOperations
{
    [Serializable]
    public abstract class BaseClass : ISimulationObject
    {
        public virtual string ComponentName { get; set; } = "";

        [XmlIgnore, JsonIgnore]
        public string Name { get => ComponentName; set => ComponentName = value; }

        public virtual string ComponentDescription { get; set; } = "";
        public string Annotation { get; set; } = "";

        [XmlIgnore, JsonIgnore]
        public IFlowsheet FlowSheet { get; set; }

        [XmlIgnore, JsonIgnore]
        public IGraphicObject GraphicObject { get; set; }

        public bool Calculated { get; set; }
        public DateTime LastUpdated { get; set; } = DateTime.Now;
        public string ErrorMessage { get; set; } = "";
        public virtual SimulationObjectClass ObjectClass { get; set; } = SimulationObjectClass.Other;
        /// <summary>Values plug-ins keep with the object: read and written as IDictionary&lt;string, object&gt;
        /// (cast or conversion) and through the indexer on the dynamic value.</summary>
        public dynamic ExtraProperties { get; set; } = new Dictionary<string, object>();

        public bool IsSpecAttached { get; set; }
        public string AttachedSpecId { get; set; } = "";
        public bool IsAdjustAttached { get; set; }
        public string AttachedAdjustId { get; set; } = "";

        public bool DebugMode { get; set; }
        [XmlIgnore, JsonIgnore]
        public string DebugText { get; set; } = "";

        public void AppendDebugLine(string text) { DebugText += text + Environment.NewLine; }

        public IFlowsheet GetFlowsheet() => FlowSheet;
        public virtual void SetFlowsheet(IFlowsheet fs) { FlowSheet = fs; }

        public virtual void Calculate(object args = null) { }
        public virtual void DeCalculate() { Calculated = false; }

        public virtual string GetDisplayName() => GetType().Name;
        public virtual string GetDisplayDescription() => ComponentDescription;

        public virtual string[] GetProperties(PropertyType proptype) => new string[0];
        public virtual object GetPropertyValue(string prop, IUnitsOfMeasure su = null) => null;
        public virtual string GetPropertyUnit(string prop, IUnitsOfMeasure su = null) => "";
        public virtual string GetPropertyDescription(string p) => p;
        public virtual bool SetPropertyValue(string prop, object propval, IUnitsOfMeasure su = null) => false;

        public virtual void DisplayEditForm() { }
        public virtual void UpdateEditForm() { }
        public virtual void CloseEditForm() { }

        /// <summary>Writes the members declared by the host's classes; a plug-in that overrides SaveData adds
        /// its own, one that does not has them written here too.</summary>
        public virtual List<XElement> SaveData()
        {
            var host = typeof(BaseClass).Assembly;
            bool own = GetType().GetMethod(nameof(SaveData), Type.EmptyTypes).DeclaringType.Assembly != host;
            return XMLSerializer.XMLSerializer.SerializeMembers(this, m => !own || m.DeclaringType.Assembly == host);
        }

        public virtual bool LoadData(List<XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data);
        }
    }
}
