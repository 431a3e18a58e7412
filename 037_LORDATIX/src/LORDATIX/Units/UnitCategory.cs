namespace LORDATIX.Units;

/// <summary>
/// One category of units that convert into each other. A derived category returns the scale factor
/// of each pair it supports (new = old * factor, so 0.3048 turns 10 ft into 3.048 m). Equal units
/// convert unchanged; a factor of 0 (Velocity, Maturity) or -1 (Mass) marks a pair that is not
/// supported, and the conversion then gives 0 and returns false.
/// </summary>
public class UnitCategory
{
  public string Name { get; }

  public UnitCategoryId ID { get; }

  internal UnitCategory( UnitCategoryId id, string name )
  {
    ID = id;
    Name = name;
  }

  public override string ToString()
  {
    return Name;
  }

  protected virtual double CalculateScaleFactorDouble( UnitId aiOldUnit, UnitId aiNewUnit )
  {
    return 0;
  }

  protected virtual float CalculateScaleFactorSingle( UnitId aiOldUnit, UnitId aiNewUnit )
  {
    return 0;
  }

  private double ScaleFactorDouble( UnitId aiOldUnit, UnitId aiNewUnit )
  {
    return aiOldUnit == aiNewUnit ? 1 : CalculateScaleFactorDouble( aiOldUnit, aiNewUnit );
  }

  private float ScaleFactorSingle( UnitId aiOldUnit, UnitId aiNewUnit )
  {
    return aiOldUnit == aiNewUnit ? 1 : CalculateScaleFactorSingle( aiOldUnit, aiNewUnit );
  }

  internal bool ConvertScalar( double fromValue, out double toValue, UnitId fromUnit, UnitId toUnit )
  {
    double factor = ScaleFactorDouble( fromUnit, toUnit );
    toValue = factor > 0 ? fromValue * factor : 0;
    return factor > 0;
  }

  internal bool ConvertScalar( float fromValue, out float toValue, UnitId fromUnit, UnitId toUnit )
  {
    float factor = ScaleFactorSingle( fromUnit, toUnit );
    toValue = factor > 0 ? fromValue * factor : 0;
    return factor > 0;
  }

  /// <summary>
  /// toValues may be fromValues itself and must be at least as long. Nothing is written when the
  /// pair is not supported.
  /// </summary>
  internal bool ConvertArray( double[] fromValues, double[] toValues, UnitId fromUnit, UnitId toUnit )
  {
    double factor = ScaleFactorDouble( fromUnit, toUnit );
    if( factor <= 0 )
    {
      return false;
    }

    for( int i = 0; i < fromValues.Length; i++ )
    {
      toValues[i] = fromValues[i] * factor;
    }
    return true;
  }

  internal bool ConvertArray( float[] fromValues, float[] toValues, UnitId fromUnit, UnitId toUnit )
  {
    float factor = ScaleFactorSingle( fromUnit, toUnit );
    if( factor <= 0 )
    {
      return false;
    }

    for( int i = 0; i < fromValues.Length; i++ )
    {
      toValues[i] = fromValues[i] * factor;
    }
    return true;
  }
}
