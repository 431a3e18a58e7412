/*
 * The two IRI units, which UnitConverter relates through one fixed factor of 63.36.
 */
namespace UnitsLib
{
    public enum IriUnits
    {
        InchesPerMile = 0,
        MetersPerKilometer
    }
}
