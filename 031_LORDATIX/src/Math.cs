using System;
using System.Globalization;

// Common

namespace LORDATIX
{
    /// <summary>
    /// Helper routines for common tasks.
    /// </summary>
    public sealed class Math
    {
        #region Constants

        public const Double TwoPi = 2 * System.Math.PI;
        public const Double HalfPi = System.Math.PI / 2;
        public const Double NegHalfPi = -System.Math.PI / 2;
        /// <summary>
        /// Multiply degrees by this to get radians: 180 times DegreeToRadian is pi.
        /// </summary>
        public const Double DegreeToRadian = System.Math.PI / 180;
        public const Double RadianToDegree = 180 / System.Math.PI;

        #endregion Constants

        // Keep this class from being instantiated.
        private Math()
        {
        }

        // This class hides System.Math inside LORDATIX.* and in Visual Basic files that import
        // LORDATIX; these forward the System.Math members that code there calls.
        public static Int32 Abs(Int32 aiValue) => System.Math.Abs(aiValue);
        public static Single Abs(Single afValue) => System.Math.Abs(afValue);
        public static Double Abs(Double afValue) => System.Math.Abs(afValue);
        public static Int32 Max(Int32 aiValue1, Int32 aiValue2) => System.Math.Max(aiValue1, aiValue2);
        public static Double Max(Double afValue1, Double afValue2) => System.Math.Max(afValue1, afValue2);
        public static Int32 Min(Int32 aiValue1, Int32 aiValue2) => System.Math.Min(aiValue1, aiValue2);
        public static Double Floor(Double afValue) => System.Math.Floor(afValue);
        public static Double Ceiling(Double afValue) => System.Math.Ceiling(afValue);
        public static Double Truncate(Double afValue) => System.Math.Truncate(afValue);
        public static Double Round(Double afValue) => System.Math.Round(afValue);
        public static Double Round(Double afValue, Int32 aiDigits) => System.Math.Round(afValue, aiDigits);
        public static Double Sqrt(Double afValue) => System.Math.Sqrt(afValue);
        public static Double Sin(Double afValue) => System.Math.Sin(afValue);
        public static Double Cos(Double afValue) => System.Math.Cos(afValue);
        public static Double Atan2(Double afY, Double afX) => System.Math.Atan2(afY, afX);

        /// <summary>
        /// Determines if the specified string is a number or not.
        /// </summary>
        /// <param name="asText">The string to examine.</param>
        /// <returns>true if the string is a number, which means it can be successfully parsed into a number; otherwise false.</returns>
        public static Boolean IsNumeric(String asText)
        {
            // Use TryParse to determine if value is numeric.
            return Double.TryParse(asText, out _);
        }

        /// <summary>
        /// Determines if the specified string is a number or not but restricts the string length of the value to examine and the precision 
        /// of the value itself.
        /// </summary>
        /// <param name="asText">The string to examine.</param>
        /// <param name="aiPrecision">Positive integer specifying the maximum number of decimal places.</param>
        /// <returns>true if the string is a number, which means it can be successfully parsed into a number; otherwise false.</returns>
        public static Boolean IsNumeric(String asText, Int32 aiPrecision)
        {
            // Text that fails to parse returns false before any precision check.
            Int32 liIndex;
            var lbIsOutOfRange = false;

            // Use TryParse to determine if value is numeric.
            if (Double.TryParse(asText, out Double _))
            {
                // Positive precision is the number of required digits after the decimal place.  
                // Length must be at least number of desired decimal places + 1 (for the zero index).  
                liIndex = asText.IndexOf(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, StringComparison.Ordinal);
                // The separator comes from the current culture, the same one Double.TryParse uses
                // here.
                if (liIndex == -1)
                {
                    lbIsOutOfRange = true;
                }

                if (aiPrecision >= 0)
                {
                    // A decimal type variable has 28 digits of precision, so reject if the sum of the significant digits
                    // and the requested precision exceeds that.
                    // Also the length of the substring after the decimal separator, plus the precision, plus 2 (for the decimal
                    // separator and the zero based index) must be greater than length for the string to be valid.
                    if ((aiPrecision <= 28) && (((asText.Length - liIndex) < aiPrecision + 2)))
                    {
                        lbIsOutOfRange = true;
                    }
                }
                else
                {
                    lbIsOutOfRange = true;
                }
            }

            return lbIsOutOfRange;
        }

        /// <summary>
        /// Determines if the specified string is a number or not.
        /// </summary>
        /// <param name="asText">The string to examine.</param>
        /// <param name="aProvider">An object that provides culture-specific formatting information.</param>
        /// <returns>true if the string is a number, which means it can be successfully parsed into a numberl; otherwise false.</returns>
        public static Boolean IsNumeric(String asText, IFormatProvider aProvider)
        {
            // Accepts sign, decimal point, thousands separators, exponent and surrounding
            // whitespace, but no currency symbol, parentheses or hex. With the invariant culture,
            // "-1,234.5e3" passes.
            return Double.TryParse(asText, NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite | NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint | NumberStyles.AllowThousands | NumberStyles.AllowExponent, aProvider, out _);
        }

        /// <summary>
        /// Calculates and returns the average of the two Integers.
        /// </summary>
        /// <param name="aiValue1">Value of type Integer for which the average is to be calculated</param>
        /// <param name="aiValue2">Value of type Integer for which the average is to be calculated</param>
        /// <remarks>The result is rounded toward the first value.</remarks>
        public static Int32 Average(Int32 aiValue1, Int32 aiValue2)
        {
            // Adding half the difference instead of halving the sum keeps two large values of the
            // same sign from overflowing. Division truncates toward zero, so Average(1, 4) is 2
            // and Average(4, 1) is 3.
            return aiValue1 + ((aiValue2 - aiValue1) / 2);
        }

        /// <summary>
        /// Calculates and returns the average of the two Floats.
        /// </summary>
        /// <param name="afValue1">Value of type Single for which the average is to be calculated</param>
        /// <param name="afValue2">Value of type Single for which the average is to be calculated</param>
        /// <returns>Arithmetic average of the two values specified.</returns>
        public static Single Average(Single afValue1, Single afValue2)
        {
            // The same scheme keeps the sum of two values near MaxValue from becoming infinity:
            // Average(MaxValue, MaxValue) is MaxValue.
            return afValue1 + ((afValue2 - afValue1) / 2);
        }

        /// <summary>
        /// Calculates and returns the average of the two Doubles.
        /// </summary>
        /// <param name="afValue1">Value of type Double for which the average is to be calculated</param>
        /// <param name="afValue2">Value of type Double for which the average is to be calculated</param>
        /// <returns>Arithmetic average of the two values specified.</returns>
        public static Double Average(Double afValue1, Double afValue2)
        {
            return afValue1 + ((afValue2 - afValue1) / 2);
        }

        /// <summary>
        /// Calculates and returns the average of the two DateTimes.
        /// </summary>
        /// <param name="adValue1">Value of type DateTime for which the average is to be calculated</param>
        /// <param name="adValue2">Value of type DateTime for which the average is to be calculated</param>
        /// <returns>Arithmetic average of the two values specified.</returns>
        public static DateTime Average(DateTime adValue1, DateTime adValue2)
        {
            // Averages ticks with the same scheme. The result's Kind is Unspecified whatever the
            // inputs were.
            return new DateTime(adValue1.Ticks + ((adValue2.Ticks - adValue1.Ticks) / 2));
        }

        /// <summary>
        /// Calculates and returns the coefficient of determination R-squared.
        /// </summary>
        /// <param name="afObserved">Array of type Single containing the original signal.</param>
        /// <param name="afModeled">Array of type Single containing the hypothesized signal of the system, predicted or modeled.</param>
        /// <returns>The goodness of fit of the modeled signal to the original signal.</returns>
        public static Single CoefficientOfDetermination(Single[] afObserved, Single[] afModeled)
        {
            // R² is 1 minus the residual sum of squares over the total sum of squares. Observed
            // {1, 2, 3} against modeled {1, 2, 4}: mean 2, total 2, residual 1, R² 0.5.
            Single lfSSeTot = 0f, lfSSeRes = 0f, lfValue;
            Single lfCoefficientOfDetermination = 0f;
            
            if (afObserved.Length == afModeled.Length)
            {
                if (Arrays.Average(afObserved, out Single lfMean))
                {
                    for (var liIndex = 0; liIndex < afObserved.Length; liIndex++)
					{
                        lfValue = afObserved[liIndex] - lfMean;
                        lfSSeTot += (lfValue * lfValue);
                    }

                    for (var liIndex = 0; liIndex < afObserved.Length; liIndex++)
					{
                        lfValue = afObserved[liIndex] - afModeled[liIndex];
                        lfSSeRes += (lfValue * lfValue);
                    }

                    // Anything outside the cases the formula handles cleanly, including a fit
                    // worse than the mean, leaves the result at 0, so it stays between 0 and 1.
                    if (!Single.IsNaN(lfSSeRes) && (lfSSeRes >= 0.0) && !Single.IsNaN(lfSSeTot) && (lfSSeTot != 0.0) && (lfSSeRes <= lfSSeTot))
					{
                        lfValue = 1 - (lfSSeRes / lfSSeTot);
                        lfCoefficientOfDetermination = lfValue;
                    }
                }
            }
            return lfCoefficientOfDetermination;
        }

        /// <summary>
        /// Cuts toward zero at aiNumDecimals places, computed in double. Truncate(2.789, 2) is 2.78
        /// and Truncate(-2.789, 2) is -2.78. Negative counts cut left of the point:
        /// Truncate(1234.5, -2) is 1200.
        /// </summary>
        public static Single Truncate(Single afValue, Int32 aiNumDecimals)
        {
            // Zero decimals skips the multiply and divide.
            if (aiNumDecimals == 0) return Convert.ToSingle(System.Math.Truncate(afValue));

            var pow = System.Math.Pow(10, aiNumDecimals);

            return Convert.ToSingle(System.Math.Truncate(afValue * pow) / pow);
        }

        public static Double Truncate(Double afValue, Int32 aiNumDecimals)
        {
            if (aiNumDecimals == 0) return System.Math.Truncate(afValue);

            var pow = System.Math.Pow(10, aiNumDecimals);

            return System.Math.Truncate(afValue * pow) / pow;
        }

        /// <summary>
        /// Decimal places left for comparing a double of this size, out of 15 significant digits.
        /// 1234.5 has 4 integer digits, giving 11; any value of magnitude up to 1 gives 15.
        /// </summary>
        public static int CalculateEqualityPrecision(double aValue)
        {
            double AbsValue = System.Math.Abs(aValue);
            if (AbsValue <= 1)
                return 15;

            int MagnitudeInt = 1 + ((aValue == 0) ? -1 : (int)System.Math.Floor(System.Math.Log10(AbsValue)));
            if (MagnitudeInt <= 15)
                return 15 - MagnitudeInt;
            else
                return 15;
        }

        /// <summary>
        /// Same rule with 7 significant digits for float: 1234.5f gives 3, and a magnitude up to 1
        /// gives 7.
        /// </summary>
        public static int CalculateEqualityPrecision(float aValue)
        {
            double AbsValue = System.Math.Abs(aValue);
            if (AbsValue <= 1)
                return 7;

            int MagnitudeInt = 1 + ((aValue == 0) ? -1 : (int)System.Math.Floor(System.Math.Log10(AbsValue)));
            if (MagnitudeInt <= 7)
                return 7 - MagnitudeInt;
            else
                return 7;
        }
    }
}
