using System;

namespace LORDATIX.Units.Categories;

/// <summary>
/// The None category. Besides None it holds the strain per length units, which convert by their
/// size in microstrain per meter: 1 microstrain/in is 39.37 microstrain/m.
/// </summary>
public sealed class Uncategorized : UnitCategory
{
    internal Uncategorized() : base(eUnitCategory.None, "None")
    {
    }

    /// <summary>
    /// One unit in microstrain per meter, or 0 for a unit that does not convert.
    /// </summary>
    private static double MicrostrainsPerMeter(eUnit aiUnit)
    {
        switch (aiUnit)
        {
            case eUnit.StrainsPerInch: return 1.0e6 / Distance.INtoM;
            case eUnit.StrainsPerCentimeter: return 1.0e8;
            case eUnit.MicrostrainsPerInch: return 1.0 / Distance.INtoM;
            case eUnit.MicrostrainsPerCentimeter: return 100.0;
            case eUnit.MicrostrainsPerMeter: return 1.0;
            case eUnit.MicrostrainsPerMillimeter: return 1000.0;
            default: return 0;
        }
    }

    protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        double lfNewSize = MicrostrainsPerMeter(aiNewUnit);
        return lfNewSize == 0 ? 0 : MicrostrainsPerMeter(aiOldUnit) / lfNewSize;
    }

    protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        return Convert.ToSingle(this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit));
    }
}
