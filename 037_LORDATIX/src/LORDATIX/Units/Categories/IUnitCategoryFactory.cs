namespace LORDATIX.Units.Categories
{
  /// <summary>
  /// Creates the unit category for the supplied category id.
  /// </summary>
  public interface IUnitCategoryFactory
  {
    /// <summary>
    /// Returns the category object that matches the given category id.
    /// </summary>
    UnitCategory Create( UnitCategoryId id );
  }
}
