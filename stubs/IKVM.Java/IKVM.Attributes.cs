// Stand-in for IKVM's metadata attributes: IKVM puts them on converted Java code; here they only
// have to exist with the constructors 023 uses. They carry no behaviour.
using System;

namespace IKVM.Attributes
{
    /// <summary>
    /// Only three of the Java access flags are defined here, whereas IKVM's Modifiers enum has the
    /// full set with the same bit values.
    /// </summary>
    [Flags]
    public enum Modifiers : ushort
    {
        Public = 0x0001,
        Synthetic = 0x1000,
        Bridge = 0x0040
    }

    [Flags]
    public enum HideFromJavaFlags
    {
        Reflection = 1,
        StackWalk = 2,
        StackTrace = 4
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class LineNumberTableAttribute : Attribute
    {
        public LineNumberTableAttribute(ushort lineNumber) { }
        public LineNumberTableAttribute(byte[] table) { }
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class ModifiersAttribute : Attribute
    {
        public ModifiersAttribute(Modifiers modifiers) { }
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class HideFromJavaAttribute : Attribute
    {
        public HideFromJavaAttribute() { }
        public HideFromJavaAttribute(HideFromJavaFlags flags) { }
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class NameSigAttribute : Attribute
    {
        public NameSigAttribute(string name, string sig) { }
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class ThrowsAttribute : Attribute
    {
        public ThrowsAttribute(params string[] classes) { }
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class ImplementsAttribute : Attribute
    {
        public ImplementsAttribute(string[] interfaces) { }
    }
}
