// Stand-in for the host simulator: the flowsheet. Holds objects and graphic objects by name, packages and
// compounds, joins connectors, keeps and prints messages, calculates in flow order and shows editors.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.SharedClasses.SystemsOfUnits;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.FlowsheetBase
{
    public class FlowsheetOptions : IFlowsheetOptions
    {
        public Units SelectedUnitSystem { get; set; } = new SI();
        public string NumberFormat { get; set; } = "N4";
    }

    public partial class Flowsheet : IFlowsheet, IFlowsheetGUI
    {
        public Dictionary<string, ISimulationObject> SimulationObjects { get; } = new Dictionary<string, ISimulationObject>();
        public Dictionary<string, IGraphicObject> GraphicObjects { get; } = new Dictionary<string, IGraphicObject>();
        public Dictionary<string, IPropertyPackage> PropertyPackages { get; } = new Dictionary<string, IPropertyPackage>();
        public Dictionary<string, ICompoundConstantProperties> SelectedCompounds { get; } = new Dictionary<string, ICompoundConstantProperties>();
        public IFlowsheetOptions FlowsheetOptions { get; } = new FlowsheetOptions();
        public dynamic ExtraProperties { get; set; } = new System.Dynamic.ExpandoObject();

        public ISimulationObject GetFlowsheetSimulationObject(string tag) => SimulationObjects.Values.FirstOrDefault(o => o.GraphicObject?.Tag == tag);

        /// <summary>Messages shown, in order, with their type.</summary>
        public List<Tuple<IFlowsheet.MessageType, string>> Messages { get; } = new List<Tuple<IFlowsheet.MessageType, string>>();

        /// <summary>Forms shown through DisplayForm.</summary>
        public List<Form> Forms { get; } = new List<Form>();

        /// <summary>Where messages are printed as they come (the Host sets it to Console.Out).</summary>
        public System.IO.TextWriter Log { get; set; } = Console.Out;

        public void AddCompound(string name)
        {
            var c = Thermodynamics.BaseClasses.CompoundTable.Get(name);
            SelectedCompounds[c.Name] = c;
        }

        public void AddPropertyPackage(IPropertyPackage pp)
        {
            if (string.IsNullOrEmpty(pp.UniqueID)) pp.UniqueID = Guid.NewGuid().ToString();
            PropertyPackages[pp.UniqueID] = pp;
            if (pp is Thermodynamics.PropertyPackages.PropertyPackage p) p.Flowsheet = this;
        }

        /// <summary>Adds an object with a new graphic object at (x, y); an external unit operation
        /// makes its own connectors.</summary>
        public IGraphicObject AddObject(ISimulationObject obj, string name, float x = 0, float y = 0)
        {
            if (SimulationObjects.ContainsKey(name)) throw new ArgumentException("Object name already used: " + name);
            var go = new GraphicObject { Name = name, Tag = name, X = x, Y = y, Owner = obj };
            obj.Name = name;
            obj.GraphicObject = go;
            if (obj is MaterialStream || obj is EnergyStream)
            {
                go.ObjectType = obj is MaterialStream ? ObjectType.MaterialStream : ObjectType.EnergyStream;
                go.InputConnectors.Add(new ConnectionPoint { Type = ConType.ConIn });
                go.OutputConnectors.Add(new ConnectionPoint { Type = ConType.ConOut });
            }
            if (obj is UnitOpBaseClass uo)
            {
                go.Width = (int)uo.GetPreferredGraphicObjectWidth();
                go.Height = (int)uo.GetPreferredGraphicObjectHeight();
            }
            SimulationObjects[name] = obj;
            GraphicObjects[name] = go;
            obj.SetFlowsheet(this);
            (obj as IExternalUnitOperation)?.CreateConnectors();
            return go;
        }

        public void ConnectObjects(IGraphicObject gobjfrom, IGraphicObject gobjto, int fidx, int tidx)
        {
            var from = fidx < 0 ? gobjfrom.EnergyConnector : gobjfrom.OutputConnectors[fidx];
            var to = tidx < 0 ? gobjto.EnergyConnector : gobjto.InputConnectors[tidx];
            if (from.IsAttached) throw new InvalidOperationException(gobjfrom.Name + ": outlet " + fidx + " is already connected.");
            if (to.IsAttached) throw new InvalidOperationException(gobjto.Name + ": inlet " + tidx + " is already connected.");
            var con = new ConnectorGraphic { AttachedFrom = gobjfrom, AttachedTo = gobjto, AttachedFromConnectorIndex = fidx, AttachedToConnectorIndex = tidx };
            from.AttachedConnector = con; from.IsAttached = true;
            to.AttachedConnector = con; to.IsAttached = true;
        }

        public void DisconnectObjects(IGraphicObject gobjfrom, IGraphicObject gobjto)
        {
            foreach (var cp in gobjfrom.OutputConnectors.Concat(new[] { gobjfrom.EnergyConnector }).Concat(gobjto.InputConnectors).Concat(new[] { gobjto.EnergyConnector }))
            {
                if (cp.IsAttached && cp.AttachedConnector.AttachedFrom == gobjfrom && cp.AttachedConnector.AttachedTo == gobjto)
                {
                    cp.IsAttached = false;
                    cp.AttachedConnector = null;
                }
            }
        }

        public void ShowMessage(string text, IFlowsheet.MessageType mtype)
        {
            Messages.Add(Tuple.Create(mtype, text));
            Log?.WriteLine("[" + mtype + "] " + text);
        }

        public void ShowMessage(string text, IFlowsheet.MessageType mtype, string exceptionID) => ShowMessage(text, mtype);

        public Dictionary<string, IReaction> Reactions { get; } = new Dictionary<string, IReaction>();
        public Dictionary<string, IReactionSet> ReactionSets { get; } = new Dictionary<string, IReactionSet>();
        public void AddReactionSet(IReactionSet rs) => ReactionSets[rs.ID] = rs;

        public string GetTranslatedString(string text) => text;
        public void UpdateInterface() { }
        public void UpdateOpenEditForms() { foreach (var o in SimulationObjects.Values.OfType<SharedClasses.UnitOperations.BaseClass>()) o.UpdateEditForm(); }

        public void DisplayForm(object form)
        {
            var f = (Form)form;
            Forms.Add(f);
            f.Show();
        }

        /// <summary>Calculates every object in flow order: streams that nothing feeds, then each unit
        /// operation whose inlets are calculated, then the streams it feeds. An error is shown and the
        /// objects downstream of it stay uncalculated. Raises FlowsheetCalculationFinished.</summary>
        public void RequestCalculation(ISimulationObject sender = null, bool ChangeCalcOrder = false)
        {
            var errors = new List<Exception>();
            var done = new HashSet<string>();
            var pending = SimulationObjects.Values.ToList();
            foreach (var o in pending) o.Calculated = false;
            bool progress = true;
            while (progress)
            {
                progress = false;
                foreach (var o in pending.Where(o => !done.Contains(o.Name)).ToList())
                {
                    var feeds = o.GraphicObject.InputConnectors.Concat(new[] { o.GraphicObject.EnergyConnector })
                        .Where(c => c.IsAttached && c.AttachedConnector.AttachedTo == o.GraphicObject)
                        .Select(c => SimulationObjects[c.AttachedConnector.AttachedFrom.Name]).ToList();
                    if (feeds.Any(f => !done.Contains(f.Name))) continue;
                    done.Add(o.Name);
                    progress = true;
                    // An energy stream that nothing feeds and that has no value does not hold up the
                    // unit it is joined to: that unit sets it (e.g. 015's shaft power).
                    if (feeds.Any(f => !f.Calculated && !(f is EnergyStream && !f.GraphicObject.InputConnectors.Any(c => c.IsAttached)))) continue;
                    if (o is EnergyStream es && !es.EnergyFlow.HasValue && feeds.Count == 0) continue;
                    try
                    {
                        o.Calculate();
                        o.Calculated = true;
                        o.ErrorMessage = "";
                    }
                    catch (Exception ex)
                    {
                        var inner = ex is System.Reflection.TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                        o.Calculated = false;
                        o.ErrorMessage = inner.Message;
                        errors.Add(inner);
                        ShowMessage(o.Name + ": " + inner.Message, IFlowsheet.MessageType.GeneralError);
                    }
                }
            }
            FlowsheetSolver.FlowsheetSolver.RaiseFinished(this, errors);
            UpdateOpenEditForms();
        }
    }
}
