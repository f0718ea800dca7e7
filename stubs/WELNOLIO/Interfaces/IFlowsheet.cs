// Stand-in for the host simulator: the flowsheet as plug-ins see it (FlowsheetBase.Flowsheet implements it).
using System.Collections.Generic;

namespace WELNOLIO.Interfaces
{
    public interface IFlowsheet
    {
        enum MessageType { Information, Warning, GeneralError, Tip, Other }

        Dictionary<string, ISimulationObject> SimulationObjects { get; }
        /// <summary>The object whose graphic object has this tag; null if none.</summary>
        ISimulationObject GetFlowsheetSimulationObject(string tag);
        Dictionary<string, IGraphicObject> GraphicObjects { get; }
        Dictionary<string, IPropertyPackage> PropertyPackages { get; }
        Dictionary<string, ICompoundConstantProperties> SelectedCompounds { get; }
        IFlowsheetOptions FlowsheetOptions { get; }
        /// <summary>Values plug-ins keep with the flowsheet (an ExpandoObject: IDictionary&lt;string, object&gt;).</summary>
        dynamic ExtraProperties { get; set; }
        void ShowMessage(string text, MessageType mtype);
        void ShowMessage(string text, MessageType mtype, string exceptionID);
        Dictionary<string, IReaction> Reactions { get; }
        Dictionary<string, IReactionSet> ReactionSets { get; }
        void AddReactionSet(IReactionSet rs);
        void RequestCalculation(ISimulationObject sender = null, bool ChangeCalcOrder = false);
        void DisplayForm(object form);
        void ConnectObjects(IGraphicObject gobjfrom, IGraphicObject gobjto, int fidx, int tidx);
        void DisconnectObjects(IGraphicObject gobjfrom, IGraphicObject gobjto);
        string GetTranslatedString(string text);
        void UpdateInterface();
        void UpdateOpenEditForms();
        string SaveToXML();
        Dictionary<string, List<System.Xml.Linq.XElement>> GetSnapshot(Enums.SnapshotType stype);
        void RunCodeOnUIThread(System.Action act);
    }

    /// <summary>The flowsheet's window side; the stand-in's flowsheet is its own.</summary>
    public interface IFlowsheetGUI
    {
        void UpdateInterface();
    }

    public interface IFlowsheetOptions
    {
        SharedClasses.SystemsOfUnits.Units SelectedUnitSystem { get; set; }
        string NumberFormat { get; set; }
    }
}
