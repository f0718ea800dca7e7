// Stand-in for the host simulator: namespaces that plug-in files import (`using`) without using anything
// from them. A namespace shows in the assembly only through a type, so each holds an internal marker.
namespace WELNOLIO.UnitOperations.Streams { internal static class NamespaceMarker { } }
namespace WELNOLIO.Drawing.SkiaSharp.GraphicObjects.Process { internal static class NamespaceMarker { } }
namespace WELNOLIO.SharedClasses.Extras { internal static class NamespaceMarker { } }
namespace WELNOLIO.SharedClasses.Extensions { internal static class NamespaceMarker { } }
namespace WELNOLIO.SharedClasses.Methods { internal static class NamespaceMarker { } }
namespace WELNOLIO.SharedClasses.Streams { internal static class NamespaceMarker { } }
namespace WELNOLIO.SharedClasses.ExtensionMethods { internal static class NamespaceMarker { } }
namespace WELNOLIO.SharedClasses.Flowsheet { internal static class NamespaceMarker { } }
// Some files import the global namespace XMLSerializer; inside WELNOLIO.* their XMLSerializer.XMLSerializer is WELNOLIO's.
namespace XMLSerializer { internal static class NamespaceMarker { } }
