// Stand-in for the host simulator: the namespace of its Eto UI extension methods (none is called here).
namespace WELNOLIO.UI.Extensions
{
    internal static class Namespace { }
}
