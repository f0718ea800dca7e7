// Stand-in for the host simulator: extension methods the electrolyte packages (026) and 019 call.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace WELNOLIO.ExtensionMethods
{
    public static class FormExtensions
    {
        /// <summary>The host's default UI font on the form (Segoe UI where installed, else the system's).</summary>
        public static void ChangeDefaultFont(this Form form)
        {
            form.Font = new System.Drawing.Font("Segoe UI", 9f);
        }
    }

    public static class DictionaryExtensions
    {
        public static TValue GetValueOrDefault<TKey, TValue>(this Dictionary<TKey, TValue> d, TKey key, TValue defaultValue = default(TValue)) =>
            d.TryGetValue(key, out var v) ? v : defaultValue;
    }

    public static class SIMDExtenders
    {
        /// <summary>Element-wise x / y (0 where y is 0).</summary>
        public static double[] DivideY(this double[] x, double[] y) => x.Select((v, i) => y[i] != 0 ? v / y[i] : 0).ToArray();

        public static double[] MultiplyConstY(this double[] x, double c) => x.Select(v => v * c).ToArray();

        /// <summary>True when the array holds numbers only (no NaN, no infinity).</summary>
        public static bool IsValid(this double[] x) => x != null && x.All(v => !double.IsNaN(v) && !double.IsInfinity(v));

        /// <summary>"{a, b, c}".</summary>
        public static string ToArrayString(this string[] x) => "{" + string.Join(", ", x) + "}";
    }
}
