namespace UnitsLib
{
    /// <summary>
    /// Undefined is 0, so a default-initialized value means no unit, and the converters treat it as
    /// meters.
    /// </summary>
    public enum LengthUnits
    {
        Undefined = 0,
        Millimeters = 1,
        Meters = 2,
        Kilometers = 3,
        Inches = 4,
        Feet = 5,
        Miles = 6
    }
}
