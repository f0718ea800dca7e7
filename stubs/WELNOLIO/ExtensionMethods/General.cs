// Stand-in for the host simulator: extension methods the plug-ins call.
using System;
using System.Globalization;
using System.Windows.Forms;
using WELNOLIO.SharedClasses.SystemsOfUnits;

namespace WELNOLIO.ExtensionMethods
{
    public static class General
    {
        public static double ConvertFromSI(this double value, string units) => Converter.ConvertFromSI(units, value);

        public static double ConvertToSI(this double value, string units) => Converter.ConvertToSI(units, value);

        /// <summary>The same conversion called on the unit: units.ConvertFromSI(value).</summary>
        public static double ConvertFromSI(this string units, double value) => Converter.ConvertFromSI(units, value);

        /// <summary>A number in the current or the invariant culture.</summary>
        public static bool IsValidDoubleExpression(this string s)
        {
            double d;
            return double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out d) ||
                   double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out d);
        }

        public static double ParseExpressionToDouble(this string s)
        {
            double d;
            if (double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out d)) return d;
            return double.Parse(s, NumberStyles.Any, CultureInfo.InvariantCulture);
        }

        public static void UIThreadInvoke(this Control control, Action action)
        {
            if (control.InvokeRequired) control.Invoke(action); else action();
        }
    }
}
