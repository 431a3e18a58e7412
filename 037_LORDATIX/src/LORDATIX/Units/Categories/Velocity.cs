/*
 * Supplies the scale factors between velocity units for the Velocity unit category, which its base
 * UnitCategory class asks for through two protected overrides. CalculateScaleFactorDouble walks a
 * fixed chain of from/to pair checks and returns the matching constant. CalculateScaleFactorSingle
 * reuses that result and narrows it to float, so both precisions share one table. Any pair that is
 * not listed falls through to 0.
 */
namespace LORDATIX.Units.Categories
{
  /// <summary>
  /// Defines a dimension of velocity which may be expressed in different units
  /// of velocity.
  /// </summary>
  public sealed class Velocity : UnitCategory
  {

    #region -- Constants --

    /// <summary>
    /// Each constant is the number of target units in one source unit. For example, 1 ft/s equals
    /// 0.3048 m/s, and 0.3048 × 3.6 = 1.09728 km/h.
    /// </summary>
    private const double FeetPerSecondToKilometersPerHour = 1.09728;
    private const double FeetPerSecondToMetersPerSecond   = 0.3048;
    private const double FeetPerSecondToMilesPerHour      = 0.6818181818181818;
    /// <summary>
    /// Feet per minute to meters per second is 0.3048 / 60 = 0.00508.
    /// </summary>
    private const double FPMtoMetersPS                    = 0.00508;
    private const double FPMtoMetersPerMin                = 0.3048;
    private const double KilometersPerHourToFeetPerMinute = 54.680664916885384;
    private const double KilometersPerHourToFeetPerSecond = 0.9113444152814231;
    private const double KilometersPerHourToMetersPerSecond = 0.2777777777777778;
    private const double KPHtoMilesPH                     = 0.621371192237334;
    private const double MetersPerSecondToFeetPerMinute   = 196.85039370078738;
    private const double MetersPerSecondToFeetPerSecond   = 3.280839895013123;
    private const double MetersPerSecondToKilometersPerHour = 3.6;
    /// <summary>
    /// This factor converts seconds to minutes, since 1 m/s covers 60 m in a minute.
    /// </summary>
    private const double MetPStoMetPMin                   = 60.0;
    private const double MetersPerSecondToMilesPerHour    = 2.236936292054402;
    private const double MilesPHtoFPS                     = 1.466666666666667;
    private const double MilesPHtoFPMin                   = 88.00000000000001;
    private const double MilesPHtoKPH                     = 1.609344;
    private const double MilesPerHourToMetersPerSecond    = 0.44704;
    private const double MetPerMinToFPMin                 = 3.280839895013123;
    #endregion

    #region -- Constructors --

    /// <summary>
    /// The constructor is internal, so instances can only be created inside this assembly; it tags
    /// itself with the Velocity category id and display name.
    /// </summary>
    internal Velocity() : base( UnitCategoryId.Velocity, "Velocity" )
    {
    }
    #endregion

    /// <summary>
    /// Pairs are tested one by one in order and the first match returns. Each of the 19 pairs
    /// appears once, so the order does not change any result. For MPH to KPH it returns 1.609344,
    /// so 10 mph corresponds to 16.09344 km/h.
    /// </summary>
    protected override double CalculateScaleFactorDouble( UnitId aiOldUnit, UnitId aiNewUnit )
    {
      if( (aiOldUnit == UnitId.MPH) && (aiNewUnit == UnitId.KPH) )
      {
        return MilesPHtoKPH;
      }

      if( (aiOldUnit == UnitId.KPH) && (aiNewUnit == UnitId.MetersPerSec) )
      {
        return KilometersPerHourToMetersPerSecond;
      }

      if( (aiOldUnit == UnitId.KPH) && (aiNewUnit == UnitId.MPH) )
      {
        return KPHtoMilesPH;
      }

      if( (aiOldUnit == UnitId.MeterPerMin) && (aiNewUnit == UnitId.FeetPerMin) )
      {
        return MetPerMinToFPMin;
      }

      if( (aiOldUnit == UnitId.FeetPerMin) && (aiNewUnit == UnitId.MeterPerMin) )
      {
        return FPMtoMetersPerMin;
      }

      if( (aiOldUnit == UnitId.FeetPerMin) && (aiNewUnit == UnitId.MetersPerSec) )
      {
        return FPMtoMetersPS;
      }

      if( (aiOldUnit == UnitId.FeetPerSec) && (aiNewUnit == UnitId.KPH) )
      {
        return FeetPerSecondToKilometersPerHour;
      }

      if( (aiOldUnit == UnitId.FeetPerSec) && (aiNewUnit == UnitId.MPH) )
      {
        return FeetPerSecondToMilesPerHour;
      }

      if( (aiOldUnit == UnitId.FeetPerSec) && (aiNewUnit == UnitId.MetersPerSec) )
      {
        return FeetPerSecondToMetersPerSecond;
      }

      if( (aiOldUnit == UnitId.MPH) && (aiNewUnit == UnitId.FeetPerMin) )
      {
        return MilesPHtoFPMin;
      }

      if( (aiOldUnit == UnitId.MPH) && (aiNewUnit == UnitId.FeetPerSec) )
      {
        return MilesPHtoFPS;
      }

      if( (aiOldUnit == UnitId.MPH) && (aiNewUnit == UnitId.MetersPerSec) )
      {
        return MilesPerHourToMetersPerSecond;
      }

      if( (aiOldUnit == UnitId.MetersPerSec) && (aiNewUnit == UnitId.FeetPerMin) )
      {
        return MetersPerSecondToFeetPerMinute;
      }

      if( (aiOldUnit == UnitId.MetersPerSec) && (aiNewUnit == UnitId.FeetPerSec) )
      {
        return MetersPerSecondToFeetPerSecond;
      }

      if( (aiOldUnit == UnitId.MetersPerSec) && (aiNewUnit == UnitId.MeterPerMin) )
      {
        return MetPStoMetPMin;
      }

      if( (aiOldUnit == UnitId.MetersPerSec) && (aiNewUnit == UnitId.MPH) )
      {
        return MetersPerSecondToMilesPerHour;
      }

      if( (aiOldUnit == UnitId.MetersPerSec) && (aiNewUnit == UnitId.KPH) )
      {
        return MetersPerSecondToKilometersPerHour;
      }

      if( (aiOldUnit == UnitId.KPH) && (aiNewUnit == UnitId.FeetPerMin) )
      {
        return KilometersPerHourToFeetPerMinute;
      }

      if( (aiOldUnit == UnitId.KPH) && (aiNewUnit == UnitId.FeetPerSec) )
      {
        return KilometersPerHourToFeetPerSecond;
      }
      // Execution reaches this line for every pair not listed above, including a unit paired with
      // itself and pairs such as FeetPerMin to FeetPerSec.
      return 0;
    }
    /// <summary>
    /// The double factor is cast to float, so a value such as 0.6818181818181818 is rounded to
    /// single precision, while a 0 result stays 0.
    /// </summary>
    protected override float CalculateScaleFactorSingle( UnitId aiOldUnit, UnitId aiNewUnit )
    {
      return (float)CalculateScaleFactorDouble( aiOldUnit, aiNewUnit );
    }
  }
}
