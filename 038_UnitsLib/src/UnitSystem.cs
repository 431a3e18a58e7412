namespace UnitsLib
{
	/// <summary>
	/// 0 is Metric, so a default value means metric.
	/// </summary>
	public enum UnitSystem
	{
		Metric = 0,
		English
	}
}
