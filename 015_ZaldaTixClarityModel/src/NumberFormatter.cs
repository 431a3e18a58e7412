/*
 * Converts numbers between units through the shared UnitConversion before formatting or after
 * parsing them. Both formatting overloads convert from the given unit into the format's unit and
 * apply its format string in the current culture. Both parsing overloads read text in the current
 * culture and convert it from the source unit to the target unit. Failure gives an empty string
 * when formatting and zero when parsing.
 */
using System;
using System.Globalization;
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model
{
    public class NumberFormatter : INumberFormatter
    {
        public UnitConversion UnitConverter { get; }

        public NumberFormatter(UnitConversion unitConversion)
        {
            UnitConverter = unitConversion;
        }

        public string FormatNumber(
            double value,
            UnitId unit,
            DataFormat format)
        {
            // The empty string is returned both for a null format and for a failed conversion, so
            // callers cannot tell these cases apart.
            var number = "";

            if (format != null)
            {
                if (UnitConverter.Convert(value, out double outValue, unit, format.Unit))
                {
                    // For example, 1000 mm shown with a format of meters and "n2" converts to 1
                    // and prints "1.00" in an en-US culture.
                    number = outValue.ToString(format.FormatString, CultureInfo.CurrentCulture);
                }
            }

            return number;
        }

        public string FormatNumber(
            float value,
            UnitId unit,
            DataFormat format)
        {
            var number = "";

            if (format != null)
            {
                if (UnitConverter.Convert(value, out float outValue, unit, format.Unit))
                {
                    number = outValue.ToString(format.FormatString, CultureInfo.CurrentCulture);
                }
            }

            return number;
        }

        public string FormatUnit(UnitId unit)
        {
            // ShortName comes from the converter's own unit table, so the text shown follows that
            // table and not the UnitId name.
            return UnitConverter.Units[unit].ShortName;
        }

        public float ParseSingle(
            string value,
            UnitId sourceUnit,
            UnitId targetUnit)
        {
            // Zero is returned on a parse failure or a conversion failure, so zero is also what
            // blank or malformed input produces.
            float result = 0;

            // TryParse uses the current culture, so "1,5" reads as 1.5 under a comma-decimal
            // culture but not under en-US.
            if (float.TryParse(value, out float parsedValue))
            {
                if (UnitConverter.Convert(parsedValue, out float outValue, sourceUnit, targetUnit))
                {
                    result = outValue;
                }
            }

            return result;
        }

        public double ParseDouble(
            string value,
            UnitId sourceUnit,
            UnitId targetUnit)
        {
            double result = 0;

            if (double.TryParse(value, out double parsedValue))
            {
                if (UnitConverter.Convert(parsedValue, out double outValue, sourceUnit, targetUnit))
                {
                    result = outValue;
                }
            }

            return result;
        }
    }
}
