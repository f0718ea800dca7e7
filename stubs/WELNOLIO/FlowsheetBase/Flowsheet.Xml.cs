// Stand-in for the host simulator: the flowsheet as XML (compounds, property packages and objects by type with
// their SaveData, connections), a snapshot of the streams' data, and code run "on the UI thread" (here: at once).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.FlowsheetBase
{
    public partial class Flowsheet
    {
        public string SaveToXML()
        {
            var pps = PropertyPackages.Values.Cast<Thermodynamics.PropertyPackages.PropertyPackage>();
            var cons = GraphicObjects.Values.SelectMany(g => g.OutputConnectors.Concat(new[] { g.EnergyConnector }))
                .Where(c => c != null && c.IsAttached).Select(c => c.AttachedConnector).Distinct();
            return new XElement("WELNOLIO_Simulation",
                new XElement("Compounds", SelectedCompounds.Keys.Select(k => new XElement("Compound", k))),
                new XElement("PropertyPackages", pps.Select(p => new XElement("PropertyPackage", new XAttribute("Type", p.GetType().AssemblyQualifiedName), p.SaveData()))),
                new XElement("SimulationObjects", SimulationObjects.Values.Select(o => new XElement("SimulationObject",
                    new XAttribute("Type", o.GetType().AssemblyQualifiedName), new XAttribute("Name", o.Name), o.SaveData()))),
                new XElement("Connections", cons.Select(c => new XElement("Connection", new XAttribute("From", c.AttachedFrom.Name), new XAttribute("To", c.AttachedTo.Name),
                    new XAttribute("FromPort", c.AttachedFromConnectorIndex), new XAttribute("ToPort", c.AttachedToConnectorIndex))))).ToString();
        }

        /// <summary>Builds the flowsheet that SaveToXML wrote (into an empty one).</summary>
        public void LoadFromXML(string xml)
        {
            var root = XElement.Parse(xml);
            foreach (var c in root.Element("Compounds").Elements()) AddCompound(c.Value);
            foreach (var p in root.Element("PropertyPackages").Elements())
            {
                var pp = (Thermodynamics.PropertyPackages.PropertyPackage)Activator.CreateInstance(Type.GetType((string)p.Attribute("Type"), true));
                pp.LoadData(p.Elements().ToList());
                AddPropertyPackage(pp);
            }
            foreach (var o in root.Element("SimulationObjects").Elements())
            {
                var obj = (ISimulationObject)Activator.CreateInstance(Type.GetType((string)o.Attribute("Type"), true));
                AddObject(obj, (string)o.Attribute("Name"));
                obj.LoadData(o.Elements().ToList());
            }
            foreach (var c in root.Element("Connections").Elements())
                ConnectObjects(GraphicObjects[(string)c.Attribute("From")], GraphicObjects[(string)c.Attribute("To")], (int)c.Attribute("FromPort"), (int)c.Attribute("ToPort"));
        }

        /// <summary>The saved data of every material stream.</summary>
        public Dictionary<string, List<XElement>> GetSnapshot(SnapshotType stype) =>
            SimulationObjects.Values.OfType<MaterialStream>().ToDictionary(s => s.Name, s => s.SaveData());

        public void RunCodeOnUIThread(Action act) => act();
    }
}
