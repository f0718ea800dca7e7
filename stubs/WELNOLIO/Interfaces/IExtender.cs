// Stand-in for the host simulator: menu items (extenders) and the collections that group them.
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Interfaces
{
    public interface IExtender
    {
        string ID { get; }
        string DisplayText { get; }
        System.Drawing.Bitmap DisplayImage { get; }
        int InsertAtPosition { get; }
        void SetMainWindow(System.Windows.Forms.Form mainwindow);
        void SetFlowsheet(IFlowsheet flowsheet);
        void Run();
    }

    public interface IExtender3 : IExtender
    {
        void ReleaseResources();
    }

    public interface IExtender6 : IExtender3
    {
        string Description { get; }
        void SetFlowsheetGUI(object flowsheetGUI);
    }

    public interface IExtenderCollection
    {
        string ID { get; }
        string Description { get; }
        string DisplayText { get; }
        ExtenderCategory Category { get; }
        ExtenderLevel Level { get; }
        List<IExtender> Collection { get; }
    }
}
