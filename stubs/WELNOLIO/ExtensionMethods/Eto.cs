// Stand-in for the host simulator: the namespace of its Eto extension methods. The plug-ins
// import it but call none of its members, so the class is empty.
namespace WELNOLIO.ExtensionMethods.Eto
{
    public static class Extensions { }
}
