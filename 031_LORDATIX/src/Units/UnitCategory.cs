using System;

namespace LORDATIX.Units;

/// <summary>
/// One category of units that convert into each other. A derived category returns a scale factor
/// for each proportional pair (new = old * factor, so a factor of 0.3048 turns 10 into 3.048) or
/// overrides the conversions. A pair without a factor converts by the inverse of the reverse
/// pair's factor; with neither it is not converted: the conversion returns false. A category read
/// only from Units.xml converts nothing but equal units.
/// </summary>
public class UnitCategory
{
    public string Name { get; }

    public eUnitCategory ID { get; }

    internal UnitCategory(eUnitCategory aiID, string asName)
    {
        ID = aiID;
        Name = asName;
    }

    public override string ToString()
    {
        return Name;
    }

    /// <summary>
    /// Zero means that this category holds no factor for the pair.
    /// </summary>
    protected virtual float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        return 0;
    }

    protected virtual double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        return 0;
    }

    private float ScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        float lfFactor = aiOldUnit == aiNewUnit ? 1 : CalculateScaleFactorSingle(aiOldUnit, aiNewUnit);
        float lfReverse = lfFactor == 0 ? CalculateScaleFactorSingle(aiNewUnit, aiOldUnit) : 0;
        return lfReverse != 0 ? 1 / lfReverse : lfFactor;
    }

    private double ScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        double lfFactor = aiOldUnit == aiNewUnit ? 1 : CalculateScaleFactorDouble(aiOldUnit, aiNewUnit);
        double lfReverse = lfFactor == 0 ? CalculateScaleFactorDouble(aiNewUnit, aiOldUnit) : 0;
        return lfReverse != 0 ? 1 / lfReverse : lfFactor;
    }

    /// <summary>
    /// On failure afNewValue is 0 and false is returned.
    /// </summary>
    internal virtual bool ConvertScalar(float afOldValue, out float afNewValue, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        float lfScaleFactor = ScaleFactorSingle(aiOldUnit, aiNewUnit);
        afNewValue = afOldValue * lfScaleFactor;
        return lfScaleFactor != 0;
    }

    internal virtual bool ConvertScalar(double afOldValue, out double afNewValue, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        double lfScaleFactor = ScaleFactorDouble(aiOldUnit, aiNewUnit);
        afNewValue = afOldValue * lfScaleFactor;
        return lfScaleFactor != 0;
    }

    /// <summary>
    /// Converts the values in place.
    /// </summary>
    internal bool ConvertArray(float[] afValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        return ConvertArray(afValues, afValues, aiOldUnit, aiNewUnit);
    }

    internal bool ConvertArray(double[] afValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        return ConvertArray(afValues, afValues, aiOldUnit, aiNewUnit);
    }

    /// <summary>
    /// Writes the converted values into afNewValues, which may be afOldValues itself and must be
    /// at least as long. Nothing is written when the pair cannot be converted.
    /// </summary>
    internal virtual bool ConvertArray(float[] afOldValues, float[] afNewValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        float lfScaleFactor = ScaleFactorSingle(aiOldUnit, aiNewUnit);
        if (lfScaleFactor == 0)
        {
            return false;
        }

        for (int liIndex = 0; liIndex < afOldValues.Length; liIndex++)
        {
            afNewValues[liIndex] = afOldValues[liIndex] * lfScaleFactor;
        }

        return true;
    }

    internal virtual bool ConvertArray(double[] afOldValues, double[] afNewValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        double lfScaleFactor = ScaleFactorDouble(aiOldUnit, aiNewUnit);
        if (lfScaleFactor == 0)
        {
            return false;
        }

        for (int liIndex = 0; liIndex < afOldValues.Length; liIndex++)
        {
            afNewValues[liIndex] = afOldValues[liIndex] * lfScaleFactor;
        }

        return true;
    }
}
