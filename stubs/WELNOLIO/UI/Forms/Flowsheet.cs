// Stand-in for the host simulator: the flowsheet window that extenders receive through SetFlowsheetGUI.
namespace WELNOLIO.UI.Forms
{
    public class Flowsheet
    {
    }
}
