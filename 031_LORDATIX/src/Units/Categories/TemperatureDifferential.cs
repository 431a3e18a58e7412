using System;

namespace LORDATIX.Units.Categories;

/// <summary>
/// Differences between temperatures, used for heating season values: only the size of a degree
/// applies and the zero points do not, so 90 °F of difference is 50 °C.
/// </summary>
public sealed class TemperatureDifferential : UnitCategory
{
    internal TemperatureDifferential() : base(eUnitCategory.TemperatureDifferential, "Temperature Differential")
    {
    }

    /// <summary>
    /// The size of one degree in kelvin, or 0 for a unit of another category.
    /// </summary>
    private static double DegreeInKelvin(eUnit aiUnit)
    {
        switch (aiUnit)
        {
            case eUnit.TempDiffC:
            case eUnit.TempDiffK:
                return 1.0;
            case eUnit.TempDiffF:
            case eUnit.TempDiffR:
                return 5.0 / 9.0;
            default:
                return 0;
        }
    }

    protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        double lfNewDegree = DegreeInKelvin(aiNewUnit);
        return lfNewDegree == 0 ? 0 : DegreeInKelvin(aiOldUnit) / lfNewDegree;
    }

    protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        return Convert.ToSingle(this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit));
    }
}
