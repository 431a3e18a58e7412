/*
 * Speed units, each turned into meters per second by UnitConverter before converting.
 */
namespace UnitsLib
{
    public enum SpeedUnits
    {
        FeetPerSecond = 0,
        FeetPerMin,
        MilesPerHour,
        MillimetersPerSecond,
        CentimetersPerSecond,
        MetersPerSecond,
        MetersPerMinute,
        KilometersPerHour
    }
}
