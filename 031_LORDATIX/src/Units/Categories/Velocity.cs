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
    /// Each factor multiplies a value in the first unit to give the second unit, so 10 ft/s times
    /// 1.09728 gives 10.9728 km/h.
    /// </summary>
    private const double FeetPerSecondToKilometersPerHour = 1.09728;
    private const double FeetPerSecondToMetersPerSecond   = 0.3048;
    private const double FeetPerSecondToMilesPerHour      = 0.6818181818181818;
    private const double FPMtoMetersPS                    = 0.00508;
    private const double FPMtoMetersPerMin                = 0.3048;
    private const double KilometersPerHourToFeetPerMinute = 54.680664916885384;
    private const double KilometersPerHourToFeetPerSecond = 0.9113444152814231;
    /// <summary>
    /// Equals 1000 / 3600, so 36 km/h becomes 10 m/s.
    /// </summary>
    private const double KilometersPerHourToMetersPerSecond = 0.2777777777777778;
    private const double KPHtoMilesPH                     = 0.621371192237334;
    private const double MetersPerSecondToFeetPerMinute   = 196.85039370078738;
    private const double MetersPerSecondToFeetPerSecond   = 3.280839895013123;
    private const double MetersPerSecondToKilometersPerHour = 3.6;
    /// <summary>
    /// Multiplying by 60 turns 2 m/s into 120 m/min.
    /// </summary>
    private const double MetPStoMetPMin                   = 60.0;
    private const double MetersPerSecondToMilesPerHour    = 2.236936292054402;
    /// <summary>
    /// Equals 5280 / 3600, so 60 mph becomes 88 ft/s.
    /// </summary>
    private const double MilesPHtoFPS                     = 1.466666666666667;
    private const double MilesPHtoFPMin                   = 88.00000000000001;
    /// <summary>
    /// One mile is 1.609344 km, so 50 mph becomes 80.4672 km/h.
    /// </summary>
    private const double MilesPHtoKPH                     = 1.609344;
    private const double MilesPerHourToMetersPerSecond    = 0.44704;
    private const double MetPerMinToFPMin                 = 3.280839895013123;
    #endregion

    #region -- Constructors --

    /// <summary>
    /// Internal so that categories are built inside this assembly, for example through the category
    /// factory.
    /// </summary>
    internal Velocity() : base( eUnitCategory.Velocity, "Velocity" )
    {
    }
    #endregion

    /// <summary>
    /// Returns the factor that turns a value in the old unit into the new unit. Pairs not listed
    /// here, including a unit converted to itself, fall through to 0.
    /// </summary>
    protected override double CalculateScaleFactorDouble( eUnit aiOldUnit, eUnit aiNewUnit )
    {
      // The checks test both units of a pair together, so each pair matches at most one branch and
      // their order does not change the result.
      if( (aiOldUnit == eUnit.MPH) && (aiNewUnit == eUnit.KPH) )
      {
        return MilesPHtoKPH;
      }

      if( (aiOldUnit == eUnit.KPH) && (aiNewUnit == eUnit.MetersPerSec) )
      {
        return KilometersPerHourToMetersPerSecond;
      }

      if( (aiOldUnit == eUnit.KPH) && (aiNewUnit == eUnit.MPH) )
      {
        return KPHtoMilesPH;
      }

      if( (aiOldUnit == eUnit.MeterPerMin) && (aiNewUnit == eUnit.FeetPerMin) )
      {
        return MetPerMinToFPMin;
      }

      if( (aiOldUnit == eUnit.FeetPerMin) && (aiNewUnit == eUnit.MeterPerMin) )
      {
        return FPMtoMetersPerMin;
      }

      if( (aiOldUnit == eUnit.FeetPerMin) && (aiNewUnit == eUnit.MetersPerSec) )
      {
        return FPMtoMetersPS;
      }

      if( (aiOldUnit == eUnit.FeetPerSec) && (aiNewUnit == eUnit.KPH) )
      {
        return FeetPerSecondToKilometersPerHour;
      }

      if( (aiOldUnit == eUnit.FeetPerSec) && (aiNewUnit == eUnit.MPH) )
      {
        return FeetPerSecondToMilesPerHour;
      }

      if( (aiOldUnit == eUnit.FeetPerSec) && (aiNewUnit == eUnit.MetersPerSec) )
      {
        return FeetPerSecondToMetersPerSecond;
      }

      if( (aiOldUnit == eUnit.MPH) && (aiNewUnit == eUnit.FeetPerMin) )
      {
        return MilesPHtoFPMin;
      }

      if( (aiOldUnit == eUnit.MPH) && (aiNewUnit == eUnit.FeetPerSec) )
      {
        return MilesPHtoFPS;
      }

      if( (aiOldUnit == eUnit.MPH) && (aiNewUnit == eUnit.MetersPerSec) )
      {
        return MilesPerHourToMetersPerSecond;
      }

      if( (aiOldUnit == eUnit.MetersPerSec) && (aiNewUnit == eUnit.FeetPerMin) )
      {
        return MetersPerSecondToFeetPerMinute;
      }

      if( (aiOldUnit == eUnit.MetersPerSec) && (aiNewUnit == eUnit.FeetPerSec) )
      {
        return MetersPerSecondToFeetPerSecond;
      }

      if( (aiOldUnit == eUnit.MetersPerSec) && (aiNewUnit == eUnit.MeterPerMin) )
      {
        return MetPStoMetPMin;
      }

      if( (aiOldUnit == eUnit.MetersPerSec) && (aiNewUnit == eUnit.MPH) )
      {
        return MetersPerSecondToMilesPerHour;
      }

      if( (aiOldUnit == eUnit.MetersPerSec) && (aiNewUnit == eUnit.KPH) )
      {
        return MetersPerSecondToKilometersPerHour;
      }

      if( (aiOldUnit == eUnit.KPH) && (aiNewUnit == eUnit.FeetPerMin) )
      {
        return KilometersPerHourToFeetPerMinute;
      }

      if( (aiOldUnit == eUnit.KPH) && (aiNewUnit == eUnit.FeetPerSec) )
      {
        return KilometersPerHourToFeetPerSecond;
      }
      // A zero factor stands for an unsupported pair, and any value multiplied by it comes out as
      // 0.
      return 0;
    }
    /// <summary>
    /// Narrows the double factor, so a float factor loses precision beyond about seven significant
    /// digits.
    /// </summary>
    protected override float CalculateScaleFactorSingle( eUnit aiOldUnit, eUnit aiNewUnit )
    {
      return (float)CalculateScaleFactorDouble( aiOldUnit, aiNewUnit );
    }
  }
}
