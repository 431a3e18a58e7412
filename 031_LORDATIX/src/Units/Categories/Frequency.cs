using System;

namespace LORDATIX.Units.Categories;

/// <summary>
/// Temporal frequencies: one vibration per minute is 1/60 Hz, so 30 Hz is 1800 vpm.
/// </summary>
public sealed class Frequency : UnitCategory
{
    internal const double HertzToVPM = 60.0;

    internal Frequency() : base(eUnitCategory.TemporalFrequencies, "Temporal Frequencies")
    {
    }

    protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        if (aiOldUnit == eUnit.FreqHertz && aiNewUnit == eUnit.FreqVPM)
        {
            return HertzToVPM;
        }

        if (aiOldUnit == eUnit.FreqVPM && aiNewUnit == eUnit.FreqHertz)
        {
            return 1.0 / HertzToVPM;
        }

        return 0;
    }

    protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
    {
        return Convert.ToSingle(this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit));
    }
}
