/*
 * Temperature scales that UnitConverter converts with a scale factor and a 32-degree offset.
 */
namespace UnitsLib
{
    public enum TemperatureUnits
    {
        Celsius = 0,
        Fahrenheit
    }
}
