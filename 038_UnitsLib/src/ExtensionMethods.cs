/*
 * Extension helpers on double: rounding to significant digits, and a shortcut into UnitConverter's
 * length conversion.
 */
using System;

namespace UnitsLib
{
    public static class ExtensionMethods
    {
        public static double RoundToSignificantDigits(this double d, int digits)
        {
            if (d == 0)
                return 0;

            // Zero returns early because Log10 of 0 is negative infinity; for 1234.5 with 2
            // digits, scale is 10^4, 0.12345 rounds to 0.12, and the result is 1200.
            double scale = Math.Pow(10, Math.Floor(Math.Log10(Math.Abs(d))) + 1);
            return scale * Math.Round(d / scale, digits);
        }

        /// <summary>
        /// The length converted between units, as UnitConverter.Convert.
        /// </summary>
        public static double Convert(this double length, LengthUnits fromUnits, LengthUnits toUnits)
        {
            return UnitConverter.Convert(length, fromUnits, toUnits);
        }
    }
}
