using LORDATIX.Units.Categories;

namespace LORDATIX.Units;

/// <summary>
/// Converts values between the units of <see cref="Data"/>'s table. Two units convert when both are
/// in the table and in the same category, and the factory made that category; otherwise the
/// conversion gives 0 (an array is left as it is) and reports false.
/// </summary>
public class UnitConversion : IUnitConverter
{
  public IReadOnlyDictionary<UnitId, Unit> Units { get; }

  public IReadOnlyDictionary<UnitCategoryId, UnitCategory> Categories { get; }

  public UnitConversion( IUnitCategoryFactory categoryFactory )
  {
    Units = Data.LoadUnits();
    Categories = Data.LoadCategories( categoryFactory );
  }

  private UnitCategory CategoryOf( UnitId fromUnit, UnitId toUnit )
  {
    if( Units.TryGetValue( fromUnit, out var from ) && Units.TryGetValue( toUnit, out var to )
        && from.Category == to.Category && Categories.TryGetValue( from.Category, out var category ) )
    {
      return category;
    }
    return null;
  }

  #region -- UnitId --

  public bool Convert( Single fromValue, out Single toValue, UnitId fromUnit, UnitId toUnit )
  {
    toValue = 0;
    return CategoryOf( fromUnit, toUnit )?.ConvertScalar( fromValue, out toValue, fromUnit, toUnit ) ?? false;
  }

  public bool Convert( Single[] fromValues, Single[] toValues, UnitId fromUnit, UnitId toUnit )
  {
    return CategoryOf( fromUnit, toUnit )?.ConvertArray( fromValues, toValues, fromUnit, toUnit ) ?? false;
  }

  public bool Convert( Double fromValue, out Double toValue, UnitId fromUnit, UnitId toUnit )
  {
    toValue = 0;
    return CategoryOf( fromUnit, toUnit )?.ConvertScalar( fromValue, out toValue, fromUnit, toUnit ) ?? false;
  }

  public bool Convert( Double[] fromValues, Double[] toValues, UnitId fromUnit, UnitId toUnit )
  {
    return CategoryOf( fromUnit, toUnit )?.ConvertArray( fromValues, toValues, fromUnit, toUnit ) ?? false;
  }

  /// <summary>
  /// Converts the values in place.
  /// </summary>
  public bool Convert( Single[] values, UnitId fromUnit, UnitId toUnit )
  {
    return Convert( values, values, fromUnit, toUnit );
  }

  public bool Convert( Double[] values, UnitId fromUnit, UnitId toUnit )
  {
    return Convert( values, values, fromUnit, toUnit );
  }

  public Single Convert( Single value, UnitId fromUnit, UnitId toUnit, Action<bool> successful )
  {
    bool success = Convert( value, out Single result, fromUnit, toUnit );
    successful?.Invoke( success );
    return result;
  }

  public Double Convert( Double value, UnitId fromUnit, UnitId toUnit, Action<bool> successful )
  {
    bool success = Convert( value, out Double result, fromUnit, toUnit );
    successful?.Invoke( success );
    return result;
  }

  public Single[] Convert( Single[] values, UnitId fromUnit, UnitId toUnit, Action<bool> successful )
  {
    var result = new Single[values.Length];
    bool success = Convert( values, result, fromUnit, toUnit );
    successful?.Invoke( success );
    return result;
  }

  public Double[] Convert( Double[] values, UnitId fromUnit, UnitId toUnit, Action<bool> successful )
  {
    var result = new Double[values.Length];
    bool success = Convert( values, result, fromUnit, toUnit );
    successful?.Invoke( success );
    return result;
  }
  #endregion

  #region -- Conversions using category "specific" UnitId enums

  public bool Convert( Single fromValue, out Single toValue, int fromUnit, int toUnit )
  {
    return Convert( fromValue, out toValue, (UnitId)fromUnit, (UnitId)toUnit );
  }

  public bool Convert( Single[] fromValues, Single[] toValues, int fromUnit, int toUnit )
  {
    return Convert( fromValues, toValues, (UnitId)fromUnit, (UnitId)toUnit );
  }

  public bool Convert( Double fromValue, out Double toValue, int fromUnit, int toUnit )
  {
    return Convert( fromValue, out toValue, (UnitId)fromUnit, (UnitId)toUnit );
  }

  public bool Convert( Double[] fromValues, Double[] toValues, int fromUnit, int toUnit )
  {
    return Convert( fromValues, toValues, (UnitId)fromUnit, (UnitId)toUnit );
  }

  public Single Convert( Single value, int fromUnit, int toUnit, Action<bool> successful )
  {
    return Convert( value, (UnitId)fromUnit, (UnitId)toUnit, successful );
  }

  public Double Convert( Double value, int fromUnit, int toUnit, Action<bool> successful )
  {
    return Convert( value, (UnitId)fromUnit, (UnitId)toUnit, successful );
  }

  public Single[] Convert( Single[] values, int fromUnit, int toUnit, Action<bool> successful )
  {
    return Convert( values, (UnitId)fromUnit, (UnitId)toUnit, successful );
  }

  public Double[] Convert( Double[] values, int fromUnit, int toUnit, Action<bool> successful )
  {
    return Convert( values, (UnitId)fromUnit, (UnitId)toUnit, successful );
  }
  #endregion

  /// <summary>
  /// The base type code is the UnitId's name, in any case.
  /// </summary>
  public UnitId UnitIdFromBaseType( string baseTypeCode )
  {
    return Enum.TryParse( baseTypeCode, true, out UnitId id ) && Units.ContainsKey( id ) ? id : UnitId.None;
  }

  /// <summary>
  /// The unit code is the unit's short name; the first unit of the table that has it wins.
  /// </summary>
  public UnitId UnitIdFromUnitCode( string unitCode )
  {
    return Units.Values.FirstOrDefault( unit => unit.ShortName == unitCode )?.ID ?? UnitId.None;
  }
}
