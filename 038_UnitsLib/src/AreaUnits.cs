/*
 * Area units that UnitConverter converts by squaring their matching length units.
 */
namespace UnitsLib
{
    public enum AreaUnits
    {
        MetersSquared = 0,
        MillimetersSquared,
        FeetSquared,
        InchesSquared,
        MilesSquared,
        KilometersSquared
    }
}
