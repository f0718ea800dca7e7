// Polyfill: lets C# 9 records and init accessors compile for net48, which lacks this type.
namespace System.Runtime.CompilerServices
{
    internal static class IsExternalInit { }
}
