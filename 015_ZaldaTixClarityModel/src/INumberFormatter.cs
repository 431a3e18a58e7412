/*
 * Turns values into display text in a format's unit, names units, and parses user text into a
 * target unit, with double and float forms.
 */
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model
{
    public interface INumberFormatter
    {
        UnitConversion UnitConverter { get; }
        string FormatNumber(double value, UnitId unit, DataFormat format);
        string FormatNumber(float value, UnitId unit, DataFormat format);
        string FormatUnit(UnitId unit);
        float ParseSingle(string value, UnitId sourceUnit, UnitId targetUnit);
        double ParseDouble(string value, UnitId sourceUnit, UnitId targetUnit);
    }

}
