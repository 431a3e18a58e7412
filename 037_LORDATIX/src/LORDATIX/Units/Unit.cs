namespace LORDATIX.Units;

/// <summary>
/// One unit of the table that <see cref="Data.LoadUnits"/> builds.
/// </summary>
public sealed class Unit
{
  public UnitCategoryId Category { get; set; }

  public UnitId ID { get; set; }

  public bool Metric { get; set; }

  public bool USCS { get; set; }

  public string LongName { get; set; } = string.Empty;

  public string ShortName { get; set; } = string.Empty;
}
