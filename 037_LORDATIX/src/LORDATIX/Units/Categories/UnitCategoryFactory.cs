namespace LORDATIX.Units.Categories;

/// <summary>
/// Makes the categories that have a class here; any other id gives null, and that category is left
/// out of the conversion table.
/// </summary>
public class UnitCategoryFactory : IUnitCategoryFactory
{
  public UnitCategory Create( UnitCategoryId id )
  {
    return id switch
    {
      UnitCategoryId.Distance => new Distance(),
      UnitCategoryId.Velocity => new Velocity(),
      UnitCategoryId.Mass => new Mass(),
      UnitCategoryId.PCCMaturityTempTimeFactor => new Maturity(),
      _ => null
    };
  }
}
