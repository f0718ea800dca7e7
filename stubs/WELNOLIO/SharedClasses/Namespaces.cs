// Stand-in for the host simulator: namespaces of the host that plug-ins import but take nothing from
// (001's analyses). A namespace exists in an assembly only through a type in it, so each holds an
// empty internal one.
namespace WELNOLIO.SharedClasses.ExtensionMethods
{
    internal static class NamespaceHolder { }
}

namespace WELNOLIO.SharedClasses.Flowsheet
{
    internal static class NamespaceHolder { }
}
