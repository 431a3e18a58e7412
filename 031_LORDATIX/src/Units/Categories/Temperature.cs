using System;

namespace LORDATIX.Units.Categories;

/// <summary>
/// Temperature scales have different zero points, so a value goes through kelvin instead of a
/// single scale factor: 212 °F is 373.15 K, which is 100 °C.
/// </summary>
public sealed class Temperature : UnitCategory
{
    internal Temperature() : base(eUnitCategory.Temperature, "Temperature")
    {
    }

    internal override bool ConvertScalar(double afOldValue, out double afNewValue, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        double lfKelvin;
        switch (aiOldUnit)
        {
            case eUnit.DegreesC: lfKelvin = afOldValue + 273.15; break;
            case eUnit.DegreesF: lfKelvin = (afOldValue - 32.0) * 5.0 / 9.0 + 273.15; break;
            case eUnit.DegreesK: lfKelvin = afOldValue; break;
            case eUnit.DegreesR: lfKelvin = afOldValue * 5.0 / 9.0; break;
            default: afNewValue = 0; return false;
        }

        switch (aiNewUnit)
        {
            case eUnit.DegreesC: afNewValue = lfKelvin - 273.15; break;
            case eUnit.DegreesF: afNewValue = (lfKelvin - 273.15) * 9.0 / 5.0 + 32.0; break;
            case eUnit.DegreesK: afNewValue = lfKelvin; break;
            case eUnit.DegreesR: afNewValue = lfKelvin * 9.0 / 5.0; break;
            default: afNewValue = 0; return false;
        }

        return true;
    }

    internal override bool ConvertScalar(float afOldValue, out float afNewValue, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        bool lbSuccess = ConvertScalar((double)afOldValue, out double lfNewValue, aiOldUnit, aiNewUnit);
        afNewValue = (float)lfNewValue;
        return lbSuccess;
    }

    internal override bool ConvertArray(double[] afOldValues, double[] afNewValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        // The first value tells whether the pair converts, so nothing is written when it does not.
        if (!ConvertScalar(0.0, out _, aiOldUnit, aiNewUnit))
        {
            return false;
        }

        for (int liIndex = 0; liIndex < afOldValues.Length; liIndex++)
        {
            ConvertScalar(afOldValues[liIndex], out afNewValues[liIndex], aiOldUnit, aiNewUnit);
        }

        return true;
    }

    internal override bool ConvertArray(float[] afOldValues, float[] afNewValues, eUnit aiOldUnit, eUnit aiNewUnit)
    {
        if (!ConvertScalar(0.0, out _, aiOldUnit, aiNewUnit))
        {
            return false;
        }

        for (int liIndex = 0; liIndex < afOldValues.Length; liIndex++)
        {
            ConvertScalar(afOldValues[liIndex], out afNewValues[liIndex], aiOldUnit, aiNewUnit);
        }

        return true;
    }
}
