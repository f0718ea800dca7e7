// Stand-in for IKVM's runtime helpers used by converted catch blocks and class literals.
using System;

namespace IKVM.Runtime
{
    public static class ByteCodeHelper
    {
        [Flags]
        public enum MapFlags
        {
            None = 0
        }

        /// <summary>
        /// Returns the exception as the Java type the catch block asks for, or null when it is not
        /// one, so the caller rethrows it unchanged.
        /// </summary>
        public static T MapException<T>(Exception x, MapFlags mode) where T : Exception
        {
            return x as T;
        }
    }
}

namespace ikvm.@internal
{
    /// <summary>The java.lang.Class of T, as IKVM hands out for Java class literals.</summary>
    public static class ClassLiteral<T>
    {
        public static global::java.lang.Class Value { get; } = new global::java.lang.Class(typeof(T));
    }
}
