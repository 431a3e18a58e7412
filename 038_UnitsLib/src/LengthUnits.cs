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
        Miles = 6,
        Yards = 7,
        /// <summary>
        /// The US survey foot, 1200/3937 m.
        /// </summary>
        USFeet = 8,
        /// <summary>
        /// A thousandth of an inch.
        /// </summary>
        THOU = 9,
        /// <summary>
        /// Meters, shown with their fraction.
        /// </summary>
        MetersFraction = 10
    }
}
