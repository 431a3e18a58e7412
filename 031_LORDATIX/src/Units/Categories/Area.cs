/*
 * Supplies the scale factors between square meters and square feet for the Area category, in
 * double and in single precision.
 */
using System;

namespace LORDATIX.Units.Categories;

/// <summary>
/// Provides unit conversions and unit categorization services for Area.
/// </summary>
public sealed class Area : UnitCategory
{
    internal const double SqMetersToSqFeet = 10.76391041670972;
    /// <summary>
    /// This is 0.3048 squared, so one square foot is 0.09290304 square meters, and one square meter
    /// is about 10.76 square feet.
    /// </summary>
    internal const double SqFeetToSqMeters = 0.09290304;

    internal Area() : base(eUnitCategory.Area, "Area")
    {
    }

    protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        // Stays 0 for any pair other than the two handled below, including the same unit on both
        // sides.
        double lfScaleFactor = 0;

        if (aiOldUnit == eUnit.SQMeters && aiNewUnit == eUnit.SQFeet)
        {
            lfScaleFactor = Area.SqMetersToSqFeet;
        }
        else if (aiOldUnit == eUnit.SQFeet && aiNewUnit == eUnit.SQMeters)
        {
            lfScaleFactor = Area.SqFeetToSqMeters;
        }

        return lfScaleFactor;
    }

    protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        // Narrows the double factor, so both precisions come from the same two constants.
        return Convert.ToSingle(this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit));
    }
}
