// Stand-in for the java.lang / java.io classes that 023's converted code calls (members called
// only), doing what the Java runtime does for them.
using System.Globalization;

namespace java.lang
{
    public class Throwable : System.Exception
    {
        public Throwable(string message) : base(message) { }
    }

    public class Exception : Throwable
    {
        public Exception(string message) : base(message) { }
    }

    public sealed class Class
    {
        public Class(System.Type type) { Type = type; }
        public System.Type Type { get; }
        public string getName() => Type.FullName;
    }

    public static class Math
    {
        public static double sqrt(double a) => System.Math.Sqrt(a);
        public static double abs(double a) => System.Math.Abs(a);
        public static double pow(double a, double b) => System.Math.Pow(a, b);
        public static double log(double a) => System.Math.Log(a);
    }

    /// <summary>IKVM's helpers for calling java.lang.String methods on a .NET string.</summary>
    public static class String
    {
        public static bool instancehelper_equals(string s, object other) => s.Equals(other);
        public static bool instancehelper_isEmpty(string s) => s.Length == 0;
    }

    public sealed class StringBuilder
    {
        private readonly System.Text.StringBuilder sb = new System.Text.StringBuilder();
        public StringBuilder append(string s) { sb.Append(s ?? "null"); return this; }
        public StringBuilder append(int i) { sb.Append(i.ToString(CultureInfo.InvariantCulture)); return this; }
        public string toString() => sb.ToString();
        public override string ToString() => sb.ToString();
    }

    public static class Double
    {
        /// <summary>
        /// Unlike Java's parseDouble, this refuses a trailing d or f suffix and hex floats, and bad
        /// text throws .NET's FormatException rather than NumberFormatException.
        /// </summary>
        public static double parseDouble(string s) => double.Parse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture);
    }

    public static class Cloneable
    {
        public interface __Interface { }
    }
}

namespace java.io
{
    public static class Serializable
    {
        public interface __Interface { }
    }
}
