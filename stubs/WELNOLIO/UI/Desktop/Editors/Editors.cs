// Stand-in for the host simulator: the namespace of its desktop editors. The plug-ins import it but use
// none of its types, so the class is empty.
namespace WELNOLIO.UI.Desktop.Editors
{
    public static class Editors { }
}
