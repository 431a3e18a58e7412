using System;

namespace LORDATIX.Units
{
  /// <summary>
  /// Provides unit conversions.
  /// </summary>
  public interface IUnitConverter
  {
    #region -- UnitId --

    /// <summary>
    /// Overloads that return bool give the result through an out value or a caller-supplied array;
    /// the target array is passed in, so its length is up to the caller.
    /// </summary>
    bool Convert( Single fromValue, out Single toValue, UnitId fromUnit, UnitId toUnit );
    bool Convert( Single[] fromValues, Single[] toValues, UnitId fromUnit, UnitId toUnit );
    bool Convert( Double fromValue, out Double toValue, UnitId fromUnit, UnitId toUnit );
    bool Convert( Double[] fromValues, Double[] toValues, UnitId fromUnit, UnitId toUnit );

    /// <summary>
    /// These overloads return the converted value and report success through the callback instead
    /// of a return flag.
    /// </summary>
    Single Convert( Single value, UnitId fromUnit, UnitId toUnit, Action<bool> successful );
    Double Convert( Double value, UnitId fromUnit, UnitId toUnit, Action<bool> successful );
    Single[] Convert( Single[] values, UnitId fromUnit, UnitId toUnit, Action<bool> successful );
    Double[] Convert( Double[] values, UnitId fromUnit, UnitId toUnit, Action<bool> successful );
    #endregion

    #region -- Conversions using category "specific" UnitId enums

    /// <summary>
    /// Unit arguments given as int let callers pass category-specific enum values in place of
    /// UnitId.
    /// </summary>
    bool Convert( Single fromValue, out Single toValue, int fromUnit, int toUnit );
    bool Convert( Single[] fromValues, Single[] toValues, int fromUnit, int toUnit );
    bool Convert( Double fromValue, out Double toValue, int fromUnit, int toUnit );
    bool Convert( Double[] fromValues, Double[] toValues, int fromUnit, int toUnit );

    Single Convert( Single value, int fromUnit, int toUnit, Action<bool> successful );
    Double Convert( Double value, int fromUnit, int toUnit, Action<bool> successful );
    Single[] Convert( Single[] values, int fromUnit, int toUnit, Action<bool> successful );
    Double[] Convert( Double[] values, int fromUnit, int toUnit, Action<bool> successful );
    #endregion

    /// <summary>
    /// Finds the UnitId matching the given string.  If unable to find a match then
    /// use UnitId.None.
    /// </summary>
    UnitId UnitIdFromBaseType( string baseTypeCode );
    /// <summary>
    /// Finds the UnitId matching the given string.  If unable to find a match then
    /// use UnitId.None.
    /// </summary>
    UnitId UnitIdFromUnitCode( string unitCode );
  }
}
